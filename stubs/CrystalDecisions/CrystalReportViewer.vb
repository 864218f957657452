' Stands in for Crystal Reports for .NET: CrystalDecisions.Windows.Forms.CrystalReportViewer, the viewer
' control of the report forms. It shows the report's text (what export writes) in a read-only TextBox;
' printing prints nothing.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource

Namespace CrystalDecisions.Windows.Forms

    Public Enum ToolPanelViewType
        None = 0
    End Enum

    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly txtReporte As TextBox
        Private _reportSource As Object

        Public Sub New()
            txtReporte = New TextBox With {
                .Name = "txtReporte",
                .Multiline = True,
                .ReadOnly = True,
                .WordWrap = False,
                .ScrollBars = ScrollBars.Both,
                .Dock = DockStyle.Fill,
                .Font = New Font(FontFamily.GenericMonospace, 9.0!)
            }
            Controls.Add(txtReporte)
        End Sub

        ''' <summary>A ReportDocument or an ICachedReport; setting it shows the report's text.</summary>
        Public Property ReportSource As Object
            Get
                Return _reportSource
            End Get
            Set(ByVal value As Object)
                If TypeOf value Is ICachedReport Then value = CType(value, ICachedReport).CreateReport()
                _reportSource = value
                MostrarReporte()
            End Set
        End Property

        Public Property ActiveViewIndex As Integer = -1
        Public Property DisplayGroupTree As Boolean = True
        Public Property EnableDrillDown As Boolean = True
        Public Property ShowCloseButton As Boolean = True
        Public Property ShowCopyButton As Boolean = True
        Public Property ShowExportButton As Boolean = True
        Public Property ShowParameterPanelButton As Boolean = True
        Public Property ShowPrintButton As Boolean = True
        Public Property ShowRefreshButton As Boolean = True
        Public Property ToolPanelView As ToolPanelViewType = ToolPanelViewType.None

        ''' <summary>Prints nothing (the stand-in has no renderer).</summary>
        Public Sub PrintReport()
        End Sub

        ' Parameters set after ReportSource show up when the viewer appears.
        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
            MyBase.OnVisibleChanged(e)
            If Visible Then MostrarReporte()
        End Sub

        Private Sub MostrarReporte()
            Dim reporte As ReportDocument = TryCast(_reportSource, ReportDocument)
            If reporte Is Nothing Then
                txtReporte.Text = ""
            Else
                txtReporte.Lines = reporte.TextoDelReporte().TrimEnd(ControlChars.Cr, ControlChars.Lf).Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)
            End If
        End Sub

    End Class

End Namespace
