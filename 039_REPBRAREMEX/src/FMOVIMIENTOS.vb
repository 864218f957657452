' Ties the embedded report FMOVIMIENTOS.rpt to a typed ReportClass and to a component that
' supplies it for caching. The report class returns constant resource names for the base class to
' load from, then exposes seven sections at indexes 0 to 6 and one parameter at index 0 by
' position in that definition. The cache component reports fixed ICachedReport settings and
' returns a newly built FMOVIMIENTOS from CreateReport.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel

Public Class FMOVIMIENTOS

    Inherits ReportClass

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Writes are ignored, so this always returns the same literal.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "FMOVIMIENTOS.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing Because the Resource Name for a subreport cannot be changed.
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing Because the Resource Name for a subreport cannot be changed.
        End Set
    End Property

    ''' <summary>
    ''' Qualified resource name used to load the embedded .rpt. If the file or root namespace is
    ''' renamed, this string must change to match.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRAREMEX.FMOVIMIENTOS.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing Because the Resource Name for a subreport cannot be changed.
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) hides this from the property grid, and Hidden keeps the designer from
    ''' serializing it.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Every section accessor indexes by position, so a reordered .rpt returns a different
            ' section with no error raised.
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
            ' Index 6 needs at least seven sections in the report definition.
            Return MyBase.ReportDefinition.Sections(6)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As CrystalDecisions.Shared.IParameterField
        Get
            ' The sole parameter accessor reads position 0, so a parameter added before it in the
            ' .rpt would be returned here instead.
            Return MyBase.DataDefinition.ParameterFields(0)
        End Get
    End Property

End Class


''' <summary>
''' The ToolboxBitmap attribute takes its icon, report.bmp, from the assembly that holds
''' ExportOptions.
''' </summary>
<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedFMOVIMIENTOS

    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Returns True regardless of anything assigned.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Returns False, and the empty setter keeps it that way.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property


    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal value As TimeSpan)

        End Set
    End Property

    ''' <summary>
    ''' Each call creates a fresh report rather than handing back a shared one.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rptDoc = New FMOVIMIENTOS

        ' Puts the new report in the same container as this component, or leaves it unsited when
        ' Site is Nothing.
        rptDoc.Site = Site

        Return rptDoc
    End Function

    ''' <summary>
    ''' Returns Nothing for every request, so the RequestContext has no effect on the key.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing
        Return key
    End Function

End Class
