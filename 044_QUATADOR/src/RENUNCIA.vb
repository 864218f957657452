' Binds the embedded RENUNCIA.rpt layout to a typed report class and supplies a cache-aware
' factory component for it. The report class fixes its resource names and maps seven sections and
' a single parameter field to properties by index. The factory reports fixed caching settings to
' the engine and, on CreateReport, returns a fresh report instance that shares the factory's Site.
' The caller fills in the CLAVE_TRABAJADOR parameter on that instance; this code never assigns a
' value to it.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System
Imports System.ComponentModel

Public Class RENUNCIA
    Inherits ReportClass
    
    ''' <summary>
    ''' Returns the plain layout file name; the empty setter means assignments have no effect.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "RENUNCIA.rpt"
        End Get
        Set
            'Do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' Fixed at True; assignments are discarded.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Return true
        End Get
        Set
            'Do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' The namespace-qualified resource name that locates the embedded layout; it must match the
    ''' .rpt's actual embedded name, or the report cannot find its definition.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "QUATADOR.RENUNCIA.rpt"
        End Get
        Set
            'Do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' Sections are reached by position in ReportDefinition.Sections, 0 through 6; the attributes
    ''' hide these properties from the designer's property grid and from serialized designer code.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property ReportHeaderSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property PageHeaderSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property
    
    ''' <summary>
    ''' GroupHeaderSection3 is the section at index 2, the only group header here; the 3 in its name
    ''' has no bearing on which section is returned.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property GroupHeaderSection3() As Section
        Get
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property DetailSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property GroupFooterSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property ReportFooterSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property
    
    ''' <summary>
    ''' Index 6 is the last of the seven positions, following the report footer at 5; a change to
    ''' the layout's section list shifts what each of these properties returns.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property PageFooterSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property
    
    ''' <summary>
    ''' The only parameter, taken from position 0 of ParameterFields, so it depends on the layout
    ''' keeping exactly this parameter first.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property
    
End Class


'''<summary>
'''Summary description for CachedRENUNCIA.
'''</summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")>  _
Public Class CachedRENUNCIA
    Inherits Component
    Implements ICachedReport
    
    ''' <summary>
    ''' Returns True unconditionally, so instances from this factory may be cached.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            Return true
        End Get
        Set
            'do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' Returns False, so cached instances do not share database logon details.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Return false
        End Get
        Set
            'do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' Uses the library's default cache lifetime; the setter ignores new values.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set
            'do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' Each call yields a separate RENUNCIA object sited in this component's container, so state
    ''' set on one instance does not appear on another.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim rpt As RENUNCIA = New RENUNCIA
        rpt.Site = Site
        Return rpt
    End Function
    
    ''' <summary>
    ''' Always yields Nothing; the request context is ignored when forming a cache key.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing
        
        Return key
    End Function
End Class
