' Lets a user grade the workers enrolled in one scheduled course. A read-only grid lists the
' workers, an edit panel updates one worker, and the approve and reprobate buttons apply one grade
' and note to every enrolled row. The caller sets IDCurso, EstatusCurso and the descriptive
' properties before showing the form, because Load reads the course id right away. Each change
' goes through CLS_CAPACITACION and is logged by CreaBitacora from the shared _descripcionBITA
' text. GetCatalogoProgramacionTrabajadores then reloads the grid and decides which buttons are
' enabled.
Imports System.Windows.Forms

Namespace ZALBENO.CAPACITACION
Public Class NC140010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cached rows for the current course; SetAprobarReprobar filters this copy, so it only sees
    ''' rows present at the last reload.
    ''' </summary>
    Private dtPROGRAMACION_TRABAJADORES As DataTable
    Private id_trabajador As Integer
    Private estatus As String
    Private calificacion As Double
    Private nota As String
    ''' <summary>
    ''' Set True by btnAprobados and False by btnReprobados; btnActualizar reads it to choose the
    ''' status written by the bulk update.
    ''' </summary>
    Private aprobar As Boolean
    Private _Evaluacion As String
    ''' <summary>
    ''' Shared text buffer: each logged action rebuilds it from scratch and then calls CreaBitacora,
    ''' which reads and truncates it.
    ''' </summary>
    Private _descripcionBITA As String
    Dim _id_curso As Integer
    Dim _estatus_curso As String
    Dim _clave, _nombre, _fechainicio, _instructor, _cveempresa As String

    ''' <summary>
    ''' Must be set before the form loads, since Load immediately queries the enrolled workers by
    ''' this id.
    ''' </summary>
    Public Property IDCurso() As Integer
        Set(ByVal Value As Integer)
            _id_curso = Value
        End Set
        Get
            Return _id_curso
        End Get
    End Property

    ''' <summary>
    ''' Cveempresa, Instructor, Fechainicio, Nombre and Clave only feed the log text; each must be
    ''' non-Nothing before any logged action because Trim is called on it.
    ''' </summary>
    Public Property Cveempresa() As String
        Set(ByVal Value As String)
            _cveempresa = Value
        End Set
        Get
            Return _cveempresa
        End Get
    End Property

    Public Property Instructor() As String
        Set(ByVal Value As String)
            _instructor = Value
        End Set
        Get
            Return _instructor
        End Get
    End Property

    Public Property Fechainicio() As String
        Set(ByVal Value As String)
            _fechainicio = Value
        End Set
        Get
            Return _fechainicio
        End Get
    End Property


    Public Property Nombre() As String
        Set(ByVal Value As String)
            _nombre = Value
        End Set
        Get
            Return _nombre
        End Get
    End Property

    ''' <summary>
    ''' Compared to "Efectuado" exactly, case included, in GetCatalogoProgramacionTrabajadores; that
    ''' value locks the editing buttons.
    ''' </summary>
    Public Property EstatusCurso() As String
        Set(ByVal Value As String)
            _estatus_curso = Value
        End Set
        Get
            Return _estatus_curso
        End Get
    End Property

    Public Property Clave() As String
        Set(ByVal Value As String)
            _clave = Value
        End Set
        Get
            Return _clave
        End Get
    End Property


    ''' <summary>
    ''' Fields are cleared and grid columns styled before data is bound, and both panels start
    ''' hidden so the grid is the only working area; btnDC3 is hidden regardless of course status.
    ''' </summary>
    Private Sub NC140010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LimpiaCampos()
        'INICIO 25165
        btnDC3.Visible = False
        'FIN 25165
        dgDatos.Height = 320
        pnlCaptura.Visible = False
        pnlCalificacion.Visible = False
        pnlCalificacion.Enabled = False
        SetTableStyle_()
        GetCatalogoProgramacionTrabajadores()

    End Sub

    ''' <summary>
    ''' Makes Enter act like Tab, moving focus forward through the capture fields.
    ''' </summary>
    Private Sub NC140010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Whatever cell is clicked, the current cell moves to column 0 of the same row and the whole
    ''' row is highlighted, so the grid behaves as row selection.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim currentcell As DataGridCell
        currentcell.RowNumber = dgDatos.CurrentRowIndex
        currentcell.ColumnNumber = 0
        dgDatos.CurrentCell = currentcell
        dgDatos.Select(currentcell.RowNumber)
    End Sub

    ''' <summary>
    ''' Shared by both grade boxes; passing the sender's own text makes the single-decimal-point
    ''' check apply to whichever box is being typed in. A zero from NumerosMonto swallows the key.
    ''' </summary>
    Private Sub txtCalificacion_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCalificacion.KeyPress, txtCalificacion2.KeyPress 'INC 21030
        Dim cake As Short
        cake = Asc(e.KeyChar)
        cake = NumerosMonto(cake, CType(sender, TextBox).Text)
        If cake = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Opens the capture panel with the bulk-grade panel on top and enabled; that Enabled state is
    ''' what btnActualizar later tests to take the bulk path.
    ''' </summary>
    Private Sub btnAprobados_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAprobados.Click
        _Evaluacion = "APROBADOS"
        'INICIO INC 21030
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        pnlCalificacion.Enabled = True
        pnlCalificacion.Visible = True
        pnlCalificacion.BringToFront()
        txtCalificacion2.Focus()
        'FIN INC 21030
        aprobar = True
    End Sub

    ''' <summary>
    ''' Same panel setup as btnAprobados; only the aprobar flag differs, which later selects
    ''' "Reprobado".
    ''' </summary>
    Private Sub btnReprobados_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReprobados.Click
        _Evaluacion = "REPROBADOS"
        'INICIO INC 21030
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        pnlCalificacion.Enabled = True
        pnlCalificacion.Visible = True
        pnlCalificacion.BringToFront()
        txtCalificacion2.Focus()
        'FIN INC 21030

        aprobar = False
    End Sub

    ''' <summary>
    ''' Loads the selected row into the single-worker editor. Column indices follow the style order
    ''' in SetTableStyle_: 0 ID, 2 clave, 3 nombre, 4 estatus, 5 calificacion, 6 nota. A null status
    ''' shows as "Sin Evaluar"; a null grade becomes 0 and formats as "0.0", while 1234.5 would show
    ''' as "1,234.5".
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        pnlCaptura.Visible = True
        pnlCaptura.BringToFront()
        cmbEstatus.Focus()
        'Id del Trabajador 
        id_trabajador = dgDatos.Item(dgDatos.CurrentRowIndex, 0)
        lblClave.Text = dgDatos.Item(dgDatos.CurrentRowIndex, 2)
        lblNombre.Text = If(Not IsDBNull(dgDatos.Item(dgDatos.CurrentRowIndex, 3)), dgDatos.Item(dgDatos.CurrentRowIndex, 3).trim, "")
        cmbEstatus.SelectedItem = If(Not IsDBNull(dgDatos.Item(dgDatos.CurrentRowIndex, 4)), dgDatos.Item(dgDatos.CurrentRowIndex, 4).trim, "Sin Evaluar")
        txtCalificacion.Text = Format(IIf(Not IsDBNull(dgDatos.Item(dgDatos.CurrentRowIndex, 5)), dgDatos.Item(dgDatos.CurrentRowIndex, 5), 0), "###,##0.0") 'FIN INC 21030
        txtNota.Text = IIf(Not IsDBNull(dgDatos.Item(dgDatos.CurrentRowIndex, 6)), dgDatos.Item(dgDatos.CurrentRowIndex, 6), "")
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Two confirmations are required, the second warning that the course can no longer be
        ' modified or deleted afterwards.
        If MessageBox.Show("¿Desea Cerrar el curso?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            If MessageBox.Show("No podra Modificar ni Borrar el curso posteriormente, ¿Desea Continuar?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                'Actualiza Curso
                CLS_CAPACITACION.UpdateCatalogoProgramacionEstatus_(_id_curso)
                ' Logged after the course status call; the grid is not reloaded here.
                _descripcionBITA = "EVALUACION DE CURSOS, CERRAR CURSO"
                _descripcionBITA += ", Empresa: " + _cveempresa.Trim()
                _descripcionBITA += ", Clave: " + _clave.Trim()
                _descripcionBITA += ", Nombre : " + _nombre.Trim()
                _descripcionBITA += ", Instructor: " + _instructor.Trim()
                _descripcionBITA += ", Fecha Inicio: " + _fechainicio.Trim()

                CreaBitacora()
                ' GetCatalogoProgramacionTrabajadores sets these buttons from EstatusCurso, which
                ' this handler leaves unchanged.
                btnAprobados.Enabled = False
                btnReprobados.Enabled = False
                btnEditar.Enabled = False
                btnCerrar.Enabled = False
                MessageBox.Show("El Curso ha sido cerrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    Private Sub btnDC3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDC3.Click
        ' Starts as Nothing so the Finally block can tell whether the dialog was created before
        ' disposing it.
        Dim form As NC160010 = Nothing
        Try
            _descripcionBITA = "EVALUACION DE CURSOS, GENERAR DC3"
            _descripcionBITA += ", Empresa: " + _cveempresa.Trim()
            _descripcionBITA += ", Clave: " + _clave.Trim()
            _descripcionBITA += ", Nombre : " + _nombre.Trim()
            _descripcionBITA += ", Instructor: " + _instructor.Trim()
            _descripcionBITA += ", Fecha Inicio: " + _fechainicio.Trim()

            CreaBitacora()
            ' This form stays disabled while the modal NC160010 dialog runs; Finally re-enables it
            ' even when the log step or the dialog throws.
            Me.Enabled = False

            form = New NC160010        'INICIO 28329
            form.IDCurso = _id_curso
            form.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("btnDC3_Click : " & ex.Message)
        Finally
            Me.Enabled = True
            If form IsNot Nothing Then
                form.Dispose()
            End If
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing closes the form without saving, so any panel input is discarded.
        Me.Dispose(True)
    End Sub

    Private Sub btnActualizar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        ' pnlCalificacion is enabled only between a click on btnAprobados or btnReprobados and the
        ' end of that bulk update or Cancel, so False here means the single-worker edit opened by
        ' btnEditar.
        If pnlCalificacion.Enabled = False Then
            If MessageBox.Show("¿Desea guardar la modificacion?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' An empty grade is stored as 0; otherwise the trimmed text is implicitly
                ' converted to Double, e.g. "8.5" becomes 8.5.
                If Not txtCalificacion.Text.Trim = String.Empty Then
                    calificacion = txtCalificacion.Text.Trim
                Else
                    calificacion = 0
                End If
                ' Updates only the worker whose ID btnEditar captured, using the combo status,
                ' grade and note.
                CLS_CAPACITACION.UpdateEvaluacionByTrabajador_(id_trabajador, cmbEstatus.Text.Trim, calificacion, txtNota.Text.Trim)

                _descripcionBITA = "EVALUACION DE CURSOS, Editar Calificacion "
                _descripcionBITA += ", Empresa: " + _cveempresa.Trim()
                _descripcionBITA += ", Clave: " + _clave.Trim()
                _descripcionBITA += ", Nombre : " + _nombre.Trim()
                _descripcionBITA += ", Instructor: " + _instructor.Trim()
                _descripcionBITA += ", Fecha Inicio: " + _fechainicio.Trim()
                _descripcionBITA += ", Trabajador: " + lblClave.Text.Trim() + "-" + lblNombre.Text.Trim()
                _descripcionBITA += ", Estatus: " + cmbEstatus.Text.Trim()
                _descripcionBITA += ", Calificacion: " + txtCalificacion.Text.Trim()
                _descripcionBITA += ", Nota: " + txtNota.Text.Trim()

                CreaBitacora()

                ' After saving, the editor is hidden and cleared and the grid reloaded, which also
                ' refreshes the button states.
                pnlCaptura.SendToBack()
                pnlCaptura.Visible = False
                dgDatos.Focus()
                LimpiaCampos()
                GetCatalogoProgramacionTrabajadores()
            End If
        Else

            ' "Aprobado" or "Reprobado" is the status written to every enrolled row; the first
            ' argument only feeds the prompt and the log.
            If aprobar = True Then
                SetAprobarReprobar("Aprobar", "Aprobado")
            Else
                SetAprobarReprobar("Reprobar", "Reprobado")
            End If
            pnlCaptura.SendToBack()
            pnlCaptura.Visible = False
            pnlCalificacion.Visible = False 'INC 21030
            pnlCalificacion.Enabled = False
            dgDatos.Focus()
            LimpiaCampos()
            GetCatalogoProgramacionTrabajadores()
            'FIN INC 21030
        End If
    End Sub

    ''' <summary>
    ''' Discards the input without saving and leaves the grid data as it was.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click  'INC 21030
        pnlCaptura.SendToBack()
        pnlCaptura.Visible = False
        pnlCalificacion.Visible = False
        pnlCalificacion.Enabled = False
        dgDatos.Focus()
        LimpiaCampos()
    End Sub

    ''' <summary>
    ''' Reloads the course's workers and sets button states. With rows, the editing buttons follow
    ''' EstatusCurso ("Efectuado" locks them), DC3 is enabled and row 0 is selected. With no rows,
    ''' every button is disabled and the grid unbound, so no handler can act on an empty table.
    ''' </summary>
    Sub GetCatalogoProgramacionTrabajadores()
        dtPROGRAMACION_TRABAJADORES = CLS_CAPACITACION.GetCatalogoProgramacionTrabajadoresByID((_id_curso))
        If dtPROGRAMACION_TRABAJADORES.DefaultView.Count > 0 Then
            dgDatos.DataSource = dtPROGRAMACION_TRABAJADORES
            'INICIO 21475
            If _estatus_curso = "Efectuado" Then
                btnAprobados.Enabled = False
                btnReprobados.Enabled = False
                btnEditar.Enabled = False
                btnCerrar.Enabled = False
            Else
                btnAprobados.Enabled = True
                btnReprobados.Enabled = True
                btnEditar.Enabled = True
                btnCerrar.Enabled = True
            End If
            btnDC3.Enabled = True
            dgDatos.Select(0)
        Else
            btnAprobados.Enabled = False
            btnReprobados.Enabled = False
            btnEditar.Enabled = False
            btnCerrar.Enabled = False
            btnDC3.Enabled = False
            dgDatos.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Defines the grid columns in the order btnEditar relies on for its index lookups.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try


            With tsEvaluacion
                Dim aColumn As DataGridTextBoxColumn

                aColumn = New DataGridTextBoxColumn
                aColumn.MappingName = "ID"
                aColumn.HeaderText = "Id"
                aColumn.Alignment = HorizontalAlignment.Left
                ' Width 0 hides the ID and ID_PROGRA columns while keeping them in the grid, so
                ' indices 0 and 1 stay readable.
                aColumn.Width = 0
                aColumn.NullText = ""
                .GridColumnStyles.Add(aColumn)

                aColumn = New DataGridTextBoxColumn
                aColumn.MappingName = "ID_PROGRA"
                aColumn.HeaderText = ""
                aColumn.Alignment = HorizontalAlignment.Left
                aColumn.Width = 0
                aColumn.NullText = ""
                .GridColumnStyles.Add(aColumn)

                aColumn = New DataGridTextBoxColumn
                aColumn.MappingName = "CLAVE_TRABAJADOR"
                aColumn.HeaderText = "Clave"
                aColumn.Alignment = HorizontalAlignment.Center
                aColumn.Width = 50
                aColumn.NullText = ""
                .GridColumnStyles.Add(aColumn)

                aColumn = New DataGridTextBoxColumn
                aColumn.MappingName = "nombre_completo"
                aColumn.HeaderText = "Nombre"
                aColumn.Alignment = HorizontalAlignment.Left
                aColumn.Width = 250
                aColumn.NullText = ""
                .GridColumnStyles.Add(aColumn)

                'INICIO 21030
                aColumn = New DataGridTextBoxColumn
                aColumn.MappingName = "estatus"
                aColumn.HeaderText = "Estatus"
                aColumn.Alignment = HorizontalAlignment.Center
                aColumn.Width = 80
                aColumn.NullText = ""
                .GridColumnStyles.Add(aColumn)

                aColumn = New DataGridTextBoxColumn
                aColumn.MappingName = "calificacion"
                aColumn.HeaderText = "Calificacion"
                aColumn.Alignment = HorizontalAlignment.Center
                aColumn.Width = 80
                ' A null grade displays as "0.0"; stored values show a thousands separator and one
                ' decimal, e.g. 1234.56 as "1,234.6".
                aColumn.NullText = "0.0"
                aColumn.Format = "#,##0.0"
                .GridColumnStyles.Add(aColumn)

                aColumn = New DataGridTextBoxColumn
                aColumn.MappingName = "nota"
                aColumn.HeaderText = "Nota"
                aColumn.Alignment = HorizontalAlignment.Left
                aColumn.Width = 250
                aColumn.NullText = ""
                .GridColumnStyles.Add(aColumn)
                'FIN 21030

                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Resets both the single-worker and bulk fields; setting SelectedIndex to 0 needs cmbEstatus
    ''' to hold at least one item.
    ''' </summary>
    Sub LimpiaCampos()
        lblClave.Text = ""
        lblNombre.Text = ""
        cmbEstatus.SelectedIndex = 0
        txtCalificacion.Text = ""
        txtNota.Text = ""
        txtCalificacion2.Text = ""
        txtNota2.Text = "" 'FIN 21030
    End Sub

    ''' <summary>
    ''' Bulk path: after confirmation it fills an empty grade with "0.0" so the Double conversion
    ''' succeeds, and logs once. It then writes the same status, grade and note to every cached row
    ''' of this course before reloading.
    ''' </summary>
    Sub SetAprobarReprobar(ByVal mensaje As String, ByVal estatus As String)
        If MessageBox.Show("¿Desea " + mensaje + " con la calificacion capturada, a todos los Empleados Inscritos?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            'INICIO 21030
            If txtCalificacion2.Text.Trim = String.Empty Then
                ' The log text below records "0.0" rather than a blank when no grade was typed.
                txtCalificacion2.Text = "0.0"
            End If
            _descripcionBITA = "EVALUACION DE CURSOS, " + mensaje.Trim + " Masivo, Estatus : " + estatus.Trim()
            _descripcionBITA += ", Empresa: " + _cveempresa.Trim()
            _descripcionBITA += ", Clave: " + _clave.Trim()
            _descripcionBITA += ", Nombre : " + _nombre.Trim()
            _descripcionBITA += ", Instructor: " + _instructor.Trim()
            _descripcionBITA += ", Fecha Inicio: " + _fechainicio.Trim()
            _descripcionBITA += ", Calificacion: " + txtCalificacion2.Text.Trim()
            _descripcionBITA += ", Nota: " + txtNota2.Text.Trim()
            CreaBitacora()
            ' Compares ID_PROGRA with the course id as a quoted literal; with IDCurso 15 the
            ' expression is ID_PROGRA = '15'. Only rows in the last loaded table are touched.
            Dim Rows() As DataRow = dtPROGRAMACION_TRABAJADORES.Select("ID_PROGRA = '" & _id_curso & "'")
            ' Each iteration overwrites the shared id_trabajador, calificacion and nota fields, so
            ' after the loop they hold the last row's values.
            For Each row As DataRow In Rows
                'Id del Trabajador 
                id_trabajador = row("ID") 'INICIO 28329
                'FIN 28329
                calificacion = txtCalificacion2.Text.Trim
                nota = txtNota2.Text.Trim

                CLS_CAPACITACION.UpdateEvaluacionByTrabajador_(id_trabajador, estatus, calificacion, nota)
            Next
            GetCatalogoProgramacionTrabajadores()
            'FIN 21030
        End If
    End Sub
    ''' <summary>
    ''' Keypress filter that returns the key code to accept or 0 to reject. Backspace (8) and digits
    ''' pass, and a period (46) passes only when texto has none yet. Example: texto "8" with '.'
    ''' returns 46; texto "8.5" with '.' returns 0, because the digit test already set 0 and the
    ''' period check finds one.
    ''' </summary>
    Public Function NumerosMonto(ByVal Keyascii As Short, ByVal texto As String) As Short

        If Keyascii = 8 Then
            NumerosMonto = Keyascii
            Exit Function
        Else
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                NumerosMonto = 0
            Else
                NumerosMonto = Keyascii
            End If

            Dim caso As Short = Keyascii
            Select Case caso
                Case 46
                    If InStr(texto, ".") = 0 Then
                        NumerosMonto = Keyascii
                    End If
            End Select
        End If

    End Function
    ''' <summary>
    ''' Writes one user-log record from _descripcionBITA, cut to its first 2000 characters. The
    ''' record carries today's date, a 24-hour time, the login from gUSUARIO, the executable path
    ''' with this form's name, and the machine name. Failures only show a message and do not
    ''' propagate, so the caller's earlier update stands.
    ''' </summary>
    Private Sub CreaBitacora()
        Try

            Dim bitacora As New CLS_PARAMETROS
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000) '@ 05/08/2013
            With bitacora
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(DateTime.Now, "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
