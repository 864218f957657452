' Binds the Crystal Reports engine to the embedded report resource NR9A0011SE_R.rpt and exposes
' its layout sections and parameter fields as typed accessors. NR9A0011SE_R supplies the resource
' names the engine loads the definition from, and each section or parameter property reads from
' the loaded ReportDefinition or DataDefinition by position, so their order must match the .rpt
' file. CachedNR9A0011SE_R wraps the report as a designer component for the report caching
' interface. Its CreateReport builds a fresh NR9A0011SE_R and hands over its own Site, while its
' other cache settings are constants whose setters discard any assigned value.
Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' Inherits ReportClass and adds no setup in its constructor, so all layout and parameter state
''' comes from the resource named by the overrides below.
''' </summary>
Public Class NR9A0011SE_R
    Inherits ReportClass

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Overrides Property ResourceName() As String
        Get
            ' This is the short resource name. The setter ignores assignments, so this name cannot
            ' be pointed at another .rpt at run time.
            Return "NR9A0011SE_R.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            ' The value is fixed at True, and, as with the other overrides here, assigning a value
            ' has no effect.
            Return True
        End Get
        Set(ByVal value As Boolean)
            'do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' The full resource path is the LORVAVEX prefix followed by the same file name as
            ' ResourceName. It has to match the embedded resource's manifest name, or the
            ' definition cannot be located.
            Return "LORVAVEX.NR9A0011SE_R.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The section accessors are positional: each returns Sections(n) by index, not by name, so
    ''' adding, removing or reordering sections in the .rpt shifts every index after the change.
    ''' Browsable(False) and Hidden keep these properties out of the property grid and out of
    ''' designer-serialized code.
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
            ' Group headers 1 to 4 occupy indexes 2 to 5 in group-number order, directly after the
            ' report header (0) and page header (1).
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
            ' The detail section sits at index 6, between the four group headers and the four
            ' group footers.
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupFooterSection4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The footers run in reverse group order: GroupFooterSection4 is at 7 and
            ' GroupFooterSection1 at 10, so the nesting closes innermost first. For example,
            ' GroupHeaderSection2 is index 3 while its matching GroupFooterSection2 is index 9.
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
            ' The report footer comes before the page footer in this list (11 versus 12), so
            ' PageFooterSection1 is the last index these accessors use.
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
    ''' The parameter accessors are also positional and read ParameterFields(0) to
    ''' ParameterFields(11). The property name plays no part in the lookup, so if the report's
    ''' parameter list is reordered, these return a different field with no compile-time or type
    ''' error.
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
            ' Indexes 1 and 2 hold fecha_i and fecha_f side by side, so swapping their order in
            ' the .rpt would swap what these two properties return.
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
            ' These accessors cover indexes 0 to 11. Nothing checks the parameter count up front,
            ' so a missing index only fails when its property is read.
            Return Me.DataDefinition.ParameterFields(11)
        End Get
    End Property

End Class


''' <summary>
''' ToolboxBitmap takes the report.bmp image from alongside the ExportOptions type for the designer
''' toolbox. The class is a Component so it can be sited in a designer container and implements
''' ICachedReport for the caching framework.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>
Public Class CachedNR9A0011SE_R
    Inherits Component
    Implements CrystalDecisions.ReportSource.ICachedReport


#Region "Constructor"
    ''' <summary>
    ''' The constructor is empty because the component keeps no fields; every property below returns
    ''' a constant.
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
            ' This always returns True and drops assignments, so instances produced by
            ' CreateReport are always reported as cacheable.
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
            ' This always returns False, so cached instances are never marked to share database
            ' logon information; setting it changes nothing.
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
            ' This returns the library's default timeout constant rather than a report-specific
            ' span, and assigning CacheTimeOut has no effect.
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
        ' Each call builds a new NR9A0011SE_R, so every request for a report yields a distinct
        ' ReportDocument instead of a shared one.
        Dim rptDoc = New NR9A0011SE_R()
        ' This copies this component's Site onto the report so it shares the same designer
        ' container. When the component is not sited, Site is Nothing and the report receives
        ' Nothing as well.
        rptDoc.Site = Me.Site
        Return rptDoc
    End Function


    ''' <summary>
    ''' Returns the customized Cache Key 
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        ' This always returns Nothing, whatever the request holds, so this method never supplies a
        ' request-specific cache key.
        Dim key As String = Nothing
        Return key
    End Function

#End Region
End Class
