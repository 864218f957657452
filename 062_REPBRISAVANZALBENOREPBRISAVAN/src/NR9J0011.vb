' Shows a report of the prefiltered records in a viewer dialog. On load, the form reads a period
' label from the database, builds a prefilter control with report field references and grouping
' options, and selects the first status type. Accepting passes the prefilter's selection formula
' to the report. It also sets the grouping and status parameters on the main report and on three
' subreports. The prefilter is only created in Load, so Load must run before Accept is clicked.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports System.Data.SqlClient

Partial Public Class NR9J0011
    Private da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Private dt As DataTable
    Private mPREFILTRO As CTRL_PREFILTRO2

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim sFiltros As String = ""
        Try
            Dim Reporte As NR9J0012_R
            ' Nothing is shown unless the prefilter lists pass validation. The buttons are
            ' disabled so the report cannot be started twice while it loads.
            If mPREFILTRO.validaListas Then
                Me.btnAceptar.Enabled = False
                Me.btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor

                Reporte = New NR9J0012_R
                Using Reporte
                Using visor As New CR_VISOR
                With visor
                    .ReporteLogon(Reporte)
                    sFiltros = mPREFILTRO.Filtro

                    ' asignarle el filtro al reporte
                    Reporte.RecordSelectionFormula = sFiltros
                    Reporte.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                    Reporte.SetParameterValue("@Estatus", cmbTipo.Text.Trim)
                    ' subreporte
                    Reporte.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "sr_percepciones")
                    Reporte.SetParameterValue("@Estatus", cmbTipo.Text.Trim, "sr_percepciones")
                    Reporte.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "sr_deducciones")
                    Reporte.SetParameterValue("@Estatus", cmbTipo.Text.Trim, "sr_deducciones")
                    Reporte.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada, "sr_conceptos")
                    Reporte.SetParameterValue("@Estatus", cmbTipo.Text.Trim, "sr_conceptos")

                    .crvVisor.ReportSource = Reporte
                    .ShowDialog()
                End With
                End Using
                End Using
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            Me.btnAceptar.Enabled = True
            Me.btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR9J0011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oCombo As New ComboBox
        cmbTipo.SelectedIndex = 0

        ' Only the first row's txt61 is used, and an empty table makes Rows(0) throw.
        dt = ExecuteDatatable("SELECT txt61 from dbENC46", LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
        lblPerAct.Text = dt.Rows(0)("txt61").TRIM
        mPREFILTRO = New CTRL_PREFILTRO2
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        With mPREFILTRO
            .CheckAllItems()
            ' Field references use the report's {source;1.field} form.
            .campoCia = "{sp_R_EgresosTrab_;1.Empresa}"
            .campoSuc = "{sp_R_EgresosTrab_;1.Sucursal}"
            .campoDepto = "{sp_R_EgresosTrab_;1.Depto}"
            .campoCentroCosto = "{sp_R_EgresosTrab_;1.Centro Costo}"
            .campoPuesto = "{sp_R_EgresosTrab_;1.Puesto}"
            .campoTipoTrabajador = "{sp_R_EgresosTrab_;1.Tipo Trabajador}"

            ' The throwaway combo only carries the six grouping choices into the prefilter.
            oCombo.Items.Add("Departamento")
            oCombo.Items.Add("Centro Costo")
            oCombo.Items.Add("Puesto")
            oCombo.Items.Add("Tipo Trabajador")
            oCombo.Items.Add("Sucursal")
            oCombo.Items.Add("General")
            .cmbOpciones = oCombo


        End With

    End Sub

    Private Sub NR9J0011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter acts like Tab and moves focus forward.
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, btnAceptar.GotFocus
        ' One handler serves both controls and sets the status bar text for whichever one took
        ' focus.
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

End Class
