' Binds an embedded Crystal Reports layout to a typed report class and pairs it with a component
' that supplies new copies of that report for caching. Carta_Conformidad_Fondo_Ahorro locates its
' .rpt through a resource name and exposes its seven sections and its CLAVE_TRABAJADOR parameter
' by position. CachedCarta_Conformidad_Fondo_Ahorro returns constants for every caching property
' and creates a new Carta_Conformidad_Fondo_Ahorro whenever CreateReport is called.
Imports System.ComponentModel

Public Class Carta_Conformidad_Fondo_Ahorro
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' Resource name without its namespace: "REP_MELVIZO." &amp; ResourceName equals
    ''' FullResourceName. Because the setter ignores its value, this literal is always what callers
    ''' read.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "Carta_Conformidad_Fondo_Ahorro.rpt"
        End Get
        Set(ByVal value As String)
            'Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Always returns True, and writes are silently dropped.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            'Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' This must match the embedded name of the .rpt, which is the REP_MELVIZO namespace
            ' plus the file name. Renaming the file or the namespace breaks loading.
            Return "REP_MELVIZO.Carta_Conformidad_Fondo_Ahorro.rpt"
        End Get
        Set(ByVal value As String)
            'do nothing
        End Set
    End Property

    ''' <summary>
    ''' Sections are fetched from ReportDefinition.Sections by position, so these names stay correct
    ''' only while the .rpt keeps its sections in this order. The attributes hide the properties
    ''' from the property grid and from designer serialization.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return ReportDefinition.Sections(0)
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return ReportDefinition.Sections(1)
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return ReportDefinition.Sections(2)
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return ReportDefinition.Sections(3)
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return ReportDefinition.Sections(4)
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return ReportDefinition.Sections(5)
        End Get
    End Property

    ''' <summary>
    ''' The page footer is at index 6, after the report footer at 5. The numbers mirror the layout's
    ''' section list, so swapping them returns the other footer.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return ReportDefinition.Sections(6)
        End Get
    End Property

    ''' <summary>
    ''' Reads parameter 0 of DataDefinition.ParameterFields. Because the field is chosen by
    ''' position, reordering parameters in the .rpt changes which field this returns. No value is
    ''' set here.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As CrystalDecisions.Shared.IParameterField
        Get
            Return DataDefinition.ParameterFields(0)
        End Get
    End Property

End Class

''' <summary>
''' The toolbox icon comes from the report.bmp resource found via the ExportOptions type.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")> _
Public Class CachedCarta_Conformidad_Fondo_Ahorro
    Inherits System.ComponentModel.Component
    Implements CrystalDecisions.ReportSource.ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Always True; since the setter has no body, caching cannot be disabled through it.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Always False, so database logon info is kept per instance. Assigning a value has no effect.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Gives the library's default timeout; the setter discards its argument.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal value As TimeSpan)
        End Set
    End Property

    ''' <summary>
    ''' Returns a newly built report on every call. It passes this component's Site on so the report
    ''' lives in the same container; an unsited component leaves the report's Site as Nothing.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As Carta_Conformidad_Fondo_Ahorro = New Carta_Conformidad_Fondo_Ahorro
        rpt.Site = Me.Site
        Return rpt
    End Function


    ''' <summary>
    ''' Always returns Nothing and ignores request, so there is no per-request cache key.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing

        Return key
    End Function
End Class
