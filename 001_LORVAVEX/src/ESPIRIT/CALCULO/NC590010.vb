' Maintains one salary record per worker: monthly USD salary, other perceptions, other deductions
' and net amount, for the chosen company and payroll type. On load the grid columns are styled and
' the user's companies are loaded. Choosing a company loads its active workers, departments and
' payroll types, and then the records for the selected payroll type. New and edit share one
' capture panel: the operacion flag set when it opens decides whether btnGuardar inserts or
' updates through the shared mNETOS object, and then the grid is reloaded. Two flags gate events:
' lContinua2 blocks combo reloads until the first catalog load ends, and lContinua stops the
' worker lookup while the F4 help is open.
Imports System.Data
Imports System.Data.SqlClient

Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ESPIRIT

Namespace ESPIRIT.CALCULO
''' <summary>
''' Form for capturing and listing worker salary records, plus entry points to a calculation form
''' (NC600010) and a load form (NC590011).
''' </summary>
Public Class NC590010

    Inherits System.Windows.Forms.Form
    'OBJETOS
    Private mNETOS As CLS_NETOS
    ''' <summary>
    ''' Replaced with a new instance every time LoadTrabajador runs, so it always holds the most
    ''' recently looked-up worker.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    'TABLAS
    Private dtTRABAJADORES As DataTable
    Private dtEMPRESAS As DataTable
    Private dtTIPONOMINA As DataTable
    ''' <summary>
    ''' Source of the grid. ValidaCampos also uses it to catch duplicates, and it is handed to
    ''' NC600010 as it stands.
    ''' </summary>
    Private dtNETOS As DataTable
    ''' <summary>
    ''' Loaded once per company in FiltraPorEmpresa and searched by department key when a worker is
    ''' shown.
    ''' </summary>
    Private dtDEPTOS As DataTable
    ''' <summary>
    ''' Reloaded for the worker's department on every lookup, because positions are fetched per
    ''' department.
    ''' </summary>
    Private dtPUESTOS As DataTable
    'BANDERAS
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' False until SetCatalogosGenerales finishes, so SelectedIndexChanged events raised while the
    ''' combos are first bound do not start reloads early.
    ''' </summary>
    Dim lContinua2 As Boolean = False
    'VARIABLES
    Dim operacion As String
    ''' <summary>
    ''' Key of the selected company, taken from cmbEmpresa.SelectedValue. Every later query, save
    ''' and child form uses it.
    ''' </summary>
    Dim _filtroempresa As String
    ''' <summary>
    ''' Payroll type key from cmbNomina. Nothing when that combo has no data source.
    ''' </summary>
    Dim _filtroNomina As String

    ''' <summary>
    ''' Order matters. mNETOS must exist before SetCatalogosGenerales, because that chain ends in
    ''' GetCatalogoSueldosNetos. Table styles are added before any data is bound.
    ''' </summary>
    Private Sub NC590010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mNETOS = New CLS_NETOS

        LimpiaCampos()
        pnlCaptura.Visible = False

        SetTableStyle_()

        SetCatalogosGenerales()

    End Sub

    Private Sub SetCatalogosGenerales()
        ' Only the companies allowed for the logged-in user are returned.
        dtEMPRESAS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtEMPRESAS IsNot Nothing AndAlso dtEMPRESAS.Rows.Count > 0 Then
            With cmbEmpresa
                .DataSource = dtEMPRESAS
                .DisplayMember = "nombre_compania"
                .ValueMember = "CLAVE_COMPANIA"
                ' Setting the index raises SelectedIndexChanged, but lContinua2 is still False on
                ' the first load, so the filter is applied explicitly on the next line.
                .SelectedIndex = 0
            End With
            FiltraPorEmpresa()
        End If
        ' Set even when no company came back, so later combo changes always trigger reloads.
        lContinua2 = True
    End Sub

    Private Sub FiltraPorEmpresa()
        ' SelectedValue is the CLAVE_COMPANIA of the chosen row, because of the ValueMember set in
        ' SetCatalogosGenerales.
        _filtroempresa = cmbEmpresa.SelectedValue

        ' Active workers of the company. The key lookup and the F4 help both search this table.
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresActivosPorEmpresa(gUSUARIO.Login.Trim, _filtroempresa.Trim)
        dtDEPTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login.Trim, _filtroempresa.Trim)
        dtTIPONOMINA = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, _filtroempresa.Trim)

        If dtTIPONOMINA IsNot Nothing AndAlso dtTIPONOMINA.Rows.Count > 0 Then
            With cmbNomina
                .DataSource = dtTIPONOMINA
                .DisplayMember = "descripcion"
                .ValueMember = "CLAVE_NOMINA"
                .SelectedIndex = 0
            End With
        Else
            ' Unbinding makes SelectedValue Nothing, which GetCatalogoSueldosNetos treats as "no
            ' payroll type": it clears the grid and disables the buttons.
            cmbNomina.DataSource = Nothing
        End If

        ' Called explicitly so the grid matches the new company even if rebinding cmbNomina raised
        ' no change event.
        GetCatalogoSueldosNetos()
    End Sub

    ''' <summary>
    ''' Loads the records for the current company and payroll type. Calculate, edit and delete are
    ''' enabled only when at least one row exists, so those actions always have a current grid row
    ''' to read.
    ''' </summary>
    Public Sub GetCatalogoSueldosNetos()
        _filtroNomina = cmbNomina.SelectedValue
        If _filtroNomina Is Nothing Then
            btnCalcular.Enabled = False
            btnEditar.Enabled = False
            btnBorrar.Enabled = False
            dgDatos.DataSource = Nothing
            Return
        End If
        ' The result is used without a null check, so the catalog call is expected to return a
        ' table, possibly empty.
        dtNETOS = mNETOS.GetCatalogoSueldosNetos(_filtroempresa.Trim, _filtroNomina.Trim)
        If dtNETOS.Rows.Count > 0 Then
            dgDatos.DataSource = dtNETOS
            btnCalcular.Enabled = True
            btnEditar.Enabled = True
            btnBorrar.Enabled = True
            ' Highlights the first row so edit and delete have a visible target right away.
            dgDatos.Select(0)
        Else
            btnCalcular.Enabled = False
            btnEditar.Enabled = False
            btnBorrar.Enabled = False
            dgDatos.DataSource = Nothing
        End If
    End Sub

    Private Sub NC590010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, as Tab does.
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Forces the current cell to column 0 of the clicked row and selects the whole row, so the
    ''' grid acts as a row picker and not a cell editor.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim C As DataGridCell
        C.RowNumber = dgDatos.CurrentRowIndex
        C.ColumnNumber = 0
        dgDatos.CurrentCell = C
        dgDatos.Select(C.RowNumber)
    End Sub

    Private Sub txtClaveTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.F4 Then
            ' lContinua is cleared while the help runs, so the LostFocus raised when the help
            ' window takes focus does not validate a half-typed key.
            lContinua = False
            ayudaTrabajadores_()
            lContinua = True
        End If
    End Sub

    ''' <summary>
    ''' Looks up the typed key among the company's active workers. On a match it loads the worker's
    ''' details and name. Otherwise it warns, clears the panel and returns focus to the key. An
    ''' empty key is ignored, so the user can leave the field blank.
    ''' </summary>
    Private Sub txtClaveTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.LostFocus
        Try
            Dim dr() As DataRow

            If lContinua Then
                If txtClaveTrabajador.Text.Trim <> String.Empty Then
                    ' Single quotes are doubled so a key containing an apostrophe stays inside the
                    ' DataTable.Select string literal and does not break the filter syntax.
                    dr = dtTRABAJADORES.Select("CLAVE_TRABAJADOR ='" + txtClaveTrabajador.Text.Trim.Replace("'", "''") + "'")
                    If dr.Length > 0 Then
                        ' LoadTrabajador overwrites the monthly USD salary with 30 times the daily
                        ' salary. btnEditar counts on this running before it decides whether to
                        ' keep the stored value.
                        LoadTrabajador(txtClaveTrabajador.Text.Trim)
                        lblNombre.Text = Trim(dr(0)("nombre_completo"))
                    Else
                        MessageBox.Show("La clave de trabajador no existe o esta de baja", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' The key is cleared too, so an unknown key cannot stay in the box and be
                        ' saved.
                        LimpiaCampos()
                        txtClaveTrabajador.Focus()
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("txtClaveTrabajador_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking the key box opens the same worker help as F4, with the same lContinua guard.
    ''' </summary>
    Private Sub txtClaveTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        lContinua = False
        ayudaTrabajadores_()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Passes each keystroke of an amount box through NumerosMonto. A result of 0 marks the key as
    ''' handled, so the character is discarded.
    ''' </summary>
    Private Sub txts_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim v As Short
        v = Asc(e.KeyChar)
        v = NumerosMonto(v, CType(sender, TextBox).Text)

        If v = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Opens the calculation form modally with the display names, both keys and the loaded table.
    ''' This form stays disabled while it is open, and Finally re-enables it and disposes the child
    ''' even if an error occurs.
    ''' </summary>
    Private Sub btnCalcular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalcular.Click
        Dim frm As NC600010 = Nothing

        Try
            Me.Enabled = False

            frm = New NC600010

            frm.txtEmpresa.Text = cmbEmpresa.Text.Trim
            frm.txtNomina.Text = cmbNomina.Text.Trim

            frm.DTSueldosNetos = dtNETOS
            frm.ClaveEmpresa = _filtroempresa.Trim
            frm.ClaveNomina = _filtroNomina.Trim

            frm.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("btnCalcular_Click : " & ex.Message)
        Finally
            Me.Enabled = True
            If frm IsNot Nothing Then
                frm.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' "N" makes btnGuardar insert and makes ValidaCampos reject a worker who already has a record.
    ''' </summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtClaveTrabajador.Focus()
        operacion = "N"
    End Sub

    ''' <summary>
    ''' The edit panel locks the key box and fills it from the selected row. It then runs the
    ''' LostFocus handler directly to reload the worker details. The grid indexes follow the order
    ''' of column styles in SetTableStyle_: 1 is the key, 7 the monthly USD salary, 9 to 11
    ''' perceptions, deductions and net amount.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()

        txtClaveTrabajador.Enabled = False

        txtClaveTrabajador.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 1)
        ' Ensures the direct call below really runs the lookup, even if a help dialog left the
        ' flag in any state.
        lContinua = True
        txtClaveTrabajador_LostFocus(sender, e)

        ' The stored salary is used only when the lookup gave nothing or zero. For example, a
        ' daily salary of 0 yields "0.00", CDbl gives 0, and the grid value is taken. A daily
        ' salary of 100 yields 3000.00, which is kept over the stored amount.
        If txtSueldoMensualUSD.Text = String.Empty OrElse CDbl(txtSueldoMensualUSD.Text) = 0 Then
            txtSueldoMensualUSD.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 7)
        End If

        txtOtrasPercepciones.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 9)
        txtOtrasDeducciones.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 10)
        txtImporteNeto.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 11)

        txtSueldoMensualUSD.Focus()

        ' "E" makes btnGuardar call UpdateSueldoNeto and skips the duplicate check.
        operacion = "E"

    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Dim myID As Integer

        Try
            If MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' Column 0 is the hidden ID column (width 0), so the record key can be read even
                ' though it is not visible.
                myID = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
                mNETOS.DeleteSueldoNeto(myID)
                ' Reloads the grid, which also disables the buttons if the deleted row was the
                ' last one.
                GetCatalogoSueldosNetos()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try

    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Only after ValidaCampos passes are the panel values copied into mNETOS and saved. Then the
    ''' panel is hidden and cleared, and the grid is reloaded to show the change.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        If ValidaCampos() Then

            With mNETOS
                .ClaveTrabajador = txtClaveTrabajador.Text.Trim
                .SueldoMensualUSD = txtSueldoMensualUSD.Text.Trim
                .OtrasPercepciones = txtOtrasPercepciones.Text.Trim
                .OtrasDeducciones = txtOtrasDeducciones.Text.Trim
                .ImporteNeto = txtImporteNeto.Text.Trim
                ' The company comes from the current filter, not from the worker, so the record is
                ' saved under the company chosen in the combo.
                .CveEmpresa = _filtroempresa.Trim

                ' Only "N" inserts. Any other value of operacion goes to the update path.
                If operacion = "N" Then
                    .InsertSueldoNeto()
                Else
                    .UpdateSueldoNeto()
                End If
            End With

            pnlCaptura.SendToBack()
            pnlCaptura.Visible = False

            dgDatos.Focus()
            LimpiaCampos()
            GetCatalogoSueldosNetos()
        End If

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False

        dgDatos.Focus()
        LimpiaCampos()
    End Sub

    ''' <summary>
    ''' Builds the grid column styles. Their order fixes the column indexes that btnEditar and
    ''' btnBorrar read, so inserting or reordering a style shifts those indexes.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim ColumnTextBos As DataGridTextBoxColumn
        Try

            With tsNetos

                ColumnTextBos = New DataGridTextBoxColumn
                ColumnTextBos.MappingName = "ID"
                ColumnTextBos.HeaderText = "Id"
                ColumnTextBos.Alignment = HorizontalAlignment.Left
                ' Width 0 hides the ID from the user while keeping it at index 0 for btnBorrar.
                ColumnTextBos.Width = 0
                ColumnTextBos.NullText = ""
                .GridColumnStyles.Add(ColumnTextBos)

                ColumnTextBos = New DataGridTextBoxColumn
                ColumnTextBos.MappingName = "CLAVE_TRABAJADOR"
                ColumnTextBos.HeaderText = "Clave"
                ColumnTextBos.Alignment = HorizontalAlignment.Center
                ColumnTextBos.Width = 50
                ColumnTextBos.NullText = ""
                .GridColumnStyles.Add(ColumnTextBos)

                ColumnTextBos = New DataGridTextBoxColumn
                ColumnTextBos.MappingName = "nombre_completo"
                ColumnTextBos.HeaderText = "Nombre"
                ColumnTextBos.Alignment = HorizontalAlignment.Left
                ColumnTextBos.Width = 200
                ColumnTextBos.NullText = ""
                .GridColumnStyles.Add(ColumnTextBos)

                ColumnTextBos = New DataGridTextBoxColumn
                ColumnTextBos.MappingName = "CLAVE_DEPTO"
                ColumnTextBos.HeaderText = "Depto"
                ColumnTextBos.Alignment = HorizontalAlignment.Center
                ColumnTextBos.Width = 50
                ColumnTextBos.NullText = ""
                .GridColumnStyles.Add(ColumnTextBos)

                ColumnTextBos = New DataGridTextBoxColumn
                ColumnTextBos.MappingName = "nombre_depto"
                ColumnTextBos.HeaderText = "Nombre Depto"
                ColumnTextBos.Alignment = HorizontalAlignment.Left
                ColumnTextBos.Width = 100
                ColumnTextBos.NullText = ""
                .GridColumnStyles.Add(ColumnTextBos)

                ColumnTextBos = New DataGridTextBoxColumn
                ColumnTextBos.MappingName = "CLAVE_PUESTO"
                ColumnTextBos.HeaderText = "Puesto"
                ColumnTextBos.Alignment = HorizontalAlignment.Center
                ColumnTextBos.Width = 50
                ColumnTextBos.NullText = ""
                .GridColumnStyles.Add(ColumnTextBos)

                ColumnTextBos = New DataGridTextBoxColumn
                ColumnTextBos.MappingName = "nombre_puesto"
                ColumnTextBos.HeaderText = "Nombre Puesto"
                ColumnTextBos.Alignment = HorizontalAlignment.Left
                ColumnTextBos.Width = 100
                ColumnTextBos.NullText = ""
                .GridColumnStyles.Add(ColumnTextBos)

                ColumnTextBos = New DataGridTextBoxColumn
                ColumnTextBos.MappingName = "sueldo_mensual_USD"
                ColumnTextBos.HeaderText = "Sueldo USD"
                ColumnTextBos.Alignment = HorizontalAlignment.Right
                ColumnTextBos.Width = 80
                ' Null amounts display as 0 instead of a blank cell.
                ColumnTextBos.NullText = 0.0
                ' Grouped with two decimals, so 1234567.5 displays as 1,234,567.50.
                ColumnTextBos.Format = "###,###,##0.00"
                .GridColumnStyles.Add(ColumnTextBos)

                ColumnTextBos = New DataGridTextBoxColumn
                ColumnTextBos.MappingName = "neto_dias_USD"
                ColumnTextBos.HeaderText = "Neto USD"
                ColumnTextBos.Alignment = HorizontalAlignment.Right
                ColumnTextBos.Width = 80
                ColumnTextBos.NullText = 0.0
                ColumnTextBos.Format = "###,###,##0.00"
                .GridColumnStyles.Add(ColumnTextBos)

                ColumnTextBos = New DataGridTextBoxColumn
                ColumnTextBos.MappingName = "otras_percepciones"
                ColumnTextBos.HeaderText = "O. Perc."
                ColumnTextBos.Alignment = HorizontalAlignment.Right
                ColumnTextBos.Width = 80
                ColumnTextBos.NullText = 0.0
                ColumnTextBos.Format = "###,###,##0.00"
                .GridColumnStyles.Add(ColumnTextBos)

                ColumnTextBos = New DataGridTextBoxColumn
                ColumnTextBos.MappingName = "otras_deducciones"
                ColumnTextBos.HeaderText = "O. Deduc."
                ColumnTextBos.Alignment = HorizontalAlignment.Right
                ColumnTextBos.Width = 80
                ColumnTextBos.NullText = 0.0
                ColumnTextBos.Format = "###,###,##0.00"
                .GridColumnStyles.Add(ColumnTextBos)

                ColumnTextBos = New DataGridTextBoxColumn
                ColumnTextBos.MappingName = "importe_neto"
                ColumnTextBos.HeaderText = "Importe Neto"
                ColumnTextBos.Alignment = HorizontalAlignment.Right
                ColumnTextBos.Width = 80
                ColumnTextBos.NullText = 0.0
                ColumnTextBos.Format = "###,###,##0.00"
                .GridColumnStyles.Add(ColumnTextBos)

                ColumnTextBos = New DataGridTextBoxColumn
                ColumnTextBos.MappingName = "tipo_cambio"
                ColumnTextBos.HeaderText = "Tipo Cambio"
                ColumnTextBos.Alignment = HorizontalAlignment.Right
                ColumnTextBos.Width = 80
                ColumnTextBos.NullText = 0.0
                ' The exchange rate gets four decimals, so 17.5 displays as 17.5000.
                ColumnTextBos.Format = "###,##0.0000"
                .GridColumnStyles.Add(ColumnTextBos)

                ColumnTextBos = New DataGridTextBoxColumn
                ColumnTextBos.MappingName = "sueldo_diario"
                ColumnTextBos.HeaderText = "Sueldo Diario"
                ColumnTextBos.Alignment = HorizontalAlignment.Right
                ColumnTextBos.Width = 80
                ColumnTextBos.NullText = 0.0
                ColumnTextBos.Format = "###,##0.00"
                .GridColumnStyles.Add(ColumnTextBos)

                ' The grid is read-only. All changes go through the capture panel.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the fields in order and stops at the first failure, leaving focus on that field. The
    ''' duplicate search runs first, even when the key is empty.
    ''' </summary>
    Public Function ValidaCampos() As Boolean
        Dim dr() As DataRow = dtNETOS.Select("CLAVE_TRABAJADOR = '" & txtClaveTrabajador.Text.Trim.Replace("'", "''") & "'")

        If txtClaveTrabajador.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Clave del Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtClaveTrabajador.Focus()
            Return False
        ElseIf dr.Length > 0 And operacion = "N" Then
            MessageBox.Show("El Trabajador ya se encuentra Capturado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' The whole panel is cleared, so the user restarts with a different worker.
            LimpiaCampos()
            txtClaveTrabajador.Focus()
            Return False
        ElseIf txtSueldoMensualUSD.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar el Sueldo Mensual USD", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtSueldoMensualUSD.Focus()
            Return False
        ElseIf txtOtrasPercepciones.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar Otras Percepciones", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtOtrasPercepciones.Focus()
            Return False
        ElseIf txtOtrasDeducciones.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar Otras Deducciones", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtOtrasDeducciones.Focus()
            Return False
        ElseIf txtImporteNeto.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar Importe Neto", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtImporteNeto.Focus()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Resets the capture panel. The three amounts start at "0" so they pass ValidaCampos unless
    ''' erased, while the monthly salary starts blank and must be typed or loaded. The key box is
    ''' re-enabled after an edit locked it.
    ''' </summary>
    Public Sub LimpiaCampos()
        txtClaveTrabajador.Enabled = True
        txtSueldoMensualUSD.Text = ""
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
    ''' Returns the key code to accept a key or 0 to reject it. Backspace (8) and digits pass. A
    ''' period (46) first falls to 0 in the digit test and is then re-accepted only if the text has
    ''' no period yet. For example, "." after "12" returns 46, but after "12.5" returns 0. Minus
    ''' signs and commas are always rejected.
    ''' </summary>
    Public Function NumerosMonto(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            NumerosMonto = Keyascii
        ElseIf InStr("1234567890", Chr(Keyascii)) = 0 Then
            NumerosMonto = 0
        Else
            NumerosMonto = Keyascii
        End If
        Select Case Keyascii
            Case 46
                If InStr(texto, ".") = 0 Then
                    NumerosMonto = Keyascii
                End If
        End Select
    End Function

    ''' <summary>
    ''' Shows the F4 help over the active workers, seeded with the current key and listing key and
    ''' name. A chosen row writes its key back. Nothing returned leaves the text unchanged. The
    ''' lookup itself happens later, on LostFocus.
    ''' </summary>
    Public Sub ayudaTrabajadores_()
        Dim _row As DataRow

        Try
            _row = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, txtClaveTrabajador.Text.Trim, "Trabajadores Activos", "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")
            If _row IsNot Nothing Then
                txtClaveTrabajador.Text = Trim(_row("CLAVE_TRABAJADOR"))
                txtClaveTrabajador.Focus()
            End If

        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the worker's basic record and shows department, position, daily salary and photo. It
    ''' then derives the monthly USD salary as the daily salary times 30: 150.25 gives 4507.50.
    ''' </summary>
    Private Sub LoadTrabajador(ByVal ClaveTrabajador As String)
        Dim monsueldod As Double
        Dim dias As Integer

        Try
            mTRABAJADOR = New LORVAVEX.ESPIRIT.CLS_TRABAJADOR
            mTRABAJADOR.Clave = ClaveTrabajador
            mTRABAJADOR.LoadKardexBasico()

            With mTRABAJADOR
                lblClaveDepto.Text = .ClaveDepartamento.Trim
                lblClavePuesto.Text = .ClavePuesto.Trim
                lblSueldoDiario.Text = Format(.SueldoDiario, "###,##0.00")
                dias = 30
                monsueldod = .SueldoDiario * dias
                ' Formatted without grouping commas, so CDbl in btnEditar and the keystroke filter
                ' can both read the value.
                txtSueldoMensualUSD.Text = Format(monsueldod, "#####0.00")
                picFoto.Image = .GetFotografia()
            End With
            SetDescripcionesFromCatalgoos()

        Catch ex As Exception
            MessageBox.Show("LoadTrabajador : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the positions of the worker's department, then looks up department and position
    ''' names by key. A missing match leaves that description blank instead of raising an error.
    ''' </summary>
    Private Sub SetDescripcionesFromCatalgoos()
        Dim dr() As DataRow
        Dim ddepto As String = ""
        Dim dpuesto As String = ""

        Try
            dtPUESTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosDeptoPfl(gUSUARIO.Login.Trim, _filtroempresa.Trim, lblClaveDepto.Text.Trim)

            dr = dtDEPTOS.Select("CLAVE_DEPTO='" + lblClaveDepto.Text.Trim + "'")
            If dr.Length > 0 Then
                ddepto = dr(0)("nombre_depto")
            End If

            dr = dtPUESTOS.Select("CLAVE_PUESTO='" + lblClavePuesto.Text.Trim + "'")
            If dr.Length > 0 Then
                dpuesto = dr(0)("nombre_puesto")
            End If

            lblDescDepto.Text = ddepto
            lblDescPuesto.Text = dpuesto

        Catch ex As Exception
            MessageBox.Show("SetDescripcionesFromCatalgoos : " & ex.Message)
        End Try
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua2 Then
            ' Reloads workers, departments, payroll types and records for the new company, but
            ' only after the initial load has finished.
            FiltraPorEmpresa()
        End If
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua2 Then
            ' Reloads the grid for the new payroll type under the same lContinua2 guard.
            GetCatalogoSueldosNetos()
        End If
    End Sub

    ''' <summary>
    ''' Opens the load form modally for the current company, then reloads the grid so any records it
    ''' changed appear. Finally re-enables this form and disposes the child.
    ''' </summary>
    Private Sub btnCarga_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCarga.Click
        Dim frm As NC590011 = Nothing

        Try
            Me.Enabled = False

            frm = New NC590011
            frm.CveEmpresa = _filtroempresa.Trim
            frm.ShowDialog()

            GetCatalogoSueldosNetos()

        Catch ex As Exception
            MessageBox.Show("btnCarga_Click : " & ex.Message)
        Finally
            Me.Enabled = True
            If frm IsNot Nothing Then
                frm.Dispose()
            End If
        End Try
    End Sub
End Class
End Namespace
