' Builds and shows a Crystal Reports employee report for a chosen date range, filtered through an
' embedded prefilter control. Load creates that control, points its filter fields at one
' stored-procedure result set and supplies the grouping options. Load must run before the Aceptar
' click, because the click handler reads the control for validation, the selection formula and the
' grouping and level values. The grouping option chosen picks the report class and rewrites the
' formula to match it.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.DataAccess.DataHelper
Imports System.Data.SqlClient

Public Class NR9T0010
    Dim da As DataHelper
    Dim dt As DataTable
    ''' <summary>
    ''' Created in Load, so it is Nothing until the form has loaded.
    ''' </summary>
    Dim mPREFILTRO As CTRL_PREFILTRO2

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim _filtro As String = ""
        Try
            If mPREFILTRO.validaListas Then
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False

                Cursor.Current = Cursors.WaitCursor
                Dim _Visor As CR_VISOR
                Dim _Report As CrystalDecisions.CrystalReports.Engine.ReportDocument
                ' The text "Puesto" must match the option added in Load exactly, or the default
                ' report is used.
                If mPREFILTRO.cmbOpcionSeleccionada <> "Puesto" Then
                    _Report = New NR9T0010_R
                Else
                    _Report = New NR9T0011_R
                End If

                _Visor = New CR_VISOR()
                _Visor.ReporteLogon(_Report)

                _filtro = mPREFILTRO.Filtro
                ' The Load field names refer to the REEF_ procedure, which the Puesto report does
                ' not read, so the prefix is removed:
                ' "{sp_R_EmpleadosProductivos2_REEF_;1.CLAVE_PUESTO}" becomes
                ' "{sp_R_EmpleadosProductivos2_;1.CLAVE_PUESTO}".
                If mPREFILTRO.cmbOpcionSeleccionada = "Puesto" Then
                    _filtro = _filtro.Replace("sp_R_EmpleadosProductivos2_REEF_", "sp_R_EmpleadosProductivos2_")
                End If
                _Report.RecordSelectionFormula = _filtro
                _Report.SetParameterValue("@fecha_i", dtpFecha.Value)
                _Report.SetParameterValue("@fecha_f", dtpFechafin.Value)
                _Report.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                _Report.SetParameterValue("@CampoSucursal", mPREFILTRO.cmbNivelSeleccionado)
                ' The report receives the absence type as a position number, not as text.
                _Report.SetParameterValue("@tipoause", cmbAusentismos.SelectedIndex)
                _Visor.crvVisor.ReportSource = _Report
                _Visor.ShowDialog()
                ' ShowDialog blocks until the viewer closes, so the report is released only after
                ' the user is done with it.
                _Visor.Dispose()
                _Report.Close()
                _Report.Dispose()
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' Runs on every path, including a failed list check or an exception, so the buttons
            ' never stay disabled.
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR9T0010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Holds only the grouping options for the prefilter and is never placed on the form.
        Dim cmbOpciones As New ComboBox

        cmbAusentismos.SelectedIndex = 0
        mPREFILTRO = New CTRL_PREFILTRO2
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)

        Me.mPREFILTRO.CheckAllItems()
        ' Every field name targets the REEF_ procedure, and the Aceptar click rewrites it for the
        ' Puesto report.
        mPREFILTRO.campoCia = "{sp_R_EmpleadosProductivos2_REEF_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_R_EmpleadosProductivos2_REEF_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_R_EmpleadosProductivos2_REEF_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{sp_R_EmpleadosProductivos2_REEF_;1.CLAVE_CENTRO}"
        mPREFILTRO.campoPuesto = "{sp_R_EmpleadosProductivos2_REEF_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_R_EmpleadosProductivos2_REEF_;1.CLAVE_FACTOR}"

        Me.mPREFILTRO.Panel3.Visible = True

        Me.mPREFILTRO.Label3.Visible = True
        Me.mPREFILTRO.cmbNivel.Visible = True
        cmbOpciones.Items.Add("Departamento")
        cmbOpciones.Items.Add("Centro Costo")
        cmbOpciones.Items.Add("Puesto")
        cmbOpciones.Items.Add("Tipo Trabajador")

        mPREFILTRO.cmbOpciones = cmbOpciones

    End Sub

    Private Sub NR9T0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Pressing Enter moves focus to the next control, as Tab does.
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles btnAceptar.GotFocus, dtpFecha.GotFocus, pnlPrefiltro.GotFocus
        If sender Is pnlPrefiltro Then
            Me.sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is dtpFecha Then
            Me.sbpMensaje.Text = "Seleccione la Fecha a Consultar"
        ElseIf sender Is btnAceptar Then
            Me.sbpMensaje.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A future start date is reset to the current time and a warning is shown, and the function
    ''' returns False. Any date up to now passes.
    ''' </summary>
    Public Function ValidaFechas_() As Boolean
        If dtpFecha.Value > Date.Now Then
            dtpFecha.Focus()
            dtpFecha.Value = Date.Now
            MessageBox.Show("La Fecha no puede ser posterior a la Fecha actual", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

End Class
