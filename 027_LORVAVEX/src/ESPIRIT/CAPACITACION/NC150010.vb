' Windows Forms screen for reviewing and editing the course evaluations recorded for one worker
' within a chosen company. On load it clears the fields, styles the grid and loads the companies
' the user's profile can see; choosing a company reloads the worker, branch and department tables
' and the help table of workers who have courses. Leaving the worker key box validates the key
' against that help table, shows the worker's details and fills the course grid. Edit opens the
' capture panel prefilled from the selected row, and Update saves status, grade and note and
' reloads the grid. The flags lcontinua and lcontinua2 hold back the key validation while the help
' picker is open and the company handler while the form is still binding.
Option Explicit On 

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CAPACITACION
Imports LORVAVEX.PROCNASA
Imports ConsoftPresentation.MenuGeneral


Namespace ESPIRIT.CAPACITACION
Public Class NC150010
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    ''' <summary>
    ''' Order matters here: the combo binding in SetCatalogosGenerales raises SelectedIndexChanged,
    ''' and lcontinua2 is still False then, so the handler skips it; SetCatalogosGenerales loads the
    ''' company data itself, and lcontinua2 is only switched on at the end so later user choices
    ''' reload.
    ''' </summary>
    Private Sub NC150010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LimpiaCampos()
        Me.dgDatos.Height = 256
        Me.pnlCaptura.Visible = False
        SetTableStyle_()
        SetCatalogosGenerales()
        lcontinua2 = True
    End Sub

#End Region

#Region "Variables Generales"
    Dim mTRABAJADOR As CLS_TRABAJADOR
    Private dtTRABAJADORES_CURSOS As DataTable
    Private dtAYUDA_TRABAJADORES_CURSOS As DataTable
    Private dtTRABAJADORES As DataTable
    Private dtSUCURSALES As DataTable
    Private dtDEPTOS As DataTable
    Private dtPUESTOS As DataTable
    ''' <summary>
    ''' Filled by btnEditar_Click from column 0 (the ID) of the selected grid row and read by
    ''' btnActualizar_Click, so Update must follow Edit.
    ''' </summary>
    Dim id_trabajador As Integer
    Dim calificacion As Double
    ''' <summary>
    ''' True normally; set to False while the F4 help picker is open so the key box losing focus to
    ''' the picker does not validate a half-typed key.
    ''' </summary>
    Dim lcontinua As Boolean = True
    ''' <summary>
    ''' Stays False until Load finishes, so binding the company combo does not run filtraporempresa
    ''' twice.
    ''' </summary>
    Dim lcontinua2 As Boolean = False
    Dim dtEMPRESA As DataTable
    ''' <summary>
    ''' Company key taken from cmbEmpresa; every company-scoped query in this form is filtered by
    ''' it.
    ''' </summary>
    Dim filtroempresa As String

#End Region

#Region "Procedimientos Generales"
    ''' <summary>
    ''' Binds only when the profile returns at least one company; with none, nothing is bound and
    ''' the worker and catalog tables are not loaded.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtEMPRESA Is Nothing Then
            If dtEMPRESA.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtEMPRESA
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                ' Called explicitly because the SelectedIndexChanged raised by the line above is
                ' ignored while lcontinua2 is False.
                filtraporempresa()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads every table that depends on the company; positions (dtPUESTOS) are not loaded here
    ''' because they also depend on the worker's department and are fetched in LoadTrabajador.
    ''' </summary>
    Private Sub filtraporempresa()
        filtroempresa = cmbEmpresa.SelectedValue
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodosEmpresaPfl(filtroempresa.Trim)
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesByEmpresa(filtroempresa.Trim)
        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login.Trim, filtroempresa.Trim)
        GetAyudaTrabajadoresCursos()
    End Sub

    ''' <summary>
    ''' This table backs both the F4 picker and the key check in txtClaveTrabajador_LostFocus, so it
    ''' is refreshed after a delete or Aceptar in case a worker no longer has courses.
    ''' </summary>
    Sub GetAyudaTrabajadoresCursos()
        dtAYUDA_TRABAJADORES_CURSOS = CLS_CAPACITACION.GetAyudaKardexCursos_(filtroempresa)
    End Sub
    ''' <summary>
    ''' Queries the courses of the key in txtClaveTrabajador. With rows, the grid is bound, Edit and
    ''' Delete are enabled and the first row is selected; with none, the grid is cleared and both
    ''' buttons are disabled so they cannot act on a row that is no longer shown.
    ''' </summary>
    Sub GetCatalogoTrabajadoresCursos()
        dtTRABAJADORES_CURSOS = CLS_CAPACITACION.GetCatalogoKardexCursosByTrabajadores_(filtroempresa.Trim, txtClaveTrabajador.Text.Trim)
        If Me.dtTRABAJADORES_CURSOS.DefaultView.Count > 0 Then
            Me.dgDatos.DataSource = dtTRABAJADORES_CURSOS
            Me.btnEditar.Enabled = True
            Me.btnBorrar.Enabled = True
            Me.dgDatos.Select(0)
        Else
            Me.dgDatos.DataSource = Nothing
            Me.btnEditar.Enabled = False
            Me.btnBorrar.Enabled = False
        End If
    End Sub
