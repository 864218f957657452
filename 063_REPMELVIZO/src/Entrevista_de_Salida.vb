' Binds the Entrevista_de_Salida.rpt layout to a strongly typed ReportClass and supplies a
' component that a Crystal Reports cache uses to create and keep copies of it. The report class
' fixes its resource names through overrides with empty setters. It exposes the sections and the
' CLAVE_TRABAJADOR parameter as positional lookups on the loaded definition. The cached class
' returns fixed caching settings and, on each CreateReport call, constructs a new
' Entrevista_de_Salida carrying its own Site.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System
Imports System.ComponentModel

Public Class Entrevista_de_Salida
    Inherits ReportClass
	
	Public Overrides Property ResourceName() As String
		Get
			Return "Entrevista_de_Salida.rpt"
		End Get
		Set
			' Do nothing
		End Set
	End Property
	
	''' <summary>
	''' Always true; the setter drops values, so callers cannot switch it off.
	''' </summary>
	Public Overrides Property NewGenerator() As Boolean
		Get
			Return true
		End Get
		Set
			' Do nothing
		End Set
	End Property
	
	Public Overrides Property FullResourceName() As String
		Get
			Return "REP_MELVIZO.Entrevista_de_Salida.rpt"
		End Get
		Set
			' Do nothing
		End Set
	End Property
	
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),  _
	 Browsable(false)>  _
	Public ReadOnly Property ReportHeaderSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(0)
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property PageHeaderSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(1)
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property GroupHeaderSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(2)
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property DetailSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(3)
		End Get
	End Property
	
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),  _
	 Browsable(false)>  _
	Public ReadOnly Property GroupFooterSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(4)
		End Get
	End Property
	
	''' <summary>
	''' The report footer is index 5 and the page footer 6, matching the section order stored in the
	''' layout; both shift if any section is inserted before them.
	''' </summary>
	<Browsable(false),  _
	 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property ReportFooterSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(5)
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property PageFooterSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(6)
		End Get
	End Property
	
	''' <summary>
	''' Returns the first parameter of DataDefinition by index, so the layout has to keep
	''' CLAVE_TRABAJADOR in that slot.
	''' </summary>
	<Browsable(false),  _
	 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As CrystalDecisions.Shared.IParameterField
		Get
			Return Me.DataDefinition.ParameterFields(0)
		End Get
	End Property
End Class


<ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>
Public Class CachedEntrevista_de_Salida
    Inherits Component
    Implements ICachedReport
	
	''' <summary>
	''' True lets the cache hold instances made by CreateReport for the span CacheTimeOut gives.
	''' </summary>
	Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
		Get
			Return true
		End Get
		Set
			' Do nothing
		End Set
	End Property
	
	''' <summary>
	''' False means cached copies do not share database logon information.
	''' </summary>
	Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
		Get
			Return false
		End Get
		Set
			' Do nothing
		End Set
	End Property
	
	Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
		Get
			Return CachedReportConstants.DEFAULT_TIMEOUT
		End Get
		Set
			' Do nothing
		End Set
	End Property
	
	Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
		Dim rpt as Entrevista_de_Salida = New Entrevista_de_Salida()
		rpt.Site = Me.Site
		Return rpt
	End Function
	
	''' <summary>
	''' Nothing means no request-specific key is added, and the RequestContext is not consulted.
	''' </summary>
	Public Overridable Function GetCustomizedCacheKey(request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
		Dim key as String = Nothing
		Return key
	End Function
End Class
