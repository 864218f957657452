' Exposes an embedded Crystal Reports layout as a strongly typed report class and provides a
' caching factory for it. RPT_CONTRATO_TIEMPO_INDETERMINADO_BRISAVAN identifies its .rpt resource
' to the ReportClass base. It maps eight section properties and two parameter properties onto
' fixed indexes in that layout. CachedRPT_CONTRATO_TIEMPO_INDETERMINADO_BRISAVAN implements
' ICachedReport with constant settings and creates a new report each time CreateReport is called.
' The indexes are tied to the current .rpt structure.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System

Public Class RPT_CONTRATO_TIEMPO_INDETERMINADO_BRISAVAN
Inherits ReportClass

Public Sub New()
MyBase.New
End Sub

Public Overrides Property ResourceName() As String
Get
' The setter does nothing, so this short file name cannot be overridden.
Return "RPT_CONTRATO_TIEMPO_INDETERMINADO_BRISAVAN.rpt"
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
' This must equal the manifest name of the embedded .rpt, a namespace prefix joined to the file
' name. A renamed file or namespace breaks the lookup done by the base class.
Return "CAP_BRISAVAN.RPT_CONTRATO_TIEMPO_INDETERMINADO_BRISAVAN.rpt"
End Get
Set
'Do nothing
End Set
End Property

<DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
 Browsable(false)>  _
Public ReadOnly Property ReportHeaderSection1() As Section
Get
' Every section property indexes ReportDefinition.Sections directly, 0 to 7. Inserting or removing
' a section in the layout moves the later indexes.
Return Me.ReportDefinition.Sections(0)
End Get
End Property

<DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
 Browsable(false)>  _
Public ReadOnly Property PageHeaderSection1() As Section
Get
Return Me.ReportDefinition.Sections(1)
End Get
End Property

<DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
 Browsable(false)>  _
Public ReadOnly Property GroupHeaderSection1() As Section
Get
Return Me.ReportDefinition.Sections(2)
End Get
End Property

<DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
 Browsable(false)>  _
Public ReadOnly Property GroupHeaderSection4() As Section
Get
Return Me.ReportDefinition.Sections(3)
End Get
End Property

<DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
 Browsable(false)>  _
Public ReadOnly Property DetailSection1() As Section
Get
Return Me.ReportDefinition.Sections(4)
End Get
End Property

<DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
 Browsable(false)>  _
Public ReadOnly Property GroupFooterSection1() As Section
Get
Return Me.ReportDefinition.Sections(5)
End Get
End Property

<DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
 Browsable(false)>  _
Public ReadOnly Property ReportFooterSection1() As Section
Get
' The report footer at index 6 comes before the page footer at 7, so the positions mirror the
' layout and not the names.
Return Me.ReportDefinition.Sections(6)
End Get
End Property

<DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
 Browsable(false)>  _
Public ReadOnly Property PageFooterSection1() As Section
Get
Return Me.ReportDefinition.Sections(7)
End Get
End Property

<DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
 Browsable(false)>  _
Public ReadOnly Property Parameter_ID_CONTRATO() As IParameterField
Get
' ID_CONTRATO is read from ParameterFields index 0 and CLAVE_TRABAJADOR from index 1. Their order
' in the .rpt must stay as it is.
Return Me.DataDefinition.ParameterFields(0)
End Get
End Property

<DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
 Browsable(false)>  _
Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As IParameterField
Get
Return Me.DataDefinition.ParameterFields(1)
End Get
End Property

End Class

<ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>  _
Public Class CachedRPT_CONTRATO_TIEMPO_INDETERMINADO_BRISAVAN
Inherits Component
Implements ICachedReport

Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
Get
' This always returns True, marking the report as reusable by a caching host.
Return true
End Get
Set
'do nothing
End Set
End Property

Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
Get
' False stops database logon information from being shared between cached instances.
Return false
End Get
Set
'do nothing
End Set
End Property

Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
Get
' The timeout comes from the library's default constant.
Return CachedReportConstants.DEFAULT_TIMEOUT
End Get
Set
'do nothing
End Set
End Property

Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
' A new report is built on every call, and this component's Site is handed to it so both share one
' container.
Dim report As RPT_CONTRATO_TIEMPO_INDETERMINADO_BRISAVAN = New RPT_CONTRATO_TIEMPO_INDETERMINADO_BRISAVAN
report.Site = Site
Return report
End Function

Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
' A Nothing key contributes no request-specific part, so the request parameter is unused.
Dim key As String = Nothing
Return key
End Function
End Class
