' Wraps an embedded Crystal Reports layout as a typed report class and pairs it with a component
' the report engine's caching layer can query. The report class pins its resource names and
' exposes seven layout sections and three parameter fields as named properties, each resolved by
' position rather than by name. The cached wrapper answers the ICachedReport questions with fixed
' values and builds a new report instance, carrying the wrapper's Site, whenever CreateReport is
' called. The caller sets the three parameters on the returned instance; nothing in this code
' assigns them.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System
Imports System.ComponentModel

'''<summary>
'''Summary description for REGLAMENTO_LOCKERS_WELREVO.
'''</summary>
Public Class REGLAMENTO_LOCKERS_WELREVO
    Inherits ReportClass
    
    ''' <summary>
    ''' The bare .rpt file name is returned on every read; the setter discards anything assigned, so
    ''' the value cannot be changed at run time.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "REGLAMENTO_LOCKERS_WELREVO.rpt"
        End Get
        Set
            'Do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' Always True, and writes are ignored like the other overrides in this class.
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
    ''' The file name is qualified with the QUATADOR namespace, giving the name under which the
    ''' layout is found among the assembly's embedded resources; renaming the .rpt or the root
    ''' namespace without editing this string leaves the report unable to find its layout.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "QUATADOR.REGLAMENTO_LOCKERS_WELREVO.rpt"
        End Get
        Set
            'Do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' Each section property reads ReportDefinition.Sections by a fixed index, 0 through 6 in
    ''' layout order; the digit at the end of a name is not that index. The attributes keep these
    ''' properties out of the property grid and out of designer-written code.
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
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property PageFooterSection1() As Section
        Get
            ' Page footer sits at index 6, after the report footer at 5, so adding, removing or
            ' reordering a section in the layout makes these properties return a different section
            ' than their names say.
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property
    
    ''' <summary>
    ''' Parameters are also fetched by position: CLAVE_TRABAJADOR is 0, REPRESENTANTE is 1 and
    ''' PUESTO is 2, so reordering them in the layout silently swaps which field each property
    ''' returns.
    ''' </summary>
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_REPRESENTANTE() As IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(1)
        End Get
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_PUESTO() As IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(2)
        End Get
    End Property
    
End Class


'''<summary>
'''Summary description for CachedREGLAMENTO_LOCKERS_WELREVO.
'''</summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")>  _
Public Class CachedREGLAMENTO_LOCKERS_WELREVO
    Inherits Component
    Implements ICachedReport
    
    ''' <summary>
    ''' Always True, so the caching layer is allowed to keep instances produced by this wrapper.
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
    ''' False, so database logon details are not shared between cached instances.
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
    ''' The library's default timeout is returned and any assignment is dropped; changing it means
    ''' overriding this property.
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
    ''' A new report object is created on each call and given this component's Site, placing it in
    ''' the same container as the wrapper.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim rpt As REGLAMENTO_LOCKERS_WELREVO = New REGLAMENTO_LOCKERS_WELREVO
        rpt.Site = Site
        Return rpt
    End Function
    
    ''' <summary>
    ''' Nothing is returned for every request, so no value from the RequestContext goes into a
    ''' custom cache key.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing
        
        Return key
    End Function
End Class
