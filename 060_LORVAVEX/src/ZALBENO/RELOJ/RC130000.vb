' Keeps the personal messages of one worker. Entering a clave looks up a current worker, lists
' that worker's messages and unlocks the capture controls. Saving always inserts a new message,
' and the selected row's text is previewed in ctrlMensajes. mTrabajador and dtMENSAJES are the
' shared state: a failed lookup clears both, and save, delete and preview all depend on them.
' Selecting a row only previews it; it is never loaded back into the capture fields.
Option Compare Text

Imports LORVAVEX.ESPIRIT.Layers

Namespace ZALBENO.RELOJ
''' <summary>
''' "Mensajes Personales" (clave 13): los mensajes que el reloj muestra a un trabajador al checar (dbTRAMENSA). Se
''' teclea la clave de un trabajador vigente, se capturan las fechas en que el mensaje está vigente, el asunto y el
''' texto; Grabar lo guarda y lo muestra en CTRL_MENSAJES tal como lo verá en la pantalla de checadas. La lista trae
''' sus mensajes; el seleccionado se ve en CTRL_MENSAJES y Borrar lo elimina.
''' </summary>
Public Class RC130000

    Private mRelojBAL As New CLS_RelojBusinessObject
    Private mTrabajador As CLS_TrabajadorInfo
    ''' <summary>
    ''' Its TableName has to be "MENSAJES" to match the grid's table style.
    ''' </summary>
    Private dtMENSAJES As DataTable

#Region "Procedimientos Generales para el Formulario"

    Private Sub RC130000_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            SetTableStyle()
            dtpInicial.Value = Today
            ' The default validity window runs from today to seven days ahead.
            dtpFinal.Value = Today.AddDays(7)
            ' Capture stays locked until a worker is found.
            HabilitaCaptura(False)
        Catch ex As Exception
            MessageBox.Show("RC130000_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub RC130000_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub HabilitaCaptura(ByVal Valor As Boolean)
        dtpInicial.Enabled = Valor
        dtpFinal.Enabled = Valor
        txtAsunto.Enabled = Valor
        txtMensaje.Enabled = Valor
        chkActivo.Enabled = Valor
        btnGrabar.Enabled = Valor
        ' Borrar needs capture enabled and at least one listed message. A worker with zero
        ' messages gets an enabled Grabar and a disabled Borrar.
        btnBorrar.Enabled = Valor AndAlso dtMENSAJES IsNot Nothing AndAlso dtMENSAJES.Rows.Count > 0
    End Sub

    Private Sub SetTableStyle()
        ' Requires a table style already present at index 0.
        Dim tsGrid As DataGridTableStyle = dgMensajes.TableStyles(0)
        tsGrid.MappingName = "MENSAJES"
        ' Date columns show as dd/MM/yyyy; an empty format leaves the value's default text.
        AgregaColumna(tsGrid, "fecha_inicial", "Desde", 90, "dd/MM/yyyy")
        AgregaColumna(tsGrid, "fecha_final", "Hasta", 90, "dd/MM/yyyy")
        AgregaColumna(tsGrid, "asunto", "Asunto", 180, "")
        AgregaColumna(tsGrid, "mensaje", "Mensaje", 420, "")
        AgregaColumna(tsGrid, "estatus", "Activo", 60, "")
        tsGrid.ReadOnly = True
        tsGrid.RowHeadersVisible = False
    End Sub

    Private Shared Sub AgregaColumna(ByVal tsGrid As DataGridTableStyle, ByVal Mapeo As String, ByVal Titulo As String, ByVal Ancho As Integer, ByVal Formato As String)
        Dim tbCol As New DataGridTextBoxColumn
        tbCol.MappingName = Mapeo
        tbCol.HeaderText = Titulo
        tbCol.Width = Ancho
        tbCol.Format = Formato
        ' DBNull cells show blank.
        tbCol.NullText = ""
        tsGrid.GridColumnStyles.Add(tbCol)
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

#End Region

#Region "Mensajes"

    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Keeps the Enter key from being handled any further by the textbox.
            e.SuppressKeyPress = True
            CargaTrabajador(txtClave.Text)
        End If
    End Sub

    Private Sub btnBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscar.Click
        CargaTrabajador(txtClave.Text)
    End Sub

    ''' <summary>Toma al trabajador vigente con esta clave y lista sus mensajes.</summary>
    Private Sub CargaTrabajador(ByVal Clave As String)
        Try
            ' Cleared first, so a failed lookup or an exception leaves no earlier worker selected.
            mTrabajador = Nothing
            lblNombre.Text = ""
            ' A Nothing clave becomes "" and is trimmed before the lookup.
            Dim lista As List(Of CLS_TrabajadorInfo) = mRelojBAL.GetTrabajadoresVigentes(If(Clave, "").Trim)
            If lista.Count = 0 Then
                sbpMensaje.Text = "La clave no es de un trabajador vigente."
                dgMensajes.DataSource = Nothing
                ' With dtMENSAJES set to Nothing, HabilitaCaptura disables Borrar and
                ' RenglonActual returns Nothing.
                dtMENSAJES = Nothing
                HabilitaCaptura(False)
                Exit Sub
            End If
            ' When several workers come back, only the first is used.
            mTrabajador = lista(0)
            ' The textbox is rewritten with the clave as stored on the worker.
            txtClave.Text = mTrabajador.Clave
            lblNombre.Text = String.Format("{0} {1} {2}", mTrabajador.Nombre, mTrabajador.Paterno, mTrabajador.Materno).Trim
            sbpMensaje.Text = ""
            CargaMensajes()
            ' Runs after CargaMensajes, so Borrar reflects the new list.
            HabilitaCaptura(True)
            txtAsunto.Focus()
        Catch ex As Exception
            MessageBox.Show("CargaTrabajador : " & ex.Message)
        End Try
    End Sub

    Private Sub CargaMensajes()
        ' Needs mTrabajador to be set; every caller sets it first.
        dtMENSAJES = mRelojBAL.GetMensajesPersonales(mTrabajador.Clave)
        dtMENSAJES.TableName = "MENSAJES"
        dtMENSAJES.DefaultView.AllowNew = False
        dgMensajes.DataSource = dtMENSAJES
        btnBorrar.Enabled = dtMENSAJES.Rows.Count > 0
        If dtMENSAJES.Rows.Count > 0 Then
            ' Previews the first message, or clears the preview when the list is empty.
            dgMensajes.Select(0)
            ctrlMensajes.MensajePersonal(dtMENSAJES.Rows(0)("mensaje").ToString)
        Else
            ctrlMensajes.MensajePersonal("")
        End If
    End Sub

    ''' <summary>Guarda el mensaje capturado para el trabajador y lo muestra como lo verá al checar.</summary>
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            If mTrabajador Is Nothing Then Exit Sub
            If txtMensaje.Text.Trim = "" Then
                MessageBox.Show("Capture el mensaje.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtMensaje.Focus()
                Exit Sub
            End If
            ' Only the dates are compared, so one day is valid. A start of the 10th with an end of
            ' the 10th passes; an end of the 9th is rejected.
            If dtpFinal.Value.Date < dtpInicial.Value.Date Then
                MessageBox.Show("La fecha final es anterior a la inicial.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                dtpFinal.Focus()
                Exit Sub
            End If
            Dim usuario As String = ""
            ' The login of the global user when one exists; otherwise the message is stored with
            ' an empty user.
            If LORVAVEX.PROCNASA.[GLOBAL].gUsuario IsNot Nothing Then usuario = LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login
            ' The picker values go in with their time part; only their dates were checked above.
            mRelojBAL.InsertMensajePersonal(mTrabajador, dtpInicial.Value, dtpFinal.Value, txtAsunto.Text.Trim, txtMensaje.Text.Trim, chkActivo.Checked, usuario)
            CargaMensajes()
            ' Overrides the first-row preview from CargaMensajes with the text just saved.
            ctrlMensajes.MensajePersonal(txtMensaje.Text.Trim)
            ' Only the text fields are cleared. The dates and the active flag stay for the next
            ' message.
            txtAsunto.Text = ""
            txtMensaje.Text = ""
            sbpMensaje.Text = "Mensaje grabado."
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub

    Private Function RenglonActual() As DataRow
        ' Returns Nothing when no list is loaded, when it is empty, or when the grid has no
        ' current position.
        If dtMENSAJES Is Nothing OrElse dtMENSAJES.Rows.Count = 0 Then Return Nothing
        Dim cm As BindingManagerBase = dgMensajes.BindingContext(dgMensajes.DataSource, dgMensajes.DataMember)
        If cm.Position < 0 Then Return Nothing
        Return DirectCast(cm.Current, DataRowView).Row
    End Function

    Private Sub dgMensajes_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgMensajes.CurrentCellChanged
        Dim dr As DataRow = RenglonActual()
        If dr IsNot Nothing Then ctrlMensajes.MensajePersonal(dr("mensaje").ToString)
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            Dim dr As DataRow = RenglonActual()
            If dr Is Nothing Then Exit Sub
            If MessageBox.Show(String.Format("¿Borrar el mensaje ""{0}""?", dr("asunto")), "Mensajes Personales", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Deletes by the row's ID column, then reloads the list, which resets the preview
                ' to the first message.
                mRelojBAL.DeleteMensajePersonal(CInt(dr("ID")))
                CargaMensajes()
                sbpMensaje.Text = "Mensaje borrado."
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
End Namespace
