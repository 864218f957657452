' Gives the embedded report EVALUACION_INDIVIDUAL.rpt a typed class and a companion cache
' component. The report class pins its resource names and exposes seven sections and four
' parameters, each fetched by index from the definition the ReportClass base loads. Parameters sit
' at positions 0 to 3, in the order fecha_i, fecha_f, ID_CONTRATO, por_trabajador, so that order
' must match the .rpt. The cache component reports fixed caching settings and creates a new
' EVALUACION_INDIVIDUAL whenever CreateReport is called.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel

Public Class EVALUACION_INDIVIDUAL

    Inherits ReportClass

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The empty setter means any assigned name is dropped, so the getter always yields this
    ''' literal.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "EVALUACION_INDIVIDUAL.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing Because the Resource Name for a subreport cannot be changed.
        End Set
    End Property

    ''' <summary>
    ''' Fixed at True; values written to it are discarded.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing Because the Resource Name for a subreport cannot be changed.
        End Set
    End Property

    ''' <summary>
    ''' Must equal the manifest name of the embedded .rpt, because the base class loads the
    ''' definition by this qualified name.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRAREMEX.EVALUACION_INDIVIDUAL.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing Because the Resource Name for a subreport cannot be changed.
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid by Browsable(False) and from designer code by Hidden; the
    ''' section comes back by its position alone.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Position 0 in the report definition. Reordering sections in the .rpt silently
            ' changes which section each of these accessors returns.
            Return MyBase.ReportDefinition.Sections(0)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return MyBase.ReportDefinition.Sections(1)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return MyBase.ReportDefinition.Sections(2)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return MyBase.ReportDefinition.Sections(3)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return MyBase.ReportDefinition.Sections(4)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return MyBase.ReportDefinition.Sections(5)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The last accessor reads index 6, so the report needs seven or more sections for it
            ' to resolve.
            Return MyBase.ReportDefinition.Sections(6)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_fecha_i() As CrystalDecisions.Shared.IParameterField
        Get
            ' Parameter lookups are positional as well: index 0 here, then 1, 2 and 3 in the
            ' accessors below.
            Return MyBase.DataDefinition.ParameterFields(0)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_fecha_f() As CrystalDecisions.Shared.IParameterField
        Get
            ' Index 1. Swapping the first two parameters in the .rpt would swap what this and
            ' Parameter_fecha_i return.
            Return MyBase.DataDefinition.ParameterFields(1)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_ID_CONTRATO() As CrystalDecisions.Shared.IParameterField
        Get
            ' Index 2 in the parameter collection.
            Return MyBase.DataDefinition.ParameterFields(2)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_por_trabajador() As CrystalDecisions.Shared.IParameterField
        Get
            ' Index 3, the highest used, so the .rpt must define at least four parameters for this
            ' to succeed.
            Return MyBase.DataDefinition.ParameterFields(3)
        End Get
    End Property

End Class


''' <summary>
''' The ToolboxBitmap attribute takes its icon, report.bmp, from the assembly that holds
''' ExportOptions.
''' </summary>
<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedEVALUACION_INDIVIDUAL

    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Constant True; assignments have no effect.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Constant False; the setter does nothing.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property


    ''' <summary>
    ''' Re-reads CachedReportConstants.DEFAULT_TIMEOUT on every get and ignores assignments.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal value As TimeSpan)

        End Set
    End Property

    ''' <summary>
    ''' A separate instance is made per call, so parameter values set on one report object do not
    ''' carry over to the next.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rptDoc = New EVALUACION_INDIVIDUAL

        ' Passes on this component's Site so the report shares its container. If the component has
        ' no Site, Nothing is assigned.
        rptDoc.Site = Site

        Return rptDoc
    End Function

    ''' <summary>
    ''' Always Nothing, whatever the request holds.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing
        Return key
    End Function

End Class
