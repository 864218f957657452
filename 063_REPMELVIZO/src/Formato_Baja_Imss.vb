' Wraps the Formato_Baja_Imss.rpt layout, which has five nested group levels and two parameters,
' in a typed ReportClass and pairs it with an ICachedReport factory. The report class fixes its
' resource names. It reaches each of its fifteen sections and both parameters by index in the
' loaded definition, so every index depends on the section and parameter order stored in the .rpt.
' The cached component tells a report cache to keep instances with the default timeout and
' unshared logon data. It creates a new Formato_Baja_Imss on each CreateReport call.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System
Imports System.ComponentModel

Public Class Formato_Baja_Imss
    Inherits ReportClass
	
	''' <summary>
	''' The setter is empty, so the resource name cannot be changed after construction.
	''' </summary>
	Public Overrides Property ResourceName() As String
		Get
			Return "Formato_Baja_Imss.rpt"
		End Get
		Set
			' Do nothing
		End Set
	End Property
	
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
			Return "REP_MELVIZO.Formato_Baja_Imss.rpt"
		End Get
		Set
			' Do nothing
		End Set
	End Property
	
	''' <summary>
	''' There are fifteen sections in all: 2 headers + 5 group headers + 1 detail + 5 group footers
	''' + 2 footers = 15, indexed 0 to 14.
	''' </summary>
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),  _
	 Browsable(false)>  _
	Public ReadOnly Property ReportHeaderSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(0)
		End Get
	End Property
	
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),  _
	 Browsable(false)>  _
	Public ReadOnly Property PageHeaderSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(1)
		End Get
	End Property
	
	''' <summary>
	''' Group headers run from outermost to innermost at indexes 2 to 6, so GroupHeaderSection1 is
	''' the outer grouping and GroupHeaderSection5 is the inner one, next to the detail at 7.
	''' </summary>
	<Browsable(false),  _
	 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property GroupHeaderSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(2)
		End Get
	End Property
	
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),  _
	 Browsable(false)>  _
	Public ReadOnly Property GroupHeaderSection2() As Section
		Get
			Return Me.ReportDefinition.Sections(3)
		End Get
	End Property
	
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),  _
	 Browsable(false)>  _
	Public ReadOnly Property GroupHeaderSection3() As Section
		Get
			Return Me.ReportDefinition.Sections(4)
		End Get
	End Property
	
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),  _
	 Browsable(false)>  _
	Public ReadOnly Property GroupHeaderSection4() As Section
		Get
			Return Me.ReportDefinition.Sections(5)
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property GroupHeaderSection5() As Section
		Get
			Return Me.ReportDefinition.Sections(6)
		End Get
	End Property
	
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),  _
	 Browsable(false)>  _
	Public ReadOnly Property DetailSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(7)
		End Get
	End Property
	
	''' <summary>
	''' Footers close in reverse: GroupFooterSection5 at 8 ends the innermost group first, and
	''' GroupFooterSection1 at 12 ends the outermost, mirroring the headers.
	''' </summary>
	<Browsable(false),  _
	 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property GroupFooterSection5() As Section
		Get
			Return Me.ReportDefinition.Sections(8)
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property GroupFooterSection4() As Section
		Get
			Return Me.ReportDefinition.Sections(9)
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property GroupFooterSection3() As Section
		Get
			Return Me.ReportDefinition.Sections(10)
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property GroupFooterSection2() As Section
		Get
			Return Me.ReportDefinition.Sections(11)
		End Get
	End Property
	
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),  _
	 Browsable(false)>  _
	Public ReadOnly Property GroupFooterSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(12)
		End Get
	End Property
	
	''' <summary>
	''' The report footer is at 13 and the page footer at 14; adding one more group level would add
	''' a header and a footer and push these to 15 and 16.
	''' </summary>
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),  _
	 Browsable(false)>  _
	Public ReadOnly Property ReportFooterSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(13)
		End Get
	End Property
	
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),  _
	 Browsable(false)>  _
	Public ReadOnly Property PageFooterSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(14)
		End Get
	End Property
	
	''' <summary>
	''' There are two parameters, CLAVE_TRABAJADOR at 0 and CLAVE_FORMULARIO at 1; swapping them in
	''' the .rpt would swap what these two properties return.
	''' </summary>
	<Browsable(false),  _
	 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As CrystalDecisions.Shared.IParameterField
		Get
			Return Me.DataDefinition.ParameterFields(0)
		End Get
	End Property
	
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),  _
	 Browsable(false)>  _
	Public ReadOnly Property Parameter_CLAVE_FORMULARIO() As CrystalDecisions.Shared.IParameterField
		Get
			Return Me.DataDefinition.ParameterFields(1)
		End Get
	End Property
End Class


''' <summary>
''' The toolbox icon report.bmp is taken from the assembly of ExportOptions.
''' </summary>
<ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>
Public Class CachedFormato_Baja_Imss
    Inherits Component
    Implements ICachedReport
	
	Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
		Get
			Return true
		End Get
		Set
			' Do nothing
		End Set
	End Property
	
	''' <summary>
	''' False means each report keeps its own database logon details rather than sharing them across
	''' cached copies.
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
	
	''' <summary>
	''' Builds a fresh report per call and gives it this component's Site, placing it in the same
	''' container.
	''' </summary>
	Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
		Dim rpt as Formato_Baja_Imss = New Formato_Baja_Imss()
		rpt.Site = Me.Site
		Return rpt
	End Function
	
	''' <summary>
	''' Returning Nothing adds no customized cache key, and the request is not read.
	''' </summary>
	Public Overridable Function GetCustomizedCacheKey(request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
		Dim key as String = Nothing
		Return key
	End Function
End Class
