' Windows Forms screen that lists, captures, edits and deletes net-salary records for one company
' and payroll type, and opens child forms to calculate and to load records. On load it fills the
' company combo from the user's profile catalogue, which cascades to the worker, department and
' payroll-type tables, then to the current period and the net-salary grid; changing either combo
' reruns the part of that chain below it. One capture panel serves both new and edit modes: it
' looks up the worker in the cached active-worker table, fills salary, department, position and
' photo, and on save writes through the shared CLS_NETOS instance as an insert or an update
' depending on operacion. Saving, deleting and loading all end by reloading the grid through
' GetCatalogoSueldosNetos, while the flags lContinua and lContinua2 hold back lookups and reloads
' during help dialogs and the initial binding.
Imports System.Data.OleDb
Imports MinetraPresentation.v5._2._3._0
Imports Procnasa.v5._2._3._0
Imports LORVAVEX.PROCNASA
Namespace ZALBENO.CALCULO
Public Class NC590020
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Single instance created on load and reused for every read, insert, update and delete, so the
    ''' properties set in btnGuardar_Click stay on it between saves.
    ''' </summary>
    Private mNETOS As CLS_NETOS
    Private mTRABAJADOR As CLS_TRABAJADOR
    ''' <summary>
    ''' Active workers of the selected company, reloaded on each company change; both the key lookup
    ''' on lost focus and the F4 help search this cached table instead of querying again.
    ''' </summary>
    Private dtTRABAJADORES As DataTable
    Private dtEMPRESAS As DataTable
    Private dtTIPONOMINA As DataTable
    ''' <summary>
    ''' Current grid contents; ValidaCampos also searches it to detect a worker who is already
    ''' captured, and btnCalcular_Click hands this same table to the calculation form.
    ''' </summary>
    Private dtNETOS As DataTable
    Private dtDEPTOS As DataTable
    Private dtPUESTOS As DataTable
    ''' <summary>
    ''' When False, the lost-focus lookup is skipped; it is lowered only while the worker help is
    ''' open, so moving focus into the help does not validate a half-typed key.
    ''' </summary>
    Private lContinua As Boolean = True
    ''' <summary>
    ''' Stays False until SetCatalogosGenerales has bound the combos, so selection-change events
    ''' raised during that binding do not trigger reloads; after that point it is never reset.
    ''' </summary>
    Private lContinua2 As Boolean = False
    ''' <summary>
    ''' "N" while the panel is in new mode and "E" in edit mode; btnGuardar_Click inserts only for
    ''' "N" and updates for any other value.
    ''' </summary>
    Private operacion As String
    Private _filtroempresa As String
    Private _filtroNomina As String
    Private mPERIODO As CLS_PERIODO

