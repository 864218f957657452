' Wraps the embedded report ENTREVISTA_DE_SALIDA.rpt in a typed class, and adds a cache component
' that builds that class on demand. The report class fixes the resource names that the ReportClass
' base uses to load the .rpt. It then reaches into the loaded definition purely by position: seven
' sections at indexes 0 to 6 and one parameter at index 0. The cache class answers each
' ICachedReport property with a constant and returns a new report instance from CreateReport.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel

Public Class ENTREVISTA_DE_SALIDA

    Inherits ReportClass

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The setter discards any value, so this name stays fixed for the life of the object.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "ENTREVISTA_DE_SALIDA.rpt"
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
    ''' Namespace-qualified form of ResourceName. Loading relies on this string matching the
    ''' embedded resource's name, so renaming the file or the root namespace must be mirrored here.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRAREMEX.ENTREVISTA_DE_SALIDA.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing Because the Resource Name for a subreport cannot be changed.
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) and Hidden keep this accessor out of the property grid and out of designer
    ''' serialization.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Sections are picked by position, so reordering sections in the .rpt changes what
            ' each accessor returns without raising an error.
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
            ' Index 6 is the highest used here, so the .rpt must keep at least seven sections for
            ' this lookup to succeed.
            Return MyBase.ReportDefinition.Sections(6)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As CrystalDecisions.Shared.IParameterField
        Get
            ' Fetched by position 0, so inserting another parameter ahead of it in the .rpt makes
            ' this return that one instead.
            Return MyBase.DataDefinition.ParameterFields(0)
        End Get
    End Property

End Class


<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedENTREVISTA_DE_SALIDA

    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Always True, and assignments are ignored, so instances are always offered to the cache.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Always False, and the setter is empty, so logon info sharing cannot be switched on through
    ''' this property.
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
    ''' Builds a new report object on each call instead of reusing one. It copies this component's
    ''' Site onto that object, so the object joins the same container, or gets Nothing when the
    ''' component is unsited.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rptDoc = New ENTREVISTA_DE_SALIDA

        rptDoc.Site = Site

        Return rptDoc
    End Function

    ''' <summary>
    ''' Ignores the request and always returns Nothing, so no request-specific key is supplied.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing
        Return key
    End Function

End Class
