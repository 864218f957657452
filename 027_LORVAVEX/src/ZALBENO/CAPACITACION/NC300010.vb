' A form for choosing a date range and running a report over it. On load both pickers show the
' current date, and a shared handler keeps the start date from passing the end date. The report
' button passes both dates as parameters to a report and shows it modally in a viewer.
Namespace ZALBENO.CAPACITACION
Public Class NC300010

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub


#End Region

    Private Sub NC300010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        dtpFechaInicial.Value = DateTime.Now
        dtpFechaFinal.Value = DateTime.Now

    End Sub

    Private Sub NC300010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, as Tab would.
            Me.ProcessTabKey(True)
        End If

    End Sub

    ''' <summary>
    ''' Whichever picker the user moved wins and drags the other along; e.g. start set to the 10th
    ''' with end on the 5th moves end to the 10th. The resulting re-entry finds the dates equal and
    ''' stops.
    ''' </summary>
    Private Sub dtpFechaInicial_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.ValueChanged, dtpFechaFinal.ValueChanged

        If sender Is dtpFechaInicial Then
            If dtpFechaInicial.Value > dtpFechaFinal.Value Then
                dtpFechaFinal.Value = dtpFechaInicial.Value
            End If
        Else
            If dtpFechaFinal.Value < dtpFechaInicial.Value Then
                dtpFechaInicial.Value = dtpFechaFinal.Value
            End If
        End If

    End Sub

    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click

        Try
            ' Both buttons stay disabled until Finally restores them, even after an error.
            btnReporte.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            Using rptReporte As New LORVAVEX.NC300010_R
            Using VisorReporte As New CR_VISOR
            VisorReporte.ReporteLogon(rptReporte)
            rptReporte.SetParameterValue("@fecha_inicial", dtpFechaInicial.Value)
            rptReporte.SetParameterValue("@fecha_final", dtpFechaFinal.Value)
            VisorReporte.crvVisor.ReportSource = rptReporte
            VisorReporte.ShowDialog()
            End Using
            End Using
        Catch ex As Exception
            MessageBox.Show("btnReporte_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnReporte.Enabled = True
            btnCancelar.Enabled = True
        End Try


    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

        ' Disposing the form closes it.
        Me.Dispose(True)

    End Sub
End Class
End Namespace
