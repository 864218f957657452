' Same pattern as the NC620032_R pair, but bound to the embedded resource NC620033_R.rpt.
' NC620033_R fixes the resource names the engine loads from and exposes the report's eight
' sections and two parameter fields by position. CachedNC620033_R implements ICachedReport so that
' a report source can create a new NC620033_R whenever it needs one. It marks that report as
' cacheable, keeps its database logon separate and uses the default cache timeout.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel


Public Class NC620033_R
Inherits ReportClass

    Public Sub New()
        MyBase.New
    End Sub

	''' <summary>
	''' Assignments to ResourceName, NewGenerator and FullResourceName are discarded, so only the
	''' getters decide which .rpt is loaded. FullResourceName must equal the embedded resource name,
	''' including its LORVAVEX prefix.
	''' </summary>
	Public Overrides Property ResourceName() As String
		Get
			Return "NC620033_R.rpt"
		End Get
		Set
			'Do nothing
		End Set
	End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return true
        End Get
        Set
            'Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC620033_R.rpt"
        End Get
        Set
            'Do nothing
        End Set
    End Property

	''' <summary>
	''' Sections are looked up by index 0 to 7 in the order the .rpt defines them, so these property
	''' names only stay correct while that order is unchanged.
	''' </summary>
	<Browsable(false),  _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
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
	
	<Browsable(false),  _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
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
	Public ReadOnly Property ReportFooterSection2() As Section
		Get
			Return Me.ReportDefinition.Sections(6)
		End Get
	End Property
	
	<Browsable(false),  _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property PageFooterSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(7)
		End Get
	End Property
	
	''' <summary>
	''' Both parameter properties read DataDefinition.ParameterFields by position, 0 and 1. Although
	''' both names end in ID_FINIQUITO, they point at different fields, and changing the parameter
	''' order in the .rpt swaps what they return.
	''' </summary>
	<Browsable(false),  _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Parameter_ID_FINIQUITO() As IParameterField
		Get
			Return Me.DataDefinition.ParameterFields(0)
		End Get
	End Property
	
	<Browsable(false),  _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Parameter_FONDOAHORROFINIQUITO1rpt_ID_FINIQUITO() As IParameterField
		Get
			Return Me.DataDefinition.ParameterFields(1)
		End Get
	End Property
End Class
<ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>  _
Public Class CachedNC620033_R
	Inherits Component
    Implements ICachedReport 

    Public Sub New() 
        MyBase.New
    End Sub
	
	Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
		Get
			Return true
		End Get
		Set
			'Do nothing
		End Set
	End Property
	
	''' <summary>
	''' False keeps database logon information for this report separate rather than shared.
	''' </summary>
	Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
		Get
            Return False
        End Get
		Set
			'Do nothing
		End Set
	End Property
	
	Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
		Get
            Return CachedReportConstants.DEFAULT_TIMEOUT 
        End Get
		Set
			'Do nothing
		End Set
	End Property

	''' <summary>
	''' Each call yields a new NC620033_R, and passing on Site keeps it inside this component's
	''' container.
	''' </summary>
	Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
		Dim rpt As NC620033_R = New NC620033_R
        rpt.Site = Site
		Return rpt
	End Function
	
	''' <summary>
	''' A Nothing key means this component adds no key of its own for the request.
	''' </summary>
	Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
		Dim key As String = Nothing
		Return key
	End Function
End Class
