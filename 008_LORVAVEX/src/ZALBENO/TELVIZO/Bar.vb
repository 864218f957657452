' Records scanned bottle movements and lets a user correct or delete movements already recorded. A
' scan flows from txtCodBarra_TextChanged into ValidaExistencia, which arms tmrMsj; the tick
' records the movement through CLS_INSERT and, for type E, opens a panel where btnGuardar stores
' one exit reason. The correction side loads a catalog into dgDatos, copies the current row into
' edit boxes (btnEditarDatos_Click), then saves through btnEGuardar_Click or deletes through
' btnEEliminar_Click, both ending in SeteaCampos_ to reload the grid. Form fields carry state
' between these handlers: CLAVE and existe pass a scan to the tick, and MOVANTERIOR and
' LONcomentario pass the original row values to the save. Lookup tables are loaded once into
' dsTABLAS at Load.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper


Namespace ZALBENO.TELVIZO
Public Class Bar

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub
    ''' <summary>
    ''' "SI" or "NO", set by ValidaExistencia and read by tmrMsj_Tick when the timer fires, not when
    ''' the scan is made, so a rejected scan before the tick sets "NO" and the tick then records
    ''' nothing.
    ''' </summary>
    Dim existe As String
    Dim CODBARRA As String
    ''' <summary>
    ''' Last accepted 8-character code; used by tmrMsj_Tick to record it and by btnGuardar_Click to
    ''' attach the exit reason.
    ''' </summary>
    Dim CLAVE As String
    Dim diferente As Boolean
    Dim dtMOTIVOS As DataTable
    Dim dtCATPRODUCTOS As DataTable
    ''' <summary>
    ''' Holds the lookup tables "MOVIMIENTOS" and "MOTIVOS", added once at Load and searched by the
    ''' F4 help and the LostFocus checks.
    ''' </summary>
    Dim dsTABLAS As New DataSet
    ''' <summary>
    ''' Movement type of the row being edited, captured in btnEditarDatos_Click; passed to the
    ''' update calls and restored into txtETipoMov when a new type is rejected.
    ''' </summary>
    Private MOVANTERIOR As String
    Dim nivel As Integer
    ''' <summary>
    ''' Trimmed comment length when editing began; btnEGuardar_Click compares against it to decide
    ''' whether the comment was changed.
    ''' </summary>
    Dim LONcomentario As Integer

    ''' <summary>
    ''' Applies the grid styles before any data is bound, loads both lookup tables, and shows the
    ''' correction catalog button only to users whose level is 1.
    ''' </summary>
    Private Sub Bar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'DESABILITAR EDITAR SI ES NIVEL 2
        SetTableStyle_()
        pnlMotivo.Visible = False
        txtCodBarra.Focus()
        pbError.Visible = False
        pbOk.Visible = False
        GetTipoMovimientos_()
        GetTiposSalidaBar_()
        nivel = CLS_CATALOGOS.GetNivelUsuario_(gUSUARIO.Iniciales)
        If nivel = 1 Then
            btnCatProductos.Visible = True
        Else
            btnCatProductos.Visible = False
        End If
    End Sub

#Region "Alta"

    ''' <summary>
    ''' Runs on every keystroke: lengths up to 8 go to ValidaExistencia, which acts only once the
    ''' code is exactly 8 characters long; a 9th character rejects and clears the box.
    ''' </summary>
    Private Sub txtCodBarra_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCodBarra.TextChanged
        System.Windows.Forms.Application.DoEvents()
        If txtCodBarra.Text.Trim.Length <= 8 Then
            CODBARRA = txtCodBarra.Text.Trim
            lblDatos.Visible = False
            ValidaExistencia(txtCodBarra.Text.Trim)
        Else
            sbpMensaje.Text = "Codigo de botella NO VALIDO"
            lblvalida.Visible = True
            lblvalida.Text = "NO"
            pbOk.Visible = False
            pbError.Visible = True
            ' Clearing the box fires this handler again with an empty text, which reaches
            ' ValidaExistencia and does nothing there because the first slice is empty.
            txtCodBarra.Text = ""
            txtCodBarra.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Splits the code into 1, 4 and 3 characters, e.g. "A1234567" gives "A", "1234", "567";
    ''' shorter codes leave a slice short or empty and the method returns without any lookup or
    ''' message.
    ''' </summary>
    Private Sub ValidaExistencia(ByVal ClaveProducto As String)
        Try
            Dim resultado As String
            Dim a, b, c As String

            a = Mid(RTrim(ClaveProducto), 1, 1)
            b = Mid(RTrim(ClaveProducto), 2, 4)
            c = Mid(RTrim(ClaveProducto), 6, 3)
            If a <> "" And a.Length = 1 And b <> "" And b.Length = 4 And c <> "" And c.Length = 3 Then
                ' The answer is compared to exact strings: "ES MAYOR" accepts, "ES IGUAL" means
                ' this movement is already recorded, and any other answer is treated as a move
                ' backwards.
                resultado = (CLS_CATALOGOS.GetMovimientoMaximoProducto(a.Trim + b.Trim + c.Trim))


                If resultado = "ES MAYOR" Then
                    CLAVE = ClaveProducto
                    existe = "SI"
                    ' Stopping and restarting the timer makes the tick happen one full interval
                    ' after the latest accepted scan, not after an earlier one.
                    tmrMsj.Stop()
                    tmrMsj.Enabled = False
                    tmrMsj.Enabled = True
                    tmrMsj.Start()
                ElseIf resultado = "ES IGUAL" Then
                    lblvalida.Visible = True
                    lblvalida.Text = "NO"
                    existe = "NO"
                    pbOk.Visible = False
                    pbError.Visible = True
                    txtCodBarra.Text = ""
                    txtCodBarra.Focus()
                    sbpMensaje.Text = "Este Movimiento ya fue Realizado"
                Else
                    lblvalida.Visible = True
                    lblvalida.Text = "NO"
                    pbOk.Visible = False
                    pbError.Visible = True
                    txtCodBarra.Text = ""
                    txtCodBarra.Focus()
                    sbpMensaje.Text = "No se pueden Realizar Movimientos hacia ATRAS"
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("ValidaExistencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Acts as a one-shot: it stops the timer right away, then records the accepted scan and reacts
    ''' to its first letter, the movement type.
    ''' </summary>
    Private Sub tmrMsj_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrMsj.Tick
        txtCodBarra.Text = ""
        txtCodBarra.Focus()
        pbError.Visible = False
        pbOk.Visible = False
        lblvalida.Text = ""
        tmrMsj.Stop()

        Try
            If existe <> "NO" Then
                ' Every accepted type is first logged with the current time; type A also deducts
                ' stock, B, C and D only report the bottle level, and E asks for a reason.
                CLS_INSERT.InsertControlAlmacen(CLAVE, DateTime.Now())
                lblDatos.Text = CLS_CATALOGOS.GetLlenaDescripcion(CLAVE)
                lblDatos.Visible = True
                If Mid$(CLAVE, 1, 1) = "A" Then
                    'RESTA DE ALMACEN
                    CLS_INSERT.DescuentaAlmacen(CLAVE)
                    lblvalida.Text = "SI"
                    lblvalida.Visible = True
                    pbError.Visible = False
                    pbOk.Visible = True
                    sbpMensaje.Text = "Alta Bar OK / Y Salida Almacen OK"
                ElseIf Mid$(CLAVE, 1, 1) = "B" Then
                    lblvalida.Text = "SI"
                    lblvalida.Visible = True
                    pbError.Visible = False
                    pbOk.Visible = True
                    sbpMensaje.Text = "BOTELLA AL 75 %"
                ElseIf Mid$(CLAVE, 1, 1) = "C" Then
                    lblvalida.Text = "SI"
                    lblvalida.Visible = True
                    pbError.Visible = False
                    pbOk.Visible = True
                    sbpMensaje.Text = "BOTELLA AL 50 %"
                ElseIf Mid$(CLAVE, 1, 1) = "D" Then
                    lblvalida.Text = "SI"
                    lblvalida.Visible = True
                    pbError.Visible = False
                    pbOk.Visible = True
                    sbpMensaje.Text = "BOTELLA AL 25 %"
                ElseIf Mid$(CLAVE, 1, 1) = "E" Then
                    ' Type E hides the scan box and disables the catalog button until a reason is
                    ' saved or cancelled, so no other scan can replace CLAVE meanwhile.
                    txtCodBarra.Visible = False
                    lblvalida.Visible = False
                    lblvalida.Text = ""
                    pbError.Visible = False
                    pbOk.Visible = False
                    sbpMensaje.Text = ""
                    btnCatProductos.Enabled = False
                    dtMOTIVOS = CLS_CATALOGOS.GetCatalogoMotivos()
                    ' Binding to a DataTable makes each list item a DataRowView, which
                    ' btnGuardar_Click relies on when it casts the checked item.
                    chklMotivos.DataSource = dtMOTIVOS
                    chklMotivos.DisplayMember = "Descripcion"
                    chklMotivos.ValueMember = "ClaveMotivo"
                    chkComentario.Checked = False
                    txtComentario.Text = ""
                    txtComentario.Enabled = False
                    pnlMotivo.Visible = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("tmrMsj_Tick : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the reason panel without storing a reason; the log entry written by the tick stays.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        pnlMotivo.Visible = False
        txtCodBarra.Visible = True
        txtCodBarra.Focus()
    End Sub

    ''' <summary>
    ''' Exactly one reason must be checked; none or more than one shows a message and leaves the
    ''' panel open.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        'Recorrer el listbox y verificar cuales fueron los selecionados
        Dim checkeditems As CheckedListBox.CheckedItemCollection = chklMotivos.CheckedItems
        If checkeditems.Count = 0 Then
            MessageBox.Show("Debe Seleccionar un Motivo de Salida")
        ElseIf checkeditems.Count > 1 Then
            MessageBox.Show("NO puede seleccionar mas de un Motivo de Salida")
        Else
            ' The comment is sent even when chkComentario is unchecked; it is empty then unless
            ' text was typed before the box was disabled again.
            CLS_INSERT.InsertaMotivoSalida(CLAVE, CType(checkeditems(0), DataRowView).Item("ClaveMotivo").ToString.Trim, txtComentario.Text.Trim)
            sbpMensaje.Text = "Salida Bar OK"
            pnlMotivo.Visible = False
            lblDatos.Visible = False
            btnCatProductos.Enabled = True
            txtCodBarra.Visible = True
            txtCodBarra.Focus()
        End If

    End Sub

#End Region

#Region "Modificacion"


    ''' <summary>
    ''' Switches from scanning to the correction grid; AllowNew False keeps the grid from showing a
    ''' blank row for adding records.
    ''' </summary>
    Private Sub btnCatProductos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCatProductos.Click
        txtCodBarra.Visible = False
        lblvalida.Visible = False
        pbError.Visible = False
        pbOk.Visible = False
        dtCATPRODUCTOS = CLS_CATALOGOS.GetCatalogoParaCorrecion()
        dtCATPRODUCTOS.DefaultView.AllowNew = False
        dgDatos.DataSource = dtCATPRODUCTOS
        lblDatos.Visible = False
        pnlDatos.Visible = True
        ' Puts the edit area in its idle state, which also disables this button until Button1
        ' closes the grid.
        BloqueaBotonesEditar_()
        InhabilitaTXTeditar_()
    End Sub

    ''' <summary>
    ''' Each MappingName must equal a column name of the table bound to dgDatos, or that column gets
    ''' none of these settings; the grid is read-only, so changes are made only through the edit
    ''' boxes.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim ColText As New DataGridTextBoxColumn
        Try
            With tsDatosProductos

                'CLAVE DEL PRODUCTO*******************************************************
                ColText = New DataGridTextBoxColumn
                ColText.MappingName = "ClaveProducto"
                ColText.HeaderText = "CLAVE PRODUCTO"
                ColText.Alignment = HorizontalAlignment.Center
                ColText.Width = 35
                ColText.NullText = ""
                .GridColumnStyles.Add(ColText)

                'NOMBRE DEL PRODUCTO*******************************************************
                ColText = New DataGridTextBoxColumn
                ColText.MappingName = "Producto"
                ColText.HeaderText = "PRODUCTO"
                ColText.Alignment = HorizontalAlignment.Center
                ColText.Width = 200
                ColText.NullText = ""
                .GridColumnStyles.Add(ColText)

                'FECHA*******************************************************
                ColText = New DataGridTextBoxColumn
                ColText.MappingName = "Fecha"
                ColText.HeaderText = "FECHA"
                ColText.Alignment = HorizontalAlignment.Center
                ColText.Width = 100
                ColText.NullText = ""
                .GridColumnStyles.Add(ColText)

                'TIPO MOVIMIENTO*******************************************************
                ColText = New DataGridTextBoxColumn
                ColText.MappingName = "TipoMov"
                ColText.HeaderText = "MOVIMIENTO"
                ColText.Alignment = HorizontalAlignment.Center
                ColText.Width = 30
                ColText.NullText = ""
                .GridColumnStyles.Add(ColText)

                'DESCRIPCION*******************************************************
                ColText = New DataGridTextBoxColumn
                ColText.MappingName = "Descripcion"
                ColText.HeaderText = "DESCRIPCION"
                ColText.Alignment = HorizontalAlignment.Center
                ColText.Width = 100
                ColText.NullText = ""
                .GridColumnStyles.Add(ColText)

                'NUMERO DE BOTELLA*******************************************************
                ColText = New DataGridTextBoxColumn
                ColText.MappingName = "NoBotella"
                ColText.HeaderText = "NoBOTELLA"
                ColText.Alignment = HorizontalAlignment.Center
                ColText.Width = 30
                ColText.NullText = ""
                .GridColumnStyles.Add(ColText)

                'CLAVE DEL MOTIVO DE SALIDA*******************************************************
                ColText = New DataGridTextBoxColumn
                ColText.MappingName = "ClaveMotivo"
                ColText.HeaderText = "MOTIVO"
                ColText.Alignment = HorizontalAlignment.Center
                ColText.Width = 30
                ColText.NullText = ""
                .GridColumnStyles.Add(ColText)

                'FECHA DE LA SALIDA*******************************************************
                ColText = New DataGridTextBoxColumn
                ColText.MappingName = "SALIDA"
                ColText.HeaderText = "SALIDA"
                ColText.Alignment = HorizontalAlignment.Center
                ColText.Width = 100
                ColText.NullText = ""
                .GridColumnStyles.Add(ColText)

                'COMENTARIO*******************************************************
                ColText = New DataGridTextBoxColumn
                ColText.MappingName = "COMENTARIO"
                ColText.HeaderText = "COMENTARIO"
                ColText.Alignment = HorizontalAlignment.Center
                ColText.Width = 500
                ColText.NullText = ""
                .GridColumnStyles.Add(ColText)

                .ReadOnly = True
                .RowHeadersVisible = False


            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the correction grid and returns to scanning, enabling the catalog button again.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        lblvalida.Visible = True
        lblvalida.Text = ""
        pnlDatos.Visible = False
        txtCodBarra.Visible = True
        btnCatProductos.Enabled = True
        txtCodBarra.Focus()
    End Sub

    ''' <summary>
    ''' Enables save, cancel and delete, and disables editing and leaving the grid, until
    ''' btnECancelar or SeteaCampos_ resets them.
    ''' </summary>
    Private Sub btnEditarDatos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditarDatos.Click
        Try
            btnEditarDatos.Enabled = False 'BOTON DE EDITAR
            btnEGuardar.Enabled = True
            btnECancelar.Enabled = True
            btnEEliminar.Enabled = True
            Dim bmg As BindingManagerBase
            Dim dt As DataTable
            'OBTIENE EL DATATABLE ENTERO Y SE QUEDA CON EL RENGLON EN EL QUE ESTA PARADO EL GRID. ESO ES CON dgDatos.DataMember
            dt = CType(dgDatos.DataSource, DataTable)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' Uses the same DataSource and DataMember as the grid, so Current is the row the
                ' grid cursor is on, taken from the filtered view when a filter is active.
                bmg = Me.dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember)
                With CType(bmg.Current, DataRowView).Row
                    txtEClaveProducto.Text = .Item("ClaveProducto").trim
                    txtEClaveProducto.Enabled = False
                    txtEProducto.Text = .Item("Producto").trim
                    txtEProducto.Enabled = False
                    dtpEFecha.Value = .Item("Fecha")
                    dtpEFecha.Enabled = False
                    txtETipoMov.Enabled = True
                    ' Setting the type fires txtETipoMov_TextChanged, which clears the reason and
                    ' comment boxes, so they must be filled after this line, not before.
                    txtETipoMov.Text = .Item("TipoMov").trim
                    MOVANTERIOR = txtETipoMov.Text.Trim
                    txtENoBotella.Text = .Item("NoBotella")
                    txtENoBotella.Enabled = False

                    If .Item("TipoMov").trim = "E" Then
                        txtEMotivo.Text = .Item("ClaveMotivo").trim
                        txtEComentario.Enabled = True
                        txtEComentario.Text = .Item("COMENTARIO").trim
                    Else
                        txtEMotivo.Text = ""
                        txtEMotivo.Enabled = False
                        txtEComentario.Text = ""
                        txtEComentario.Enabled = False
                    End If

                End With

            End If
            Button1.Enabled = False
            ' Taken after the boxes are filled, so it matches the stored comment for type E and is
            ' 0 for other types.
            LONcomentario = Len(txtEComentario.Text.Trim)
            txtETipoMov.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditarDatos_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnECancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnECancelar.Click
        'LIMPIAR CAJAS DE TEXTO INHABILITADAS
        InhabilitaTXTeditar_()
        'DEJAR SOLO EL BOTON DE EDITAR
        BloqueaBotonesEditar_()
        btnEditarDatos.Enabled = True
        Button1.Enabled = True
        dgDatos.Focus()
    End Sub

    ''' <summary>
    ''' Checks the one-character type, then chooses the update call by new type: E (with a reason),
    ''' A (with a stock deduction) or any other type.
    ''' </summary>
    Private Sub btnEGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEGuardar.Click
        Try
            ' Length is untrimmed, so a single space passes the length test but fails the Trim
            ' test and is rejected as empty.
            If txtETipoMov.Text.Length < 1 Or txtETipoMov.Text.Trim = "" Then
                MessageBox.Show("El campo Tipo Movimiento NO puede estar vacio", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                txtETipoMov.Focus()
                Exit Sub
            ElseIf txtETipoMov.Text.Length > 1 Then
                MessageBox.Show("Informacion Erronea en el campo Tipo Movimiento", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                txtETipoMov.Focus()
                Exit Sub
            End If

            If txtETipoMov.Text.Trim = "E" Then
                If txtEMotivo.Text.Length < 1 Or txtEMotivo.Text.Trim = "" Then
                    MessageBox.Show("El campo Clave Motivo NO puede estar vacio", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    txtEMotivo.Focus()
                    Exit Sub
                ElseIf txtEMotivo.Text.Length > 2 Then
                    MessageBox.Show("Informacion Erronea en el campo Clave Motivo", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    txtEMotivo.Focus()
                    Exit Sub
                Else
                    ' A comment change is detected only by its length, e.g. "abc" edited to "xyz"
                    ' counts as unchanged; a changed length saves right away without the existence
                    ' check.
                    If LONcomentario <> Len(txtEComentario.Text.Trim) Then
                        CLS_INSERT.ActualizaMovimientoBarE_(Me.txtEClaveProducto.Text, Me.txtETipoMov.Text, CInt(txtENoBotella.Text), MOVANTERIOR, txtEMotivo.Text.Trim, txtEComentario.Text.Trim)
                        Me.SeteaCampos_("Actualizar")
                    Else
                        ' When the row was already E, the duplicate check also includes the
                        ' reason, so only the reason can make it a different movement.
                        If MOVANTERIOR = "E" Then
                            If CLS_CATALOGOS.ValidaAlEditarExistencia_E_(Me.txtEClaveProducto.Text, Me.txtETipoMov.Text, CInt(txtENoBotella.Text), txtEMotivo.Text.Trim) <> "YA EXISTE" Then
                                CLS_INSERT.ActualizaMovimientoBarE_(Me.txtEClaveProducto.Text, Me.txtETipoMov.Text, CInt(txtENoBotella.Text), MOVANTERIOR, txtEMotivo.Text.Trim, txtEComentario.Text.Trim)
                                Me.SeteaCampos_("Actualizar")
                            Else
                                MessageBox.Show("Ya Existe Este Movimiento VERIFIQUE SU INFORMACION", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                                txtEMotivo.Focus()
                            End If
                        ElseIf CLS_CATALOGOS.ValidaAlEditarExistencia(Me.txtEClaveProducto.Text, Me.txtETipoMov.Text, CInt(txtENoBotella.Text)) = "YA EXISTE" Then
                            MessageBox.Show("Ya Existe Este Movimiento VERIFIQUE SU INFORMACION", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                            ' Restoring the old type fires TextChanged, which clears the reason
                            ' and comment boxes.
                            txtETipoMov.Text = MOVANTERIOR.Trim
                            txtETipoMov.Focus()
                        Else
                            CLS_INSERT.ActualizaMovimientoBarE_(Me.txtEClaveProducto.Text, Me.txtETipoMov.Text, CInt(txtENoBotella.Text), MOVANTERIOR, txtEMotivo.Text.Trim, txtEComentario.Text.Trim)
                            Me.SeteaCampos_("Actualizar")
                        End If
                    End If
                End If
            Else
                If txtETipoMov.Text.Trim = "A" Then

                    ' Type A deducts warehouse stock, so the user must confirm first; choosing No
                    ' leaves the boxes as they are.
                    If MessageBox.Show("¿El Movimiento Tipo A Resta del Stock de Almacen Desea Continuar? ", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                        If CLS_CATALOGOS.ValidaAlEditarExistencia(Me.txtEClaveProducto.Text, Me.txtETipoMov.Text, CInt(txtENoBotella.Text)) <> "YA EXISTE" Then
                            CLS_INSERT.ActualizaMovimientoBarA_(Me.txtEClaveProducto.Text, Me.txtETipoMov.Text, CInt(txtENoBotella.Text), MOVANTERIOR)
                            ' Rebuilds the scan code layout type + product + bottle, e.g. "A",
                            ' "1234", "567" gives "A1234567", the same form tmrMsj_Tick passes to
                            ' DescuentaAlmacen.
                            CLS_INSERT.DescuentaAlmacen(Me.txtETipoMov.Text.Trim + Me.txtEClaveProducto.Text.Trim + Me.txtENoBotella.Text.Trim)
                            Me.SeteaCampos_("Actualizar")
                        Else
                            MessageBox.Show("Ya Existe Este Movimiento VERIFIQUE SU INFORMACION", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                            txtETipoMov.Text = MOVANTERIOR.Trim
                            txtETipoMov.Focus()
                        End If
                    End If


                Else
                    ' Any other type that passed the LostFocus check against the MOVIMIENTOS table
                    ' is saved through the same call.
                    If CLS_CATALOGOS.ValidaAlEditarExistencia(Me.txtEClaveProducto.Text, Me.txtETipoMov.Text, CInt(txtENoBotella.Text)) <> "YA EXISTE" Then
                        CLS_INSERT.ActualizaMovimientoBarBCD_(Me.txtEClaveProducto.Text, Me.txtETipoMov.Text, CInt(txtENoBotella.Text), MOVANTERIOR)
                        Me.SeteaCampos_("Actualizar")
                    Else
                        MessageBox.Show("Ya Existe Este Movimiento VERIFIQUE SU INFORMACION", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        txtETipoMov.Text = MOVANTERIOR.Trim
                        txtETipoMov.Focus()
                    End If


                End If
            End If

        Catch ex As Exception
            MessageBox.Show("btnEGuardar_Click : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Reloads the catalog into a new DataTable, so any row filter typed earlier is not applied
    ''' until a filter box changes again; any value other than "Actualizar" shows the deletion
    ''' message.
    ''' </summary>
    Private Sub SeteaCampos_(ByVal EVENTO As Object)
        Try
            'POSICIONAR EL GRID EN LA PRIMER FILA
            dtCATPRODUCTOS = CLS_CATALOGOS.GetCatalogoParaCorrecion()
            dtCATPRODUCTOS.DefaultView.AllowNew = False
            dgDatos.DataSource = dtCATPRODUCTOS
            If EVENTO = "Actualizar" Then
                MessageBox.Show("Movimiento Actualizado Exitosamente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Registro Eliminado Exitosamente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            'LIMPIAR CAJAS DE TEXTO INHABILITADAS
            InhabilitaTXTeditar_()
            'DEJAR SOLO EL BOTON DE EDITAR
            BloqueaBotonesEditar_()
            dgDatos.Focus()
        Catch ex As Exception
            MessageBox.Show("SeteaCampos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the shared help list over MOVIMIENTOS; when it returns a row, its CLAVE replaces the
    ''' typed type.
    ''' </summary>
    Private Sub ayudaMovimientosBar_()
        Dim drAyuda As DataRow
        Try
            drAyuda = Funciones.ayudaF4x_(dsTABLAS.Tables("MOVIMIENTOS"), txtETipoMov.Text, "Ayuda Etiqueta", "CLAVE", "CLAVE", "Descripcion", "Descripcion", "", "", "", "")
            If Not drAyuda Is Nothing Then
                txtETipoMov.Text = Trim(drAyuda.Item("CLAVE"))
                If txtETipoMov.Text.Trim = "E" Then
                    txtEMotivo.Enabled = True
                    txtEMotivo.Text = ""
                    txtEMotivo.Focus()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaMovimientosBar_ : " & ex.Message)
        End Try
    End Sub

    Private Sub GetTipoMovimientos_()
        Dim sSQL As String
        Dim dt As DataTable
        Try
            ' The key column is aliased CLAVE so the help list and the Select filters in the
            ' LostFocus handlers can use the same column name for both tables.
            sSQL = "select ClaveMedida as CLAVE, Descripcion from dbENC34"
            dt = ExecuteDatatable(sSQL, gCONFIG.CONN_STRING_BOOK)
            dt.TableName = "MOVIMIENTOS"
            ' Adding a second table with the same name would throw, so this runs once, from Load;
            ' if it fails, later lookups throw into their own Catch blocks.
            dsTABLAS.Tables.Add(dt)
        Catch ex As Exception
            MessageBox.Show("GetTipoMovimientos_ : " & ex.Message)
        End Try
    End Sub


    Private Sub txtETipoMov_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtETipoMov.DoubleClick
        ayudaMovimientosBar_()
    End Sub

    Private Sub txtETipoMov_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtETipoMov.KeyDown
        If e.KeyCode = Keys.F4 Then
            ayudaMovimientosBar_()
        End If
    End Sub

    Private Sub txtETipoMov_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtETipoMov.GotFocus
        sbpMensaje.Text = "Ayuda Tipos de Movimientos Bar <F4>"
    End Sub

    ''' <summary>
    ''' Accepts only types present in MOVIMIENTOS; an empty box is skipped here and caught by
    ''' btnEGuardar_Click, and an unknown type reverts to MOVANTERIOR.
    ''' </summary>
    Private Sub txtETipoMov_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtETipoMov.LostFocus
        Dim drAyuda() As DataRow
        Try
            If txtETipoMov.Text.Trim <> String.Empty Then
                sbpMensaje.Text = ""
                ' Single quotes are doubled so a quote typed in the box stays inside the filter
                ' literal.
                drAyuda = dsTABLAS.Tables("MOVIMIENTOS").Select("CLAVE='" + txtETipoMov.Text.Trim.Replace("'", "''") + "'")
                If drAyuda.Length > 0 Then
                    txtETipoMov.Text = Trim(drAyuda(0).Item("CLAVE"))
                Else
                    MessageBox.Show("Tipo de Movimiento no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    txtETipoMov.Text = MOVANTERIOR.Trim
                    txtETipoMov.Focus()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtETipoMov_LostFocus : " & ex.Message)
        End Try
    End Sub

    Private Sub txtEMotivo_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEMotivo.GotFocus
        sbpMensaje.Text = "Ayuda Motivos de Salida Bar <F4>"
    End Sub

    ''' <summary>
    ''' Same check against MOTIVOS, but an unknown reason is cleared, since there is no earlier
    ''' reason to go back to.
    ''' </summary>
    Private Sub txtEMotivo_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEMotivo.LostFocus
        Dim drAyuda() As DataRow
        Try
            If txtEMotivo.Text.Trim <> String.Empty Then
                sbpMensaje.Text = ""
                drAyuda = dsTABLAS.Tables("MOTIVOS").Select("CLAVE='" + txtEMotivo.Text.Trim.Replace("'", "''") + "'")
                If drAyuda.Length > 0 Then
                    txtEMotivo.Text = Trim(drAyuda(0).Item("CLAVE"))
                Else
                    MessageBox.Show("Tipo de Motivo no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    txtEMotivo.Text = ""
                    txtEMotivo.Focus()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtEMotivo_LostFocus : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Help list over MOTIVOS; a chosen row replaces the typed reason with its CLAVE.
    ''' </summary>
    Private Sub ayudaTiposSalidaBar_()
        Dim drAyuda As DataRow
        Try
            drAyuda = Funciones.ayudaF4x_(dsTABLAS.Tables("MOTIVOS"), txtEMotivo.Text, "Ayuda Etiqueta", "CLAVE", "CLAVE", "Descripcion", "Descripcion", "", "", "", "")
            If Not drAyuda Is Nothing Then
                txtEMotivo.Text = Trim(drAyuda.Item("CLAVE"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTiposSalidaBar_ : " & ex.Message)
        End Try
    End Sub

    Private Sub GetTiposSalidaBar_()
        Dim sSQL As String
        Dim dt As DataTable
        Try
            sSQL = "select ClaveMotivo as CLAVE, Descripcion from dbENC33"
            dt = ExecuteDatatable(sSQL, gCONFIG.CONN_STRING_BOOK)
            dt.TableName = "MOTIVOS"
            dsTABLAS.Tables.Add(dt)
        Catch ex As Exception
            MessageBox.Show("GetTiposSalidaBar_ : " & ex.Message)
        End Try
    End Sub

    Private Sub txtEMotivo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEMotivo.DoubleClick
        ayudaTiposSalidaBar_()
    End Sub

    Private Sub txtEMotivo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEMotivo.KeyDown
        If e.KeyCode = Keys.F4 Then
            ayudaTiposSalidaBar_()
        End If
    End Sub

    ''' <summary>
    ''' Fires on every assignment, including those made in code; the comparison is exact and
    ''' untrimmed, so only "E" enables the reason and comment boxes.
    ''' </summary>
    Private Sub txtETipoMov_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtETipoMov.TextChanged
        If txtETipoMov.Text <> "E" Then
            txtEMotivo.Text = ""
            txtEMotivo.Enabled = False
            txtEComentario.Text = ""
            txtEComentario.Enabled = False
        Else
            txtEMotivo.Text = ""
            txtEMotivo.Enabled = True
            txtEComentario.Text = ""
            txtEComentario.Enabled = True
            txtEMotivo.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Builds the same filter as txtFMov_TextChanged: the key is a prefix match and the type is
    ''' exact unless wildcards are typed, e.g. "12" and "A" give "(ClaveProducto LIKE '12*')  AND
    ''' (TipoMov LIKE 'A') ".
    ''' </summary>
    Private Sub txtFClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFClave.TextChanged
        Dim sfiltro As String = String.Empty
        Try
            If txtFClave.Text.Trim = "" Then
                sfiltro = sfiltro & ""
                If txtFMov.Text.Trim <> "" Then
                    sfiltro = sfiltro & "(TipoMov LIKE '" & Me.txtFMov.Text.Replace("'", "''") & "') "
                End If
            Else
                sfiltro = "(ClaveProducto LIKE '" & Me.txtFClave.Text.Replace("'", "''") & "*') "
                If txtFMov.Text.Trim <> "" Then
                    sfiltro = sfiltro & " AND (TipoMov LIKE '" & Me.txtFMov.Text.Replace("'", "''") & "') "
                End If
            End If
            ' Before the catalog has been opened, dtCATPRODUCTOS is Nothing, and the Catch shows
            ' the message.
            dtCATPRODUCTOS.DefaultView.RowFilter = sfiltro
        Catch ex As Exception
            MessageBox.Show("txtFClave_TextChanged_ : " & ex.Message)
        End Try
    End Sub

    Private Sub txtFMov_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFMov.TextChanged
        Dim sfiltro As String = String.Empty
        Try
            If txtFMov.Text.Trim <> "" Then
                sfiltro = sfiltro & "(TipoMov LIKE '" & Me.txtFMov.Text.Replace("'", "''") & "') "
                If txtFClave.Text.Trim <> "" Then
                    sfiltro = sfiltro & " AND (ClaveProducto LIKE '" & Me.txtFClave.Text.Replace("'", "''") & "*') "
                End If
            ElseIf txtFClave.Text.Trim <> "" Then
                sfiltro = sfiltro & "(ClaveProducto LIKE '" & Me.txtFClave.Text.Replace("'", "''") & "*') "
            End If
            dtCATPRODUCTOS.DefaultView.RowFilter = sfiltro
        Catch ex As Exception
            MessageBox.Show("txtFMov_TextChanged_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes using the values now in the edit boxes, so a type changed but not saved is the one
    ''' passed to the delete.
    ''' </summary>
    Private Sub btnEEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEEliminar.Click
        If MessageBox.Show("¿Desea ELIMINAR este movimiento del BAR? ", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            CLS_DELETE.DeleteHistorialMovimientosBar_(Me.txtEClaveProducto.Text.Trim, Me.txtETipoMov.Text.Trim, txtENoBotella.Text.Trim)
            Me.SeteaCampos_("Eliminar")
        End If
    End Sub

    ''' <summary>
    ''' Declared as a Function without a return value, so it returns Nothing and callers ignore it;
    ''' it leaves only Editar and Button1 enabled.
    ''' </summary>
    Public Function BloqueaBotonesEditar_()
        btnEditarDatos.Enabled = True
        Button1.Enabled = True
        btnEGuardar.Enabled = False
        btnECancelar.Enabled = False
        btnEEliminar.Enabled = False
        btnCatProductos.Enabled = False
    End Function

    Public Function InhabilitaTXTeditar_()
        txtEClaveProducto.Text = ""
        txtEClaveProducto.Enabled = False
        txtEProducto.Text = ""
        txtEProducto.Enabled = False
        dtpEFecha.Value = Date.Now
        dtpEFecha.Enabled = False
        ' Clearing the type fires txtETipoMov_TextChanged, which also disables the reason and
        ' comment boxes.
        txtETipoMov.Text = ""
        txtETipoMov.Enabled = False
        txtENoBotella.Text = ""
        txtENoBotella.Enabled = False
        txtEMotivo.Text = ""
        txtEMotivo.Enabled = False
        txtEComentario.Text = ""
        txtEComentario.Enabled = False
    End Function

    ''' <summary>
    ''' Unchecking only disables the box; text already typed stays and is saved by btnGuardar_Click.
    ''' </summary>
    Private Sub chkComentario_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkComentario.CheckedChanged
        If chkComentario.Checked = False Then
            txtComentario.Enabled = False
        Else
            txtComentario.Enabled = True
        End If
    End Sub

#End Region
End Class
End Namespace
