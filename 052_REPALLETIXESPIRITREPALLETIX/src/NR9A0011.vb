' Collects an organisational prefilter and a date range, then shows a report built from them. On
' load, a prefilter control is embedded with every item checked, and its company, branch and
' department fields are pointed at the report's stored-procedure columns. Accepting checks the
' prefilter lists and the dates, then feeds the prefilter's Filtro and both dates into the report
' before showing it modally.
Imports REP_ALLETIX.ESPIRIT.ReportNef
Imports LORVAVEX.PROCNASA.DataAccess
Public Class NR9A0011
    Inherits System.Windows.Forms.Form

    Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow

    Dim mPREFILTRO As CTRL_PREFILTRO
    Dim lSeleccionado As Boolean = False

#Region " Código generado por el Diseñador de Windows Forms "
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region


    'Carga de la Forma
    Private Sub NR9A0011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mPREFILTRO = New CTRL_PREFILTRO
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        ' These strings use the report's field syntax, so Filtro can be used directly as the
        ' record selection formula.
        mPREFILTRO.campoCia = "{sp_RPT_LISTAASISTENCIA_ENT_SAL_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_RPT_LISTAASISTENCIA_ENT_SAL_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_RPT_LISTAASISTENCIA_ENT_SAL_;1.CLAVE_DEPTO}"
    End Sub

    'Cuadro de mensaje al entrar a un campo
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, dtpFechaInicial.GotFocus, dtpFechaFinal.GotFocus

        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is dtpFechaInicial Then
            sbpMensaje.Text = "Seleccione la Fecha Inicial"
        ElseIf sender Is dtpFechaFinal Then
            sbpMensaje.Text = "Seleccione la Fecha Final"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If

    End Sub

    'validación de fechas
    Public Function validaFechas() As Boolean
        ' Only the date parts are compared, so a start of the 5th at 14:00 and an end of the 5th
        ' at 09:00 still pass.
        If dtpFechaFinal.Value.Date < dtpFechaInicial.Value.Date Then
            'mensaje para el Warning "La Fecha Inicial no puede ser posterior a la Fecha Final"
            dtpFechaFinal.Focus()
            ' On failure the end date is reset to today before the warning, and the caller gets
            ' False.
            dtpFechaFinal.Value = Date.Now
            MessageBox.Show("La Fecha Inicial no puede ser posterior a Fecha Final", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            If mPREFILTRO.validaListas() Then
                If validaFechas() = True Then
                    ' The buttons stay disabled while the report runs, and Finally re-enables them
                    ' on every path, even when validation fails.
                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False

                    Cursor.Current = Cursors.WaitCursor

                    ' Both the report and the viewer are disposed once the modal viewer closes.
                    Using rReporte As New NR9A0011_R_CHECADAS
                    Using visor As New CR_VISOR

                    visor.ReporteLogon(rReporte)
                    rReporte.RecordSelectionFormula = mPREFILTRO.Filtro
                    ' The full Value, including the time of day, is passed as each parameter.
                    rReporte.SetParameterValue("@fecha_i", dtpFechaInicial.Value)
                    rReporte.SetParameterValue("@fecha_f", dtpFechaFinal.Value)

                    visor.crvVisor.ReportSource = rReporte
                    visor.ShowDialog()
                    End Using
                    End Using
                End If
            End If
        Catch ex As Exception
            ' Any exception is shown with the handler name as a prefix, and Finally still restores
            ' the cursor and buttons.
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try


    End Sub
End Class
