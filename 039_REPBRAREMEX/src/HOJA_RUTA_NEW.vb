' Binds the embedded report HOJA_RUTA_NEW.rpt to a typed ReportClass and to a caching component
' that produces it. The report class supplies constant resource names for loading. It then exposes
' seven sections, indexes 0 to 6, and one parameter, index 0, all fetched by position from the
' loaded definition. The caching component returns fixed settings and creates a new HOJA_RUTA_NEW
' in CreateReport.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel

Public Class HOJA_RUTA_NEW

    Inherits ReportClass

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Any assigned value is discarded, so this literal is always returned.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "HOJA_RUTA_NEW.rpt"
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
    ''' Qualified name of the embedded .rpt. The base class loads through it, so it must track any
    ''' rename of the file or root namespace.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "REP_BRAREMEX.HOJA_RUTA_NEW.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing Because the Resource Name for a subreport cannot be changed.
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) hides the accessor in the property grid; Hidden stops the designer from
    ''' serializing it.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Positional lookup, so reordering sections in the .rpt shifts what these accessors
            ' return without any error.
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
            ' Named Section2 but reads index 2, the third section in the definition.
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
            ' Index 6 is the top index used, so at least seven sections are required.
            Return MyBase.ReportDefinition.Sections(6)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As CrystalDecisions.Shared.IParameterField
        Get
            ' Reads parameter position 0, so its meaning depends on the parameter order stored in
            ' the .rpt.
            Return MyBase.DataDefinition.ParameterFields(0)
        End Get
    End Property

End Class


''' <summary>
''' The ToolboxBitmap attribute takes its icon, report.bmp, from the assembly that holds
''' ExportOptions.
''' </summary>
<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedHOJA_RUTA_NEW

    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Fixed at True; assignments are ignored.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Fixed at False; assignments are ignored.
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
    ''' Returns a new report on each call, carrying this component's Site, which is Nothing when
    ''' unsited, so callers never share one report object through this method.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rptDoc = New HOJA_RUTA_NEW

        rptDoc.Site = Site

        Return rptDoc
    End Function

    ''' <summary>
    ''' Always returns Nothing and never looks at the request.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing
        Return key
    End Function

End Class
