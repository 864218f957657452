' Couples the Crystal Reports engine to the embedded resource NR9A0011S_R.rpt and offers its
' sections and parameter fields as typed, index-based properties. NR9A0011S_R names the resource
' the definition is loaded from, and each accessor simply indexes the loaded ReportDefinition or
' DataDefinition, so the order in the .rpt decides what each one returns. CachedNR9A0011S_R is a
' designer component implementing the report caching interface. It creates a new NR9A0011S_R per
' call, passes on its own Site, and reports fixed cache settings whose setters throw the assigned
' value away.
Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' This ReportClass subclass does nothing in its constructor; its sections and parameters all come
''' from the resource named in the overrides that follow.
''' </summary>
Public Class NR9A0011S_R
    Inherits ReportClass

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Overrides Property ResourceName() As String
        Get
            ' This is the file name the engine looks up. Because the setter is empty, assigning
            ' another name leaves this one in force.
            Return "NR9A0011S_R.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            ' This always returns True; as with the neighbouring overrides, the setter discards
            ' whatever is assigned.
            Return True
        End Get
        Set(ByVal value As Boolean)
            'do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' The manifest path is the LORVAVEX prefix plus the same file name as ResourceName. It
            ' must agree with the embedded resource's name, or the report definition cannot be
            ' found.
            Return "LORVAVEX.NR9A0011S_R.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Each section property returns Sections(n) by position, so inserting or deleting a section in
    ''' the .rpt moves every later section to a different property. Browsable(False) and Hidden keep
    ''' them out of the property grid and out of serialized designer code.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The four group headers fill indexes 2 to 5 in group-number order, following the
            ' report header at 0 and the page header at 1.
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupHeaderSection2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupHeaderSection3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupHeaderSection4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The detail section at index 6 divides the group headers (2 to 5) from the group
            ' footers (7 to 10).
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupFooterSection4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Footer numbering is reversed: GroupFooterSection4 is at 7 and GroupFooterSection1 at
            ' 10, so groups close innermost first. For example, GroupHeaderSection1 at index 2
            ' pairs with GroupFooterSection1 at index 10.
            Return Me.ReportDefinition.Sections(7)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupFooterSection3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(8)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupFooterSection2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(9)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(10)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The report footer (11) precedes the page footer (12), so PageFooterSection1 is the
            ' highest section index read here.
            Return Me.ReportDefinition.Sections(11)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(12)
        End Get
    End Property

    ''' <summary>
    ''' Parameters are fetched by position from ParameterFields(0) through ParameterFields(11), not
    ''' by name. Reordering the report's parameters would make these properties return other fields,
    ''' and nothing in the type system would signal it.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_CampoAgrupacion() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_fecha_i() As CrystalDecisions.Shared.IParameterField
        Get
            ' fecha_i and fecha_f sit at neighbouring indexes 1 and 2; if their order changed in
            ' the .rpt, these two properties would return each other's field.
            Return Me.DataDefinition.ParameterFields(1)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_fecha_f() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(2)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_TipoContrato() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(3)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_operacion() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(4)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_FILTRO() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(5)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_origen() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(6)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_salidaen() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(7)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_TipoNomina() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(8)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_FiltroAplica() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(9)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_FiltroOperacion() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(10)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_FiltroDias() As CrystalDecisions.Shared.IParameterField
        Get
            ' This is the highest parameter index used. No count check happens in advance, so a
            ' missing index only fails when this property is read.
            Return Me.DataDefinition.ParameterFields(11)
        End Get
    End Property

End Class


''' <summary>
''' ToolboxBitmap uses the report.bmp image found next to the ExportOptions type as the toolbox
''' icon. The class inherits Component for designer siting and implements ICachedReport for report
''' caching.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>
Public Class CachedNR9A0011S_R
    Inherits Component
    Implements CrystalDecisions.ReportSource.ICachedReport


#Region "Constructor"
    ''' <summary>
    ''' This component holds no fields, so its constructor has nothing to set up; all the properties
    ''' below return constants.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "ICachedReport Methods"


    ''' <summary>
    ''' Indicates if the report should be cached.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            ' This is fixed at True with an empty setter, so reports built by CreateReport are
            ' always offered as cacheable.
            Return True
        End Get
        Set(ByVal value As Boolean)
            'do nothing
        End Set
    End Property

    ''' <summary>
    ''' Indicates if Prompting should be done based on the Saved Data rather 
    ''' than the Default Values in the Report
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            ' This is fixed at False, so cached reports are never marked to share database logon
            ' information, whatever value is assigned.
            Return False
        End Get
        Set(ByVal value As Boolean)
            'do nothing
        End Set
    End Property


    ''' <summary>
    ''' The Cache Timeout Value
    ''' </summary>
    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            ' The timeout is the library's default constant rather than one tuned for this report;
            ' the setter leaves it unchanged.
            Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal value As TimeSpan)
            'do nothing
        End Set
    End Property


    ''' <summary>
    ''' This method returns an instance of the report to be cached
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        ' A fresh NR9A0011S_R is created on every call, so no ReportDocument instance is handed
        ' out twice by this method.
        Dim rptDoc = New NR9A0011S_R()
        ' This passes this component's Site to the new report so both sit in the same designer
        ' container. If the component has no Site, the report's Site is also Nothing.
        rptDoc.Site = Me.Site
        Return rptDoc
    End Function


    ''' <summary>
    ''' Returns the customized Cache Key 
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        ' The key is always Nothing regardless of the request, so this method never provides a
        ' request-specific cache key.
        Dim key As String = Nothing
        Return key
    End Function

#End Region
End Class
