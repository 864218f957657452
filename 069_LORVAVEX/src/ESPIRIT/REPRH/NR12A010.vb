' A form that collects filter choices, a month and a year, and uses them to open a Crystal Reports
' absence report in a viewer dialog. Load binds the month list, sets defaults and embeds a
' CTRL_PREFILTRO2 whose filter fields point at the report's stored-procedure columns. FormatoFecha
' turns the chosen month and year into the first and last day, kept in _FecIni and _FecFin. The
' Accept handler then joins the prefilter's formula with the worker-status choice and passes those
' dates, the grouping and the level as report parameters.
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.REPRH
Public Class NR12A010
    Dim da As DataHelper
    Dim dt As DataTable
    ''' <summary>
    ''' Month catalog loaded when the form is constructed; Load binds its "mes" column as display
    ''' text and "num_mes" as value.
    ''' </summary>
    Dim dtMes As DataTable = CLS_CATALOGOS.GetMeses
    Private mPREFILTRO As CTRL_PREFILTRO2
    Private _FecIni As Date
    Private _FecFin As Date
    ''' <summary>
    ''' Stays False until Load has bound and positioned cmbMes, so selection changes raised during
    ''' binding do not run FormatoFecha early.
    ''' </summary>
    Dim lcontinua As Boolean = False
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub


#Region "Escritura/Lectura Propiedades"

