' Wraps the embedded RPT_PAQUETEBAJA.rpt layout in a typed report class and a factory component
' that the report engine's caching layer can use. Unlike the other layouts, this one has nine
' sections, including three group headers, and the report class maps each one by index, plus one
' parameter field. The factory answers caching queries with fixed values and creates a new report
' instance per request, passing along its Site. The caller assigns CLAVE_TRABAJADOR on the
' returned report; no code here does.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System
Imports System.ComponentModel

Public Class RPT_PAQUETEBAJA
    Inherits ReportClass
    
    ''' <summary>
    ''' Plain layout file name, fixed; the setter ignores assignments.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "RPT_PAQUETEBAJA.rpt"
        End Get
        Set
            'Do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' Fixed True; setting it does nothing.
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
    ''' Full embedded resource name, namespace plus file, used to find the layout inside the
    ''' assembly; it must match the embedded .rpt exactly.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "QUATADOR.RPT_PAQUETEBAJA.rpt"
        End Get
        Set
            'Do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' Sections are fetched by index 0 through 8 from ReportDefinition.Sections, so nine positions
    ''' must exist; the attributes hide them from the property grid and from designer serialization.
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
    ''' Three group headers occupy indexes 2, 3 and 4, nested in that order before the details.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property GroupHeaderSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property
    
    ''' <summary>
    ''' GroupHeaderSection3 is at index 3 and GroupHeaderSection2 at index 4, so the digits in these
    ''' names do not follow the section order; rely on the index, not the name.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property GroupHeaderSection3() As Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property GroupHeaderSection2() As Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property
    
    ''' <summary>
    ''' Details are at index 5 here, not 3 as in the seven-section layouts, because the two extra
    ''' group headers come first.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property DetailSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property GroupFooterSection1() As Section
        Get
            ' The single group footer is at index 6, followed by report footer at 7 and page
            ' footer at 8; any change to the layout's sections shifts all of these.
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property ReportFooterSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(7)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property PageFooterSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(8)
        End Get
    End Property
    
    ''' <summary>
    ''' The only parameter, taken from position 0 of ParameterFields.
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
'''Summary description for CachedRPT_PAQUETEBAJA.
'''</summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")>  _
Public Class CachedRPT_PAQUETEBAJA
    Inherits Component
    Implements ICachedReport
    
    ''' <summary>
    ''' Always True, so the engine may cache instances from this factory.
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
    ''' Always False, keeping database logon details separate per cached instance.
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
    ''' Default cache timeout from the library; assignments are discarded.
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
    ''' Creates a fresh RPT_PAQUETEBAJA on every call and gives it this component's Site, so it sits
    ''' in the same container.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim rpt As RPT_PAQUETEBAJA = New RPT_PAQUETEBAJA
        rpt.Site = Site
        Return rpt
    End Function
    
    ''' <summary>
    ''' Returns Nothing for every request, so the RequestContext never contributes to a cache key.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing
        
        Return key
    End Function
End Class
