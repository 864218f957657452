' Lets a user look up an active worker, see the worker's company, branch, cost centre, department
' and job, list the worker's contract documents, and add, delete, print or reactivate a contract.
' On load the form pulls catalog tables into memory once; leaving the worker key box checks the
' key against the cached worker table, loads the worker into mTRABAJADOR, binds the contract grid
' and fills the description labels. The capture panel opened by btnNuevo derives a start date from
' the last contract's end or the worker's hire dates, validates the document key, and keeps the
' end date equal to start plus duration minus one day until btnGuardar inserts the contract and
' rebinds the grid. The flags lContinua and lContinua2 stop the focus and grid events from
' reacting while a lookup dialog is open or while code changes the grid, and
' fecha_final_contrato_activo carries the latest end date into the next new contract.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>
''' Window form whose designer half supplies the controls used here, such as dgContratos,
''' tsContratos, pnlCaptura and the status bar panel sbpMensaje.
''' </summary>
Public Class NC330010

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    ''' <summary>
    ''' Worker currently shown, set by LoadTrabajador_ and read by GetContratosByTrabajador_,
    ''' GetDescripcionesDatos_ and btnGuardar_Click, so those must run only after a worker has
    ''' loaded.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' Catalog tables filled once in SetCatalogosGenerales_ and used for in-memory key checks and
    ''' label lookups; rows added later in the database are not seen until the form is opened again.
    ''' </summary>
    Private dtTRABAJADORES As DataTable
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtDEPTOS As DataTable
    Private dtPUESTOS As DataTable
    Private dtCENTROS As DataTable
    Private dtDOCUMENTOS As DataTable
    Private dtCONTRATOS As DataTable
    Private fecha_alta_reingreso As DateTime
    ''' <summary>
    ''' The default DateTime value compares equal to Nothing, which the code uses to mean the worker
    ''' has no contract end date to continue from.
    ''' </summary>
    Private fecha_final_contrato_activo As New DateTime
    ''' <summary>
    ''' Set False while a lookup dialog is open so that the LostFocus handlers, which fire when the
    ''' dialog takes focus, do not validate a half-typed key.
    ''' </summary>
    Private lContinua As Boolean = True
    ''' <summary>
    ''' Set False by UnCheckDataGrid so that the grid's own value changes do not re-enter
    ''' dgContratos_CurrentCellChanged; that handler sets it back to True.
    ''' </summary>
    Private lContinua2 As Boolean = True
    ''' <summary>
    ''' Ensures the one-day move of the start date for document "01" happens once per capture,
    ''' however many times txtDocumento loses focus.
    ''' </summary>
    Private lInicioAjustado As Boolean = False

    ''' <summary>
    ''' System parameters are loaded first because printing reads gPARAMS02; the grid styles are
    ''' added before any table is bound, and the catalogs come last because they bind cmbTipoDoc.
    ''' </summary>
    Private Sub NC330010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gPARAMS02.LoadParametrosSistema()
        LimpiaCampos_()
        SetTableStyle_()
        SetCatalogosGenerales_()
    End Sub

    Private Sub NC330010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Turns Enter into Tab so the user moves from field to field with the Enter key.
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    ''' <summary>
    ''' Opens the capture panel for a new contract with the default document type and a duration of
    ''' 1.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        txtDocumento.Text = ""
        lblDocumento.Text = ""
        ' Resets the flag so that picking document "01" in this capture may move the start date
        ' back one day again.
        lInicioAjustado = False
        cmbTipoDoc.SelectedIndex = 1
        cmbTipoDoc.Enabled = True
        txtDuracion.Visible = True
        lblFechaFinal.Visible = True
        Label14.Visible = True
        Label15.Visible = True
        ' A contract end date is on hand, so the new contract starts the day after it ends; for
        ' example, an end on day 30 gives a start on day 31.
        If fecha_final_contrato_activo <> Nothing Then
            dtpFechaInicial.Value = fecha_final_contrato_activo.AddDays(1)
        Else
            ' With no contract, the start is the day after the re-entry date, else the day after
            ' the hire date; LoadTrabajador_ fills lblFechaIngreso only when both dates exist, so
            ' a non-empty lblFechaIngreso means a re-entry.
            If lblFechaIngreso.Text <> String.Empty Then
                dtpFechaInicial.Value = CDate(lblFechaIngreso.Text).AddDays(1)
            Else
                dtpFechaInicial.Value = CDate(lblFechaAlta.Text).AddDays(1)
            End If
        End If
        txtDuracion.Text = "1"
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtDocumento.Focus()
    End Sub

    ''' <summary>
    ''' Prints the selected contract row with a report chosen by its contract key.
    ''' </summary>
    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        Dim visorReporte As New CR_VISOR
        Dim ID As Integer
        Dim ClaveTipoContrato As String
        Dim reporte As ReportDocument

        Try
            ' Grid columns 0 and 1 are ID and CLAVE_CONTRATO in the order set by SetTableStyle_;
            ' the hidden zero-width ID column still keeps index 0.
            ID = CInt(dgContratos.Item(dgContratos.CurrentRowIndex, 0))
            ClaveTipoContrato = CStr(dgContratos.Item(dgContratos.CurrentRowIndex, 1))
            ' Key "01" uses Paquete_Alta, "02" uses Contrato_Determinado and "03" uses
            ' Contrato_Indeterminado.
            If ClaveTipoContrato = "01" Then
                reporte = New Paquete_Alta
            ElseIf ClaveTipoContrato = "02" Then
                reporte = New Contrato_Determinado
            ElseIf ClaveTipoContrato = "03" Then
                reporte = New Contrato_Indeterminado
            End If

            ' Logon is applied to the report before its parameters are set and before it is given
            ' to the viewer.
            visorReporte.ReporteLogon(reporte)
            reporte.SetParameterValue(
            "@ID_CONTRATO", _
            ID
            )
            ' The "01" report takes the form key from the system parameters, upper-cased and
            ' trimmed, while the "02" and "03" reports take the worker key typed in txtClave.
            If ClaveTipoContrato = "01" Then
                reporte.SetParameterValue(
                "@CLAVE_FORMULARIO", _
                gPARAMS02.ClaveFormulario.ToUpper.Trim
                )
            ElseIf (ClaveTipoContrato = "02") Or (ClaveTipoContrato = "03") Then
                reporte.SetParameterValue(
                "@CLAVE_TRABAJADOR", _
                txtClave.Text.Trim
                )
            End If
            visorReporte.crvVisor.ReportSource = reporte
            visorReporte.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnImprimir_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
        sbpMensaje.Text = "<F4>Busqueda por Nombre"
    End Sub

    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        ' F4 opens the name search; lContinua is cleared around the call so the focus loss caused
        ' by the dialog does not start validation.
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadoresByNombre_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub

    Private Sub txtClave_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.LostFocus
        Try
            ' Runs only when focus leaves the box normally and the key is not blank; a blank key
            ' leaves the screen unchanged.
            If lContinua Then
                If txtClave.Text.Trim <> String.Empty Then
                    sbpMensaje.Text = ""
                    ' The key is checked against the cached active-worker table, so a worker who
                    ' is not in that list is rejected even if the worker exists elsewhere.
                    Dim drTrabajador() As DataRow = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & txtClave.Text.Trim & "'")
                    If drTrabajador.Length > 0 Then
                        ' LoadTrabajador_ must run first because the next two calls read
                        ' mTRABAJADOR.
                        LoadTrabajador_(txtClave.Text.Trim)
                        GetContratosByTrabajador_(txtClave.Text.Trim)
                        GetDescripcionesDatos_()
                    Else
                        MessageBox.Show(
                        "Clave del Trabajador no existe", _
                        "Presione el botón para continuar", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)
                        ' An unknown key clears the box, returns focus to it and disables the
                        ' actions that need a loaded worker.
                        txtClave.Text = ""
                        txtClave.Focus()
                        btnNuevo.Enabled = False
                        btnImprimir.Enabled = False
                        btnBorrar.Enabled = False
                    End If
                    ' Unchecking the detail box raises CheckedChanged, which rebinds the grid to
                    ' the current-contract list; if the box was already unchecked, no event fires.
                    chkDetalle.Checked = False
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClave_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the clicked contract the only active one when the user clicks the Activo cell of a row
    ''' that is not yet active.
    ''' </summary>
    Private Sub dgContratos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgContratos.CurrentCellChanged
        If lContinua2 Then
            Dim currentCell As DataGridCell
            currentCell.RowNumber = dgContratos.CurrentRowIndex
            currentCell.ColumnNumber = 0
            ' Column 9 is the estatus check column; a click on a row that is already active does
            ' nothing.
            If dgContratos.CurrentCell.ColumnNumber = 9 And dgContratos.Item(currentCell.RowNumber, 9) <> True Then
                Dim ID As Integer
                Dim ClaveUntCheck As Integer
                ' Order matters: every row is unchecked first, then the clicked row is checked,
                ' and only then is the change saved, so the grid and the database agree on one
                ' active row.
                ClaveUntCheck = UnCheckDataGrid()
                dgContratos.Item(currentCell.RowNumber, 9) = True
                ID = CInt(dgContratos.Item(dgContratos.CurrentRowIndex, 0))
                ' ClaveUntCheck is the ID of the row that was active before the click, or 0 if no
                ' row was checked.
                CLS_CONTRATOS.ActualizaEstatusContratos(txtClave.Text.Trim, ClaveUntCheck, ID)
                btnNuevo.Enabled = True
            End If
            ' Moving the current cell back to column 0 makes a later click on column 9 count as a
            ' cell change, so the event fires again; while lContinua2 is still False, this move
            ' does not re-enter the handler.
            dgContratos.CurrentCell = currentCell
            dgContratos.Select(currentCell.RowNumber)
            lContinua2 = True
        End If
    End Sub

    ''' <summary>
    ''' Loads the catalogs used in lookups and binds the document type combo to the tipo-documento
    ''' catalog.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresActivos()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompanias()
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales()
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentos()
        dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestos()
        dtCENTROS = CLS_CATALOGOS.GetCatalogoCentrosCosto()
        dtDOCUMENTOS = CLS_CATALOGOS.GetCatalogoTipoDocumentos()
        cmbTipoDoc.DataSource = dtDOCUMENTOS
        cmbTipoDoc.DisplayMember = "descripcion"
        cmbTipoDoc.ValueMember = "CLAVE_TIPO"
        ' Starts the combo on document type "01", matched through the CLAVE_TIPO value member.
        cmbTipoDoc.SelectedValue = "01"
        dtCONTRATOS = CLS_CONTRATOS.GetCatalogoDeContratos
        lblDocumento.Text = ""
    End Sub

    ''' <summary>
    ''' Fills the description labels from the cached catalogs using the keys of the loaded worker;
    ''' when a key has no match, that label keeps its previous text.
    ''' </summary>
    Private Sub GetDescripcionesDatos_()
        Try
            Dim drDatos() As DataRow
            drDatos = dtCOMPANIAS.Select("CLAVE_COMPANIA='" & mTRABAJADOR.ClaveCompania.Trim & "'")
            If drDatos.Length > 0 Then
                lblNombreCompania.Text = CStr(drDatos(0)("nombre_compania"))
            End If
            drDatos = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & mTRABAJADOR.ClaveSucursal.Trim & "'")
            If drDatos.Length > 0 Then
                lblNombreSucursal.Text = CStr(drDatos(0)("nombre_sucursal"))
            End If
            drDatos = dtCENTROS.Select("CLAVE_CENTRO='" & mTRABAJADOR.ClaveCentroDeCosto & "'")
            If drDatos.Length > 0 Then
                lblNombreCentro.Text = CStr(drDatos(0)("nombre_centro"))
            End If
            drDatos = dtDEPTOS.Select("CLAVE_DEPTO='" & mTRABAJADOR.ClaveDepartamento.Trim & "'")
            If drDatos.Length > 0 Then
                lblNombreDepto.Text = CStr(drDatos(0)("nombre_depto"))
            End If
            drDatos = dtPUESTOS.Select("CLAVE_PUESTO='" & mTRABAJADOR.ClavePuesto & "'")
            If drDatos.Length > 0 Then
                lblNombrePuesto.Text = CStr(drDatos(0)("nombre_puesto"))
            End If
        Catch ex As Exception
            MessageBox.Show("GetDescripcionesDatos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the worker and capture fields back to their empty state and unbinds the grid.
    ''' </summary>
    Private Sub LimpiaCampos_()
        txtClave.Text = ""
        lblNombre.Text = ""
        lblClaveCompania.Text = ""
        lblNombreCompania.Text = ""
        lblClaveSucursal.Text = ""
        lblNombreSucursal.Text = ""
        lblClaveCentro.Text = ""
        lblNombreCentro.Text = ""
        lblClaveDepto.Text = ""
        lblNombreDepto.Text = ""
        lblClavePuesto.Text = ""
        lblNombrePuesto.Text = ""
        lblFechaAlta.Text = ""
        lblFechaIngreso.Text = ""
        picFoto.Image = Nothing
        txtDocumento.Text = ""
        lblDocumento.Text = ""
        ' The capture defaults of today's date and duration 1 are set again later by
        ' btnNuevo_Click.
        dtpFechaInicial.Value = Date.Now
        txtDuracion.Text = "1"
        dgContratos.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Fills the worker labels and photo; any failure is shown in a message and the labels keep
    ''' whatever was set before the error.
    ''' </summary>
    Private Sub LoadTrabajador_(ByVal ClaveTrabajador As String)
        Try
            ' The basic kardex record is fetched first, then the HR data is added to the same
            ' object.
            mTRABAJADOR = CLS_TRABAJADOR.GetTrabajadorKardexBasico(ClaveTrabajador)
            mTRABAJADOR.GetTrabajadorDatosRh()

            With mTRABAJADOR
                lblNombre.Text = .Paterno.Trim & " " & .Materno.Trim & " " & .Nombre.Trim
                lblClaveCompania.Text = .ClaveCompania.Trim
                lblClaveSucursal.Text = .ClaveSucursal.Trim
                lblClaveCentro.Text = .ClaveCentroDeCosto.Trim
                lblClaveDepto.Text = .ClaveDepartamento.Trim
                lblClavePuesto.Text = .ClavePuesto.Trim
                lblFechaIngreso.Text = ""
                ' With both dates present, Alta shows FechaAlta and Ingreso shows FechaIngreso;
                ' with no FechaAlta, FechaIngreso is shown as the Alta date and Ingreso is left
                ' blank.
                If .FechaIngreso <> Nothing Then lblFechaIngreso.Text = _
                Format(.FechaIngreso, "dd/MM/yyyy")
                If .FechaAlta <> Nothing Then
                    lblFechaAlta.Text = Format(.FechaAlta, "dd/MM/yyyy")
                Else
                    lblFechaAlta.Text = Format(.FechaIngreso, "dd/MM/yyyy")
                    lblFechaIngreso.Text = ""
                End If

                lblCalle.Text = .Calle.Trim
                lblNumero.Text = .Numero.Trim
                lblPoblacion.Text = .Poblacion.Trim
                lblEstado.Text = .Estado.Trim
                ' A postal code of zero or less is shown as blank rather than "0".
                lblCp.Text = CStr(IIf(.CP > 0.0, .CP.ToString, ""))
                picFoto.Image = .GetFotografia()
            End With

        Catch ex As Exception
            MessageBox.Show("LoadTrabajador_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the worker's current contracts and records the dates that btnNuevo_Click uses to
    ''' propose a start date.
    ''' </summary>
    Private Sub GetContratosByTrabajador_(ByVal ClaveTrabajador As String)
        Dim dtContratos As DataTable = CLS_CONTRATOS.GetContratosByTrabajador(ClaveTrabajador)
        ' Blocks the grid's blank new-row line, so every visible row is a real contract.
        dtContratos.DefaultView.AllowNew = False
        dgContratos.DataSource = dtContratos

        With mTRABAJADOR
            ' Takes the re-entry date when there is one, else the hire date.
            If .FechaIngreso <> Nothing Then
                fecha_alta_reingreso = .FechaIngreso
            Else
                fecha_alta_reingreso = .FechaAlta
            End If
        End With

        ' btnNuevo is enabled whether or not contracts exist; print and delete need a selected
        ' row, so they follow the row count.
        If dtContratos.Rows.Count > 0 Then
            btnNuevo.Enabled = True
            dgContratos.Select(0)
            btnImprimir.Enabled = True
            btnBorrar.Enabled = True
            ' The "active" end date is taken from the first row returned. It is set from that row
            ' when rows exist; the Else branch resets it.
            fecha_final_contrato_activo = CDate(dtContratos.Rows(0)("fecha_final"))
        Else
            btnNuevo.Enabled = True
            btnImprimir.Enabled = False
            btnBorrar.Enabled = False
            fecha_final_contrato_activo = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Defines the grid's columns; their order fixes the indexes used elsewhere: 0 is ID, 1 is
    ''' CLAVE_CONTRATO and 9 is estatus.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            With tsContratos
                Dim tCol As DataGridTextBoxColumn
                Dim tOculto As DataGridBoolColumn
                ' Id
                tCol = New DataGridTextBoxColumn
                tCol.MappingName = "ID"
                tCol.HeaderText = "Id"
                tCol.Alignment = HorizontalAlignment.Left
                ' Width 0 hides the ID while keeping it in column 0 so the handlers can read it.
                tCol.Width = 0
                tCol.NullText = ""
                .GridColumnStyles.Add(tCol)
                ' Clave Contrato
                tCol = New DataGridTextBoxColumn
                tCol.MappingName = "CLAVE_CONTRATO"
                tCol.HeaderText = "Doc."
                tCol.Alignment = HorizontalAlignment.Left
                tCol.Width = 40
                tCol.NullText = ""
                .GridColumnStyles.Add(tCol)
                ' Desc Contrato
                tCol = New DataGridTextBoxColumn
                tCol.MappingName = "desc_contrato"
                tCol.HeaderText = "Contrato"
                tCol.Alignment = HorizontalAlignment.Left
                tCol.Width = 265
                tCol.NullText = ""
                .GridColumnStyles.Add(tCol)
                ' Fecha Inicial
                tCol = New DataGridTextBoxColumn
                tCol.MappingName = "fecha_ingreso"
                tCol.HeaderText = "F. Inicio"
                tCol.Alignment = HorizontalAlignment.Center
                tCol.Width = 80
                tCol.NullText = ""
                tCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(tCol)
                ' Duracion
                tCol = New DataGridTextBoxColumn
                tCol.MappingName = "duracion"
                tCol.HeaderText = "Duración"
                tCol.Alignment = HorizontalAlignment.Right
                tCol.Width = 60
                tCol.NullText = "0"
                .GridColumnStyles.Add(tCol)
                ' Fecha Final
                tCol = New DataGridTextBoxColumn
                tCol.MappingName = "fecha_final"
                tCol.HeaderText = "F. Final"
                tCol.Alignment = HorizontalAlignment.Center
                tCol.Width = 80
                tCol.NullText = ""
                .GridColumnStyles.Add(tCol)
                ' Tipo Documento
                tCol = New DataGridTextBoxColumn
                tCol.MappingName = "desc_tipo_doc"
                tCol.HeaderText = "Documento"
                tCol.Alignment = HorizontalAlignment.Left
                tCol.Width = 90
                tCol.NullText = ""
                .GridColumnStyles.Add(tCol)
                ' Duraciones
                tCol = New DataGridTextBoxColumn
                tCol.MappingName = "transcurridos"
                tCol.HeaderText = "D. Trans."
                tCol.Alignment = HorizontalAlignment.Right
                tCol.Width = 60
                tCol.NullText = "0"
                .GridColumnStyles.Add(tCol)
                tCol = New DataGridTextBoxColumn
                tCol.MappingName = "faltan"
                tCol.HeaderText = "Por Trans."
                tCol.Alignment = HorizontalAlignment.Right
                tCol.Width = 70
                tCol.NullText = "0"
                .GridColumnStyles.Add(tCol)
                ' Estatus
                tOculto = New DataGridBoolColumn
                tOculto.MappingName = "estatus"
                tOculto.HeaderText = "Activo"
                tOculto.Alignment = HorizontalAlignment.Center
                tOculto.Width = 50
                tOculto.NullValue = False
                .GridColumnStyles.Add(tOculto)
                'FECHA_INICIAL
                tCol = New DataGridTextBoxColumn
                tCol.MappingName = "fecha_inicial"
                tCol.HeaderText = ""
                tCol.Alignment = HorizontalAlignment.Center
                ' Hidden column that keeps fecha_inicial in the bound data at index 10.
                tCol.Width = 0
                tCol.NullText = ""
                .GridColumnStyles.Add(tCol)

                ' The style is read-only, so the Activo value changes only through the code in
                ' dgContratos_CurrentCellChanged.
                .ReadOnly = True
                .AllowSorting = False
                .RowHeadersVisible = False
            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lookup seeded with the typed text and showing the key column first; a chosen row puts its
    ''' key in txtClave and returns focus there.
    ''' </summary>
    Private Sub ayudaTrabajadoresByClave_()
        Try
            Dim drTrabajador As DataRow
            drTrabajador = Funciones.ayudaF4x_(
                                dtTRABAJADORES, _
                                txtClave.Text.Trim, _
                                "Catalogo trabajadores", _
                                "CLAVE_TRABAJADOR", "Clave", _
                                "nombre_completo", "Nombre", _
                                "", "", "", "" _
                        )
            If drTrabajador IsNot Nothing Then
                txtClave.Text = Trim(CStr(drTrabajador("CLAVE_TRABAJADOR")))
                txtClave.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the capture panel without saving anything.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlCaptura.Visible = False
        pnlCaptura.SendToBack()
    End Sub

    ''' <summary>
    ''' Builds a contract from the capture panel, inserts it, then closes the panel and rebinds the
    ''' grid.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        Try
            Dim mCONTRATO As New CLS_CONTRATOS
            With mCONTRATO
                .ClaveTrabajador = mTRABAJADOR.Clave
                .ClaveContrato = txtDocumento.Text
                .TipoDocumento = CStr(cmbTipoDoc.SelectedValue)
                .FechaInicial = dtpFechaInicial.Value
                ' The end date is parsed back from lblFechaFinal, which the date, duration and
                ' document handlers keep in sync with the start date and duration.
                .FechaFinal = CDate(lblFechaFinal.Text)
                ' CDbl before CInt accepts decimal text; for example "28.0" becomes 28 and "2.5"
                ' rounds to the even integer 2.
                .Duracion = CInt(CDbl(txtDuracion.Text))
            End With
            btnNuevo.Enabled = True
            ' If the insert fails, the catch shows the error and the panel stays open with the
            ' entered values.
            mCONTRATO.Insert()

            MessageBox.Show(
                "Contrato Registrado ", _
                "Presione el botón para continuar", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Information)

            pnlCaptura.Visible = False
            pnlCaptura.SendToBack()
            chkDetalle.Checked = False
            ' Rebinding also refreshes fecha_final_contrato_activo, so the next new contract
            ' starts after the contract just saved.
            GetContratosByTrabajador_(mTRABAJADOR.Clave.Trim)
        Catch ex As Exception
            MessageBox.Show("btnGuardar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub txtDocumento_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDocumento.KeyDown
        ' The document lookup uses the same lContinua guard as the worker lookup.
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaContratos_()
            lContinua = True
        End If
    End Sub

    Private Sub txtDocumento_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDocumento.DoubleClick
        lContinua = False
        ayudaContratos_()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Checks the document key against the contract catalog and sets up the document type, duration
    ''' and end date for it.
    ''' </summary>
    Private Sub txtDocumento_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDocumento.LostFocus
        Try
            If lContinua Then
                sbpMensaje.Text = ""
                If txtDocumento.Text.Trim <> String.Empty Then
                    Dim drContrato() As DataRow = dtCONTRATOS.Select("CLAVE_CONTRATO='" & txtDocumento.Text.Trim & "'")
                    If drContrato.Length > 0 Then
                        txtDocumento.Text = Trim(CStr(drContrato(0)("CLAVE_CONTRATO")))
                        lblDocumento.Text = Trim(CStr(drContrato(0)("descripcion")))
                        ' Document "03" fixes the type to combo index 2, locks the combo and hides
                        ' the duration and end date.
                        If txtDocumento.Text.Trim = "03" Then
                            cmbTipoDoc.SelectedIndex = 2
                            cmbTipoDoc.Enabled = False
                            txtDuracion.Visible = False
                            lblFechaFinal.Visible = False
                            Label14.Visible = False
                            Label15.Visible = False
                        Else
                            ' Document "01" selects type index 0 and moves the start date back one
                            ' day, once per capture; a start of day 31 becomes day 30.
                            If txtDocumento.Text.Trim = "01" Then
                                cmbTipoDoc.SelectedIndex = 0
                                If Not lInicioAjustado Then
                                    ' Changing the date here raises dtpFechaInicial_ValueChanged,
                                    ' which computes an end date with the old duration before the
                                    ' lines below compute it again.
                                    dtpFechaInicial.Value = dtpFechaInicial.Value.AddDays(-1)
                                    lInicioAjustado = True
                                End If
                            ElseIf txtDocumento.Text.Trim = "02" Then
                                cmbTipoDoc.SelectedIndex = 1
                            End If
                            cmbTipoDoc.Enabled = True
                            txtDuracion.Visible = True
                            ' Every valid non-"03" document resets the duration to 28, replacing
                            ' any value typed before.
                            txtDuracion.Text = 28
                            ' End date is the start date plus duration minus one day; a duration
                            ' of 28 adds 27 days, so a start on day 1 ends on day 28.
                            lblFechaFinal.Text = _
                                DateAdd( _
                                    DateInterval.Day, _
                                    IIf(Val(txtDuracion.Text) > 0.0, Val(txtDuracion.Text) - 1.0, 0), _
                                    dtpFechaInicial.Value _
                                ).ToShortDateString
                            lblFechaFinal.Visible = True
                            Label14.Visible = True
                            Label15.Visible = True
                        End If
                    Else
                        MessageBox.Show(
                        "Clave de contrato no existe", _
                        "Presione el botón para continuar", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)
                        txtDocumento.Text = ""
                        txtDocumento.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtDocumento_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lookup showing the description column first; the chosen key is put in txtDocumento and is
    ''' validated when the box loses focus.
    ''' </summary>
    Private Sub ayudaContratos_()
        Dim drContrato As DataRow
        drContrato = Funciones.ayudaF4x_(
                            dtCONTRATOS, _
                            txtDocumento.Text.Trim, _
                            "Catálogo de Contratos", _
                            "descripcion", "Descripcion", _
                            "CLAVE_CONTRATO", "Clave", _
                            "", "", "", "" _
                    )

        If drContrato IsNot Nothing Then txtDocumento.Text = Trim(CStr(drContrato("CLAVE_CONTRATO")))
    End Sub

    ''' <summary>
    ''' Clears the screen for the next worker and disables the actions until a worker is loaded.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        LimpiaCampos_()
        btnImprimir.Enabled = False
        btnBorrar.Enabled = False
        btnNuevo.Enabled = False
        chkDetalle.Checked = False
        txtClave.Focus()
    End Sub

    ''' <summary>
    ''' Keeps the end date in step with the start date, using the same start-plus-duration-minus-one
    ''' rule.
    ''' </summary>
    Private Sub dtpFechaInicial_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.ValueChanged
        lblFechaFinal.Text = _
            DateAdd( _
                DateInterval.Day, _
                IIf(Val(txtDuracion.Text) > 0.0, Val(txtDuracion.Text) - 1.0, 0), _
                dtpFechaInicial.Value _
            ).ToShortDateString
    End Sub

    ''' <summary>
    ''' After a Yes answer, deletes the selected contract by ID, recalculates the active status and
    ''' reloads the grid.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim boton As DialogResult
        boton = MessageBox.Show( _
                "¿Desea borrar este Contrato?", _
                "Seleccione una opción", _
                MessageBoxButtons.YesNo, _
                MessageBoxIcon.Question _
        )

        If boton = DialogResult.Yes Then
            Try
                Dim ID As Integer
                Dim ClaveContrato As String
                ID = CInt(dgContratos.Item(dgContratos.CurrentRowIndex, 0))
                ClaveContrato = CStr(dgContratos.Item(dgContratos.CurrentRowIndex, 1))
                Dim mCONTRATO As New CLS_CONTRATOS
                With mCONTRATO
                    .Id = ID
                End With
                mCONTRATO.Delete()
                ' Deleting a contract with key "07" turns btnNuevo back on if it had been turned
                ' off.
                If (ClaveContrato = "07") And (btnNuevo.Enabled = False) Then
                    btnNuevo.Enabled = True
                End If
                ' The status is recalculated before the grid is rebound so that the reloaded rows
                ' show the updated Activo values.
                CLS_CONTRATOS.ActualizaEstatusAfterDelete(txtClave.Text.Trim)
                GetContratosByTrabajador_(txtClave.Text.Trim)
                chkDetalle.Checked = False
                ' Replaces the end date set by GetContratosByTrabajador_ with the first row of the
                ' full contract list; this must come after the rebind, which also sets that field.
                Dim dtContratos As DataTable = CLS_CONTRATOS.GetContratosByTrabajadorAll(txtClave.Text.Trim)
                If dtContratos.Rows.Count > 0 Then
                    fecha_final_contrato_activo = CDate(dtContratos.Rows(0)("fecha_final"))
                Else
                    fecha_final_contrato_activo = Nothing
                End If
            Catch ex As Exception
                MessageBox.Show("btnBorrar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    Private Sub txtDuracion_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtDuracion.LostFocus
        ' Val gives 0 for text that is not numeric, so a blank, negative or non-numeric entry
        ' becomes 1 and the end date equals the start date.
        If Val(txtDuracion.Text) <= 0.0 Then txtDuracion.Text = "1"
        lblFechaFinal.Text = _
            DateAdd( _
                DateInterval.Day, _
                IIf(Val(txtDuracion.Text) > 0.0, Val(txtDuracion.Text) - 1.0, 0), _
                dtpFechaInicial.Value _
            ).ToShortDateString
    End Sub

    ''' <summary>
    ''' Rebinds the grid whenever the detail box changes.
    ''' </summary>
    Private Sub chkDetalle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDetalle.CheckedChanged
        GetContratosALL_()
    End Sub

    ''' <summary>
    ''' Binds all of the worker's contracts when the box is checked and only the current ones
    ''' otherwise; unlike GetContratosByTrabajador_, it leaves fecha_final_contrato_activo
    ''' unchanged.
    ''' </summary>
    Public Function GetContratosALL_()
        Dim dtContratos As DataTable
        If chkDetalle.Checked = True Then
            dtContratos = CLS_CONTRATOS.GetContratosByTrabajadorAll(txtClave.Text.Trim)
            dtContratos.DefaultView.AllowNew = False
        Else
            dtContratos = CLS_CONTRATOS.GetContratosByTrabajador(txtClave.Text.Trim)
            dtContratos.DefaultView.AllowNew = False
        End If
        dgContratos.DataSource = dtContratos
        If dtContratos.Rows.Count > 0 Then
            dgContratos.Select(0)
            btnImprimir.Enabled = True
            btnBorrar.Enabled = True
        Else
            btnImprimir.Enabled = False
            btnBorrar.Enabled = False
        End If
    End Function

    ''' <summary>
    ''' Clears the Activo check on every row and returns the ID of the last row that was
    ''' checked, or 0 when none was. All rows of the bound table are scanned. Leaves
    ''' lContinua2 False; the caller must set it back to True.
    ''' </summary>
    Public Function UnCheckDataGrid() As Integer
        lContinua2 = False
        Dim ClaveUnCheck As Integer
        ' The loop covers the DefaultView count of the bound table, which matches the visible row
        ' count because adding rows is blocked.
        For i As Integer = 0 To CType(dgContratos.DataSource, DataTable).DefaultView.Count - 1
            If dgContratos.Item(i, 9) = True Then
                dgContratos.Item(i, 9) = False
                ClaveUnCheck = CInt(dgContratos.Item(i, 0))
            End If
        Next
        Return ClaveUnCheck
    End Function

    ''' <summary>
    ''' Lookup opened with an empty seed so the whole worker list is shown, with the name column
    ''' first.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()
        Try
            Dim drTrabajador As DataRow
            drTrabajador = Funciones.ayudaF4x_(
                                dtTRABAJADORES, _
                                "", _
                                "Catálogo de Trabajadores", _
                                "nombre_completo", "Nombre", _
                                "CLAVE_TRABAJADOR", "Clave", _
                                 "", "", "", "" _
                        )
            If drTrabajador IsNot Nothing Then
                ' Only the text is set here; the key is validated when txtClave loses focus after
                ' lContinua is back to True.
                txtClave.Text = Trim(CStr(drTrabajador("CLAVE_TRABAJADOR")))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

End Class
