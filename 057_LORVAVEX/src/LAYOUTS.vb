' Defines five strongly typed Crystal Reports wrappers, each paired with a component that hands
' out fresh instances to the Crystal report cache. Each report class loads its layout from an
' embedded .rpt resource named by FullResourceName. It exposes sections by fixed position in the
' loaded definition, and for two of the classes it also exposes parameter fields by position. Each
' cached companion implements ICachedReport with fixed answers: caching on, database logon not
' shared, the library's default timeout, and no custom cache key; its CreateReport builds a new
' report object and passes on the component's Site. Because every accessor indexes by position,
' the order of sections and parameters in each .rpt file must match the property names here.
Imports System.ComponentModel
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource

''' <summary>
''' Report with two group levels, so its definition holds nine sections; the accessors below map
''' them by index 0 through 8.
''' </summary>
Public Class NL9I0010_R
    Inherits ReportClass

    ''' <summary>
    ''' Only the base constructor runs; the layout comes from the embedded resource named by
    ''' FullResourceName, not from anything set here.
    ''' </summary>
    Public Sub New()
        MyBase.New
        'Nothing to do
    End Sub

    ''' <summary>
    ''' Short resource name; keep it equal to the .rpt file name that FullResourceName prefixes with
    ''' the LORVAVEX namespace, or the two will disagree.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "NL9I0010_R.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

    ''' <summary>
    ''' Returns True whatever is assigned, so this flag cannot be switched off on an instance.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            'do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' This must equal the manifest name of the embedded .rpt resource. Renaming the file
            ' or the LORVAVEX namespace without updating this string breaks the lookup.
            Return "LORVAVEX.NL9I0010_R.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid and from designer serialization, so designer-generated code
    ''' never stores or reassigns these section objects.
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection1() As Section
        Get
            ' Positional lookup: index 0 is the first section in the .rpt layout. If sections are
            ' added, removed or reordered in the report designer, every index in this class
            ' shifts, and these properties silently return the wrong section instead of failing.
            Return MyBase.ReportDefinition.Sections(0)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageHeaderSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(1)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupHeaderSection1() As Section
        Get
            ' GroupHeaderSection1 sits at index 2, before GroupHeaderSection2 at index 3; both
            ' come ahead of the detail section at 4.
            Return MyBase.ReportDefinition.Sections(2)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupHeaderSection2() As Section
        Get
            Return MyBase.ReportDefinition.Sections(3)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property DetailSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(4)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupFooterSection2() As Section
        Get
            ' Footer numbering runs the opposite way to headers: GroupFooterSection2 is at index
            ' 5, before GroupFooterSection1 at 6, so the two group levels are wrapped
            ' symmetrically around the detail section.
            Return MyBase.ReportDefinition.Sections(5)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupFooterSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(6)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(7)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageFooterSection1() As Section
        Get
            ' Index 8 is the highest section index read in this class; the report footer at 7
            ' comes before the page footer in the list.
            Return MyBase.ReportDefinition.Sections(8)
        End Get
    End Property

End Class

