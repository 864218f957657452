' Handles the course detail parts of a Windows Forms course catalog screen: it clears and shows or
' hides the course fields, filters keystrokes for amount boxes, and keeps the knowledge,
' department, position and resource lists attached to the current course. The knowledge,
' department and position lists share one cycle: a "new" button opens a capture panel, F4 or a
' double-click opens a lookup, leaving the key box checks it against a catalog table, saving
' rejects duplicates, inserts through mCAPACITACION and reloads, and deleting reads the hidden ID
' from grid column 0. Every list is reloaded for the company in cveempresa and filtered by
' mCAPACITACION.ClaveCurso, so that key must be set before any reload or save. The shared
' lcontinua flag turns off the LostFocus check while a lookup runs. btnCancelar stays disabled
' while a capture panel is open.
Imports LORVAVEX.PROCNASA
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports System.Data.SqlClient
Imports Microsoft.Win32

Namespace ESPIRIT.CAPACITACION
Partial Public Class NC120010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resets the course form to an empty state: text boxes are blanked, both quota spinners go to
    ''' 0, the first tab is selected and the three cost boxes show "0.00" instead of being left
    ''' empty.
    ''' </summary>
    Public Sub LimpiaCampos()
        txtClaveCurso.Text = ""
        txtDescripcion.Text = ""
        txtRequisitos.Text = ""
        txtValorCurricular.Text = ""
        txtObservaciones.Text = ""
        txtDirigido.Text = ""
        txtTemario.Text = ""
        nudCupoMinimo.Value = 0
        nudCupoMaximo.Value = 0
        tcCurso.SelectedIndex = 0

        txtCostoInstructor.Text = "0.00"
        txtCostoRecurso.Text = "0.00"
        txtCostoTotal.Text = "0.00"

        'Limpia las tablas que corresponden a los detalles
        dgConocimientos.DataSource = Nothing
        ' Setting DataSource to Nothing leaves the four grids empty even though their DataTables
        ' are still held in fields; each Get… method binds them again when its filtered list has
        ' rows.
        dgDeptos.DataSource = Nothing
        dgPuestos.DataSource = Nothing
        dgRecursos.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Shows the four detail panels. The course tabs then offer editing of knowledges, departments,
    ''' positions and resources.
    ''' </summary>
    Public Sub HabilitaDetalleCurso()
        pnlConocimientos.Visible = True
        pnlDeptos.Visible = True
        pnlPuestos.Visible = True
        pnlRecursos.Visible = True
    End Sub

    ''' <summary>
    ''' Hides the same four detail panels. It is the exact reverse of HabilitaDetalleCurso.
    ''' </summary>
    Public Sub DeshabilitaDetalleCurso()
        pnlConocimientos.Visible = False
        pnlDeptos.Visible = False
        pnlPuestos.Visible = False
        pnlRecursos.Visible = False
    End Sub

    ''' <summary>
    ''' Keystroke filter for amount boxes. It returns the key code to accept the key, or 0 to reject
    ''' it. Backspace (8) always passes. Digits pass. A decimal point (46) passes only when texto
    ''' has no "." yet. Example: 46 with texto "12" returns 46, 46 with "12.5" returns 0, and 65
    ''' ("A") returns 0.
    ''' </summary>
    Public Function NumerosMonto(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            NumerosMonto = Keyascii
        Else
            ' A period is not in the digit string, so 46 gets 0 here first; the Select Case below
            ' can raise it back to 46.
            If InStr("1234567890", Chr(Keyascii)) = 0 Then
                NumerosMonto = 0
            Else
                NumerosMonto = Keyascii
            End If

            Select Case Keyascii
                Case 46
                    ' The empty branch keeps the 0 set above, so a second decimal point is
                    ' refused.
                    If InStr(texto, ".") <> 0 Then
                    Else
                        NumerosMonto = Keyascii
                    End If
            End Select
        End If
    End Function

    ''' <summary>
    ''' Opens the knowledge catalog form modally, with the company key and origin "C", so new
    ''' knowledges can be registered without leaving this screen.
    ''' </summary>
    Private Sub btnNuevoCatalogoConocimiento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevoCatalogoConocimiento.Click
        Dim frm As NC100010
        Try
            ' The owner form is disabled while the dialog is open. The Finally block enables it
            ' again even if the dialog throws.
            Me.Enabled = False

            frm = New NC100010
            frm.clave_empresa = cveempresa.Trim
            frm.origen_operacion = "C"
            frm.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnNuevoCatalogoConocimiento_Click : " & ex.Message)
        Finally
            Me.Enabled = True
            If Not frm Is Nothing Then frm.Dispose()
            ' Both tables are reloaded after the dialog closes, whatever its outcome. Keys added
            ' there are then found by the lookup and by the LostFocus check, which read
            ' dtCONOCIMIENTOS.
            Call GetCatalogoCursosConocimientos()
            dtCONOCIMIENTOS = CLS_CAPACITACION.GetCatalogoConocimientosByEmpresa(cveempresa.Trim)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the knowledge capture panel. The grid shrinks from 224 to 168 to make room for it, and
    ''' the save and cancel handlers set it back to 224.
    ''' </summary>
    Private Sub btnNuevoConocimiento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevoConocimiento.Click
        dgConocimientos.Height = 168
        pnlCapturaConocimientos.Visible = True
        pnlCapturaConocimientos.BringToFront()
        txtClaveConocimiento.Focus()

        ' The main cancel button stays off until this panel is closed by saving or cancelling, so
        ' the two operations cannot overlap.
        btnCancelar.Enabled = False
    End Sub

    Private Sub btnBorrarConocimiento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarConocimiento.Click
        Dim id As Integer

        Try
            If MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' Column 0 is the ID column defined in SetTableStyleConocimientos_ with width 0.
                ' It is hidden from the user but still holds the row's ID for the delete.
                id = dgConocimientos(dgConocimientos.CurrentRowIndex, 0)

                mCAPACITACION.DeleteCatalogoCursosConocimientos(id)

                ' The list is reloaded so the grid and the delete button match the rows left for
                ' the course.
                Call GetCatalogoCursosConocimientos()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrarConocimiento_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves one knowledge for the current course. The insert runs only if ValidaConocimientos
    ''' accepts the key. It uses the key and company set here plus whatever else mCAPACITACION
    ''' already holds, including ClaveCurso.
    ''' </summary>
    Private Sub btnGuardarConocimiento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardarConocimiento.Click
        If ValidaConocimientos() Then
            With mCAPACITACION
                .ClaveConocimiento = txtClaveConocimiento.Text.Trim
                .cveempresa = cveempresa.Trim
                .InsertCatalogoCursosConocimientosByEmpresa()
            End With

            'lo ponemos en la tabla
            GetCatalogoCursosConocimientos()

            ' Closes the capture panel exactly as the cancel handler does, after the list has been
            ' reloaded.
            pnlCapturaConocimientos.SendToBack()
            pnlCapturaConocimientos.Visible = False
            dgConocimientos.Height = 224
            dgConocimientos.Focus()

            txtClaveConocimiento.Text = ""
            lblConocimiento.Text = ""
            sbpMensaje.Text = ""

            btnCancelar.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Throws away the capture: hides the panel, restores the grid height, clears the key, name
    ''' label and status text, and enables the main cancel button again.
    ''' </summary>
    Private Sub btnCancelarConocimiento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelarConocimiento.Click
        pnlCapturaConocimientos.SendToBack()
        pnlCapturaConocimientos.Visible = False
        dgConocimientos.Height = 224
        dgConocimientos.Focus()

        txtClaveConocimiento.Text = ""
        lblConocimiento.Text = ""
        sbpMensaje.Text = ""

        btnCancelar.Enabled = True
    End Sub

    ''' <summary>
    ''' F4 opens the knowledge lookup. lcontinua is false during the call, so focus moving to the
    ''' lookup does not fire the "not registered" check in LostFocus.
    ''' </summary>
    Private Sub txtClaveConocimiento_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveConocimiento.KeyDown
        If e.KeyCode = Keys.F4 Then
            lcontinua = False
            Call ayudaConocimientos_()
            lcontinua = True
        End If
    End Sub

    ''' <summary>
    ''' Double-click is a second way into the same lookup, with the same lcontinua guard.
    ''' </summary>
    Private Sub txtClaveConocimiento_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveConocimiento.DoubleClick
        lcontinua = False
        Call ayudaConocimientos_()
        lcontinua = True
    End Sub

    ''' <summary>
    ''' Checks a typed knowledge key against the company catalog in dtCONOCIMIENTOS. A match fills
    ''' the name label. An unknown key warns the user, clears the box and puts focus back. An empty
    ''' box, or a call made while a lookup is running, is skipped.
    ''' </summary>
    Private Sub txtClaveConocimiento_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveConocimiento.LostFocus
        Dim Row() As DataRow

        Try
            If lcontinua Then
                If txtClaveConocimiento.Text.Trim <> String.Empty Then
                    Row = dtCONOCIMIENTOS.Select("CLAVE_CONOCIMIENTO='" & txtClaveConocimiento.Text.Trim & "'")
                    If Row.Length > 0 Then
                        lblConocimiento.Text = Trim(Row(0).Item("nombre_conocimiento"))
                    Else
                        MessageBox.Show("La Clave Conocimiento no esta dada de alta", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClaveConocimiento.Text = ""
                        txtClaveConocimiento.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveConocimiento_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads every course-knowledge row for the company and narrows the table's DefaultView to
    ''' the current course. The DataGrid shows that filtered view. When the filter leaves no rows,
    ''' the grid is unbound and delete is disabled, so the delete handler never reads a row index
    ''' from an empty grid.
    ''' </summary>
    Sub GetCatalogoCursosConocimientos()
        dtCURSOS_CONOCIMIENTOS = mCAPACITACION.GetCatalogoCursosConocimientosByEmpresa(cveempresa.Trim)
        dtCURSOS_CONOCIMIENTOS.DefaultView.RowFilter = "CLAVE_CURSO = '" & mCAPACITACION.ClaveCurso & "'"
        If dtCURSOS_CONOCIMIENTOS.DefaultView.Count > 0 Then
            dgConocimientos.DataSource = dtCURSOS_CONOCIMIENTOS
            btnBorrarConocimiento.Enabled = True
            ' Selects the first row so CurrentRowIndex points at a real row for a later delete.
            dgConocimientos.Select(0)
        Else
            btnBorrarConocimiento.Enabled = False
            dgConocimientos.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Builds the read-only column layout for the knowledge grid. The columns are matched to the
    ''' data by MappingName.
    ''' </summary>
    Private Sub SetTableStyleConocimientos_()
        Dim ts As DataGridTableStyle
        Dim cField As DataGridTextBoxColumn
        Dim bcField As DataGridBoolColumn

        Try
            ts = Me.tsConocimientos

            cField = New DataGridTextBoxColumn
            With cField
                ' Width 0 hides the ID but keeps it as column 0. The delete handler reads the
                ' record ID from that position.
                .MappingName = "ID" : .HeaderText = "Id" : .Alignment = HorizontalAlignment.Left : .Width = 0 : .NullText = ""
            End With
            ts.GridColumnStyles.Add(cField)

            cField = New DataGridTextBoxColumn
            With cField
                .MappingName = "CLAVE_CONOCIMIENTO" : .HeaderText = "CLAVE" : .Alignment = HorizontalAlignment.Center : .Width = 200 : .NullText = ""
            End With
            ts.GridColumnStyles.Add(cField)

            cField = New DataGridTextBoxColumn
            With cField
                .MappingName = "nombre_conocimiento" : .HeaderText = "DESCRIPCION" : .Alignment = HorizontalAlignment.Left : .Width = 520 : .NullText = ""
            End With
            ts.GridColumnStyles.Add(cField)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the shared F4 lookup over dtCONOCIMIENTOS, starting from the text already typed. It
    ''' passes the key column, the description column and their captions, with the unused extra
    ''' column slots left empty. If the user picks a row, the key and name are copied in. If
    ''' ayudaF4x_ returns Nothing, the fields stay as they were.
    ''' </summary>
    Sub ayudaConocimientos_()
        Dim row As DataRow
        Try
            row = Funciones.ayudaF4x_(dtCONOCIMIENTOS, txtClaveConocimiento.Text.Trim, "Catalogo Conocimientos", "CLAVE_CONOCIMIENTO", "Clave", "nombre_conocimiento", "Descripcion", "", "", "", "")
            If Not row Is Nothing Then
                txtClaveConocimiento.Text = Trim(row.Item("CLAVE_CONOCIMIENTO"))
                lblConocimiento.Text = Trim(row.Item("nombre_conocimiento"))
                txtClaveConocimiento.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaConocimientos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Validation before saving a knowledge. An empty key is reported first. A key already linked
    ''' to the current course in dtCURSOS_CONOCIMIENTOS is refused and cleared. This needs
    ''' GetCatalogoCursosConocimientos to have loaded that table already.
    ''' </summary>
    Function ValidaConocimientos() As Boolean
        Dim Row() As DataRow

        ' The duplicate search runs before the empty check. Its result is used only when the key
        ' is not blank.
        Row = dtCURSOS_CONOCIMIENTOS.Select("CLAVE_CONOCIMIENTO = '" & txtClaveConocimiento.Text.Trim & "' AND CLAVE_CURSO = '" & mCAPACITACION.ClaveCurso & "'")

        If txtClaveConocimiento.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Clave de Conocimiento", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtClaveConocimiento.Focus()
            Return False
        ElseIf Row.Length > 0 Then
            MessageBox.Show("La Clave ya existe en el curso", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtClaveConocimiento.Text = ""
            lblConocimiento.Text = ""
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Department version of the capture cycle: the grid shrinks from 224 to 168 and the main
    ''' cancel button is disabled until save or cancel.
    ''' </summary>
    Private Sub btnNuevoDepto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevoDepto.Click
        dgDeptos.Height = 168
        pnlCapturaDeptos.Visible = True
        pnlCapturaDeptos.BringToFront()
        txtClaveDepto.Focus()

        btnCancelar.Enabled = False
    End Sub

    Private Sub btnBorrarDepto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarDepto.Click
        Dim id As Integer

        Try
            If MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' Reads the record ID from the hidden column 0 of the department grid.
                id = dgDeptos(dgDeptos.CurrentRowIndex, 0)

                mCAPACITACION.DeleteCatalogoCursosDeptos(id)

                Call GetCatalogoCursosDeptos()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrarDepto_Click : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves one department for the current course once ValidaDeptos accepts it. The reload that
    ''' follows also refreshes the position catalog.
    ''' </summary>
    Private Sub btnGuardarDepto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardarDepto.Click
        If ValidaDeptos() Then
            With mCAPACITACION
                .ClaveDepto = txtClaveDepto.Text.Trim
                .cveempresa = cveempresa.Trim
                .InsertCatalogoCursosDeptosByEmpresa()
            End With

            'lo ponemos en la tabla
            GetCatalogoCursosDeptos()

            pnlCapturaDeptos.SendToBack()
            pnlCapturaDeptos.Visible = False
            dgDeptos.Height = 224
            dgDeptos.Focus()

            txtClaveDepto.Text = ""
            lblDepto.Text = ""
            sbpMensaje.Text = ""

            btnCancelar.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Closes the department capture panel without saving and puts the grid and buttons back to
    ''' their normal state.
    ''' </summary>
    Private Sub btnCancelarDepto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelarDepto.Click
        pnlCapturaDeptos.SendToBack()
        pnlCapturaDeptos.Visible = False
        dgDeptos.Height = 224
        dgDeptos.Focus()

        txtClaveDepto.Text = ""
        lblDepto.Text = ""
        sbpMensaje.Text = ""

        btnCancelar.Enabled = True
    End Sub

    ''' <summary>
    ''' F4 opens the department lookup, with lcontinua turned off so LostFocus does not validate
    ''' while the lookup has focus.
    ''' </summary>
    Private Sub txtClaveDepto_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveDepto.KeyDown
        If e.KeyCode = Keys.F4 Then
            lcontinua = False
            Call ayudaDeptos_()
            lcontinua = True
        End If
    End Sub

    ''' <summary>
    ''' Double-click route into the same department lookup, with the same guard.
    ''' </summary>
    Private Sub txtClaveDepto_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveDepto.DoubleClick
        lcontinua = False
        Call ayudaDeptos_()
        lcontinua = True
    End Sub

    ''' <summary>
    ''' Checks a typed department key against dtDEPTOS. A match shows the name. An unknown key
    ''' warns, clears the box and puts focus back. Blank input, or input during a lookup, is
    ''' ignored.
    ''' </summary>
    Private Sub txtClaveDepto_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveDepto.LostFocus
        Dim Row() As DataRow

        Try
            If lcontinua Then
                If txtClaveDepto.Text.Trim <> String.Empty Then
                    Row = dtDEPTOS.Select("CLAVE_DEPTO ='" & txtClaveDepto.Text.Trim & "'")
                    If Row.Length > 0 Then
                        lblDepto.Text = Trim(Row(0).Item("nombre_depto"))
                    Else
                        MessageBox.Show("La Clave Departamento no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClaveDepto.Text = ""
                        txtClaveDepto.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveDepto_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the course-department rows for the company and filters the view to the current
    ''' course. It also rebuilds dtPUESTOS from the company and course key, so the position lookup
    ''' and the position check follow every department change.
    ''' </summary>
    Sub GetCatalogoCursosDeptos()
        dtCURSOS_DEPTOS = mCAPACITACION.GetCatalogoCursosDeptosByEmpresa(cveempresa.Trim)
        dtCURSOS_DEPTOS.DefaultView.RowFilter = "CLAVE_CURSO = '" & mCAPACITACION.ClaveCurso & "'"

        'Obtenemos los puestos del departamento
        dtPUESTOS = CLS_CATALOGOS.GetCursosDeptoPuestosByEmpresa(cveempresa.Trim, mCAPACITACION.ClaveCurso.Trim)

        If dtCURSOS_DEPTOS.DefaultView.Count > 0 Then
            dgDeptos.DataSource = dtCURSOS_DEPTOS
            btnBorrarDepto.Enabled = True
            dgDeptos.Select(0)
        Else
            btnBorrarDepto.Enabled = False
            dgDeptos.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Read-only department grid layout. The ID column has width 0 and stays at index 0 for
    ''' deletes.
    ''' </summary>
    Private Sub SetTableStyleDeptos_()
        Dim ts As DataGridTableStyle
        Dim cField As DataGridTextBoxColumn
        Dim bcField As DataGridBoolColumn

        Try
            ts = Me.tsDeptos

            cField = New DataGridTextBoxColumn
            With cField
                .MappingName = "ID" : .HeaderText = "Id" : .Alignment = HorizontalAlignment.Left : .Width = 0 : .NullText = ""
            End With
            ts.GridColumnStyles.Add(cField)

            cField = New DataGridTextBoxColumn
            With cField
                .MappingName = "CLAVE_DEPTO" : .HeaderText = "CLAVE" : .Alignment = HorizontalAlignment.Center : .Width = 200 : .NullText = ""
            End With
            ts.GridColumnStyles.Add(cField)

            cField = New DataGridTextBoxColumn
            With cField
                .MappingName = "nombre_depto" : .HeaderText = "DESCRIPCION" : .Alignment = HorizontalAlignment.Left : .Width = 520 : .NullText = ""
            End With
            ts.GridColumnStyles.Add(cField)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shared F4 lookup over dtDEPTOS. A chosen row fills the department key and name, and no
    ''' choice leaves them unchanged.
    ''' </summary>
    Sub ayudaDeptos_()
        Dim row As DataRow
        Try
            row = Funciones.ayudaF4x_(dtDEPTOS, txtClaveDepto.Text.Trim, "Catalogo Departamentos", "CLAVE_DEPTO", "Clave", "nombre_depto", "Descripcion", "", "", "", "")
            If Not row Is Nothing Then
                txtClaveDepto.Text = Trim(row.Item("CLAVE_DEPTO"))
                lblDepto.Text = Trim(row.Item("nombre_depto"))
                txtClaveDepto.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaDeptos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Refuses a blank department key. It also refuses a key already linked to the current course
    ''' in dtCURSOS_DEPTOS, and clears the fields in that case.
    ''' </summary>
    Function ValidaDeptos() As Boolean
        Dim Row() As DataRow

        Row = dtCURSOS_DEPTOS.Select("CLAVE_DEPTO = '" & txtClaveDepto.Text.Trim & "' AND CLAVE_CURSO = '" & mCAPACITACION.ClaveCurso & "'")

        If txtClaveDepto.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Clave de Departamento", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtClaveDepto.Focus()
            Return False
        ElseIf Row.Length > 0 Then
            MessageBox.Show("La Clave ya existe en el curso", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtClaveDepto.Text = ""
            lblDepto.Text = ""
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Position version of the capture cycle, with the same grid shrink and the same main-cancel
    ''' lockout.
    ''' </summary>
    Private Sub btnNuevoPuesto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevoPuesto.Click
        dgPuestos.Height = 168
        pnlCapturaPuestos.Visible = True
        pnlCapturaPuestos.BringToFront()
        txtClavePuesto.Focus()

        btnCancelar.Enabled = False
    End Sub

    Private Sub btnBorrarPuesto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarPuesto.Click
        Dim id As Integer

        Try
            If MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' The position record ID comes from hidden grid column 0.
                id = dgPuestos(dgPuestos.CurrentRowIndex, 0)

                mCAPACITACION.DeleteCatalogoCursosPuestos(id)

                Call GetCatalogoCursosPuestos()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrarPuesto_Click  : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves one position for the current course through mCAPACITACION once ValidaPuestos accepts
    ''' it, then reloads the list.
    ''' </summary>
    Private Sub btnGuardarPuesto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardarPuesto.Click
        If ValidaPuestos() Then
            With mCAPACITACION
                .ClavePuesto = txtClavePuesto.Text.Trim
                .cveempresa = cveempresa.Trim
                .InsertCatalogoCursosPuestosByEmpresa()
            End With

            'lo ponemos en la tabla
            GetCatalogoCursosPuestos()

            pnlCapturaPuestos.SendToBack()
            pnlCapturaPuestos.Visible = False
            dgPuestos.Height = 224
            dgPuestos.Focus()

            txtClavePuesto.Text = ""
            lblPuesto.Text = ""
            sbpMensaje.Text = ""

            btnCancelar.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Throws away the position capture and restores the grid, fields and main cancel button.
    ''' </summary>
    Private Sub btnCancelarPuesto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelarPuesto.Click
        pnlCapturaPuestos.SendToBack()
        pnlCapturaPuestos.Visible = False
        dgPuestos.Height = 224
        dgPuestos.Focus()

        txtClavePuesto.Text = ""
        lblPuesto.Text = ""
        sbpMensaje.Text = ""

        btnCancelar.Enabled = True
    End Sub

    ''' <summary>
    ''' F4 opens the position lookup, with lcontinua turned off so LostFocus does not validate
    ''' during it.
    ''' </summary>
    Private Sub txtClavePuesto_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClavePuesto.KeyDown
        If e.KeyCode = Keys.F4 Then
            lcontinua = False
            Call ayudaPuestos_()
            lcontinua = True
        End If
    End Sub

    ''' <summary>
    ''' Double-click route into the same position lookup.
    ''' </summary>
    Private Sub txtClavePuesto_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClavePuesto.DoubleClick
        lcontinua = False
        Call ayudaPuestos_()
        lcontinua = True
    End Sub

    ''' <summary>
    ''' Checks the position key against dtPUESTOS. That table is filled by GetCatalogoCursosDeptos
    ''' for the current course, so a position is known only after that reload has run.
    ''' </summary>
    Private Sub txtClavePuesto_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClavePuesto.LostFocus
        Dim Row() As DataRow

        Try
            If lcontinua Then
                If txtClavePuesto.Text.Trim <> String.Empty Then
                    Row = dtPUESTOS.Select("CLAVE_PUESTO ='" & txtClavePuesto.Text.Trim & "'")
                    If Row.Length > 0 Then
                        lblPuesto.Text = Trim(Row(0).Item("nombre_puesto"))
                    Else
                        MessageBox.Show("La Clave Puesto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClavePuesto.Text = ""
                        txtClavePuesto.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClavePuesto_LostFocus : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the course-position rows for the company, filters them to the current course, and
    ''' binds the grid or unbinds it and disables delete when none remain.
    ''' </summary>
    Sub GetCatalogoCursosPuestos()
        dtCURSOS_PUESTOS = mCAPACITACION.GetCatalogoCursosPuestosByEmpresa(cveempresa.Trim)
        dtCURSOS_PUESTOS.DefaultView.RowFilter = "CLAVE_CURSO = '" & mCAPACITACION.ClaveCurso & "'"
        If dtCURSOS_PUESTOS.DefaultView.Count > 0 Then
            dgPuestos.DataSource = dtCURSOS_PUESTOS
            btnBorrarPuesto.Enabled = True
            dgPuestos.Select(0)
        Else
            btnBorrarPuesto.Enabled = False
            dgPuestos.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Read-only position grid layout, with the hidden ID column at index 0.
    ''' </summary>
    Private Sub SetTableStylePuestos_()
        Dim ts As DataGridTableStyle
        Dim cField As DataGridTextBoxColumn
        Dim bcField As DataGridBoolColumn

        Try
            ts = Me.tsPuestos

            cField = New DataGridTextBoxColumn
            With cField
                .MappingName = "ID" : .HeaderText = "Id" : .Alignment = HorizontalAlignment.Left : .Width = 0 : .NullText = ""
            End With
            ts.GridColumnStyles.Add(cField)

            cField = New DataGridTextBoxColumn
            With cField
                .MappingName = "CLAVE_PUESTO" : .HeaderText = "CLAVE" : .Alignment = HorizontalAlignment.Center : .Width = 200 : .NullText = ""
            End With
            ts.GridColumnStyles.Add(cField)

            cField = New DataGridTextBoxColumn
            With cField
                .MappingName = "nombre_puesto" : .HeaderText = "DESCRIPCION" : .Alignment = HorizontalAlignment.Left : .Width = 520 : .NullText = ""
            End With
            ts.GridColumnStyles.Add(cField)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shared F4 lookup over dtPUESTOS. A chosen row fills the position key and name.
    ''' </summary>
    Sub ayudaPuestos_()
        Dim row As DataRow
        Try
            row = Funciones.ayudaF4x_(dtPUESTOS, txtClavePuesto.Text.Trim, "Catalogo Puestos", "CLAVE_PUESTO", "Clave", "nombre_puesto", "Descripcion", "", "", "", "")
            If Not row Is Nothing Then
                txtClavePuesto.Text = Trim(row.Item("CLAVE_PUESTO"))
                lblPuesto.Text = Trim(row.Item("nombre_puesto"))
                txtClavePuesto.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaPuestos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Refuses a blank position key, or one already linked to the current course in
    ''' dtCURSOS_PUESTOS.
    ''' </summary>
    Function ValidaPuestos() As Boolean
        Dim Row() As DataRow

        Row = dtCURSOS_PUESTOS.Select("CLAVE_PUESTO = '" & txtClavePuesto.Text.Trim & "' AND CLAVE_CURSO = '" & mCAPACITACION.ClaveCurso & "'")

        If txtClavePuesto.Text.Trim = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Clave de Puesto", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtClavePuesto.Focus()
            Return False
        ElseIf Row.Length > 0 Then
            MessageBox.Show("La Clave ya existe en el curso", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtClavePuesto.Text = ""
            lblPuesto.Text = ""
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Opens the resource capture panel. Unlike the other three lists, it does not resize the grid.
    ''' pnlTotal is brought forward after the capture panel so it stays on top.
    ''' </summary>
    Private Sub btnNuevoRecurso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevoRecurso.Click
        pnlCapturaRecursos.Visible = True
        pnlCapturaRecursos.BringToFront()
        pnlTotal.BringToFront()

        'ponemos que '[RRH] Recurso de la persona'
        cmbRecursoxPersona.SelectedIndex = 1

        txtNombreRecurso.Focus()
        ' lcargado is set only after the combo index and focus changes above, once the panel is
        ' ready.
        lcargado = True

        btnCancelar.Enabled = False
    End Sub

    Private Sub btnBorrarRecurso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarRecurso.Click
        Dim id As Integer

        Try
            If MessageBox.Show("¿Desea borrar el registro seleccionado?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' The resource record ID is read from column 0 of the resource grid.
                id = dgRecursos(dgRecursos.CurrentRowIndex, 0)

                mCAPACITACION.DeleteCatalogoCursosRecursos(id)

                Call GetCatalogoCursosRecursos()
                ' After the resource list is reloaded, the course catalog is reloaded as well.
                Call GetCatalogoCursos()
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrarRecurso_Click : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
