' A user control that lists one worker's affiliation movements in a read-only DataGrid and lets
' the user edit or delete the selected one. On load, SetTableStyle_ defines the columns for a
' table named "MOVIMIENTOS", then LoadMovimientosTrabajador fetches the table from the worker
' object, gives it that name and binds it. btnEditar copies the current row into the pnlNuevo
' panel. btnGrabar sends the panel's values to the worker object and patches the cached row, while
' btnCancelar only closes the panel. Deletion passes through validaDatos first. The shared state
' linking these steps is dtMOVIMIENTOS plus lblTipo.Tag, which carries the edited row's ID from
' btnEditar to btnGrabar.
Imports LORVAVEX.ESPIRIT


Public Class CTRL_AFILIATORIOS

    ''' <summary>
    ''' Worker object received in the constructor; every read, update and delete of movements goes
    ''' through it.
    ''' </summary>
    Dim mTRABAJADOR As LORVAVEX.ESPIRIT.CLS_TRABAJADOR
    ''' <summary>
    ''' Table bound to dgDatos; btnBorrar removes rows from it, and validaDatos and btnGrabar query
    ''' it with Select.
    ''' </summary>
    Dim dtMOVIMIENTOS As DataTable

    ''' <summary>
    ''' Trabajador is stored before Load fires, so LoadMovimientosTrabajador can use it; if it is
    ''' Nothing the load fails inside its Try and only a message is shown.
    ''' </summary>
    Public Sub New(ByVal Trabajador As LORVAVEX.ESPIRIT.CLS_TRABAJADOR)
        MyBase.new()
        InitializeComponent()
        mTRABAJADOR = Trabajador
    End Sub

    Private m_enable As Boolean

    ''' <summary>
    ''' Enables or disables the four action buttons together; m_enable only remembers the last value
    ''' set and does not affect the grid or text boxes.
    ''' </summary>
    Public Property EnableControles() As Boolean
        Get
            Return m_enable
        End Get
        Set(ByVal value As Boolean)
            m_enable = value
            Me.btnEditar.Enabled = value
            Me.btnBorrar.Enabled = value
            Me.btnGrabar.Enabled = value
            Me.btnCancelar.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' The grid style is prepared first, then the table is fetched, named "MOVIMIENTOS" to match
    ''' the style's MappingName, and bound.
    ''' </summary>
    Private Sub CTRL_AFILIATORIOS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle_()
        LoadMovimientosTrabajador()
    End Sub

    ''' <summary>
    ''' Key filter shared by the four salary boxes: digits and control keys such as Backspace pass;
    ''' "." passes only if the box has no dot yet; "-" passes with no check of position or count;
    ''' anything else is swallowed by setting Handled.
    ''' </summary>
    Private Sub txtSalario_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _
        txtDiario.KeyPress, txtVariable.KeyPress, txtIntegrado.KeyPress, txtInfonavit.KeyPress

        Dim oTextBox As TextBox = CType(sender, TextBox)

        Try
            If Not Char.IsNumber(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
                If Not e.KeyChar = "." And Not e.KeyChar = "-" Then
                    e.Handled = True
                ElseIf e.KeyChar = "." And InStr(oTextBox.Text, ".") > 0 Then
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtSalario_KeyPress : " & ex.Message)
        End Try
    End Sub

    Private Sub txtSalario_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        txtDiario.LostFocus, txtVariable.LostFocus, txtIntegrado.LostFocus, txtInfonavit.LostFocus

        Dim oTextBox As TextBox = CType(sender, TextBox)
        ' An empty field becomes "0.00" so the Double.Parse in btnGrabar_Click has a number to
        ' read. All four salary boxes are handled here.
        If oTextBox.Text.Trim = String.Empty Then
            oTextBox.Text = "0.00"
        End If

    End Sub

    ''' <summary>
    ''' The current row is taken through the BindingManager and DataRowView.Row, so it is the
    ''' underlying row even though the view is sorted. Its ID goes into lblTipo.Tag for btnGrabar. A
    ''' DBNull date makes CDate throw, which jumps to the Catch and leaves the panel hidden.
    ''' </summary>
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            Dim dtDatos As DataTable = dgDatos.DataSource
            If Not dtDatos Is Nothing Then
                If dtDatos.Rows.Count > 0 Then
                    Dim bmg As BindingManagerBase = dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember)
                    Dim row As DataRow = CType(bmg.Current, DataRowView).Row

                    lblTipo.Tag = row("ID")
                    dtpFecha.Value = CDate(row("fecha_movimiento"))
                    dtpImss.Value = CDate(row("fecha_imss"))
                    lblTipo.Text = row("tipo_movimiento")
                    lblDescripcion.Text = IIf(Not IsDBNull(row("descripcion")), row("descripcion"), "")
                    ' A DBNull salary shows as "0.00", matching the LostFocus default, so the
                    ' later Double.Parse still has a number.
                    txtDiario.Text = IIf(Not IsDBNull(row("salario_diario")), row("salario_diario"), "0.00")
                    txtIntegrado.Text = IIf(Not IsDBNull(row("salario_integrado")), row("salario_integrado"), "0.00")
                    txtVariable.Text = IIf(Not IsDBNull(row("salario_variable")), row("salario_variable"), "0.00")
                    txtInfonavit.Text = IIf(Not IsDBNull(row("salario_infonavit")), row("salario_infonavit"), "0.00")
                    ' txtFecha holds the movement date as short-date text, and btnGrabar reads it
                    ' back with Date.Parse, so both steps rely on the same current-culture format.
                    txtFecha.Text = dtpFecha.Value.ToShortDateString
                    lblTipo.Text = lblTipo.Text.Trim
                End If
            End If

            ' The grid shrinks from 232 to 176 to make room for the edit panel; btnGrabar and
            ' btnCancelar restore 232.
            Me.dgDatos.Height = 176
            Me.pnlNuevo.Visible = True

            Me.pnlBotones2.BringToFront()
            dtpImss.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Asks for confirmation with No as the default. It then reads ID, date and type from the
    ''' current row and, if validaDatos allows it, deletes the movement through the worker before
    ''' dropping the row locally so the grid updates without a reload.
    ''' </summary>
    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            Dim dtDatos As DataTable = dgDatos.DataSource

            If Not dtDatos Is Nothing Then
                If dtDatos.Rows.Count > 0 Then

                    If MessageBox.Show("¿Desea borrar el movimiento?", "Seleccione una opción", _
                                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                        Dim bmg As BindingManagerBase = dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember)
                        Dim row As DataRow = CType(bmg.Current, DataRowView).Row
                        Dim idmovimiento As Double = row("ID")                                           'ID
                        Dim fecha As Date = CDate(row("fecha_movimiento"))    'FECHA
                        Dim TipoMovimiento As String = row("tipo_movimiento")

                        If validaDatos(TipoMovimiento) Then
                            mTRABAJADOR.DeleteMovimientoAfiliatorio(idmovimiento, fecha)
                            ' Rows.Remove takes the row out of the table entirely, so later Select
                            ' calls in validaDatos no longer count it.
                            dtDatos.Rows.Remove(row)
                        End If
                        dgDatos.Focus()

                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns False and warns only when the type is "A" and the whole table, not just the view,
    ''' holds at most one 'A' row. Example: two 'A' rows give Length 2, so deletion proceeds; with
    ''' one left it is refused. Any other type always returns True.
    ''' </summary>
    Private Function validaDatos(ByVal TipoMovimiento As String) As Boolean

        If TipoMovimiento.Trim = "A" Then
            Dim rows() As DataRow = dtMOVIMIENTOS.Select("tipo_movimiento='A'")
            If rows.Length <= 1 Then
                MessageBox.Show("No es posible eliminar el movimiento de Alta.", "Presione el botón para continuar", _
                              MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Every Parse runs before UpdateMovimientoAfiliatorio is called, so a bad date or number
    ''' throws into the Catch with nothing saved and the panel still open.
    ''' </summary>
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            Dim id_movimiento As Integer = lblTipo.Tag

            ' Backend update first; the cached row is patched only after it returns without an
            ' exception. The last two arguments are always empty strings.
            mTRABAJADOR.UpdateMovimientoAfiliatorio(id_movimiento, _
                                                    Date.Parse(txtFecha.Text), _
                                                    dtpImss.Value, _
                                                    lblTipo.Text, _
                                                    Double.Parse(txtDiario.Text), _
                                                    Double.Parse(txtVariable.Text), _
                                                    Double.Parse(txtIntegrado.Text), _
                                                    Double.Parse(txtInfonavit.Text), _
                                                    "", "")

            MessageBox.Show("Movimiento actualizado.", "Presione el botón para continuar", MessageBoxButtons.OK, _
                          MessageBoxIcon.Information)

            ' The ID is numeric, so the filter reads like "ID=15". Only the first match is
            ' patched, and only fecha_imss and the four salaries; the movement date and type are
            ' not written back.
            Dim rows() As DataRow = dtMOVIMIENTOS.Select("ID=" + id_movimiento.ToString)
            If rows.Length > 0 Then
                rows(0)("fecha_imss") = dtpImss.Value
                rows(0)("salario_diario") = Double.Parse(txtDiario.Text)
                rows(0)("salario_variable") = Double.Parse(txtVariable.Text)
                rows(0)("salario_integrado") = Double.Parse(txtIntegrado.Text)
                rows(0)("salario_infonavit") = Double.Parse(txtInfonavit.Text)
            End If


            ' Closes the panel the same way btnCancelar does and returns focus to the grid.
            Me.pnlNuevo.Visible = False
            pnlBotones2.SendToBack()

            Me.dgDatos.Height = 232
            Me.dgDatos.Focus()

        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Discards the edit by hiding the panel. The text boxes keep their values, but btnEditar
    ''' overwrites them the next time it runs.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.pnlNuevo.Visible = False
        pnlBotones2.SendToBack()

        Me.dgDatos.Height = 232
        Me.dgDatos.Focus()
    End Sub

    ''' <summary>
    ''' Gives the grid row-select behaviour: whatever cell is clicked, the current cell moves to
    ''' column 0 of that row and the whole row is highlighted.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim cell As DataGridCell
        cell.RowNumber = dgDatos.CurrentRowIndex
        cell.ColumnNumber = 0
        dgDatos.CurrentCell = cell
        dgDatos.Select(cell.RowNumber)
    End Sub

    ''' <summary>
    ''' txtFecha never keeps focus; it passes focus to dtpImss. The movement date can therefore only
    ''' come from btnEditar.
    ''' </summary>
    Private Sub txtFecha_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFecha.GotFocus
        Me.dtpImss.Focus()
    End Sub

    Private Sub txtSalario_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    txtDiario.GotFocus, txtVariable.GotFocus, txtIntegrado.GotFocus, txtInfonavit.GotFocus

    End Sub

    ''' <summary>
    ''' Fetches the table, names it for the grid style, and sorts by date and then by type, so
    ''' movements on the same date are ordered by type. AllowNew = False stops the grid from showing
    ''' an append row. If any rows exist, the first is selected. A failure only shows a message.
    ''' </summary>
    Private Sub LoadMovimientosTrabajador()
        Try
            dtMOVIMIENTOS = mTRABAJADOR.GetMovimientosAfiliatorios
            dtMOVIMIENTOS.TableName = "MOVIMIENTOS"
            dtMOVIMIENTOS.DefaultView.Sort = "fecha_movimiento, tipo_movimiento"
            dtMOVIMIENTOS.DefaultView.AllowNew = False

            Me.dgDatos.DataSource = dtMOVIMIENTOS

            If dtMOVIMIENTOS.Rows.Count > 0 Then
                Me.dgDatos.SendToRow(0)
                Me.dgDatos.Select(0)
            End If

        Catch ex As Exception
            MessageBox.Show("LoadMovimientosTrabajador : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the column styles to the grid's first table style, so the grid must already have one;
    ''' otherwise TableStyles(0) throws and the Catch shows a message. Columns appear in the order
    ''' they are added.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim colMOVIMIENTOS As New DataGridTextBoxColumn
        Try

            With Me.dgDatos.TableStyles(0)
                .MappingName = "MOVIMIENTOS"

                colMOVIMIENTOS = New DataGridTextBoxColumn
                colMOVIMIENTOS.MappingName = "ID"
                colMOVIMIENTOS.HeaderText = "Id"
                colMOVIMIENTOS.Alignment = HorizontalAlignment.Right
                ' Width 0 hides the ID column while it stays mapped, so the ID is still in each
                ' bound row.
                colMOVIMIENTOS.Width = 0
                .GridColumnStyles.Add(colMOVIMIENTOS)

                colMOVIMIENTOS = New DataGridTextBoxColumn
                colMOVIMIENTOS.MappingName = "fecha_movimiento"
                colMOVIMIENTOS.HeaderText = "Fecha"
                colMOVIMIENTOS.Alignment = HorizontalAlignment.Center
                colMOVIMIENTOS.Format = "dd/MM/yyyy"
                colMOVIMIENTOS.Width = 80
                colMOVIMIENTOS.NullText = ""
                .GridColumnStyles.Add(colMOVIMIENTOS)

                colMOVIMIENTOS = New DataGridTextBoxColumn
                colMOVIMIENTOS.MappingName = "fecha_imss"
                colMOVIMIENTOS.HeaderText = "F. Imss"
                colMOVIMIENTOS.Alignment = HorizontalAlignment.Center
                colMOVIMIENTOS.Format = "dd/MM/yyyy"
                colMOVIMIENTOS.Width = 80
                colMOVIMIENTOS.NullText = ""
                .GridColumnStyles.Add(colMOVIMIENTOS)

                colMOVIMIENTOS = New DataGridTextBoxColumn
                colMOVIMIENTOS.MappingName = "tipo_movimiento"
                colMOVIMIENTOS.HeaderText = "Tipo"
                colMOVIMIENTOS.Alignment = HorizontalAlignment.Center
                colMOVIMIENTOS.Width = 30
                colMOVIMIENTOS.NullText = ""
                .GridColumnStyles.Add(colMOVIMIENTOS)

                colMOVIMIENTOS = New DataGridTextBoxColumn
                colMOVIMIENTOS.MappingName = "descripcion"
                colMOVIMIENTOS.HeaderText = "Baja"
                colMOVIMIENTOS.Alignment = HorizontalAlignment.Left
                colMOVIMIENTOS.Width = 188
                colMOVIMIENTOS.NullText = ""
                .GridColumnStyles.Add(colMOVIMIENTOS)

                colMOVIMIENTOS = New DataGridTextBoxColumn
                colMOVIMIENTOS.MappingName = "clasificacion"
                colMOVIMIENTOS.HeaderText = "Clasificacion"
                colMOVIMIENTOS.Alignment = HorizontalAlignment.Left
                colMOVIMIENTOS.Width = 188
                colMOVIMIENTOS.NullText = ""
                .GridColumnStyles.Add(colMOVIMIENTOS)

                colMOVIMIENTOS = New DataGridTextBoxColumn
                colMOVIMIENTOS.MappingName = "salario_diario"
                colMOVIMIENTOS.HeaderText = "S. Diario"
                colMOVIMIENTOS.Alignment = HorizontalAlignment.Right
                ' For example, 1234.5 displays as "1,234.50", with separators taken from the
                ' current culture.
                colMOVIMIENTOS.Format = "#,###,##0.00"
                colMOVIMIENTOS.Width = 70
                colMOVIMIENTOS.NullText = ""
                .GridColumnStyles.Add(colMOVIMIENTOS)

                colMOVIMIENTOS = New DataGridTextBoxColumn
                colMOVIMIENTOS.MappingName = "salario_variable"
                colMOVIMIENTOS.HeaderText = "S. Variable"
                colMOVIMIENTOS.Alignment = HorizontalAlignment.Right
                colMOVIMIENTOS.Format = "#,###,##0.00"
                colMOVIMIENTOS.Width = 70
                colMOVIMIENTOS.NullText = ""
                .GridColumnStyles.Add(colMOVIMIENTOS)

                colMOVIMIENTOS = New DataGridTextBoxColumn
                colMOVIMIENTOS.MappingName = "salario_integrado"
                colMOVIMIENTOS.HeaderText = "S. Integrado"
                colMOVIMIENTOS.Alignment = HorizontalAlignment.Right
                colMOVIMIENTOS.Format = "#,###,##0.00"
                colMOVIMIENTOS.Width = 70
                colMOVIMIENTOS.NullText = ""
                .GridColumnStyles.Add(colMOVIMIENTOS)

                colMOVIMIENTOS = New DataGridTextBoxColumn
                colMOVIMIENTOS.MappingName = "salario_infonavit"
                colMOVIMIENTOS.HeaderText = "S. Infonavit"
                colMOVIMIENTOS.Alignment = HorizontalAlignment.Right
                colMOVIMIENTOS.Format = "#,###,##0.00"
                colMOVIMIENTOS.Width = 70
                colMOVIMIENTOS.NullText = ""
                .GridColumnStyles.Add(colMOVIMIENTOS)

                ' Read-only, so values can only change through the edit panel.
                .ReadOnly = True
                .RowHeadersVisible = False

            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

End Class