''' <summary>
''' Component through which the Crystal caching layer obtains NL9I0010_R instances; its cache
''' settings are fixed and cannot be changed through the setters.
''' </summary>
<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedNL9I0010_R
    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Always True. Assigning any value throws NotSupportedException, so the only way to change it
    ''' is to override this Overridable property in a subclass.
    ''' </summary>
    <Browsable(False)> _
    Public Overridable Overloads Property IsCacheable() As  _
     Boolean Implements ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property

    ''' <summary>
    ''' Fixed at False, so database logon information is not shared between cached instances of this
    ''' report; the setter throws like IsCacheable's.
    ''' </summary>
    <Browsable(False)> _
    Public Overridable Overloads Property ShareDBLogonInfo() As  _
     Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property


    ''' <summary>
    ''' Uses the library's DEFAULT_TIMEOUT constant rather than a per-report value; changing it
    ''' needs an override, since assignment throws.
    ''' </summary>
    <Browsable(False)> _
    Public Overridable Overloads Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As TimeSpan)
            Throw New NotSupportedException()
        End Set
    End Property

    ''' <summary>
    ''' Builds a new report on every call rather than reusing one. Copying Site places the report in
    ''' the same container as this component; if this component has no site, Site is Nothing and so
    ''' is the report's.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim rpt As NL9I0010_R = New NL9I0010_R()
        rpt.Site = Site
        Return rpt
    End Function

    ''' <summary>
    ''' Returns Nothing, supplying no custom cache key. The request argument is never read, so how
    ''' cache keys are chosen is left to the caching layer.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String _
    Implements ICachedReport.GetCustomizedCacheKey
        Dim key As String
        key = Nothing
        Return key
    End Function
End Class 


''' <summary>
''' Report with no group sections, so its sections occupy indexes 0 to 4, followed by five parameter
''' fields read by position.
''' </summary>
Public Class NL9J0010_R
    Inherits ReportClass

    Public Sub New()
        MyBase.New
        'Nothing to do
    End Sub

    Public Overrides Property ResourceName() As String
        Get
            Return "NL9J0010_R.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            'do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Must match this report's embedded resource manifest name in the same way as
            ' NL9I0010_R's FullResourceName.
            Return "LORVAVEX.NL9J0010_R.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(0)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageHeaderSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(1)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property DetailSection1() As Section
        Get
            ' Detail is at index 2 here, not 4 as in NL9I0010_R, because no group headers precede
            ' it. Section accessors therefore cannot be copied between report classes without
            ' reindexing them.
            Return MyBase.ReportDefinition.Sections(2)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(3)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageFooterSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(4)
        End Get
    End Property

    ''' <summary>
    ''' Parameters are looked up by position in ParameterFields, not by name. If the .rpt's
    ''' parameter order changes, setting Parameter_CLAVE_EMPRESA would fill a different parameter
    ''' without any error.
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_CLAVE_EMPRESA() As IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(0)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_REGPATRONAL() As IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(1)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_LOTE() As IParameterField
        Get
            ' Index 2. The five parameter accessors use indexes 0 to 4 with no gaps, so a
            ' parameter inserted ahead of any of them shifts every later one.
            Return MyBase.DataDefinition.ParameterFields(2)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_TIPO() As IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(3)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_LOTE_FECHA() As IParameterField
        Get
            ' Last parameter read here, at index 4; no accessor in this class reads beyond it.
            Return MyBase.DataDefinition.ParameterFields(4)
        End Get
    End Property

End Class

''' <summary>
''' Same fixed cache settings as CachedNL9I0010_R, but it hands out NL9J0010_R instances.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedNL9J0010_R
    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Fixed at True; as in the other cached components, changing it requires an override because
    ''' the setter throws.
    ''' </summary>
    <Browsable(False)> _
    Public Overridable Overloads Property IsCacheable() As  _
     Boolean Implements ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property

    <Browsable(False)> _
    Public Overridable Overloads Property ShareDBLogonInfo() As  _
     Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property


    <Browsable(False)> _
    Public Overridable Overloads Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As TimeSpan)
            Throw New NotSupportedException()
        End Set
    End Property

    ''' <summary>
    ''' Sets no parameter values; filling the five parameters on the returned report is left to the
    ''' caller.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim rpt As NL9J0010_R = New NL9J0010_R()
        rpt.Site = Site
        Return rpt
    End Function

    ''' <summary>
    ''' Produces no custom key, so this method adds nothing that would distinguish requests made
    ''' with different parameter values.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String _
    Implements ICachedReport.GetCustomizedCacheKey
        Dim key As String
        key = Nothing
        Return key
    End Function
End Class 


''' <summary>
''' Same section layout, and the same five parameters at the same indexes, as NL9J0010_R; the two
''' classes differ only in the embedded resource they load.
''' </summary>
Public Class NL9J0011_R
    Inherits ReportClass

    Public Sub New()
        MyBase.New
        'Nothing to do
    End Sub

    Public Overrides Property ResourceName() As String
        Get
            Return "NL9J0011_R.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            'do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' This .rpt must keep the section and parameter order that the accessors below assume,
            ' independently of the file loaded by NL9J0010_R.
            Return "LORVAVEX.NL9J0011_R.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(0)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageHeaderSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(1)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property DetailSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(2)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(3)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageFooterSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(4)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_CLAVE_EMPRESA() As IParameterField
        Get
            ' Same position-based lookup as in NL9J0010_R, so code filling either report can set
            ' these five properties the same way.
            Return MyBase.DataDefinition.ParameterFields(0)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_REGPATRONAL() As IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(1)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_LOTE() As IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(2)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_TIPO() As IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(3)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_LOTE_FECHA() As IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(4)
        End Get
    End Property

End Class

''' <summary>
''' Cache companion for NL9J0011_R, with the same fixed settings as the other cached components.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedNL9J0011_R
    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    <Browsable(False)> _
    Public Overridable Overloads Property IsCacheable() As  _
     Boolean Implements ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property

    <Browsable(False)> _
    Public Overridable Overloads Property ShareDBLogonInfo() As  _
     Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property


    <Browsable(False)> _
    Public Overridable Overloads Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As TimeSpan)
            Throw New NotSupportedException()
        End Set
    End Property

    ''' <summary>
    ''' A new NL9J0011_R per call, sharing this component's Site; parameter values are left to the
    ''' caller.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim rpt As NL9J0011_R = New NL9J0011_R()
        rpt.Site = Site
        Return rpt
    End Function

    ''' <summary>
    ''' Returns Nothing and ignores the request, adding no report-specific key.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String _
    Implements ICachedReport.GetCustomizedCacheKey
        Dim key As String
        key = Nothing
        Return key
    End Function