#End Region

#Region "Procedimientos de Controles"

    Private Sub NC150010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control, as Tab would.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Keeps a whole-row selection: whatever cell the user clicks, the current cell is moved to
    ''' column 0 of the same row and that row is highlighted.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim mDataGridCell As DataGridCell
        mDataGridCell.RowNumber = dgDatos.CurrentRowIndex
        mDataGridCell.ColumnNumber = 0
        dgDatos.CurrentCell = mDataGridCell
        dgDatos.Select(mDataGridCell.RowNumber)

    End Sub

    Private Sub txtCalificacion_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCalificacion.KeyPress
        Dim retorno As Short
        retorno = Asc(e.KeyChar)
        ' NumerosMonto returns 0 for a key it rejects; marking the event handled drops the
        ' character.
        retorno = NumerosMonto(retorno, CType(sender, TextBox).Text)
        If retorno = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        cmbEstatus.Focus()
        ' Column indexes follow the order of the column styles added in SetTableStyle_: 0 is ID, 5
        ' estatus, 6 calificacion and 7 nota.
        id_trabajador = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
        If Not IsDBNull(dgDatos.Item(dgDatos.CurrentRowIndex, 5)) Then
            ' A null status shows as "Sin Evaluar"; assigning SelectedItem only takes effect when
            ' the string is one of the combo's items.
            cmbEstatus.SelectedItem = dgDatos.Item(dgDatos.CurrentRowIndex, 5).trim
        Else
            cmbEstatus.SelectedItem = "Sin Evaluar"
        End If
        ' A null grade shows as 0; for example 8.5 becomes "8.5", 0 becomes "0.0" and 1234 becomes
        ' "1,234.0".
        txtCalificacion.Text = Format(IIf(Not IsDBNull(dgDatos.Item(dgDatos.CurrentRowIndex, 6)), dgDatos.Item(dgDatos.CurrentRowIndex, 6), 0), "###,##0.0")
        txtNota.Text = IIf(Not IsDBNull(dgDatos.Item(dgDatos.CurrentRowIndex, 7)), dgDatos.Item(dgDatos.CurrentRowIndex, 7), "")
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            If MessageBox.Show("Se borrara el registro del curso, ¿Desea continuar?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' This local hides the field, so the delete always uses the ID of the row selected
                ' now, not the one stored by Edit.
                Dim id_trabajador As Integer
                id_trabajador = CInt(dgDatos.Item(dgDatos.CurrentRowIndex, 0))
                CLS_CAPACITACION.DeleteKardexCursosTrabajadores_(id_trabajador)
                ' The help table is reloaded before the grid so both reflect the removed record.
                GetAyudaTrabajadoresCursos()
                GetCatalogoTrabajadoresCursos()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " + ex.Message)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes the screen.
        Me.Dispose(True)
    End Sub

    Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        If MessageBox.Show("¿Desea guardar la modificacion?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' An empty or non-numeric grade is saved as 0; for example "abc" gives 0 and "9.5"
            ' gives 9.5.
            If IsNumeric(txtCalificacion.Text.Trim) Then
                calificacion = CDbl(txtCalificacion.Text.Trim)
            Else
                calificacion = 0
            End If
            CLS_CAPACITACION.UpdateEvaluacionByTrabajador_(id_trabajador, Me.cmbEstatus.Text.Trim, calificacion, Me.txtNota.Text.Trim)
            GetCatalogoTrabajadoresCursos()
            Me.pnlCaptura.SendToBack()
            Me.pnlCaptura.Visible = False
            Me.dgDatos.Focus()
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.pnlCaptura.SendToBack()
        Me.pnlCaptura.Visible = False
        Me.dgDatos.Focus()
    End Sub
    ''' <summary>
    ''' Builds the grid's column styles in the order that btnEditar_Click and btnBorrar_Click read
    ''' by index. The ID column has width 0, which hides it while keeping it at index 0; a null
    ''' grade shows as "0.0"; dates use day/month/year; the grid is read-only with no row headers.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            With tsTrabajador
                Dim TextCol As DataGridTextBoxColumn
                Dim BoolCol As DataGridBoolColumn

                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "ID"
                TextCol.HeaderText = "Id"
                TextCol.Alignment = HorizontalAlignment.Left
                TextCol.Width = 0
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "estado"
                TextCol.HeaderText = "Estado"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 80
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "CLAVE_CURSO"
                TextCol.HeaderText = "Clave"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 50
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "nombre_curso"
                TextCol.HeaderText = "Curso"
                TextCol.Alignment = HorizontalAlignment.Left
                TextCol.Width = 200
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "fecha_inicial"
                TextCol.HeaderText = "F. Inicio"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 80
                TextCol.NullText = ""
                TextCol.Format = "dd/MM/yyyy"
                .GridColumnStyles.Add(TextCol)

                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "estatus"
                TextCol.HeaderText = "Estatus"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 80
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "calificacion"
                TextCol.HeaderText = "Calificacion"
                TextCol.Alignment = HorizontalAlignment.Center
                TextCol.Width = 80
                TextCol.NullText = "0.0"
                TextCol.Format = "#,##0.0"
                .GridColumnStyles.Add(TextCol)

                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "nota"
                TextCol.HeaderText = "Nota"
                TextCol.Alignment = HorizontalAlignment.Left
                TextCol.Width = 250
                TextCol.NullText = ""
                .GridColumnStyles.Add(TextCol)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Resets the capture panel and every worker detail label; setting SelectedIndex to 0 needs
    ''' cmbEstatus to have at least one item.
    ''' </summary>
    Sub LimpiaCampos()
        cmbEstatus.SelectedIndex = 0
        txtCalificacion.Text = ""
        txtNota.Text = ""
        txtClaveTrabajador.Text = ""
        txtClaveTrabajador.Tag = ""
        lblNombre.Text = ""
        lblClaveSucursal.Text = ""
        lblDescSucursal.Text = ""
        lblClaveDepto.Text = ""
        lblDescDepto.Text = ""
        lblClavePuesto.Text = ""
        lblDescPuesto.Text = ""
        lblFechaAlta.Text = ""
        lblFechaIngreso.Text = ""
        picFoto.Image = Nothing
    End Sub


    ''' <summary>
    ''' Returns the key code to accept a key or 0 to reject it. Backspace (8) returns at once;
    ''' digits are accepted; any other character gives 0 unless it is a period.
    ''' </summary>
    Function NumerosMonto(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            NumerosMonto = Keyascii
            Exit Function
        End If

        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            NumerosMonto = 0

        Else
            NumerosMonto = Keyascii

        End If
        Select Case Keyascii
            Case 46 'punto
                ' InStr returns a position, and comparing it with False (0) is true only when the
                ' text has no period yet. For example "12" followed by "." is accepted, while
                ' "12.5" followed by "." finds a period at 3 and is rejected.
                If InStr(texto, ".") = False Then
                    NumerosMonto = Keyascii

                Else
                End If
        End Select
    End Function

    Private Sub txtClaveTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveTrabajador.KeyDown
        ' F4 opens the picker with validation turned off, and validation is turned back on once
        ' the picker closes.
        If e.KeyCode = Keys.F4 Then
            lcontinua = False
            ayudaTrabajadores_()
            lcontinua = True
        End If
    End Sub

    Private Sub txtClaveTrabajador_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.DoubleClick
        lcontinua = False
        ayudaTrabajadores_()
        lcontinua = True
    End Sub

    ''' <summary>
    ''' Runs only when lcontinua is True and the key is not blank. Single quotes are doubled so the
    ''' filter expression stays valid: O'Neil becomes 'O''Neil'. A key found in the help table loads
    ''' the details and courses; a key not found shows a warning, clears everything and returns
    ''' focus to the box.
    ''' </summary>
    Private Sub txtClaveTrabajador_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.LostFocus
        Try
            If lcontinua = True Then
                If Me.txtClaveTrabajador.Text.Trim <> String.Empty Then
                    Dim rows() As DataRow
                    rows = dtAYUDA_TRABAJADORES_CURSOS.Select("CLAVE_TRABAJADOR ='" & txtClaveTrabajador.Text.Trim.Replace("'", "''") & "'")
                    If rows.Length > 0 Then
                        LoadTrabajador(Me.txtClaveTrabajador.Text.Trim)
                        ' Replaces the name composed in LoadTrabajador with the one from the help
                        ' table.
                        Me.lblNombre.Text = Trim(rows(0).Item("nombre_completo"))
                        GetCatalogoTrabajadoresCursos()
                    Else
                        MessageBox.Show("La clave de trabajador no existe, o no ha tomado cursos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        LimpiaCampos()
                        Me.txtClaveTrabajador.Text = ""
                        Me.lblNombre.Text = ""
                        Me.txtClaveTrabajador.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveTrabajador_LostFocus : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Passes the help table and the typed key to the picker; when a row comes back, its key is
    ''' copied into the box and focus returns there, so the key is validated on the next LostFocus
    ''' once lcontinua is True again.
    ''' </summary>
    Sub ayudaTrabajadores_()
        Try
            Dim RowSelected As DataRow
            RowSelected = Funciones.ayudaF4x_(dtAYUDA_TRABAJADORES_CURSOS, _
                                   txtClaveTrabajador.Text.Trim, _
                                   "Trabajadores con Cursos Tomados", _
                                   "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")
            If (Not RowSelected Is Nothing) Then
                txtClaveTrabajador.Text = Trim(RowSelected.Item("CLAVE_TRABAJADOR"))
                txtClaveTrabajador.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' LoadKardexBasico fills the worker's properties from the key. When FechaAlta holds the
    ''' default date, the Alta label shows the FechaIngreso date and the Ingreso label stays blank;
    ''' otherwise Alta shows FechaAlta and Ingreso shows FechaIngreso. dtPUESTOS is loaded for the
    ''' worker's department before the descriptions are looked up, because that lookup reads it.
    ''' </summary>
    Private Sub LoadTrabajador(ByVal ClaveTrabajador As String)
        Try
            mTRABAJADOR = New CLS_TRABAJADOR
            mTRABAJADOR.Clave = ClaveTrabajador
            mTRABAJADOR.LoadKardexBasico()
            With mTRABAJADOR
                lblNombre.Text = .Paterno.Trim + " " + .Materno.Trim + " " + .Nombre.Trim
                lblFechaAlta.Text = IIf(.FechaAlta = Nothing, .FechaIngreso.ToShortDateString, .FechaAlta)
                lblFechaIngreso.Text = IIf(.FechaAlta = Nothing, "", .FechaIngreso.ToShortDateString)
                lblClaveSucursal.Text = .ClaveSucursal.Trim
                lblClaveDepto.Text = .ClaveDepartamento.Trim
                lblClavePuesto.Text = .ClavePuesto.Trim
                picFoto.Image = .GetFotografia
                dtPUESTOS = CLS_CATALOGOS.GetCatalogoPuestosDeptoPfl(gUSUARIO.Login.Trim, filtroempresa, .ClaveDepartamento.Trim)
            End With
            SetDescripcionesFromCatalgoos()
        Catch ex As Exception
            MessageBox.Show("LoadTrabajador : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up each key shown in the labels in its cached table; a key with no match leaves its
    ''' description blank. It depends on LoadTrabajador having set the labels and dtPUESTOS first.
    ''' </summary>
    Private Sub SetDescripcionesFromCatalgoos()
        Dim dtTemp As DataTable
        Dim rowTemp() As DataRow
        Dim Descripcion_Sucursal As String = ""
        Dim Descripcion_Depto As String = ""
        Dim Descripcion_Puesto As String = ""
        Try
            rowTemp = dtSUCURSALES.Select("CLAVE_SUCURSAL='" & lblClaveSucursal.Text.Trim & "'")
            If rowTemp.Length > 0 Then Descripcion_Sucursal = rowTemp(0)("nombre_sucursal")

            rowTemp = dtDEPTOS.Select("CLAVE_DEPTO='" & lblClaveDepto.Text.Trim & "'")
            If rowTemp.Length > 0 Then Descripcion_Depto = rowTemp(0)("nombre_depto")

            rowTemp = dtPUESTOS.Select("CLAVE_PUESTO='" & lblClavePuesto.Text.Trim & "'")
            If rowTemp.Length > 0 Then Descripcion_Puesto = rowTemp(0)("nombre_puesto")


            lblDescSucursal.Text = Descripcion_Sucursal
            lblDescDepto.Text = Descripcion_Depto
            lblDescPuesto.Text = Descripcion_Puesto
        Catch ex As Exception
            MessageBox.Show("SetDescripcionesFromCatalgoos : " + ex.Message)
        End Try
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignored until Load has finished binding; after that, each company change reloads the
        ' company tables.
        If lcontinua2 = True Then
            filtraporempresa()
        End If
    End Sub

    ''' <summary>
    ''' Closes the panel, clears the worker fields and reloads the help table, then runs the course
    ''' query with the now-empty worker key.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Me.pnlCaptura.SendToBack()
        Me.pnlCaptura.Visible = False
        Me.dgDatos.Focus()
        LimpiaCampos()
        GetAyudaTrabajadoresCursos()
        GetCatalogoTrabajadoresCursos()
    End Sub
#End Region

End Class
End Namespace
