' Runs one of three bulk operations on worker settlement (finiquito) records: calculate, delete or
' close, each over a list of workers the user assembles. On load, SetCatalogosGenerales fills the
' company list, and FiltraDatos then loads that company's branches, payroll types, settlement
' types and causes before FiltraTrabajadores queries the matching workers. dgTrabajadores1 holds
' workers left out and dgTrabajadores2 the workers to process; rows move between them with the
' select and back buttons. btnAceptar dispatches on cmbOperacion, and each operation walks the
' rows of dgTrabajadores2 with one shared CLS_FINIQUITO and CLS_TRABAJADOR, writing a log entry
' per worker through CreaBitacora. The flags lContinua, lContinua2 and primer_vez keep change
' events from re-querying until Load has finished.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Namespace ESPIRIT.CALCULO.FINIQUITOS
Public Class NC650010
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Catalog tables bound to the branch list and the settlement-type, cause and company combos;
    ''' dt is set to the grid-2 table by each bulk operation.
    ''' </summary>
    Dim dtSUCURSALES As DataTable
    Dim dtLIQUIDACIONES As DataTable
    Dim dtCAUSAS As DataTable
    Dim dtEMPRESAS As DataTable
    Dim dt As DataTable
    ''' <summary>
    ''' Stays False until the end of Load, so cmbNomina_SelectedValueChanged does not re-query while
    ''' the combos are first being bound.
    ''' </summary>
    Dim lContinua As Boolean = False
    ''' <summary>
    ''' Same guard for cmbEmpresa_SelectedIndexChanged; Load calls FiltraDatos itself, so the event
    ''' must not do it a second time.
    ''' </summary>
    Dim lContinua2 As Boolean = False
    ''' <summary>
    ''' Starts True to match the all-checked state CheckAllListItems leaves, so the first click of
    ''' btnMarcar unchecks every branch.
    ''' </summary>
    Dim lSeleccionado As Boolean = True
    ''' <summary>
    ''' True only while Load runs; blocks the re-query in chkLSucursal_LostFocus and in the date,
    ''' operation and personnel handler.
    ''' </summary>
    Dim primer_vez As Boolean = True
    ''' <summary>
    ''' Company key chosen in cmbEmpresa, captured by FiltraDatos; used in every worker query, in
    ''' the factor lookup and as the finiquito's company.
    ''' </summary>
    Dim filtroEmpresa2 As String
    ''' <summary>
    ''' Log text built by each operation just before it calls CreaBitacora, which reads and
    ''' truncates it.
    ''' </summary>
    Dim _descripcionBITA As String

    ''' <summary>
    ''' Re-created at the start of every bulk operation and reused for every row, so values set for
    ''' one worker stay on the object unless the next row overwrites them.
    ''' </summary>
    Dim mFINIQUITO As CLS_FINIQUITO
    Dim mTRABAJADOR As CLS_TRABAJADOR

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub


