' Strongly typed Crystal Reports wrapper for the embedded report NC620032_R.rpt, plus a component
' that produces instances of it for caching. NC620032_R tells the engine which resource to load
' and exposes the report's eight sections and two parameter fields by fixed position, so those
' positions must match the order inside the .rpt. CachedNC620032_R implements ICachedReport so
' that a report source can build a fresh NC620032_R on demand. It also controls how that copy is
' cached: cacheable, no shared database logon, and the library's default timeout.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel


Public Class NC620032_R
Inherits ReportClass

	Public Sub New()
		MyBase.New
	End Sub
	
	''' <summary>
	''' The setters of ResourceName, NewGenerator and FullResourceName ignore assignments, so these
	''' values are fixed. FullResourceName adds the LORVAVEX prefix to form the name of the embedded
	''' resource.
	''' </summary>
	Public Overrides Property ResourceName() As String
		Get
			Return "NC620032_R.rpt"
		End Get
		Set
			'Do nothing
		End Set
	End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set
            'Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NC620032_R.rpt"
        End Get
        Set
            'Do nothing
        End Set
    End Property

	''' <summary>
	''' Each section property returns ReportDefinition.Sections by position, 0 through 7. If
	''' sections in the .rpt are added, removed or reordered without updating these indexes, a
	''' property returns the wrong section or fails on a missing index.
	''' </summary>
	<Browsable(False),  _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property ReportHeaderSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(0)
		End Get
	End Property
	
	<Browsable(False),  _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property PageHeaderSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(1)
		End Get
	End Property
	
	<Browsable(False),  _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property GroupHeaderSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(2)
		End Get
	End Property
	
	<Browsable(False),  _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property DetailSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(3)
		End Get
	End Property
	
	<Browsable(False),  _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property GroupFooterSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(4)
		End Get
	End Property
	
	<Browsable(False),  _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property ReportFooterSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(5)
		End Get
	End Property
	
	<Browsable(False),  _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property ReportFooterSection2() As Section
		Get
			Return Me.ReportDefinition.Sections(6)
		End Get
	End Property
	
	<Browsable(False),  _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property PageFooterSection1() As Section
		Get
			Return Me.ReportDefinition.Sections(7)
		End Get
	End Property
	
	''' <summary>
	''' Index 0 and index 1 both end in ID_FINIQUITO but are separate fields; each is fetched by
	''' position, so reordering parameters in the definition changes which field each property
	''' returns.
	''' </summary>
	<Browsable(False),  _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Parameter_ID_FINIQUITO() As IParameterField
		Get
			Return Me.DataDefinition.ParameterFields(0)
		End Get
	End Property
	
	<Browsable(False),  _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Parameter_FONDOAHORROFINIQUITO1rpt_ID_FINIQUITO() As IParameterField
		Get
			Return Me.DataDefinition.ParameterFields(1)
		End Get
	End Property
End Class
<ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>  _
Public Class CachedNC620032_R
	Inherits Component
	Implements ICachedReport 
	
	Public Sub New()
		MyBase.New
	End Sub
	
	Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
		Get
			Return True
		End Get
		Set
			'Do nothing
		End Set
	End Property
	
	''' <summary>
	''' Returning False keeps this report's database logon information from being shared with other
	''' cached reports.
	''' </summary>
	Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
		Get
            Return False
        End Get
		Set
			'Do nothing
		End Set
	End Property
	
	''' <summary>
	''' The library's default timeout constant is used instead of a report-specific value, and the
	''' setter ignores assignments.
	''' </summary>
	Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
		Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
		Set
			'Do nothing
		End Set
	End Property
	
	''' <summary>
	''' A new report object is built on every call, and copying Site places it in the same container
	''' as this component.
	''' </summary>
	Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
		Dim rpt As NC620032_R = New NC620032_R
        rpt.Site = Site
		Return rpt
	End Function
	
	''' <summary>
	''' Returning Nothing supplies no custom key, so the cache relies on its own key for the
	''' request.
	''' </summary>
	Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
		Dim key As String = Nothing
		Return key
	End Function
End Class