#End Region

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim rreporte As NR12A010_R = Nothing
        Dim visor As CR_VISOR = Nothing
        Dim fRecord As String = ""

        Try
            ' When validation fails nothing is built, and the Finally block still restores the
            ' cursor and buttons.
            If mPREFILTRO.validaListas Then

                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor

                rreporte = New NR12A010_R
                visor = New CR_VISOR
                visor.ReporteLogon(rreporte)

                fRecord = mPREFILTRO.Filtro


                ' Index 0 keeps active workers, index 1 inactive ones, and any other index (Load
                ' selects 2) adds no condition, so all workers are listed.
                If cmbtrab.SelectedIndex = 0 Then
                    fRecord = fRecord & " AND {sp_RPT_ReporteAusentismosByColumnas_;1.ACTIVO} = 'SI'"
                ElseIf cmbtrab.SelectedIndex = 1 Then
                    fRecord = fRecord & " AND {sp_RPT_ReporteAusentismosByColumnas_;1.ACTIVO} = 'NO'"
                End If


                rreporte.RecordSelectionFormula = fRecord
                rreporte.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                rreporte.SetParameterValue("@Detalle", cmbTipoRpt.Text.Trim)
                rreporte.SetParameterValue("@CampoSucursal", mPREFILTRO.cmbNivelSeleccionado)
                rreporte.SetParameterValue("@fecha_i", _FecIni)
                rreporte.SetParameterValue("@fecha_f", _FecFin)
                rreporte.SetParameterValue("@Mes", cmbMes.SelectedValue)
                rreporte.SetParameterValue("@Ejercicio", numEjercicio.Value)


                ' ShowDialog blocks until the viewer closes, so the Finally block disposes the
                ' viewer and report only after the user is done.
                visor.crvVisor.ReportSource = rreporte
                visor.ShowDialog()

            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            If visor IsNot Nothing Then visor.Dispose()
            If rreporte IsNot Nothing Then
                ' The report is closed before it is disposed, and the viewer is disposed before
                ' that.
                rreporte.Close()
                rreporte.Dispose()
            End If
        End Try

    End Sub

    Private Sub NR12A010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim lblCopyRight As String = My.Application.Info.Copyright.ToString.Trim
        Dim sversion As String = "19.10.24.1414"
        sbpMensaje.Text = sversion.Trim

        cmbMes.DataSource = dtMes
        cmbMes.DisplayMember = "mes"
        cmbMes.ValueMember = "num_mes"
        ' Preselects the current month, which assumes num_mes holds month numbers 1 to 12.
        cmbMes.SelectedValue = Now.Month
        lcontinua = True
        numEjercicio.Value = Now.Year
        Call FormatoFecha()

        Dim cmbTipo As New ComboBox()
        cmbTipoRpt.SelectedIndex = 1
        cmbtrab.SelectedIndex = 2

        ' The prefilter exists only from Load onward, and the Accept handler depends on it.
        mPREFILTRO = New CTRL_PREFILTRO2
        pnlPrefiltro.Controls.Add(mPREFILTRO)

        mPREFILTRO.CheckAllItems()
        'Para mostrar el combo de nivel jerarquico
        mPREFILTRO.Panel3.Visible = True
        mPREFILTRO.Label3.Visible = True
        mPREFILTRO.cmbNivel.Visible = True

        'Establecer Campos para Filtro
        mPREFILTRO.campoCia = "{sp_RPT_ReporteAusentismosByColumnas_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_RPT_ReporteAusentismosByColumnas_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_RPT_ReporteAusentismosByColumnas_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{sp_RPT_ReporteAusentismosByColumnas_;1.CLAVE_CENTRO}"
        mPREFILTRO.campoPuesto = "{sp_RPT_ReporteAusentismosByColumnas_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_RPT_ReporteAusentismosByColumnas_;1.CLAVE_FACTOR}"


        cmbTipo.Items.Add("Departamento")
        cmbTipo.Items.Add("Centro Costo")
        cmbTipo.Items.Add("Puesto")
        cmbTipo.Items.Add("Tipo Trabajador")
        ' These grouping choices reach the report as @CampoAgrupacion through
        ' cmbOpcionSeleccionada.
        mPREFILTRO.cmbOpciones = cmbTipo
        mPREFILTRO.Label7.Visible = False
        mPREFILTRO.btnSeleccion3.Visible = False
        mPREFILTRO.chklTrabajadores.Enabled = False



        mPREFILTRO.setCoordenadaspnlAgrupacion()

    End Sub

    Private Sub NR12A010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, as Tab would.
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' One handler serves four controls and picks the status-bar hint by comparing the sender.
    ''' </summary>
    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, btnAceptar.GotFocus, cmbTipoRpt.GotFocus, cmbtrab.GotFocus
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is cmbTipoRpt Then
            sbpMensaje.Text = "Seleccione el tipo de Reporte que desea Consultar"
        ElseIf sender Is cmbtrab Then
            sbpMensaje.Text = "Seleccione el tipo de trabajador que desea consultar"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String
        Dim cadSQL As String = " "
        Dim i As Integer

        ' Returns a single space when nothing is checked or the list is disabled.
        If clb.CheckedItems.Count > 0 And clb.Enabled Then
            cadSQL = campo + " IN ("
            With clb.CheckedItems
                For i = 0 To .Count - 1
                    ' Each checked item is made the current selection only to read its
                    ' SelectedValue, so the list is left selecting the last checked item.
                    clb.SelectedItem = .Item(i)
                    cadSQL = cadSQL + "'" + clb.SelectedValue.ToString.Trim + "',"
                Next
                ' Drops the trailing comma left by the loop before the list is closed.
                cadSQL = Mid(cadSQL, 1, Len(cadSQL) - 1)
                cadSQL = cadSQL & "))"
            End With
        End If

        Return cadSQL
    End Function

    Private Sub cmbMes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbMes.SelectedIndexChanged
        If lcontinua = True Then
            Call FormatoFecha()
        End If
    End Sub
    Private Sub FormatoFecha()
        Dim sFecha As String = ""


        ' The date text is built day-first, so CDate must read it as day/month/year.
        sFecha = Format(CDate("01/" + cmbMes.SelectedValue.ToString + "/" + numEjercicio.Value.ToString), "dd/MM/yyyy")
        _FecIni = Convert.ToDateTime(sFecha)

        ' The last day comes from DaysInMonth; month 4 gives 30, so _FecFin falls on day 30 of the
        ' chosen year.
        sFecha = Format(CDate(DateTime.DaysInMonth(Convert.ToInt32(numEjercicio.Value), CInt(cmbMes.SelectedValue)) & "/" & cmbMes.SelectedValue.ToString + "/" + numEjercicio.Value.ToString), "dd/MM/yyyy")
        _FecFin = Convert.ToDateTime(sFecha)
    End Sub
End Class
End Namespace
