' Presents the embedded REQUISITOSCONTRATACION.rpt layout as a strongly typed report and provides
' a component through which the report engine can cache and create it. The report class returns
' fixed resource names and gives named access to seven sections and one parameter, all looked up
' by position. The companion component answers the engine's caching queries with constants and
' builds a new report per CreateReport call, passing along its own Site. A value for
' CLAVE_TRABAJADOR must be supplied by the caller on the created instance.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System
Imports System.ComponentModel

Public Class REQUISITOSCONTRATACION
    Inherits ReportClass
    
    ''' <summary>
    ''' Short layout file name; writes to the property are ignored.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "REQUISITOSCONTRATACION.rpt"
        End Get
        Set
            'Do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' Pinned to True with a setter that does nothing.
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
    ''' Full embedded name, namespace plus file, used to load the layout from the assembly; it has
    ''' to match the resource exactly or the definition is not found.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "QUATADOR.REQUISITOSCONTRATACION.rpt"
        End Get
        Set
            'Do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' Positional lookup into ReportDefinition.Sections, indexes 0 through 6; hidden from the
    ''' property grid and excluded from designer serialization.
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
    ''' The single group header is at index 2, between the page header at 1 and the details at 3.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property GroupHeaderSection1() As Section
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
    ''' Page footer comes last at index 6; reordering sections in the layout would make this and its
    ''' siblings point at different sections.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property PageFooterSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property
    
    ''' <summary>
    ''' CLAVE_TRABAJADOR is whatever parameter sits at position 0; renaming it in the layout would
    ''' not change what this property returns, reordering would.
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
'''Summary description for CachedREQUISITOSCONTRATACION.
'''</summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")>  _
Public Class CachedREQUISITOSCONTRATACION
    Inherits Component
    Implements ICachedReport
    
    ''' <summary>
    ''' Always True, permitting the engine to cache report objects from this component.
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
    ''' Always False; database logon information is kept per cached instance.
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
    ''' Returns the library's default timeout constant; the value cannot be changed through the
    ''' setter.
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
    ''' Builds a new REQUISITOSCONTRATACION on each call and assigns it this component's Site so
    ''' both live in the same container.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim rpt As REQUISITOSCONTRATACION = New REQUISITOSCONTRATACION
        rpt.Site = Site
        Return rpt
    End Function
    
    ''' <summary>
    ''' No custom key is produced: the function returns Nothing whatever the request holds.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing
        
        Return key
    End Function
End Class
