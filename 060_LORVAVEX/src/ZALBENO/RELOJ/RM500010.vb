Option Compare Text

Imports LORVAVEX.ESPIRIT.Layers

Namespace ZALBENO.RELOJ
''' <summary>
''' Ventana principal de RELOJ ("Time Control"; My.Application la abre cuando no llega clave): la pantalla de checadas
''' del reloj de esta estación (dtRELOJSEL) y el menú que abre las pantallas de las claves de chkAppParams.
''' El trabajador teclea su clave: la checada se registra como entrada o salida (CLS_RelojBusinessObject), se muestra
''' su nombre y el evento (CTRL_LABEL), su mensaje del día en CTRL_MENSAJES (personal, cumpleaños, aniversario o
''' vencimiento de contrato, según la configuración del reloj) y la lista de checadas con un ícono por tipo
''' (CLS_ICON_COLUMN). Una checada antes de TiempoEntreChecada minutos de la anterior no se registra: avisa
''' (MensajeWarrning) que ya se registró ese evento.
''' </summary>
Public Class RM500010

    Private mRelojBAL As New CLS_RelojBusinessObject
    Private mRelojInfo As CLS_RelojInfo
    Private dtMOVIMIENTOS As DataTable
    Private imgTipos As ImageList

    Private ReadOnly Property NombrePC() As String
        Get
            Return If(Environ("COMPUTERNAME"), "")
        End Get
    End Property

#Region "Procedimientos Generales para el Formulario"

    Private Sub RM500010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            SetTableStyle()
            CargaReloj()
            tmrHora_Tick(Nothing, EventArgs.Empty)
            tmrHora.Start()
        Catch ex As Exception
            MessageBox.Show("RM500010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub RM500010_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            tmrHora.Stop()
            ' El reloj queda libre para otra PC (RC120000 no deja tomar uno activado en otra).
            If mRelojInfo IsNot Nothing Then mRelojBAL.GrabaRelojSelActivo(mRelojInfo.Clave, "NO", "")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lee la configuración del reloj seleccionado para esta estación y lo marca activado en esta PC.
    ''' </summary>
    Private Sub CargaReloj()
        Dim clave As String = mRelojBAL.GetRelojSeleccionado()
        mRelojInfo = Nothing
        If clave <> "" Then mRelojInfo = mRelojBAL.GetConfiguracionRelojByClave(clave)
        If mRelojInfo Is Nothing Then
            lblReloj.Text = "SIN RELOJ SELECCIONADO"
            lblMensajeReloj.Text = "Seleccione un reloj (Opciones - Selección de reloj)."
            txtClave.Enabled = False
            dgMovimientos.DataSource = Nothing
            Exit Sub
        End If
        mRelojBAL.GrabaRelojSelActivo(mRelojInfo.Clave, "SI", NombrePC)
        lblReloj.Text = String.Format("{0} - {1}", mRelojInfo.Clave.Trim, If(mRelojInfo.DescripcionReloj, "").Trim)
        lblMensajeReloj.Text = If(mRelojInfo.Mensaje, "").Trim
        txtClave.Enabled = True
        If mRelojInfo.DigitosClave > 0 Then txtClave.MaxLength = mRelojInfo.DigitosClave
        LimpiaChecada()
        RefrescaMovimientos()
    End Sub

    Private Sub RefrescaMovimientos()
        If mRelojInfo Is Nothing Then Exit Sub
        dtMOVIMIENTOS = mRelojBAL.GetMovimientosDiaRelojChecador(mRelojInfo.Clave, mRelojInfo.MostrarRegistros)
        dtMOVIMIENTOS.TableName = "MOVIMIENTOS"
        ' La columna del ícono: CLS_ICON_COLUMN no deja editarla.
        dtMOVIMIENTOS.Columns.Add("ICONO", GetType(String))
        dtMOVIMIENTOS.DefaultView.AllowNew = False
        dgMovimientos.DataSource = dtMOVIMIENTOS
    End Sub

    ''' <summary>Ícono del renglón: 0 entrada, 1 salida.</summary>
    Private Function GetIconoRenglon(ByVal row As Integer) As Integer
        If dtMOVIMIENTOS Is Nothing OrElse row < 0 OrElse row >= dtMOVIMIENTOS.DefaultView.Count Then Return 0
        Return IIf(CInt(dtMOVIMIENTOS.DefaultView(row)("tipo")) = 2, 1, 0)
    End Function

    Private Shared Function Icono(ByVal Color As Color) As Bitmap
        Dim bmp As New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(System.Drawing.Color.Transparent)
            Using b As New SolidBrush(Color)
                g.FillEllipse(b, 2, 2, 12, 12)
            End Using
        End Using
        Return bmp
    End Function

    Private Sub SetTableStyle()
        Dim tsGrid As DataGridTableStyle = dgMovimientos.TableStyles(0)
        imgTipos = New ImageList
        imgTipos.Images.Add(Icono(Color.ForestGreen))
        imgTipos.Images.Add(Icono(Color.Firebrick))

        tsGrid.MappingName = "MOVIMIENTOS"
        Dim colIcono As New CLS_ICON_COLUMN(imgTipos, AddressOf GetIconoRenglon)
        colIcono.MappingName = "ICONO"
        colIcono.HeaderText = ""
        colIcono.Width = 20
        tsGrid.GridColumnStyles.Add(colIcono)
        AgregaColumna(tsGrid, "clave_trabajador", "Clave", 60, "")
        AgregaColumna(tsGrid, "nombre_completo", "Nombre", 230, "")
        AgregaColumna(tsGrid, "fecha", "Fecha", 80, "dd/MM/yyyy")
        AgregaColumna(tsGrid, "hora", "Hora", 70, "")
        tsGrid.ReadOnly = True
        tsGrid.RowHeadersVisible = False
        tsGrid.AllowSorting = False
    End Sub

    Private Shared Sub AgregaColumna(ByVal tsGrid As DataGridTableStyle, ByVal Mapeo As String, ByVal Titulo As String, ByVal Ancho As Integer, ByVal Formato As String)
        Dim tbCol As New DataGridTextBoxColumn
        tbCol.Format = Formato
        tbCol.MappingName = Mapeo
        tbCol.HeaderText = Titulo
        tbCol.Width = Ancho
        tbCol.NullText = ""
        tsGrid.GridColumnStyles.Add(tbCol)
    End Sub

    Private Sub tmrHora_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrHora.Tick
        lblHora.Text = Now.ToString("HH:mm:ss")
        lblFecha.Text = Now.ToString("dddd dd 'de' MMMM 'de' yyyy", New Globalization.CultureInfo("es-MX")).ToUpper
    End Sub

    Private Sub tmrMensaje_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrMensaje.Tick
        tmrMensaje.Stop()
        LimpiaChecada()
    End Sub

    Private Sub LimpiaChecada()
        ctrlMensajes.Visible = False
        lblNombre.Text = ""
        lblEvento.Text = ""
        sbpMensaje.Text = ""
    End Sub

#End Region

#Region "Checadas"

    Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            RegistraChecada(txtClave.Text)
        End If
    End Sub

    ''' <summary>Con "Enter automático" la checada sale al teclear los dígitos de la clave.</summary>
    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        If mRelojInfo IsNot Nothing AndAlso mRelojInfo.EnterAuto = 1 AndAlso mRelojInfo.DigitosClave > 0 AndAlso txtClave.Text.Trim.Length = mRelojInfo.DigitosClave Then
            RegistraChecada(txtClave.Text)
        End If
    End Sub

    ''' <summary>
    ''' Registra la checada del trabajador con esta clave en el reloj de la estación y muestra su evento y su mensaje.
    ''' Regresa la checada registrada, o Nothing cuando la clave no es de un trabajador vigente o la checada es
    ''' anterior al tiempo entre checadas.
    ''' </summary>
    Private Function RegistraChecada(ByVal Clave As String) As CLS_ChecadaInfo
        Dim checada As CLS_ChecadaInfo = Nothing
        Try
            tmrMensaje.Stop()
            LimpiaChecada()
            txtClave.Text = ""
            If mRelojInfo Is Nothing OrElse Clave Is Nothing OrElse Clave.Trim = "" Then Return Nothing

            Dim lstTrabajadores As List(Of CLS_TrabajadorInfo) = mRelojBAL.GetTrabajadoresVigentes(Clave.Trim)
            If lstTrabajadores.Count = 0 Then
                lblNombre.Text = "CLAVE NO VALIDA"
                sbpMensaje.Text = String.Format("La clave {0} no es de un trabajador vigente.", Clave.Trim)
                IniciaTiempoMensaje()
                Return Nothing
            End If
            Dim trabajador As CLS_TrabajadorInfo = lstTrabajadores(0)
            lblNombre.Text = String.Format("{0} {1} {2}", trabajador.Nombre, trabajador.Paterno, trabajador.Materno).Trim

            Dim fecha As DateTime = Now
            Dim ultima As CLS_ChecadaInfo = mRelojBAL.GetLastCheckInCkeckOutByTrabajador(trabajador)
            If ultima IsNot Nothing AndAlso mRelojInfo.TiempoEntreChecada > 0 AndAlso fecha < ultima.Fecha.AddMinutes(mRelojInfo.TiempoEntreChecada) Then
                lblEvento.Text = IIf(ultima.Tipo = 2, "SALIDA", "ENTRADA")
                ctrlMensajes.MensajeWarrning(lblEvento.Text)
                ctrlMensajes.Visible = True
                IniciaTiempoMensaje()
                Return Nothing
            End If

            checada = mRelojBAL.GetNextCheckInCheckOut(trabajador, mRelojInfo.HorasCorteDia, fecha, mRelojInfo.ModeloLector, 1, fecha, "")
            checada.ClaveLector = mRelojInfo.Clave
            mRelojBAL.ExecuteCheckInOrCheckOut(checada)

            lblEvento.Text = IIf(checada.Tipo = 2, "SALIDA", "ENTRADA")
            lblEvento.ForeColor = IIf(checada.Tipo = 2, Color.Firebrick, Color.DarkGreen)
            sbpMensaje.Text = String.Format("{0} {1} registrada a las {2}.", trabajador.Clave, lblEvento.Text, checada.Hora)
            If checada.Tipo = 2 AndAlso If(mRelojInfo.Mensaje_Salida, "").Trim <> "" Then sbpMensaje.Text = mRelojInfo.Mensaje_Salida.Trim
            MuestraMensaje(trabajador, fecha)
            RefrescaMovimientos()
            IniciaTiempoMensaje()
        Catch ex As Exception
            MessageBox.Show("RM500010.RegistraChecada : " & ex.Message)
        End Try
        Return checada
    End Function

    ''' <summary>
    ''' El mensaje del trabajador que el reloj tiene habilitado, el primero que aplique: personal vigente, cumpleaños,
    ''' aniversario de ingreso, vencimiento del último contrato dentro de los días de anticipación.
    ''' </summary>
    Private Sub MuestraMensaje(ByVal Trabajador As CLS_TrabajadorInfo, ByVal Fecha As DateTime)
        Dim mensaje As String = Nothing
        If mRelojInfo.ShowMensajePersonal Then mensaje = mRelojBAL.GetPersonalMessageByTrabajador(Trabajador)
        If mensaje IsNot Nothing AndAlso mensaje.Trim <> "" Then
            ctrlMensajes.MensajePersonal(mensaje)
        ElseIf mRelojInfo.ShowMensajeCumpleanios AndAlso Trabajador.FechaNacimiento > Date.MinValue AndAlso Trabajador.FechaNacimiento.Month = Fecha.Month AndAlso Trabajador.FechaNacimiento.Day = Fecha.Day Then
            ctrlMensajes.MensajeCumpleanios()
        ElseIf mRelojInfo.ShowMensajeAniversario AndAlso Trabajador.FechaIngreso > Date.MinValue AndAlso Trabajador.FechaIngreso.Year < Fecha.Year AndAlso Trabajador.FechaIngreso.Month = Fecha.Month AndAlso Trabajador.FechaIngreso.Day = Fecha.Day Then
            ctrlMensajes.MensajeAniversario(Fecha.Year - Trabajador.FechaIngreso.Year)
        ElseIf mRelojInfo.ShowMensajeVencimiento AndAlso ContratoPorVencer(Trabajador.Clave, Fecha) Then
            ctrlMensajes.MensajeVencimiento()
        Else
            Exit Sub
        End If
        ctrlMensajes.Visible = True
    End Sub

    Private Function ContratoPorVencer(ByVal ClaveTrabajador As String, ByVal Fecha As DateTime) As Boolean
        Dim dt As DataTable = mRelojBAL.GetLastContratosTable(ClaveTrabajador)
        If dt Is Nothing OrElse dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)("fecha_final")) Then Return False
        Dim vence As Date = CDate(dt.Rows(0)("fecha_final")).Date
        Return vence >= Fecha.Date AndAlso vence <= Fecha.Date.AddDays(mRelojInfo.VencimientoDiasAnticipo)
    End Function

    Private Sub IniciaTiempoMensaje()
        tmrMensaje.Interval = IIf(mRelojInfo IsNot Nothing AndAlso mRelojInfo.Tiempo_Mensajes > 0, mRelojInfo.Tiempo_Mensajes, 5) * 1000
        tmrMensaje.Start()
        txtClave.Focus()
    End Sub

#End Region

#Region "Menu"

    ''' <summary>Abre la pantalla de la clave como en chkAppParams; al volver se relee el reloj.</summary>
    Private Sub AbrePantalla(ByVal frm As Form)
        Try
            frm.ShowDialog(Me)
        Catch ex As Exception
            MessageBox.Show("RM500010.AbrePantalla : " & ex.Message)
        Finally
            frm.Dispose()
        End Try
        ' Las pantallas que se cierran con Dispose dentro de ShowDialog (RC400010, RC410010; RC120000 con Salir) no regresan la
        ' ventana principal a habilitada.
        Me.Enabled = True
        CargaReloj()
    End Sub

    Private Sub mnuServicio_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuServicio.Click
        AbrePantalla(New RC100020)
    End Sub

    Private Sub mnuHandPunch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHandPunch.Click
        AbrePantalla(New RC100021)
    End Sub

    Private Sub mnuNomina_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNomina.Click
        AbrePantalla(New RC100022)
    End Sub

    Private Sub mnuConfiguracion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConfiguracion.Click
        AbrePantalla(New RC110011)
    End Sub

    ''' <summary>El reloj que se toma queda como el de esta estación (dtRELOJSEL).</summary>
    Private Sub mnuSeleccion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSeleccion.Click
        Dim frm As New RC120000
        Try
            frm.ShowDialog(Me)
            Me.Enabled = True
            If frm.RelojSeleccionado <> "" Then
                If mRelojInfo IsNot Nothing Then mRelojBAL.GrabaRelojSelActivo(mRelojInfo.Clave, "NO", "")
                mRelojBAL.GrabaRelojSeleccionado(frm.RelojSeleccionado)
            End If
        Catch ex As Exception
            MessageBox.Show("RM500010.mnuSeleccion : " & ex.Message)
        End Try
        CargaReloj()
    End Sub

    Private Sub mnuMensajes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMensajes.Click
        AbrePantalla(New RC130000)
    End Sub

    Private Sub mnuLimpia_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLimpia.Click
        AbrePantalla(New RC400010)
    End Sub

    Private Sub mnuLectores_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLectores.Click
        AbrePantalla(New RC410010)
    End Sub

    Private Sub mnuSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSalir.Click
        Me.Close()
    End Sub

#End Region

End Class
End Namespace
