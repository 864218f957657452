' Gives one embedded Crystal Reports layout a typed wrapper and a cache factory.
' Constancia_No_Infonavit overrides the resource properties of ReportClass so that the base class
' resolves Constancia_No_Infonavit.rpt. It then reads its seven sections and single parameter by
' index from the loaded ReportDefinition and DataDefinition. CachedConstancia_No_Infonavit
' implements ICachedReport, so a report cache decides through it whether and how long to hold
' instances, and asks CreateReport for new ones.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System
Imports System.ComponentModel

Public Class Constancia_No_Infonavit
    Inherits ReportClass
	
	Public Overrides Property ResourceName() As String
		Get
			Return "Constancia_No_Infonavit.rpt"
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
	
	''' <summary>
	''' The prefix plus the file name form the qualified resource name; the setter ignores
	''' assignments, so the name cannot be redirected.
	''' </summary>
	Public Overrides Property FullResourceName() As String
		Get
			Return "REP_MELVIZO.Constancia_No_Infonavit.rpt"
		End Get
		Set
			' Do nothing
		End Set
	End Property
	
	''' <summary>
	''' Index 0 is the first section in the layout. Each property here assumes the .rpt keeps its
	''' seven sections in this exact order, and a removed section would push the higher indexes out
	''' of range.
	''' </summary>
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
	
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),  _
	 Browsable(false)>  _
	Public ReadOnly Property GroupHeaderSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(2)
		End Get
	End Property
	
	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),  _
	 Browsable(false)>  _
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
	''' Only one parameter is exposed, at index 0, so a second parameter added ahead of it in the
	''' .rpt would change what this returns.
	''' </summary>
	<Browsable(false),  _
	 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As CrystalDecisions.Shared.IParameterField
		Get
			Return Me.DataDefinition.ParameterFields(0)
		End Get
	End Property
End Class


''' <summary>
''' The toolbox icon comes from the resource report.bmp in the assembly of ExportOptions.
''' </summary>
<ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>
Public Class CachedConstancia_No_Infonavit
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
	
	Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
		Get
			Return false
		End Get
		Set
			' Do nothing
		End Set
	End Property
	
	''' <summary>
	''' Every instance uses the library's default timeout, and assignments are dropped.
	''' </summary>
	Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
		Get
			Return CachedReportConstants.DEFAULT_TIMEOUT
		End Get
		Set
			' Do nothing
		End Set
	End Property
	
	''' <summary>
	''' Copying Site onto the new report lets it use the same container and its services as this
	''' component.
	''' </summary>
	Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
		Dim rpt as Constancia_No_Infonavit = New Constancia_No_Infonavit()
		rpt.Site = Me.Site
		Return rpt
	End Function
	
	Public Overridable Function GetCustomizedCacheKey(request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
		Dim key as String = Nothing
		Return key
	End Function
End Class