End Class 


''' <summary>
''' Five sections at indexes 0 to 4 and no parameter accessors; any parameters the .rpt defines can
''' only be reached through DataDefinition.ParameterFields directly.
''' </summary>
Public Class NL710010_R
    Inherits ReportClass

    Public Sub New()
        MyBase.New
        'Nothing to do
    End Sub

    Public Overrides Property ResourceName() As String
        Get
            Return "NL710010_R.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            'do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Resource lookup name; must follow the LORVAVEX-prefixed naming used by the other
            ' four reports.
            Return "LORVAVEX.NL710010_R.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(0)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageHeaderSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(1)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property DetailSection1() As Section
        Get
            ' Detail at index 2, as in the other reports without groups.
            Return MyBase.ReportDefinition.Sections(2)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(3)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageFooterSection1() As Section
        Get
            ' Page footer at index 4, the last section index used in this class.
            Return MyBase.ReportDefinition.Sections(4)
        End Get
    End Property

End Class

''' <summary>
''' Supplies NL710010_R instances to the cache; the settings below are fixed, and assignment throws
''' NotSupportedException.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedNL710010_R
    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    <Browsable(False)> _
    Public Overridable Overloads Property IsCacheable() As  _
     Boolean Implements ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property

    <Browsable(False)> _
    Public Overridable Overloads Property ShareDBLogonInfo() As  _
     Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            ' Logon information is not shared between cached instances of this report.
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property


    <Browsable(False)> _
    Public Overridable Overloads Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As TimeSpan)
            Throw New NotSupportedException()
        End Set
    End Property

    ''' <summary>
    ''' Returns a fresh NL710010_R each call, carrying this component's Site.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim rpt As NL710010_R = New NL710010_R()
        rpt.Site = Site
        Return rpt
    End Function

    ''' <summary>
    ''' Supplies no custom key and does not read the request.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String _
    Implements ICachedReport.GetCustomizedCacheKey
        Dim key As String
        key = Nothing
        Return key
    End Function
End Class 


''' <summary>
''' Same shape as NL710010_R: five sections and no parameter accessors; it differs only in the
''' embedded resource it loads.
''' </summary>
Public Class NL720010_R
    Inherits ReportClass

    Public Sub New()
        MyBase.New
        'Nothing to do
    End Sub

    Public Overrides Property ResourceName() As String
        Get
            Return "NL720010_R.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            'do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Must equal the manifest name of this report's embedded resource, following the same
            ' rule as the other reports.
            Return "LORVAVEX.NL720010_R.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(0)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageHeaderSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(1)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property DetailSection1() As Section
        Get
            ' Detail at index 2; any section inserted above it in the .rpt shifts this and the
            ' later indexes.
            Return MyBase.ReportDefinition.Sections(2)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection1() As Section
        Get
            Return MyBase.ReportDefinition.Sections(3)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageFooterSection1() As Section
        Get
            ' Page footer at index 4; no index beyond it is read in this class.
            Return MyBase.ReportDefinition.Sections(4)
        End Get
    End Property

End Class

''' <summary>
''' Cache companion for NL720010_R; its settings are fixed and can only be changed by overriding the
''' Overridable properties.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedNL720010_R
    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    <Browsable(False)> _
    Public Overridable Overloads Property IsCacheable() As  _
     Boolean Implements ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property

    <Browsable(False)> _
    Public Overridable Overloads Property ShareDBLogonInfo() As  _
     Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property


    <Browsable(False)> _
    Public Overridable Overloads Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            ' Default library timeout, shared by all five cached components.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As TimeSpan)
            Throw New NotSupportedException()
        End Set
    End Property

    ''' <summary>
    ''' Creates a new NL720010_R per call and copies this component's Site so the report joins the
    ''' same container.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim rpt As NL720010_R = New NL720010_R()
        rpt.Site = Site
        Return rpt
    End Function

    ''' <summary>
    ''' Returns Nothing, leaving key selection to the caching layer; the request is not read.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String _
    Implements ICachedReport.GetCustomizedCacheKey
        Dim key As String
        key = Nothing
        Return key
    End Function
End Class 
