' Provides a typed class over the embedded report HOJA_RUTA_INDIVIDUAL.rpt, plus a component that
' creates it for the Crystal report cache. Fixed resource names let the ReportClass base find the
' .rpt. Seven section accessors and one parameter accessor then look items up by index in the
' loaded definition. The cache component keeps no state: its properties are constants, and
' CreateReport builds a new report object on each call.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel

Public Class HOJA_RUTA_INDIVIDUAL

    Inherits ReportClass

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The setter throws the value away, so the resource name cannot be changed at run time.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "HOJA_RUTA_INDIVIDUAL.rpt"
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
    ''' Has to match the embedded resource's qualified name exactly, since the base class loads the
    ''' report through it.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRAREMEX.HOJA_RUTA_INDIVIDUAL.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing Because the Resource Name for a subreport cannot be changed.
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) and Hidden keep this accessor out of the property grid and out of
    ''' designer-written code.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Lookups are by position only, so changing the section order in the .rpt changes
            ' every result below without warning.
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
    Public ReadOnly Property GroupHeaderSection2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Despite the 2 in its name, this reads index 2, the third section, the same slot
            ' other report classes here expose as GroupHeaderSection1.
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
            ' Index 6 requires the .rpt to have seven or more sections.
            Return MyBase.ReportDefinition.Sections(6)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As CrystalDecisions.Shared.IParameterField
        Get
            ' Position 0 of the parameter collection; any parameter inserted before it in the .rpt
            ' would be returned instead.
            Return MyBase.DataDefinition.ParameterFields(0)
        End Get
    End Property

End Class


''' <summary>
''' The ToolboxBitmap attribute takes its icon, report.bmp, from the assembly that holds
''' ExportOptions.
''' </summary>
<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedHOJA_RUTA_INDIVIDUAL

    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Constant True, so the report is always offered for caching; setting it does nothing.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Constant False; the setter body is empty.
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
    ''' Makes a new HOJA_RUTA_INDIVIDUAL per call and gives it this component's Site, which is
    ''' Nothing when the component is not in a container.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rptDoc = New HOJA_RUTA_INDIVIDUAL

        rptDoc.Site = Site

        Return rptDoc
    End Function

    ''' <summary>
    ''' Returns Nothing, so no key derived from the request is ever supplied.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing
        Return key
    End Function

End Class
