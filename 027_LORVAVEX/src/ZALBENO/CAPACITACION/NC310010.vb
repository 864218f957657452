' Maintains a per-company language catalog: the companies available to the logged-in user fill the
' combo box, and the rows for the chosen company fill the grid. A hidden capture panel serves both
' new and edit entries, and delete works on the selected grid row after confirmation. Every save,
' delete and edit-open builds a text in _descripcionBITA and hands it to CreaBitacora for the
' audit log, then reloads the catalogs. Shared state (cveempresa, _operacion, dtIDIOMAS) is set by
' the load and button handlers and read by validation and logging, so a handler's order of steps
' matters.
Imports Procnasa
Imports System.Data
Namespace ZALBENO.CAPACITACION
Public Class NC310010
    ' Forma secundaria para el catálogo de IDIOMAS
    Dim dtIDIOMAS As DataTable
    Dim dtEMPRESA As New DataTable
    Dim cveempresa As String
    ''' <summary>
    ''' Stays False until Load has bound the combo, so the SelectedIndexChanged events raised while
    ''' binding do not reload the grid; filtraporempresa is called explicitly instead.
    ''' </summary>
    Dim lcontinua As Boolean = False
    ''' <summary>
    ''' "A" for a new record, "E" for an edit; read by ValidaCampos and by the log text.
    ''' </summary>
    Private _operacion As String
    ''' <summary>
    ''' Built by each operation just before CreaBitacora, which cuts it to 2000 characters.
    ''' </summary>
    Dim _descripcionBITA As String


    Private Sub NC100010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Define el tamaño del datagrid dado que se encuentra anidado
        dtIDIOMAS = New DataTable
        dgDatos.Height = 260
        pnlCaptura.Visible = False

        ' Establece los estilos del datagrid
        SetTableStyle_()

        ' Establece los catálogos generales
        SetCatalogosGenerales()
        lcontinua = True
    End Sub

    ''' <summary>
    ''' If the user has no companies, the combo and grid keep their previous state and cveempresa
    ''' stays unset.
    ''' </summary>
    Private Sub SetCatalogosGenerales()
        ' Esta función obtiene los catálogos generales
        dtEMPRESA = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtEMPRESA Is Nothing AndAlso dtEMPRESA.Rows.Count > 0 Then
            'Catálogo de empresas
            cmbEmpresa.DataSource = dtEMPRESA
            cmbEmpresa.DisplayMember = "nombre_compania"
            ' SelectedValue therefore returns the CLAVE_COMPANIA of the chosen row, which
            ' filtraporempresa uses as the filter key.
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            filtraporempresa()
        End If
    End Sub
    Private Sub filtraporempresa()
        cveempresa = cmbEmpresa.SelectedValue
        ' Obtiene el catálogo general de idiomas
        dtIDIOMAS = CLS_CAPACITACION.GetCatalogoIdiomasByEmpresa(cveempresa.Trim)

        ' With no rows the grid is unbound and Edit/Delete are disabled, since both read the
        ' current grid row.
        If dtIDIOMAS.Rows.Count > 0 Then
            dgDatos.DataSource = dtIDIOMAS
            btnBorrar.Enabled = True
            btnEditar.Enabled = True
            dgDatos.Select(0)
        Else
            btnBorrar.Enabled = False
            btnEditar.Enabled = False
            dgDatos.DataSource = Nothing
        End If
    End Sub
    Private Sub NC100010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Detecta si se presiono la tecla ENTER y abanza el cursor al siguiente control
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

    ''' <summary>
    ''' Forces the current cell back to column 0 of whatever row was clicked, so the whole row stays
    ''' highlighted rather than a single cell.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim _cell As DataGridCell
        With _cell
            .RowNumber = dgDatos.CurrentRowIndex
            .ColumnNumber = 0
        End With
        dgDatos.CurrentCell = _cell

        ' Selecciona la renglón (No solo la celda)
        dgDatos.Select(_cell.RowNumber)
    End Sub

    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        ' New mode leaves the key editable; ValidaCampos then rejects keys already in dtIDIOMAS.
        _operacion = "A"
        txtClave.Enabled = True
        dgDatos.Height = 260
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtClave.Focus()
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            ' Borra registro seleccionado en el datagrid
            If MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Columns 0, 1 and 2 follow the table style order: ID, CLAVE_IDIOMA and
                ' nombre_idioma.
                Dim _id As Integer = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
                ' Obtiene la clave y la descripción de la base de datos
                Dim _clave As String = dgDatos.Item(dgDatos.CurrentRowIndex, 1)
                ' Obtiene la clave y la descripción de la base de datos
                Dim _descripcion As String = dgDatos.Item(dgDatos.CurrentRowIndex, 2)
                ' Delete uses the hidden ID, then logs and reloads; the reload rebinds the company
                ' combo to its first entry.
                CLS_CAPACITACION.DeleteCatalogoIdiomas(_id)
                _descripcionBITA = "CATALOGO DE IDIOMAS, Operacion: BORRAR"
                _descripcionBITA &= ", Empresa: " & cveempresa.Trim
                _descripcionBITA &= ", Clave: " & _clave.Trim
                _descripcionBITA &= ", Descripcion: " & _descripcion.Trim
                CreaBitacora()
                SetCatalogosGenerales()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Dispose(True)
    End Sub

    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        If ValidaCampos() = True Then
            Try
                ' New and edit share this call, keyed by the key text and company; a Nothing
                ' result leaves the panel open and skips logging and reload.
                If CLS_CAPACITACION.ActualizaCatalogoIdiomas(txtClave.Text.Trim, txtDescripcion.Text.Trim, cveempresa.Trim) Is Nothing Then Exit Sub
            Catch ex As Exception
                MessageBox.Show("btnGuardar_Click : " & ex.Message)
                Exit Sub
            End Try
            _descripcionBITA = "CATALOGO DE IDIOMAS, Operacion: GRABAR, Operacion: " & IIf(_operacion.Trim = "A", "ALTA", "EDITAR")
            _descripcionBITA &= ", Empresa: " & cveempresa.Trim
            _descripcionBITA &= ", Clave: " & txtClave.Text.Trim
            _descripcionBITA &= ", Descripcion: " & txtDescripcion.Text.Trim
            CreaBitacora()
            ' Reloading resets the combo to the first company, as after a delete.
            SetCatalogosGenerales()


            ' Manda al background el panel
            pnlCaptura.SendToBack()
            pnlCaptura.Visible = False
            dgDatos.Height = 260
            dgDatos.Focus()

            ' Clearing the fields leaves the panel empty for the next new or edit.
            txtClave.Text = ""
            txtDescripcion.Text = ""
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Manda al background el panel
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        dgDatos.Height = 260
        dgDatos.Focus()

        txtClave.Text = ""
        txtDescripcion.Text = ""
    End Sub

    Private Sub SetTableStyle_()
        Try
            With tsIdiomas
                Dim txt As DataGridTextBoxColumn

                ' Identidificador
                txt = New DataGridTextBoxColumn
                txt.MappingName = "ID"
                txt.HeaderText = "Id"
                txt.Alignment = HorizontalAlignment.Left
                ' Width 0 hides the ID yet keeps it as column 0, where the delete handler reads
                ' it.
                txt.Width = 0
                txt.NullText = ""
                .GridColumnStyles.Add(txt)

                ' Clave del Idioma
                txt = New DataGridTextBoxColumn
                txt.MappingName = "CLAVE_IDIOMA"
                txt.HeaderText = "CLAVE"
                txt.Alignment = HorizontalAlignment.Center
                txt.Width = 130
                txt.NullText = ""
                .GridColumnStyles.Add(txt)

                ' Descripción del Idioma
                txt = New DataGridTextBoxColumn
                txt.MappingName = "nombre_idioma"
                txt.HeaderText = "DESCRIPCION"
                txt.Alignment = HorizontalAlignment.Left
                txt.Width = 325
                txt.NullText = ""
                .GridColumnStyles.Add(txt)

                ' Trivial
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Public Function ValidaCampos() As Boolean
        ' Quotes are doubled for the filter expression, so a key O'B becomes 'O''B'; the search
        ' runs before the empty checks and returns nothing for an empty key.
        Dim rows() As DataRow = dtIDIOMAS.Select("CLAVE_IDIOMA = '" & txtClave.Text.Trim.Replace("'", "''") & "'")

        If txtClave.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Clave", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtClave.Focus()
            Return False
        ElseIf txtDescripcion.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Descripción", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtDescripcion.Focus()
            Return False
        ElseIf rows.Length > 0 And _operacion = "A" Then
            MessageBox.Show("La Clave ya existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtClave.Text = ""
            Return False
        End If

        Return True
    End Function

    Private Sub cmbEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Skips reloads while Load is still binding the combo.
        If lcontinua = True Then
            filtraporempresa()
        End If
    End Sub

    Private Sub btnEditar_Click(sender As Object, e As EventArgs) Handles btnEditar.Click
        _operacion = "E"
        ' Locking the key in edit mode keeps the save aimed at the same record.
        txtClave.Enabled = False
        txtClave.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 1)
        txtDescripcion.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 2)
        ' Since _operacion was just set to "E", the IIf yields EDITAR here; this log entry is
        ' written when the panel opens, before any save.
        _descripcionBITA = "CATALOGO DE IDIOMAS, Operacion: " & IIf(_operacion.Trim = "A", "ALTA", "EDITAR")
        _descripcionBITA &= ", Empresa: " & cveempresa.Trim
        _descripcionBITA &= ", Clave: " & txtClave.Text.Trim
        _descripcionBITA &= ", Descripcion: " & txtDescripcion.Text.Trim
        CreaBitacora()
        dgDatos.Height = 260
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        txtClave.Focus()
    End Sub
    Private Sub CreaBitacora()
        Try
            Dim Objpar As New CLS_PARAMETROS

            ' Keeps only the first 2000 characters; a 2500-character text is logged as characters
            ' 1 to 2000.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)

            With Objpar
                .Bita_Fecha = Now.Date
                ' Date and time are stored separately; "HH" gives a 24-hour clock, for example
                ' 14:05:09.
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                ' Records which executable and which form produced the entry.
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            ' Logging failures are shown but do not undo the save or delete that came before.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
