' Wraps the NC620014_R.rpt layout in a typed ReportClass and pairs it with a cacheable factory
' component. NC620014_R fixes its resource names. It exposes sections and parameter fields as
' properties read by fixed position from ReportDefinition.Sections and
' DataDefinition.ParameterFields. CachedNC620014_R implements ICachedReport with fixed settings
' and builds a fresh NC620014_R on each CreateReport call. Every setter in both classes discards
' its value.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine

Public Class NC620014_R
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            ' Bare file name of the layout; the overridden setter discards assignments, so the
            ' value is fixed.
            Return "NC620014_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Manifest name of the embedded .rpt with its LORVAVEX prefix; renaming the file or
            ' root namespace without updating this string breaks the match.
            Return "LORVAVEX.NC620014_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

#Region " Section Properties "

    ''' <summary>
    ''' Browsable(False) hides these from the property grid and Hidden keeps the designer from
    ''' serializing them; each one only points into the loaded definition.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Sections are taken by position, not name: indexes 0 to 7 must follow the section
            ' order in NC620014_R.rpt, and adding or removing a layout section shifts every later
            ' property onto the wrong one.
            Return ReportDefinition.Sections(0)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return ReportDefinition.Sections(1)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return ReportDefinition.Sections(2)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return ReportDefinition.Sections(3)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return ReportDefinition.Sections(4)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return ReportDefinition.Sections(5)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property ReportFooterSection2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' A second report footer at index 6 pushes the page footer to index 7.
            Return ReportDefinition.Sections(6)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return ReportDefinition.Sections(7)
        End Get
    End Property

#End Region

#Region " Parameter Field Properties "

    ''' <summary>
    ''' Parameters are positional too; only indexes 0, 1 and 4 get properties, so 2 and 3 must be
    ''' read through DataDefinition.ParameterFields.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_fecha_baja() As CrystalDecisions.Shared.IParameterField
        Get
            Return DataDefinition.ParameterFields(0)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_ID_FINIQUITO() As CrystalDecisions.Shared.IParameterField
        Get
            Return DataDefinition.ParameterFields(1)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_FONDOAHORROFINIQUITO1rpt_ID_FINIQUITO() As CrystalDecisions.Shared.IParameterField
        Get
            ' Index 4, not 2: reordering parameters in the .rpt changes which field this returns
            ' without any compile error.
            Return DataDefinition.ParameterFields(4)
        End Get
    End Property
    
#End Region

End Class


<Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")> _
Public Class CachedNC620014_R
	Inherits Component
	Implements CrystalDecisions.ReportSource.ICachedReport

	''' <summary>
	''' Reports the report as cacheable; the empty setter means callers cannot switch caching off
	''' here.
	''' </summary>
	Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
		Get 
			Return True
		End Get

		Set(ByVal value As Boolean) 

		End Set
	End Property

	Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
		Get 
			Return False
		End Get

		Set(ByVal value As Boolean) 

		End Set
	End Property

	Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
		Get 
			' Uses the library's default timeout constant rather than a value of its own.
			Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
		End Get

		Set(ByVal value As TimeSpan) 

		End Set
	End Property

	Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
		Dim rpt As NC620014_R = New NC620014_R()
		' Hands on this component's Site so a report made inside a designer container reaches the
		' same services; Site is Nothing when the component is unsited.
		rpt.Site = Site
		Return rpt
	End Function

	Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
		' Ignores request and returns Nothing every time, so no custom cache key is supplied.
		Dim key As String = Nothing
        Return key
    End Function

End Class