#Region " Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub
#End Region

    ''' <summary>
    ''' The grid style has to exist before SetCatalogosGenerales binds data to the grid, and mNETOS
    ''' has to exist before GetCatalogoSueldosNetos uses it, so these steps must stay in this order.
    ''' </summary>
    Private Sub NC590020_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mNETOS = New CLS_NETOS
        LimpiaCampos()
        pnlCaptura.Visible = False
        SetTableStyleG_()
        SetCatalogosGenerales()
    End Sub

    Private Sub SetCatalogosGenerales()
        ' If no companies come back, nothing below the combo is loaded and the grid stays empty,
        ' but lContinua2 is still raised at the end.
        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtEMPRESAS Is Nothing Then
            If dtEMPRESAS.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtEMPRESAS
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                ' Called explicitly because lContinua2 is still False here, so the combo's own
                ' change event does not load the company data.
                FiltraPorEmpresa()
            End If
        End If
        lContinua2 = True
    End Sub


    Private Sub FiltraPorEmpresa()
        ' The chosen company key is stored here and reused by every later query, save and child
        ' form, so it has to be set before GetCatalogoSueldosNetos runs.
        _filtroempresa = CType(cmbEmpresa.SelectedValue, String)
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresActivosPorEmpresa(gUSUARIO.Login.Trim, _filtroempresa.Trim)
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login.Trim, _filtroempresa.Trim)
        dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, _filtroempresa.Trim)
        If Not dtTIPONOMINA Is Nothing Then
            If dtTIPONOMINA.Rows.Count > 0 Then
                cmbNomina.DataSource = dtTIPONOMINA
                cmbNomina.DisplayMember = "descripcion"
                cmbNomina.ValueMember = "CLAVE_NOMINA"
                cmbNomina.SelectedIndex = 0
            End If
        End If
        ' Runs even when no payroll types were returned; in that case it uses whatever cmbNomina
        ' currently has selected.
        GetCatalogoSueldosNetos()
    End Sub

    ''' <summary>
    ''' Reads the current period for the selected payroll and company, shows its key and dates, then
    ''' loads the grid; lblPeriodo is later read back as the period key for the worker concept query
    ''' in the lost-focus handler.
    ''' </summary>
    Public Sub GetCatalogoSueldosNetos()
        mPERIODO = CLS_PERIODO.GetPeriodoActualEmpresaByEspecial(CType(cmbNomina.SelectedValue, String), _filtroempresa.Trim)
        lblPeriodo.Text = mPERIODO.Clave.Trim
        lblFechaInicio.Text = mPERIODO.FechaInicial.ToShortDateString
        lblFechaFinal.Text = mPERIODO.FechaFinal.ToShortDateString
        _filtroNomina = CType(cmbNomina.SelectedValue, String)


        dtNETOS = mNETOS.GetCatalogoSueldosNetosG(_filtroempresa.Trim, _filtroNomina.Trim)
        ' Edit, delete and calculate are enabled only when there is at least one row, so those
        ' handlers can assume a current grid row exists.
        If dtNETOS.Rows.Count > 0 Then
            dgDatos.DataSource = dtNETOS
            btnCalcular.Enabled = True
            btnEditar.Enabled = True
            btnBorrar.Enabled = True
            ' Selects the first row so that a current row is always highlighted after each reload.
            dgDatos.Select(0)
        Else
            btnCalcular.Enabled = False
            btnEditar.Enabled = False
            btnBorrar.Enabled = False

            dgDatos.DataSource = Nothing
        End If
    End Sub

    Private Sub NC590020_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter behaves like Tab and moves focus forward, which lets the capture fields be
            ' filled using only the keyboard.
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Pins the current cell to the first column and selects the whole row, so a click anywhere
    ''' highlights the full record and CurrentRowIndex is the row that edit and delete act on.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myCell As DataGridCell
        myCell.RowNumber = dgDatos.CurrentRowIndex
        myCell.ColumnNumber = 0
        dgDatos.CurrentCell = myCell
        dgDatos.Select(myCell.RowNumber)
    End Sub

    Private Sub txtClaveTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.F4 Then
            ' Lowered around the help call so that the LostFocus raised when the help takes focus
            ' does not run the lookup; it is restored once the help closes.
            lContinua = False
            ayudaTrabajadores_()
            lContinua = True
        End If
    End Sub

    ''' <summary>
    ''' Validates the typed key against the cached active workers, fills the panel from the worker
    ''' record, and then overrides the amounts with the worker's concept totals for the current
    ''' period. btnEditar_Click also calls this method directly to reload the panel.
    ''' </summary>
    Private Sub txtClaveTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.LostFocus

        Dim drTRABAJADOR() As DataRow
        Dim dSUELDO_MENSUAL As Double
        Dim dTOTAL_PERCEP As Double
        Dim dTOTAL_DEDU As Double
        Dim Sueldos As DataTable

        Try
            If lContinua Then
                If txtClaveTrabajador.Text.Trim <> String.Empty Then
                    ' The key is placed inside quotes in a DataTable filter expression, so the
                    ' match is an exact string comparison on the trimmed text.
                    drTRABAJADOR = dtTRABAJADORES.Select("CLAVE_TRABAJADOR ='" & txtClaveTrabajador.Text.Trim & "'")
                    If drTRABAJADOR.Length > 0 Then
                        ' Sets department, position, daily salary, photo and a 30-day monthly
                        ' salary; lines below then overwrite the monthly salary with the concept
                        ' query result.
                        LoadTrabajador(txtClaveTrabajador.Text.Trim)
                        lblNombre.Text = Trim(drTRABAJADOR(0).Item("nombre_completo"))
                        Sueldos = CLS_TRABAJADOR.GetConceptosTrab(_filtroempresa.Trim, CType(cmbNomina.SelectedValue, String), txtClaveTrabajador.Text.Trim, lblPeriodo.Text.Trim)
                        ' When no concept row comes back the three totals keep their default of
                        ' zero, so the salary, net and other amounts all appear as 0.00.
                        If Not Sueldos Is Nothing AndAlso Sueldos.Rows.Count > 0 Then
                            dTOTAL_PERCEP = Sueldos.Rows(0)("TotalPERC")
                            dTOTAL_DEDU = Sueldos.Rows(0)("TotalDEDU")
                            dSUELDO_MENSUAL = Sueldos.Rows(0)("SueldoMensual")
                        End If
                        txtSueldoMensual.Text = Format(dSUELDO_MENSUAL, "#,##0.00")
                        ' Net amount starts equal to the monthly salary; the user can change it
                        ' before saving.
                        txtImporteNeto.Text = Format(dSUELDO_MENSUAL, "#,##0.00")
                        txtOtrasPercepciones.Text = Format(dTOTAL_PERCEP, "#,##0.00")
                        txtOtrasDeducciones.Text = Format(dTOTAL_DEDU, "#,##0.00")
                    Else
                        ' An unknown key clears the whole panel and returns focus to the key
                        ' field, so no values from an earlier worker stay on screen.
                        MessageBox.Show("La clave de trabajador no existe o esta de baja", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        LimpiaCampos()
                        txtClaveTrabajador.Focus()
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("txtClaveTrabajador_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub txtClaveTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        lContinua = False
        ayudaTrabajadores_()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Filters keystrokes in the amount fields through NumerosMonto; a returned 0 marks the key as
    ''' handled so it never reaches the textbox.
    ''' </summary>
    Private Sub txts_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        KeyAscii = NumerosMonto(KeyAscii, CType(sender, TextBox).Text)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Opens the calculation form modally, passing the company and payroll names for display, their
    ''' keys, and the current grid table.
    ''' </summary>
    Private Sub btnCalcular_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCalcular.Click
        Dim FrmNC600011 As NC600011
        Try
            ' This form is disabled while the dialog is open and re-enabled in Finally, so it is
            ' not left disabled even when the dialog throws.
            Me.Enabled = False
            FrmNC600011 = New NC600011
            FrmNC600011.txtEmpresa.Text = cmbEmpresa.Text.Trim
            FrmNC600011.txtNomina.Text = cmbNomina.Text.Trim
            FrmNC600011.DTSueldosNetos = dtNETOS
            FrmNC600011.ClaveEmpresa = _filtroempresa.Trim
            FrmNC600011.ClaveNomina = _filtroNomina.Trim
            FrmNC600011.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnCalcular_Click : " & ex.Message)
        Finally
            Me.Enabled = True
            ' Checked for Nothing because the variable is still unset when the constructor itself
            ' fails.
            If Not FrmNC600011 Is Nothing Then FrmNC600011.Dispose()
        End Try
    End Sub

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        ' Clearing also re-enables the key field, which edit mode disables.
        LimpiaCampos()
        txtClaveTrabajador.Focus()
        operacion = "N"
    End Sub

    ''' <summary>
    ''' Opens the panel on the selected grid row with the key locked, reruns the worker lookup, then
    ''' fills the amounts from the grid row.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtClaveTrabajador.Enabled = False
        ' Values are read by column position; with the order added in SetTableStyleG_, 1 is
        ' CLAVE_TRABAJADOR, 3 sueldo_neto, 4 sueldo_mensual, 6 percepciones and 7 Deducciones.
        txtClaveTrabajador.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 1)
        ' Set explicitly so that the direct call below always runs the lookup, whatever state the
        ' flag was left in.
        lContinua = True
        txtClaveTrabajador_LostFocus(sender, e)
        ' OrElse stops the Double conversion of an empty string; the grid's stored salary is used
        ' only when the lookup produced none or zero.
        If txtSueldoMensual.Text = String.Empty OrElse CType(txtSueldoMensual.Text, Double) = 0 Then
            txtSueldoMensual.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 4)
        End If
        ' These overwrite the concept totals just loaded by the lookup, so editing shows the
        ' stored record's amounts rather than the recalculated ones.
        txtOtrasPercepciones.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 6)
        txtOtrasDeducciones.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 7)
        txtImporteNeto.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 3)
        txtSueldoMensual.Focus()
        operacion = "E"
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim lID_SUELDO_NETO As Integer
        Try
            Dim _dialog_r As DialogResult
            _dialog_r = MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If _dialog_r = DialogResult.Yes Then
                ' Column 0 holds the record ID; it is hidden by its zero width but is still
                ' readable by position.
                lID_SUELDO_NETO = CType(dgDatos.Item(dgDatos.CurrentRowIndex, 0), Integer)
                mNETOS.DeleteSueldoNetoG(lID_SUELDO_NETO)
                ' Reloading after the delete also turns off the edit, delete and calculate buttons
                ' when the last row is gone.
                GetCatalogoSueldosNetos()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Saves only after ValidaCampos passes. On an exception the panel stays open with its values,
    ''' because hiding and reloading come after the insert or update call.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        If ValidaCampos() Then
            Try
                With mNETOS
                    .ClaveTrabajador = txtClaveTrabajador.Text.Trim
                    ' The text fields go straight to Double; validation only checks for non-empty
                    ' text, and a value that will not convert throws and is reported by the Catch
                    ' below.
                    .SueldoMensualUSD = CType(txtSueldoMensual.Text.Trim, Double)
                    .OtrasPercepciones = CType(txtOtrasPercepciones.Text.Trim, Double)
                    .OtrasDeducciones = CType(txtOtrasDeducciones.Text.Trim, Double)
                    .ImporteNeto = CType(txtImporteNeto.Text.Trim, Double)
                    .CveEmpresa = _filtroempresa.Trim
                    If operacion = "N" Then
                        .InsertSueldoNetoG()
                    Else
                        .UpdateSueldoNetoG()
                    End If
                End With
                ' Hides the panel and reloads so the grid shows the saved values.
                pnlCaptura.SendToBack()
                pnlCaptura.Visible = False
                dgDatos.Focus()
                GetCatalogoSueldosNetos()
            Catch ex As Exception
                MessageBox.Show("btnGuardar_Click : " & ex.Message)
            End Try
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Unlike a save, cancelling does not reload the grid, and it clears the fields so the next
        ' new entry starts empty.
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        dgDatos.Focus()
        LimpiaCampos()
    End Sub

    ''' <summary>
    ''' Builds an alternative grid layout on tsNetos with USD salary, net, other amounts and
    ''' exchange-rate columns; the columns are matched to the data by MappingName.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            With tsNetos
                Dim tbcColumna As DataGridTextBoxColumn
                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "ID"
                tbcColumna.HeaderText = "Id"
                tbcColumna.Alignment = HorizontalAlignment.Left
                ' Width 0 hides the ID column while keeping it in the style, so it can still be
                ' read by position.
                tbcColumna.Width = 0
                tbcColumna.NullText = ""
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "CLAVE_TRABAJADOR"
                tbcColumna.HeaderText = "Clave"
                tbcColumna.Alignment = HorizontalAlignment.Center
                tbcColumna.Width = 50
                tbcColumna.NullText = ""
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "nombre_completo"
                tbcColumna.HeaderText = "Nombre"
                tbcColumna.Alignment = HorizontalAlignment.Left
                tbcColumna.Width = 200
                tbcColumna.NullText = ""
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "CLAVE_DEPTO"
                tbcColumna.HeaderText = "Depto"
                tbcColumna.Alignment = HorizontalAlignment.Center
                tbcColumna.Width = 50
                tbcColumna.NullText = ""
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "nombre_depto"
                tbcColumna.HeaderText = "Nombre Depto"
                tbcColumna.Alignment = HorizontalAlignment.Left
                tbcColumna.Width = 100
                tbcColumna.NullText = ""
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "CLAVE_PUESTO"
                tbcColumna.HeaderText = "Puesto"
                tbcColumna.Alignment = HorizontalAlignment.Center
                tbcColumna.Width = 50
                tbcColumna.NullText = ""
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "nombre_puesto"
                tbcColumna.HeaderText = "Nombre Puesto"
                tbcColumna.Alignment = HorizontalAlignment.Left
                tbcColumna.Width = 100
                tbcColumna.NullText = ""
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "sueldo_mensual_USD"
                tbcColumna.HeaderText = "Sueldo USD"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                ' NullText 0 makes a null amount display as 0 instead of a blank.
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "neto_dias_USD"
                tbcColumna.HeaderText = "Neto USD"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "otras_percepciones"
                tbcColumna.HeaderText = "O. Perc."
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "otras_deducciones"
                tbcColumna.HeaderText = "O. Deduc."
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "importe_neto"
                tbcColumna.HeaderText = "Importe Neto"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "tipo_cambio"
                tbcColumna.HeaderText = "Tipo Cambio"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                ' The exchange rate is shown with four decimals, while every other amount uses
                ' two.
                tbcColumna.Format = "###,##0.0000"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "sueldo_diario"
                tbcColumna.HeaderText = "Sueldo Diario"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the layout used on load: hidden ID, key and name, followed by ten two-decimal amount
    ''' columns. The order in which columns are added here sets the positions that btnEditar_Click
    ''' and btnBorrar_Click read from.
    ''' </summary>
    Private Sub SetTableStyleG_()
        Try
            With tsNetos
                Dim tbcColumna As DataGridTextBoxColumn
                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "ID"
                tbcColumna.HeaderText = "Id"
                tbcColumna.Alignment = HorizontalAlignment.Left
                tbcColumna.Width = 0
                tbcColumna.NullText = ""
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "CLAVE_TRABAJADOR"
                tbcColumna.HeaderText = "Clave"
                tbcColumna.Alignment = HorizontalAlignment.Center
                tbcColumna.Width = 50
                tbcColumna.NullText = ""
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "nombre_completo"
                tbcColumna.HeaderText = "Nombre"
                tbcColumna.Alignment = HorizontalAlignment.Left
                tbcColumna.Width = 200
                tbcColumna.NullText = ""
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "sueldo_neto"
                tbcColumna.HeaderText = "Sueldo Neto"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "sueldo_mensual"
                tbcColumna.HeaderText = "Sueldo Ordinario"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "sueldo_diario"
                tbcColumna.HeaderText = "Sueldo Diario"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "percepciones"
                tbcColumna.HeaderText = "Percepciones"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "Deducciones"
                tbcColumna.HeaderText = "Deducciones"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "Ingreso_Mensual"
                tbcColumna.HeaderText = "Ingreso Mensual"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "impuesto"
                tbcColumna.HeaderText = "Impuesto"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "concepto_50"
                tbcColumna.HeaderText = "Concepto 50"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "impuesto_c50"
                tbcColumna.HeaderText = "Impuesto 50"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                tbcColumna = New DataGridTextBoxColumn()
                tbcColumna.MappingName = "diferencia_netos"
                tbcColumna.HeaderText = "Diferentes"
                tbcColumna.Alignment = HorizontalAlignment.Right
                tbcColumna.Width = 80
                tbcColumna.NullText = 0
                tbcColumna.Format = "###,###,##0.00"
                .GridColumnStyles.Add(tbcColumna)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyleG_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the fields in a fixed order and stops at the first failure, showing a message and
    ''' focusing that field; the duplicate-worker check is skipped in edit mode because the record
    ''' being edited is already in the grid.
    ''' </summary>
    Public Function ValidaCampos() As Boolean
        Dim DrCheckedTrabajador() As DataRow

        ' Looks up the typed key in the current grid table; a match counts as a duplicate only
        ' when operacion is "N".
        DrCheckedTrabajador = dtNETOS.Select("CLAVE_TRABAJADOR = '" & txtClaveTrabajador.Text.Trim & "'")

        If txtClaveTrabajador.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Clave del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtClaveTrabajador.Focus()
            Return False
        ElseIf DrCheckedTrabajador.Length > 0 And operacion = "N" Then
            MessageBox.Show("El Trabajador ya se encuentra Capturado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' A duplicate clears the whole panel, not just the key field.
            LimpiaCampos()
            txtClaveTrabajador.Focus()
            Return False
        ElseIf txtSueldoMensual.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar el Sueldo Mensual USD", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtSueldoMensual.Focus()
            Return False
        ElseIf txtOtrasPercepciones.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar Otras Percepciones", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtOtrasPercepciones.Focus()
            Return False
        ElseIf txtOtrasDeducciones.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar Otras Deducciones", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtOtrasDeducciones.Focus()
            Return False
        ElseIf txtImporteNeto.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar Importe Neto", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtImporteNeto.Focus()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the panel to its blank state and unlocks the key field that edit mode disables; the
    ''' three other amounts default to "0" so they pass validation when left untouched.
    ''' </summary>
    Public Sub LimpiaCampos()
        txtClaveTrabajador.Enabled = True
        txtSueldoMensual.Text = ""
        txtOtrasPercepciones.Text = "0"
        txtOtrasDeducciones.Text = "0"
        txtImporteNeto.Text = "0"
        txtClaveTrabajador.Text = ""
        lblNombre.Text = ""
        lblClaveDepto.Text = ""
        lblDescDepto.Text = ""
        lblClavePuesto.Text = ""
        lblDescPuesto.Text = ""
        lblSueldoDiario.Text = ""
        picFoto.Image = Nothing
    End Sub

    ''' <summary>
    ''' Returns the key code to accept or 0 to reject. Backspace (8) and digits pass, and a point
    ''' passes only when the text has none yet. For example, with text "12" a "." is accepted, but
    ''' with "12.5" it stays rejected because the digit test already set 0.
    ''' </summary>
    Public Function NumerosMonto(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            NumerosMonto = Keyascii
        Else
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                NumerosMonto = 0
            Else
                NumerosMonto = Keyascii
            End If
            Select Case Keyascii

                Case Asc(".")
                    If InStr(texto, ".") = 0 Then
                        NumerosMonto = Keyascii
                    End If

            End Select
        End If
    End Function

    ''' <summary>
    ''' Opens the shared F4 help over the cached active workers, starting from the typed key; if
    ''' nothing is chosen the key text stays as it was.
    ''' </summary>
    Public Sub ayudaTrabajadores_()
        Dim ayuda As DataRow
        Try
            ayuda = Funciones.ayudaF4x_(dtTRABAJADORES, txtClaveTrabajador.Text.Trim, "Trabajadores Activos", "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")
            If Not ayuda Is Nothing Then
                ' Focus is set while lContinua is still False, so the lookup happens later, when
                ' focus next leaves the key field.
                txtClaveTrabajador.Text = Trim(ayuda("CLAVE_TRABAJADOR"))
                txtClaveTrabajador.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the basic worker record and fills department, position, daily salary and photo. The
    ''' monthly salary is derived as daily times 30, for example 250.00 × 30 = 7500.00, and
    ''' formatted without a thousands separator.
    ''' </summary>
    Private Sub LoadTrabajador(ByVal ClaveTrabajador As String)

        Try
            mTRABAJADOR = New CLS_TRABAJADOR
            mTRABAJADOR.Clave = ClaveTrabajador
            mTRABAJADOR.LoadKardexBasico()
            With mTRABAJADOR
                Dim lPeriodos As Integer
                Dim dSueldoMensual As Double
                lblClaveDepto.Text = .ClaveDepartamento.Trim
                lblClavePuesto.Text = .ClavePuesto.Trim
                lblSueldoDiario.Text = Format(.SueldoDiario, "###,##0.00")
                lPeriodos = 30
                dSueldoMensual = .SueldoDiario * lPeriodos
                txtSueldoMensual.Text = Format(dSueldoMensual, "#####0.00")
                picFoto.Image = .GetFotografia
            End With
            ' Must run after the department and position labels are set, because it reads their
            ' keys from those labels.
            SetDescripcionesFromCatalgoos()

        Catch ex As Exception
            MessageBox.Show("LoadTrabajador : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Resolves the department name from the cached company departments and the position name from
    ''' a position catalogue queried for that department; a key with no match leaves its description
    ''' blank.
    ''' </summary>
    Private Sub SetDescripcionesFromCatalgoos()
        Dim drDEPTO() As DataRow
        Dim drPUESTO() As DataRow
        Dim sDescDepto As String = ""
        Dim sDescPuesto As String = ""

        Try
            ' Positions are fetched per department each time a worker loads, so dtPUESTOS only
            ' ever holds the current worker's department.
            dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosDeptoPfl(gUSUARIO.Login.Trim, _filtroempresa.Trim, lblClaveDepto.Text.Trim)
            drDEPTO = dtDEPTOS.Select("CLAVE_DEPTO='" & lblClaveDepto.Text.Trim & "'")
            If drDEPTO.Length > 0 Then sDescDepto = drDEPTO(0).Item("nombre_depto")

            drPUESTO = dtPUESTOS.Select("CLAVE_PUESTO='" & lblClavePuesto.Text.Trim & "'")
            If drPUESTO.Length > 0 Then sDescPuesto = drPUESTO(0).Item("nombre_puesto")

            lblDescDepto.Text = sDescDepto
            lblDescPuesto.Text = sDescPuesto

        Catch ex As Exception
            MessageBox.Show("SetDescripcionesFromCatalgoos : " & ex.Message)
        End Try
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' A company change reloads workers, departments, payroll types and the grid; the guard
        ' ignores the events raised during the initial binding.
        If Me.lContinua2 Then Me.FiltraPorEmpresa()
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If Me.lContinua2 Then
            ' A payroll change keeps the company data and only reloads the period and the grid.
            Me.GetCatalogoSueldosNetos()
        End If
    End Sub

    ''' <summary>
    ''' Opens the load form for the current company modally, then reloads the grid however that form
    ''' closed, so any rows it added show up immediately.
    ''' </summary>
    Private Sub btnCarga_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCarga.Click
        Dim FrmNC590011 As NC590011
        Try
            Me.Enabled = False
            FrmNC590011 = New NC590011
            FrmNC590011.CveEmpresa = _filtroempresa.Trim
            FrmNC590011.ShowDialog()
            GetCatalogoSueldosNetos()

        Catch ex As Exception
            MessageBox.Show("btnCarga_Click : " & ex.Message)
        Finally
            Me.Enabled = True
            If Not FrmNC590011 Is Nothing Then FrmNC590011.Dispose()
        End Try
    End Sub
End Class
End Namespace