#End Region

    ''' <summary>
    ''' The order of steps matters: the combos get their first index while primer_vez is still True,
    ''' so their handlers do nothing; the grid styles exist before any data is bound;
    ''' SetCatalogosGenerales does the single initial load; the flags are raised last.
    ''' </summary>
    Private Sub NC650010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LimpiaCampos()
        cmbOperacion.SelectedIndex = 0
        cmbPersonal.SelectedIndex = 0
        dtpFechaBaja.Value = Now.Date
        dtpFiniquito.Value = Now.Date
        dtpPago.Value = Now.Date

        SetTableStyle1_()
        SetTableStyle2_()
        SetCatalogosGenerales()

        pnlDatos.BringToFront()
        pnlProceso.SendToBack()

        lContinua = True
        lContinua2 = True
        primer_vez = False
    End Sub

    ''' <summary>
    ''' Makes Enter move focus to the next control in tab order, as Tab does.
    ''' </summary>
    Private Sub NC650010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Index 0 calculates, 1 deletes and 2 closes; any other index does nothing.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Select Case cmbOperacion.SelectedIndex
            Case 0
                CalculoMasivo()
            Case 1
                BorrarMasivo()
            Case 2
                CerrarMasivo()
        End Select
    End Sub

    ''' <summary>
    ''' For each selected worker, loads worker data as of the leaving date, fills the shared
    ''' finiquito, finds an existing record, looks up the seniority bracket, then inserts or updates
    ''' and runs the calculation. An exception ends the whole loop at that worker: rows already
    ''' handled stay saved, and the catch names the worker that failed.
    ''' </summary>
    Private Sub CalculoMasivo()
        mFINIQUITO = New CLS_FINIQUITO
        mTRABAJADOR = New CLS_TRABAJADOR

        Dim _Clave_Trabajador As String

        Try

            If validaDatos() Then

                ' The table bound to the right-hand grid, that is, the workers chosen for
                ' processing.
                dt = dgTrabajadores2.DataSource

                If MessageBox.Show("¿Desea realizar el Calculo Masivo de Finiquitos ?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then

                    pnlDatos.SendToBack()
                    pnlDatos.Visible = False
                    pnlProceso.BringToFront()
                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False

                    pBar1.Value = 0
                    ' Maximum equals the row count, so the bar is full exactly when the last row
                    ' has been handled.
                    pBar1.Maximum = dt.Rows.Count
                    lblHoraInicio.Text = Format(Date.Now, "HH:mm:ss")
                    lblHoraFin.Text = ""
                    ' The loop runs on the UI thread, so DoEvents is what lets the panel, labels
                    ' and bar repaint while it works.
                    Windows.Forms.Application.DoEvents()

                    Dim dr As DataRow
                    Dim iCount As Integer = 0

                    Dim lCalculoPorDias As Boolean

                    For Each dr In dt.Rows

                        _Clave_Trabajador = CStr(dr("CLAVE_TRABAJADOR"))

                        lblProceso.Text = "Calculando Finiquito del Empleado : " + _Clave_Trabajador.Trim
                        iCount = iCount + 1
                        pBar1.Value = iCount
                        Windows.Forms.Application.DoEvents()

                        mTRABAJADOR.Clave = _Clave_Trabajador.Trim
                        ' The kardex is read as of the leaving date, so branch, department, salary
                        ' and factor type reflect that date rather than today.
                        mTRABAJADOR.LoadKardexBasicoByFecha(dtpFechaBaja.Value)

                        mTRABAJADOR.GetTrabajadorDatosNomina()

                        ' Fields marked SE CAPTURA come from the form's controls and the rest from
                        ' the worker record; every row is saved as "Previo", and CerrarMasivo
                        ' later switches a record to "Definitivo".
                        With mFINIQUITO
                            .Estado_Calculo = "Previo"
                            .FolioUUID = ""
                            .ClaveTrabajador = _Clave_Trabajador.Trim
                            .Nombre = mTRABAJADOR.Nombre.Trim & " " & mTRABAJADOR.Paterno.Trim & " " & mTRABAJADOR.Materno.Trim
                            .RFC = mTRABAJADOR.RFC
                            .ClaveCompania = filtroEmpresa2.Trim
                            .ClaveSucursal = mTRABAJADOR.ClaveSucursal.Trim
                            .ClaveDepartamento = mTRABAJADOR.ClaveDepartamento.Trim
                            .ClavePuesto = mTRABAJADOR.ClavePuesto.Trim
                            .ClaveCentro = mTRABAJADOR.ClaveCentroDeCosto.Trim

                            .TipoFactor = mTRABAJADOR.TipoFactor.Trim
                            .FactorIntegracion = mTRABAJADOR.FactorIntegracion
                            .SalarioDiario = mTRABAJADOR.SueldoDiario
                            .SalarioIntegrado = mTRABAJADOR.SueldoIntegrado

                            .PercepcionesMes = 0.0
                            .ISPT = 0.0
                            .Cheque = 0.0

                            .FechaIngreso = mTRABAJADOR.FechaIngreso
                            .FechaBaja = dtpFechaBaja.Value 'SE CAPTURA
                            .ClaveFiniquito = cmbTipoFiniquito.SelectedValue 'SE CAPTURA
                            .ClaveCausa = cmbCausaFiniquito.SelectedValue 'SE CAPTURA
                            .ConsideraNomina = chkConsideraNomina.Checked 'SE CAPTURA
                            .FechaAplicacion = dtpFiniquito.Value 'SE CAPTURA
                            .Fecha_Pago = dtpPago.Value
                            .LiquidaSaldos = "SI"
                            .Historial_Vig = IIf(chkHistVig.Checked, "SI", "NO") 'SE CAPTURA
                            .operacion = "N"
                            .modo = "MASIVO"
                            .Categoria = "NORMAL"

                        End With

                        ' Looks for a record already stored for this worker, and the Id it leaves
                        ' on the object decides below whether to Insert or Update.
                        mFINIQUITO.GetExisteFiniquitoMasivo()

                        'INICIALIZA DIAS DEL ANIO POR AGUINALDO Y DIAS DE PAGO POR VACACIONES
                        Dim dFechaIngreso As Date = mTRABAJADOR.FechaIngreso
                        Dim dFechaCalculo As Date = dtpFechaBaja.Value

                        Dim iDifDias As Integer
                        Dim iDifAnhios As Integer
                        Dim iDifMeses As Integer

                        ' Tomar en cuenta como completo el dia del calculo
                        iDifDias = CInt(DateDiff(DateInterval.Day, dFechaIngreso, dFechaCalculo, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1

                        iDifAnhios = CInt(iDifDias \ 365)
                        iDifDias = iDifDias Mod 365
                        iDifMeses = CInt(iDifDias \ 30)
                        iDifDias = iDifDias Mod 30


                        ' Picks the bracket rows for this company and the worker's factor type
                        ' whose seniority is above the completed years, sorted ascending. The
                        ' first row is therefore the bracket for the year in progress: with 2
                        ' completed years, it is the smallest bracket above 2. Embedded quotes in
                        ' the keys are doubled.
                        Dim sSQL As String = "SELECT FIE.cve6 AS CLAVE_FACTOR, FIE.txt4 AS descripcion, FID.cve9 AS antiguedad, " & _
                                                        "FID.num2 AS dias_aguinaldo, FID.num3 AS dias_vacaciones, " & _
                                                        "FID.num4 AS porcentaje_prima" & _
                                                        " FROM dbo.dbENC4 FIE INNER JOIN dbo.dbDET4 FID" & _
                                                        " ON FIE.NUM_DOC = FID.NUM_DOC" & _
                                                        " WHERE (CLAVE_EMPRESA = '" + filtroEmpresa2.Trim.Replace("'", "''") + "') AND (FIE.cve6 = '" + mTRABAJADOR.TipoFactor.Trim.Replace("'", "''") + "') AND " & _
                                                        "      (CONVERT (int,FID.cve9) > '" + CStr(iDifAnhios) + "')" & _
                                                        "ORDER BY FIE.cve6, CONVERT (int,FID.cve9)"

                        Dim dtFactor As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sSQL, gCONFIG.CONN_STRING_BOOK)
                        ' With no matching bracket, DiasAguinaldo, DiasVacaciones and
                        ' PorcentajePrima are set to 0, since the object is shared across the
                        ' loop. A NULL column also becomes 0.
                        If dtFactor.Rows.Count > 0 Then
                            dr = dtFactor.Rows(0)
                            ' Aguinaldo and vacation days go through ToString and CDbl;
                            ' PorcentajePrima is assigned the column value as is.
                            mFINIQUITO.DiasAguinaldo = CDbl(IIf(Not IsDBNull(dr("dias_aguinaldo")), dr("dias_aguinaldo").ToString, "0"))
                            mFINIQUITO.DiasVacaciones = CDbl(IIf(Not IsDBNull(dr("dias_vacaciones")), dr("dias_vacaciones").ToString, "0"))
                            mFINIQUITO.PorcentajePrima = IIf(Not IsDBNull(dr("porcentaje_prima")), dr("porcentaje_prima"), "0")
                        Else
                            mFINIQUITO.DiasAguinaldo = 0
                            mFINIQUITO.DiasVacaciones = 0
                            mFINIQUITO.PorcentajePrima = 0
                        End If

                        'AGREGA / CALCULA
                        If mFINIQUITO.Id = 0 Then
                            mFINIQUITO.Insert()
                        Else
                            mFINIQUITO.Update()
                        End If

                        ' These values are set after Insert or Update and just before
                        ' CalculoFiniquito, so the calculation runs by full period with operation
                        ' "N" for every worker.
                        lCalculoPorDias = False
                        mFINIQUITO.CalculoPorDias = lCalculoPorDias
                        mFINIQUITO.operacion = "N"

                        Dim lCarga As Boolean = True
                        mFINIQUITO.CalculoFiniquito(lCarga, filtroEmpresa2.Trim)

                        ' One log entry per worker, holding every captured parameter plus the
                        ' finiquito Id, so each bulk run can be traced worker by worker.
                        _descripcionBITA = "FINIQUITOS MASIVOS, Operacion: CALCULO, Empresa: " + cmbEmpresa.SelectedValue.ToString.Trim
                        _descripcionBITA += ", Sucursal : " + mTRABAJADOR.ClaveSucursal.Trim
                        _descripcionBITA += ", Tipo Nomina : " + Me.cmbNomina.Text.Trim

                        _descripcionBITA += ", Fecha Baja : " + dtpFechaBaja.Value.ToShortDateString()
                        _descripcionBITA += ", Fecha Finiquito: " + dtpFiniquito.Value.ToShortDateString

                        _descripcionBITA += ", Tipo Finiquito : " + CStr(cmbTipoFiniquito.Text.Trim)
                        _descripcionBITA += ", Causa : " + CStr(cmbCausaFiniquito.Text.Trim)
                        _descripcionBITA &= ", Considera Nomina : " & IIf(chkConsideraNomina.Checked, "SI", "NO")
                        _descripcionBITA &= ", Historial Vigencia : " & IIf(chkHistVig.Checked, "SI", "NO")

                        _descripcionBITA += ", Trabajador : " + _Clave_Trabajador.Trim
                        _descripcionBITA += ", Id Finiquito : " + mFINIQUITO.Id.ToString

                        CreaBitacora()

                    Next

                    MessageBox.Show("Calculo Masivo Terminado", "Finiquitos Masivos", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    MuestraDatos()


                    ' Set after the completion message is closed, so the end time includes the
                    ' time the dialog stayed open.
                    lblHoraFin.Text = Format(Date.Now, "HH:mm:ss")

                    Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                    Windows.Forms.Application.DoEvents()


                End If


            End If

        Catch ex As Exception
            ' Restores the data panel and buttons, which would otherwise stay on the progress view
            ' with Aceptar and Cancelar disabled.
            MuestraDatos()
            MessageBox.Show("ERROR Calculo Masivo Trabajador : " + _Clave_Trabajador.Trim + "  Error -> " + ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Finds each selected worker's record by worker, company and leaving date only, and deletes it
    ''' if one exists. Workers with no record are skipped and get no log entry. An exception stops
    ''' the loop, and earlier deletions stay done.
    ''' </summary>
    Private Sub BorrarMasivo()
        mFINIQUITO = New CLS_FINIQUITO
        mTRABAJADOR = New CLS_TRABAJADOR

        Dim _Clave_Trabajador As String

        Try

            If validaDatos() Then

                dt = dgTrabajadores2.DataSource


                If MessageBox.Show("¿Desea realizar el Borrado Masivo de Finiquitos ?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                    pnlDatos.SendToBack()
                    pnlDatos.Visible = False
                    pnlProceso.BringToFront()
                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False

                    pBar1.Value = 0
                    pBar1.Maximum = dt.Rows.Count
                    lblHoraInicio.Text = Format(Date.Now, "HH:mm:ss")
                    lblHoraFin.Text = ""
                    Windows.Forms.Application.DoEvents()

                    Dim dr As DataRow
                    Dim iCount As Integer = 0

                    For Each dr In dt.Rows

                        _Clave_Trabajador = CStr(dr("CLAVE_TRABAJADOR"))

                        lblProceso.Text = "Borrando Finiquito del Empleado : " + _Clave_Trabajador.Trim
                        iCount = iCount + 1
                        pBar1.Value = iCount
                        Windows.Forms.Application.DoEvents()

                        ' Only the three lookup keys are set here, since deletion needs nothing
                        ' else from the form.
                        mFINIQUITO.ClaveTrabajador = _Clave_Trabajador.Trim
                        mFINIQUITO.ClaveCompania = filtroEmpresa2.Trim
                        mFINIQUITO.FechaBaja = dtpFechaBaja.Value
                        mFINIQUITO.GetExisteFiniquitoMasivo()

                        If mFINIQUITO.Id > 0 Then
                            mFINIQUITO.Delete()

                            _descripcionBITA = "FINIQUITOS MASIVOS, Operacion: BORRAR, Empresa: " + cmbEmpresa.SelectedValue.ToString.Trim
                            _descripcionBITA += ", Trabajador : " + _Clave_Trabajador.Trim
                            _descripcionBITA += ", Id Finiquito : " + mFINIQUITO.Id.ToString

                            CreaBitacora()
                        End If

                    Next

                    MessageBox.Show("Borrado Masivo Terminado", "Finiquitos Masivos", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    MuestraDatos()

                    lblHoraFin.Text = Format(Date.Now, "HH:mm:ss")

                    Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                    Windows.Forms.Application.DoEvents()

                End If
            End If

        Catch ex As Exception
            MuestraDatos()
            MessageBox.Show("ERROR Borrado Masivo Trabajador : " + _Clave_Trabajador.Trim + "  Error -> " + ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Marks each found record as "Definitivo" with the chosen application date, but calls Close
    ''' only when ValidaNetoPagar reports EXISTE = "SI" for that Id. Both outcomes are logged, so
    ''' skipped closes can be found in the log. Workers with no record are passed over silently.
    ''' </summary>
    Private Sub CerrarMasivo()
        mFINIQUITO = New CLS_FINIQUITO
        mTRABAJADOR = New CLS_TRABAJADOR

        Dim _Clave_Trabajador As String

        Try

            If validaDatos() Then

                dt = dgTrabajadores2.DataSource

                If MessageBox.Show("¿Desea realizar el Cierre Masivo de Finiquitos ?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                    pnlDatos.SendToBack()
                    pnlDatos.Visible = False
                    pnlProceso.BringToFront()
                    btnAceptar.Enabled = False
                    btnCancelar.Enabled = False

                    pBar1.Value = 0
                    pBar1.Maximum = dt.Rows.Count
                    lblHoraInicio.Text = Format(Date.Now, "HH:mm:ss")
                    lblHoraFin.Text = ""
                    Windows.Forms.Application.DoEvents()

                    Dim dr As DataRow
                    Dim iCount As Integer = 0

                    For Each dr In dt.Rows

                        _Clave_Trabajador = CStr(dr("CLAVE_TRABAJADOR"))

                        lblProceso.Text = "Cerrando Finiquito del Empleado : " + _Clave_Trabajador.Trim
                        iCount = iCount + 1
                        pBar1.Value = iCount
                        Windows.Forms.Application.DoEvents()

                        mFINIQUITO.ClaveTrabajador = _Clave_Trabajador.Trim
                        mFINIQUITO.ClaveCompania = filtroEmpresa2.Trim
                        mFINIQUITO.FechaBaja = dtpFechaBaja.Value
                        mFINIQUITO.GetExisteFiniquitoMasivo()

                        If mFINIQUITO.Id > 0 Then
                            ' These values are set on the shared object before validation, even
                            ' for records that end up not being closed.
                            mFINIQUITO.FechaAplicacion = dtpFiniquito.Value
                            mFINIQUITO.Estado_Calculo = "Definitivo"


                            Dim dtValidaNeto As DataTable

                            dtValidaNeto = CLS_FINIQUITO.ValidaNetoPagar(mFINIQUITO.Id)

                            Dim sValidaNeto As String

                            ' Reads only the first row returned for this Id; any value other than
                            ' "SI" cancels the close.
                            sValidaNeto = CStr(dtValidaNeto.Rows(0).Item("EXISTE"))

                            If sValidaNeto = "SI" Then
                                mFINIQUITO.Close()

                                _descripcionBITA = "FINIQUITOS MASIVOS, Operacion: CIERRE, Empresa: " + cmbEmpresa.SelectedValue.ToString.Trim
                                _descripcionBITA += ", Trabajador : " + _Clave_Trabajador.Trim
                                _descripcionBITA += ", Id Finiquito : " + mFINIQUITO.Id.ToString
                                _descripcionBITA += ", CIERRE OK."

                            Else
                                _descripcionBITA = "FINIQUITOS MASIVOS, Operacion: CIERRE, Empresa: " + cmbEmpresa.SelectedValue.ToString.Trim
                                _descripcionBITA += ", Trabajador : " + _Clave_Trabajador.Trim
                                _descripcionBITA += ", Id Finiquito : " + mFINIQUITO.Id.ToString
                                _descripcionBITA += ", CIERRE CANCELADO - El finiquito no tiene concepto TOTAL A PAGAR."

                            End If

                            CreaBitacora()

                        End If
                    Next

                    MessageBox.Show("Cierre Masivo Terminado", "Finiquitos Masivos", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    MuestraDatos()

                    lblHoraFin.Text = Format(Date.Now, "HH:mm:ss")

                    Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                    Windows.Forms.Application.DoEvents()
                End If

            End If

        Catch ex As Exception
            MuestraDatos()
            MessageBox.Show("ERROR Cierre Masivo Trabajador : " + _Clave_Trabajador.Trim + "  Error -> " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Disposing the form closes it, and no operation is run.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Re-queries workers when the payroll type changes, but only after Load and once the combo has
    ''' a data source bound.
    ''' </summary>
    Private Sub cmbNomina_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedValueChanged
        Dim dt As DataTable = cmbNomina.DataSource
        If lContinua AndAlso dt IsNot Nothing Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Narrows the left grid to keys starting with the typed text; typing "12" shows only keys
    ''' beginning with "12". The first match becomes current, so btnSelect moves it, and the button
    ''' is disabled when nothing matches.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Try
            Dim dt As DataTable = dgTrabajadores1.DataSource
            dt.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" & txtClave.Text & "%'"
            Dim iCount As Integer = dt.DefaultView.Count
            If iCount > 0 Then
                dgTrabajadores1.Select(0)
                btnSelect.Enabled = True
            Else
                btnSelect.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Companies come from the user's login profile. SelectedIndex = 0 raises cmbEmpresa's change
    ''' event, but lContinua2 is still False here, so FiltraDatos is called explicitly. With no
    ''' companies, the selection controls are disabled.
    ''' </summary>
    Private Sub SetCatalogosGenerales()

        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtEMPRESAS IsNot Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then
            With Me.cmbEmpresa
                .DataSource = dtEMPRESAS
                .DisplayMember = "nombre_compania"
                .ValueMember = "CLAVE_COMPANIA"
                .SelectedIndex = 0
            End With
            HabilitaDesa(True)
            FiltraDatos()
        Else
            HabilitaDesa(False)
        End If

    End Sub

    ''' <summary>
    ''' Checks every branch, so a new company starts with all its branches included in the worker
    ''' query.
    ''' </summary>
    Private Sub CheckAllListItems(ByVal chkList As CheckedListBox)
        Dim iCount As Integer
        For iCount = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(iCount, CheckState.Checked)
            chkList.SetItemChecked(iCount, True)
        Next
    End Sub

    ''' <summary>
    ''' Requires at least one checked branch and at least one worker in the right-hand grid; it
    ''' shows a message and returns False otherwise.
    ''' </summary>
    Private Function validaDatos() As Boolean
        If Me.chkLSucursal.CheckedItems.Count = 0 Then
            MessageBox.Show("Seleccione una Sucursal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            chkLSucursal.Focus()
            Return False
        ElseIf CType(dgTrabajadores2.DataSource, DataTable).Rows.Count = 0 Then
            MessageBox.Show("Seleccione trabajador(es) a calcular", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub LimpiaCampos()
        Me.lblHoraInicio.Text = ""
        Me.lblHoraFin.Text = ""
    End Sub

    ''' <summary>
    ''' Moves the current row of the left grid to the right one: ImportRow copies it into dt2, then
    ''' it is removed from dt1. The prefix filter and search box are then cleared, so the full list
    ''' shows again.
    ''' </summary>
    Private Sub btnSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Try
            Dim dt1 As DataTable = CType(dgTrabajadores1.DataSource, DataTable)
            Dim dt2 As DataTable = CType(dgTrabajadores2.DataSource, DataTable)

            If dt1 IsNot Nothing AndAlso dt1.Rows.Count > 0 Then
                Dim dr As DataRow
                Dim cmGrid As BindingManagerBase = dgTrabajadores1.BindingContext(dgTrabajadores1.DataSource, dgTrabajadores1.DataMember)
                dr = CType(cmGrid.Current, DataRowView).Row
                dt2.ImportRow(dr)
                dt1.Rows.Remove(dr)
                txtClave.Text = ""
                dt1.DefaultView.RowFilter = ""
                txtClave.Focus()
                ContarReg()
            End If
        Catch ex As Exception
            MessageBox.Show("btnSelect_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of btnSelect. The binding context is reached through grid 1, which by default shares
    ''' the form's context, but it is keyed by grid 2's data source, so Current is the selected row
    ''' of the right-hand grid.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Try
            Dim dt1 As DataTable = CType(dgTrabajadores1.DataSource, DataTable)
            Dim dt2 As DataTable = CType(dgTrabajadores2.DataSource, DataTable)

            If dt2 IsNot Nothing AndAlso dt2.Rows.Count > 0 Then
                Dim dr As DataRow
                Dim cmGrid As BindingManagerBase = dgTrabajadores1.BindingContext(dgTrabajadores2.DataSource, dgTrabajadores2.DataMember)
                dr = CType(cmGrid.Current, DataRowView).Row
                dt1.ImportRow(dr)
                dt2.Rows.Remove(dr)
                ContarReg()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBack_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a single read-only key column to the style at index 0 of the left grid; that style must
    ''' already exist, or the catch reports the error.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Try
            Dim ts As DataGridTableStyle
            Dim cs As DataGridTextBoxColumn
            ts = dgTrabajadores1.TableStyles.Item(0)

            cs = New DataGridTextBoxColumn()
            cs.MappingName = "CLAVE_TRABAJADOR"
            cs.HeaderText = "Trabajador"
            cs.Alignment = HorizontalAlignment.Left
            cs.Width = 130
            cs.NullText = ""
            ts.GridColumnStyles.Add(cs)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same single key column for the right grid's style at index 0.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Try
            Dim ts As DataGridTableStyle
            Dim cs As DataGridTextBoxColumn
            ts = dgTrabajadores2.TableStyles.Item(0)

            cs = New DataGridTextBoxColumn()
            cs.MappingName = "CLAVE_TRABAJADOR"
            cs.HeaderText = "Trabajador"
            cs.Alignment = HorizontalAlignment.Left
            cs.Width = 130
            cs.NullText = ""
            ts.GridColumnStyles.Add(cs)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the branch IN list and the payroll filter, where "*" means all payroll types, and
    ''' passes the operation index, both dates and the personnel index to the query, so the list
    ''' depends on the chosen operation. Every matching worker lands in the right grid, ready to
    ''' process, and the left grid gets an empty clone with the same columns. An empty result
    ''' unbinds both grids.
    ''' </summary>
    Private Sub FiltraTrabajadores()

        Try
            Dim filtroSucursales As String
            Dim filtroTiposNomina As String
            Dim Dt1 As DataTable

            filtroSucursales = ArmaCadenaSql(Me.chkLSucursal, "t.cve111", "(", ")")
            Dt1 = Nothing

            If cmbNomina.SelectedValue = "*" Then
                filtroTiposNomina = ""
            Else
                filtroTiposNomina = " AND (N.cve116 = '" & Convert.ToString(cmbNomina.SelectedValue).Replace("'", "''") & "') "
            End If

            Dt1 = CLS_TRABAJADOR.GetTrabajadoresFiniquitosMasivos(filtroEmpresa2.Trim, filtroSucursales.Trim,
                                                                 filtroTiposNomina.Trim, cmbOperacion.SelectedIndex,
                                                                 dtpFechaBaja.Value, dtpFiniquito.Value, cmbPersonal.SelectedIndex)


            If Dt1 IsNot Nothing AndAlso Dt1.Rows.Count > 0 Then
                Dt1.DefaultView.Sort = "CLAVE_TRABAJADOR"
                Dt1.DefaultView.AllowNew = False

                Dim dt2 As DataTable = Dt1.Clone
                dt2.DefaultView.Sort = "CLAVE_TRABAJADOR"
                dt2.DefaultView.AllowNew = False

                dgTrabajadores1.DataSource = dt2

                dgTrabajadores2.DataSource = Dt1

            Else
                dgTrabajadores1.DataSource = Nothing
                dgTrabajadores2.DataSource = Nothing
            End If
            ContarReg()

        Catch ex As Exception
            MessageBox.Show("FiltraTrabajadores : " + ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Shows both counts and enables only the buttons that have rows to act on; an empty right grid
    ''' disables Aceptar.
    ''' </summary>
    Sub ContarReg()
        Dim dt As DataTable = CType(dgTrabajadores1.DataSource, DataTable)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            Label6.Text = "Empleados : " + dt.Rows.Count.ToString
            btnSelect.Enabled = IIf(dt.Rows.Count > 0, True, False)
            btnCargaTodos.Enabled = IIf(dt.Rows.Count > 0, True, False)
            txtClave.Enabled = IIf(dt.Rows.Count > 0, True, False)
        Else
            Label6.Text = "Empleados : 0"
            btnSelect.Enabled = False
            btnCargaTodos.Enabled = False
            txtClave.Enabled = False
        End If

        Dim dt2 As DataTable = CType(dgTrabajadores2.DataSource, DataTable)
        If dt2 IsNot Nothing AndAlso dt2.Rows.Count > 0 Then
            Label7.Text = "Empleados : " + dt2.Rows.Count.ToString
            btnBack.Enabled = IIf(dt2.Rows.Count > 0, True, False)
            btnQuitaTodos.Enabled = IIf(dt2.Rows.Count > 0, True, False)
            btnAceptar.Enabled = IIf(dt2.Rows.Count > 0, True, False)
        Else
            Label7.Text = "Empleados : 0"
            btnBack.Enabled = False
            btnQuitaTodos.Enabled = False
            btnAceptar.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Builds a SQL IN clause from the checked items. Checked values A and B with field t.cve111
    ''' and "(" ")" give "t.cve111 in ('A','B')": Mid drops the trailing comma before EndChar is
    ''' added. With nothing checked, it returns an IN list holding only an empty string.
    ''' </summary>
    Public Function ArmaCadenaSql(ByVal CheckList As CheckedListBox, ByVal Campo As String, ByVal StartChar As String, ByVal EndChar As String) As String
        Dim Str As String

        If CheckList.CheckedItems.Count > 0 Then
            Str = Campo & " in " & StartChar
            With CheckList.CheckedItems
                Dim I As Integer
                For I = 0 To .Count - 1
                    ' Each checked item is read by making it the selected item and reading
                    ' SelectedValue, so building the string changes the list's selection.
                    CheckList.SelectedItem = .Item(I)
                    Str = Str & "'" & CheckList.SelectedValue.ToString.Trim.Replace("'", "''") & "',"
                Next
            End With
            Str = Mid(Str, 1, Len(Str) - 1)
            Str = Str & EndChar
        Else
            Str = Campo & " in ('')"
        End If
        Return Str
    End Function

    ''' <summary>
    ''' Re-queries when the user leaves the branch list, after any checks were changed; this is
    ''' skipped during Load.
    ''' </summary>
    Private Sub chkLSucursal_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLSucursal.LostFocus
        If Not primer_vez Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Flips every branch check together and relabels the button to the next action, then
    ''' re-queries.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMarcar.Click
        Dim I As Integer
        lSeleccionado = Not lSeleccionado
        For I = 0 To chkLSucursal.Items.Count - 1
            chkLSucursal.SetItemChecked(I, lSeleccionado)
        Next
        If lSeleccionado Then
            btnMarcar.Text = "Desmarcar Todas"
        Else
            btnMarcar.Text = "Marcar Todas"
        End If
        FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Runs on company change: loads that company's branches with all checked, the payroll types,
    ''' and the settlement-type and cause catalogs, with defaults F01 and SEP01, then re-queries
    ''' workers. Without branches, the payroll combo and Aceptar are disabled.
    ''' </summary>
    Private Sub FiltraDatos()

        filtroEmpresa2 = cmbEmpresa.SelectedValue.ToString.Trim
        Me.chkLSucursal.DataSource = Nothing

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login.Trim, filtroEmpresa2.Trim)

        If dtSUCURSALES IsNot Nothing AndAlso dtSUCURSALES.Rows.Count > 0 Then
            With Me.chkLSucursal
                .DataSource = dtSUCURSALES
                .DisplayMember = "nombre_sucursal"
                .ValueMember = "CLAVE_SUCURSAL"
                CheckAllListItems(chkLSucursal)
            End With

            cmbNomina.Enabled = True
            btnAceptar.Enabled = True

        Else
            cmbNomina.Enabled = False
            btnAceptar.Enabled = False
        End If

        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, filtroEmpresa2.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        dtLIQUIDACIONES = CLS_CATALOGOS.GetCatalogoLiquidaciones
        cmbTipoFiniquito.DataSource = dtLIQUIDACIONES
        cmbTipoFiniquito.DisplayMember = "NOMBRE"
        cmbTipoFiniquito.ValueMember = "CLAVE_FINIQUITO"
        cmbTipoFiniquito.SelectedValue = "F01"

        dtCAUSAS = CLS_CATALOGOS.GetCatalogoCausasRenuncia
        cmbCausaFiniquito.DataSource = dtCAUSAS
        cmbCausaFiniquito.DisplayMember = "NOMBRE"
        cmbCausaFiniquito.ValueMember = "CLAVE_CAUSA"
        cmbCausaFiniquito.SelectedValue = "SEP01"

        Dim dt As DataTable = cmbNomina.DataSource
        If dt IsNot Nothing Then
            FiltraTrabajadores()
        End If


    End Sub

    ''' <summary>
    ''' Gated by lContinua2 so binding the company combo during Load does not reload everything.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua2 Then
            FiltraDatos()
        End If

    End Sub

    ''' <summary>
    ''' Writes one audit record with date, time, user login, executable path plus form name, and
    ''' machine name. The text is cut to 2000 characters, and errors are shown here rather than
    ''' thrown, so a failed log entry does not stop a bulk loop.
    ''' </summary>
    Private Sub CreaBitacora()
        Try
            Dim mPARAMETROS As New CLS_PARAMETROS

            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            With mPARAMETROS
                .Bita_Fecha = Date.Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Windows.Forms.Application.ExecutablePath + "   forma : " + Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the selection and run controls together, depending on whether the user
    ''' has any company.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        btnMarcar.Enabled = Valor
        btnSelect.Enabled = Valor
        btnBack.Enabled = Valor
        btnAceptar.Enabled = Valor
    End Sub

    ''' <summary>
    ''' Brings the data panel back over the progress panel and re-enables Aceptar and Cancelar,
    ''' after a mass operation ends or fails.
    ''' </summary>
    Private Sub MuestraDatos()
        btnAceptar.Enabled = True
        btnCancelar.Enabled = True
        pnlProceso.SendToBack()
        pnlDatos.Visible = True
        pnlDatos.BringToFront()
    End Sub

    ''' <summary>
    ''' Moves every left-grid row to the right one. The pass count is fixed at the starting row
    ''' count, and each pass moves whatever row is current after the previous removal; clearing the
    ''' filter keeps the hidden rows reachable.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click

        Try
            Dim dt1 As DataTable = CType(dgTrabajadores1.DataSource, DataTable)
            Dim dt2 As DataTable = CType(dgTrabajadores2.DataSource, DataTable)

            For I As Integer = 1 To dt1.Rows.Count
                If dt1 IsNot Nothing AndAlso dt1.Rows.Count > 0 Then
                    Dim dr As DataRow
                    Dim cmGrid As BindingManagerBase = dgTrabajadores1.BindingContext(dgTrabajadores1.DataSource, dgTrabajadores1.DataMember)
                    dr = CType(cmGrid.Current, DataRowView).Row
                    dt2.ImportRow(dr)
                    dt1.Rows.Remove(dr)
                    dt1.DefaultView.RowFilter = ""
                End If
            Next
            ContarReg()
        Catch ex As Exception
            MessageBox.Show("btnCargaTodos_Click : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reverse of btnCargaTodos, moving every right-grid row back through grid 2's current row.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click
        Try
            Dim dt1 As DataTable = CType(dgTrabajadores1.DataSource, DataTable)
            Dim dt2 As DataTable = CType(dgTrabajadores2.DataSource, DataTable)

            For I As Integer = 1 To dt2.Rows.Count
                If dt2 IsNot Nothing AndAlso dt2.Rows.Count > 0 Then
                    Dim dr As DataRow
                    Dim cmGrid As BindingManagerBase = dgTrabajadores1.BindingContext(dgTrabajadores2.DataSource, dgTrabajadores2.DataMember)
                    dr = CType(cmGrid.Current, DataRowView).Row
                    dt1.ImportRow(dr)
                    dt2.Rows.Remove(dr)
                End If
            Next
            ContarReg()
        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' One handler for both dates, the operation and the personnel combo, since all of them are
    ''' parameters of the worker query; it does nothing during Load.
    ''' </summary>
    Private Sub dtpFechaBaja_ValueChanged(sender As System.Object, e As System.EventArgs) Handles dtpFechaBaja.ValueChanged, dtpFiniquito.ValueChanged, cmbOperacion.SelectedIndexChanged, cmbPersonal.SelectedIndexChanged

        If Not primer_vez Then
            FiltraTrabajadores()
        End If

    End Sub

End Class
End Namespace
