' Drives the training-course resources sub-form: entry of a resource's description, quantity,
' mode, cost and note, with live totals and input filtering. Saving copies the inputs into the
' shared mCAPACITACION object, inserts the row, then reloads the resource grid and course list
' before hiding and clearing the panel. GetCatalogoCursosRecursos loads the company's resources,
' shows those of the current course in the grid, and derives the resource, instructor and grand
' totals. The lcargado and lcontinua2 flags decide whether combo-box changes recalculate or
' re-filter. CreaBitacora builds an audit record with user, time and machine data and inserts it.
Imports System.Windows.Forms

Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ESPIRIT
Imports MINETRA.ENCRIPTA


Namespace ESPIRIT.CAPACITACION
Partial Public Class NC120010
    Inherits System.Windows.Forms.Form



    Private Sub btnGuardarRecurso_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGuardarRecurso.Click
        ' Only the description is required, so quantity and cost are not checked here and fall
        ' back to 0 when they are not numeric.
        If ValidaRecursos() Then ' Validacion de que se hayan capturado correctamente los datos del recurso.
            With mCAPACITACION
                .Descripcion = txtNombreRecurso.Text.Trim()
                .Cantidad = If(IsNumeric(txtRecursoCantidad.Text.Trim()), CDbl(txtRecursoCantidad.Text.Trim()), 0)
                .XPersona = cmbRecursoxPersona.Text.Trim()
                .Costo = If(IsNumeric(txtRecursoCosto.Text.Trim()), CDbl(txtRecursoCosto.Text.Trim()), 0)
                .Nota = txtRecursoNota.Text.Trim()
                .cveempresa = cveempresa.Trim
                ' The insert must come before the reloads below so the new row appears in the grid
                ' and its total is counted.
                .InsertCatalogoCursosRecursosByEmpresa()
            End With
            GetCatalogoCursosRecursos() ' Obtiene la informacion de los recursos.
            GetCatalogoCursos()
            pnlCapturaRecursos.SendToBack() ' Oculta la sub-forma.
            pnlCapturaRecursos.Visible = False
            dgRecursos.Focus()
            txtNombreRecurso.Text = "" ' Limpieza de los controles.
            txtRecursoCantidad.Text = ""
            ' The text boxes are emptied before the combo is reset, so any recalculation the combo
            ' change triggers finds empty fields and leaves the total alone.
            cmbRecursoxPersona.SelectedIndex = 1
            txtRecursoCosto.Text = ""
            txtRecursoTotal.Text = "0.00"
            txtRecursoNota.Text = ""
            lcargado = False
            btnCancelar.Enabled = True
        End If
    End Sub

    Private Sub btnCancelarRecurso_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelarRecurso.Click
        ' Does the same panel close and control reset as a save, but nothing is written.
        pnlCapturaRecursos.SendToBack()
        pnlCapturaRecursos.Visible = False
        dgRecursos.Focus()
        txtNombreRecurso.Text = ""
        txtRecursoCantidad.Text = ""
        cmbRecursoxPersona.SelectedIndex = 1
        txtRecursoCosto.Text = ""
        txtRecursoTotal.Text = "0.00"
        txtRecursoNota.Text = ""
        lcargado = False
        btnCancelar.Enabled = True
    End Sub

    ''' <summary>
    ''' Shared key filter for the amount boxes: NumerosMonto receives the key code and the current
    ''' text, and a 0 result marks the key as handled so it never reaches the box.
    ''' </summary>
    Private Sub txtCantidades_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRecursoCantidad.KeyPress, _
                      txtRecursoCosto.KeyPress, _
                        txtCostoInstructor.KeyPress
        Dim pkeyascii As Int16
        Dim loTextBox As TextBox

        pkeyascii = CShort(Asc(e.KeyChar))
        loTextBox = CType(sender, TextBox)
        pkeyascii = NumerosMonto(pkeyascii, loTextBox.Text)
        If pkeyascii = 0 Then
            e.Handled = True
        Else

            e.Handled = False
        End If
    End Sub

    Private Sub txtRecursoCantidad_Costo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRecursoCosto.TextChanged, txtRecursoCantidad.TextChanged
        ' Both boxes must be non-empty or the total shows 0.00. With combo index 0 the total is
        ' quantity times cost (3 and 150 give 450.00); any other index shows the cost alone
        ' (150.00).
        If Not txtRecursoCosto.Text.Trim() = String.Empty And Not txtRecursoCantidad.Text.Trim() = String.Empty Then
            If cmbRecursoxPersona.SelectedIndex = 0 Then
                txtRecursoTotal.Text = Format(CDbl(txtRecursoCantidad.Text.Trim()) * CDbl(txtRecursoCosto.Text.Trim()), "###,##0.00")
            Else
                txtRecursoTotal.Text = Format(CDbl(txtRecursoCosto.Text.Trim()), "###,##0.00")
            End If
        Else
            txtRecursoTotal.Text = "0.00"
        End If
    End Sub

    Private Sub txtCostoInstructor_Recurso_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCostoRecurso.TextChanged, txtCostoInstructor.TextChanged
        ' Clearing one box writes 0.00 into it, which raises this handler again and then computes
        ' the sum with both boxes filled. Example: instructor 1,000 and resources 600 give
        ' 1,600.00.
        If Not txtCostoInstructor.Text.Trim() = String.Empty And Not txtCostoRecurso.Text.Trim() = String.Empty Then
            txtCostoTotal.Text = Format(CDbl(txtCostoInstructor.Text.Trim()) + _
                CDbl(txtCostoRecurso.Text.Trim()), "###,##0.00")
        ElseIf txtCostoInstructor.Text.Trim() = String.Empty Then
            txtCostoInstructor.Text = "0.00"
        ElseIf txtCostoRecurso.Text.Trim() = String.Empty Then
            txtCostoRecurso.Text = "0.00"
        End If
    End Sub

    Private Sub cmbRecursoxPersona_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRecursoxPersona.SelectedIndexChanged
        ' Recalculates only while lcargado is true, so a combo reset during clearing or loading
        ' leaves the total untouched; the arithmetic matches the text-changed handler above.
        If lcargado Then
            If Not txtRecursoCosto.Text.Trim() = String.Empty And Not txtRecursoCantidad.Text.Trim() = String.Empty Then
                If cmbRecursoxPersona.SelectedIndex = 0 Then
                    txtRecursoTotal.Text = Format(CDbl(txtRecursoCantidad.Text.Trim()) * CDbl(txtRecursoCosto.Text.Trim()), "###,##0.00")
                Else
                    txtRecursoTotal.Text = Format(CDbl(txtRecursoCosto.Text.Trim()), "###,##0.00")
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reloads every resource of the company, then narrows to the course key held in mCAPACITACION.
    ''' Binding the table shows its filtered DefaultView, so the grid lists only that course's rows.
    ''' </summary>
    Public Sub GetCatalogoCursosRecursos()
        Dim lcostototal As Double = 0.0

        dtCURSOS_RECURSOS = mCAPACITACION.GetCatalogoCursosRecursosByEmpresa(cveempresa.Trim)
        dtCURSOS_RECURSOS.DefaultView.RowFilter = "CLAVE_CURSO = '" + mCAPACITACION.ClaveCurso + "'"
        If dtCURSOS_RECURSOS.DefaultView.Count > 0 Then
            dgRecursos.DataSource = dtCURSOS_RECURSOS
            Dim renglon As DataRow
            ' The sum uses Select with the same filter instead of the view. For example, rows with
            ' totals 450 and 150 give 600.00.
            For Each renglon In dtCURSOS_RECURSOS.Select("CLAVE_CURSO = '" + mCAPACITACION.ClaveCurso + "'")
                lcostototal += renglon("total")
            Next
            txtCostoRecurso.Text = Format(lcostototal, "###,##0.00")
            btnBorrarRecurso.Enabled = True
            ' Selecting the first row works only because the branch has at least one row; with no
            ' rows the grid is unbound and delete is disabled.
            dgRecursos.Select(0)
        Else
            txtCostoRecurso.Text = "0.00"
            btnBorrarRecurso.Enabled = False
            dgRecursos.DataSource = Nothing
        End If
        txtCostoInstructor.Text = Format(mCAPACITACION.CostoInstructor, "###,##0.00")
        ' The grand total is recomputed here from the text just written, because the text-changed
        ' handler needs both boxes filled.
        txtCostoTotal.Text = Format(CDbl(txtCostoInstructor.Text.Trim()) + CDbl(txtCostoRecurso.Text.Trim()), "###,##0.00")
    End Sub
    ''' <summary>
    ''' Maps the resource table's columns to the grid in display order. NullText decides what an
    ''' empty cell shows, such as NO for the mode and 0.00 for money.
    ''' </summary>
    Private Sub SetTableStyleRecursos_()
        Dim ColumnStyle As DataGridTextBoxColumn
        Dim bul As DataGridBoolColumn

        Try


            With Me.tsRecursos
                ColumnStyle = New DataGridTextBoxColumn
                ColumnStyle.MappingName = "ID"
                ColumnStyle.HeaderText = "Id"
                ColumnStyle.Alignment = HorizontalAlignment.Left
                ' Width 0 keeps the ID mapped to the grid but hidden from the user.
                ColumnStyle.Width = 0
                ColumnStyle.NullText = ""
                .GridColumnStyles.Add(ColumnStyle)

                ColumnStyle = New DataGridTextBoxColumn
                ColumnStyle.MappingName = "descripcion"
                ColumnStyle.HeaderText = "DESCRIPCION"
                ColumnStyle.Alignment = HorizontalAlignment.Left
                ColumnStyle.Width = 200
                ColumnStyle.NullText = ""
                .GridColumnStyles.Add(ColumnStyle)


                ColumnStyle = New DataGridTextBoxColumn
                ColumnStyle.MappingName = "cantidad"
                ColumnStyle.HeaderText = "CANTIDAD"
                ColumnStyle.Alignment = HorizontalAlignment.Center
                ColumnStyle.Width = 70
                ColumnStyle.NullText = CStr(0)
                .GridColumnStyles.Add(ColumnStyle)

                ColumnStyle = New DataGridTextBoxColumn
                ColumnStyle.MappingName = "x_persona"
                ColumnStyle.HeaderText = "P/P"
                ColumnStyle.Alignment = HorizontalAlignment.Center
                ColumnStyle.Width = 70
                ColumnStyle.NullText = "NO"
                .GridColumnStyles.Add(ColumnStyle)

                ColumnStyle = New DataGridTextBoxColumn
                ColumnStyle.MappingName = "costo"
                ColumnStyle.HeaderText = "COSTO"
                ColumnStyle.Alignment = HorizontalAlignment.Center
                ColumnStyle.Width = 100
                ColumnStyle.NullText = "0.00"
                .GridColumnStyles.Add(ColumnStyle)

                ColumnStyle = New DataGridTextBoxColumn
                ColumnStyle.MappingName = "total"
                ColumnStyle.HeaderText = "TOTAL"
                ColumnStyle.Alignment = HorizontalAlignment.Center
                ColumnStyle.Width = 100
                ColumnStyle.NullText = "0.00"
                .GridColumnStyles.Add(ColumnStyle)

                ColumnStyle = New DataGridTextBoxColumn
                ColumnStyle.MappingName = "nota"
                ColumnStyle.HeaderText = "NOTA"
                ColumnStyle.Alignment = HorizontalAlignment.Left
                ColumnStyle.Width = 200
                ColumnStyle.NullText = ""
                .GridColumnStyles.Add(ColumnStyle)
                ' Grid edits are blocked, so rows change only through the capture panel and the
                ' delete button.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With
        Catch ex As Exception
            ' Style errors are shown in a message box and not thrown, so the form still opens
            ' without the column layout.
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
    Public Function ValidaRecursos() As Boolean
        ' Starts true and is set false only when the description is blank, with focus put back on
        ' that box.
        Dim lreturn As Boolean = True ' Inicializacion de la variable de retorno como verdadera.
        If txtNombreRecurso.Text.Trim() = String.Empty Then
            MessageBox.Show("Se necesita Capturar la Descripcion del Recurso", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtNombreRecurso.Focus()
            lreturn = False
        End If
        Return lreturn
    End Function

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Re-filtering runs only while lcontinua2 is true, so selection changes made while that
        ' flag is false do not reload data.
        If lcontinua2 Then
            filtraporempresa()
        End If
    End Sub

    Private Sub CreaBitacora()

        Try
            Dim lcls As New CLS_PARAMETROS
            ' Mid is 1-based, so this keeps at most the first 2000 characters of the description.
            _descripcionBITA = Mid(_descripcionBITA, 1, 2000)
            With lcls
                .Bita_Fecha = Now.Date
                ' The HH pattern records a 24-hour time, separate from the date stored above.
                .Bita_Hora = Format(Date.Now(), "HH:mm:ss")
                .Bita_Usuario = gUSUARIO.Login.Trim()
                ' Records the running executable together with this form's name so the entry shows
                ' where the action came from.
                .Bita_Ejecuta = System.Windows.Forms.Application.ExecutablePath() & "   forma : " & Me.Name
                .Bita_Descripcion = _descripcionBITA
                .Bita_NombrePc = Environ("COMPUTERNAME")

                .InsertBitacoraUsuarios()
            End With



        Catch ex As Exception
            ' Logging failures are reported to the user and not thrown, so the calling action
            ' carries on.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ' Shows the wait cursor only for the length of the export of dgDatos.
        Cursor = Cursors.WaitCursor
        Funciones.ExportaDataGrid2Excel(dgDatos)
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Hours use the same NumerosMonto filter as the amount boxes, so the same keys are accepted or
    ''' rejected.
    ''' </summary>
    Private Sub txtNoHrs_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNoHrs.KeyPress
        Dim pkeyascii As Int16
        Dim loTextBox As TextBox

        pkeyascii = CShort(Asc(e.KeyChar))
        loTextBox = CType(sender, TextBox)
        pkeyascii = NumerosMonto(pkeyascii, loTextBox.Text)
        If pkeyascii = 0 Then
            e.Handled = True
        Else

            e.Handled = False
        End If
    End Sub
End Class
End Namespace
