' A Windows Forms window that reads attendance punches from the time-clock readers checked in
' chkRelojes, shows them, and posts each one as a check-in or check-out through
' CLS_RelojBusinessObject. It can also erase the punch log held on each checked reader. The normal
' sequence is Load, then btnInterface, then btnAfectar. The interface run connects to each checked
' reader, copies its log into dtCHECADAS and lvLogs, and records the reader's configuration in
' mRELOJES. Affecting then walks dtCHECADAS, finds each row's reader in mRELOJES and posts the
' punch. mRelojInfo is shared as the "current reader": the loops set it, and ConexionLector,
' CargaMovimientos and PerformCheckInCheckOut read it. Option Compare Text makes string
' comparisons with = case-insensitive, including the Find lambda and the "S" test in selecdeselec.
Option Compare Text

Imports LORVAVEX.ESPIRIT.Layers
Imports Axzkemkeeper

Namespace ESPIRIT.RELOJ

Public Class RC410010

    ' Contiene la Referencia al componente de conexión a Lectores  
    Private axCZKEM1 As New AxCZKEM

    ''' <summary>
    ''' Assigned from the current reader's HorasCorteDia just before each row is posted and passed
    ''' to GetNextCheckInCheckOut, so it always holds the value for the row being processed.
    ''' </summary>
    Private MAX_HOURStoCHECKin As Integer

    ' Catalogo de Lectores
    Private dtLECTORES As DataTable
    ''' <summary>
    ''' Recreated at the start of each interface or erase run. PerformCheckInCheckOut and
    ''' LoadTrabajadoresActivos use this instance, so an interface run must happen before affecting.
    ''' </summary>
    Private mRelojBAL As CLS_RelojBusinessObject
    ''' <summary>
    ''' ConexionLector and CargaMovimientos read Ip, Puerto and IdLector from this field rather than
    ''' from a parameter, so it must be assigned before either is called.
    ''' </summary>
    Private mRelojInfo As CLS_RelojInfo
    ''' <summary>
    ''' One row per reader log entry. ID is a per-reader counter, so IDs restart at 1 for each
    ''' reader and repeat across readers.
    ''' </summary>
    Private dtCHECADAS As DataTable

    ' Cargamos a memoria todos los relojes que asignamos registros en la BD
    Private mRELOJES As List(Of CLS_RelojInfo)
    ''' <summary>
    ''' Replaced only when a worker lookup returns at least one worker.
    ''' </summary>
    Private mTRABAJADORES As List(Of CLS_TrabajadorInfo)

    ''' <summary>
    ''' Loading the catalog first lets SetCatalogos enable or disable the buttons. dtCHECADAS and
    ''' mRELOJES are created only here, and every later handler relies on them existing.
    ''' </summary>
    Private Sub RC410010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Se Cargan los catalogos al Interface de Usuario
        SetCatalogos()

        ' Crea Tabla de Checadas si se va a trabajar la Interface de Sucursal a Oficina
        dtCHECADAS = New DataTable("CHECADAS")
        ' ID receives the Object counter from CargaMovimientos and is stored as Double.
        dtCHECADAS.Columns.Add("ID", Type.GetType("System.Double"))
        dtCHECADAS.Columns.Add("CLAVE_TRABAJADOR", Type.GetType("System.String"))
        dtCHECADAS.Columns.Add("CLAVE_RELOJ", Type.GetType("System.String"))
        dtCHECADAS.Columns.Add("fecha", Type.GetType("System.DateTime"))

        mRELOJES = New List(Of CLS_RelojInfo)

    End Sub

    ''' <summary>
    ''' Scans rows from GetTrabTBCHECA and deletes, by id, each row whose clave_trabajador cannot be
    ''' converted to Integer after normalisation. For example, "1234" is kept, while "12.3" becomes
    ''' "12X3" and is deleted. An id that CInt cannot convert raises out of the inner handler and
    ''' ends the whole scan through the outer one. "Proceso Terminado" is shown even then.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim mRelojBAL As New CLS_RelojBusinessObject
        Dim dt As DataTable
        Dim dr As DataRow
        Dim id As String
        Dim ClaveTrabajador As String
        Dim numberTmp As Integer
        Dim retval As Integer
        Dim _dtCHECADAS As New DataTable

        Try
            dt = mRelojBAL.GetTrabTBCHECA()

            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    For Each dr In dt.Rows
                        id = Trim(dr.Item("id"))
                        ClaveTrabajador = Trim(dr.Item("clave_trabajador"))

                        Try
                            ' Turning '.' and '-' into X makes any key containing them fail the
                            ' CInt test below.
                            ClaveTrabajador = ClaveTrabajador.Replace(".", "X")
                            ClaveTrabajador = ClaveTrabajador.Replace("-", "X")
                            ' Keys shorter than four characters get an X appended, so they also
                            ' fail conversion. For example, "123" becomes "123X" and its row is
                            ' deleted.
                            If Len(ClaveTrabajador.Trim) < 4 Then
                                ClaveTrabajador = ClaveTrabajador.Trim + "X"
                            End If
                            ' The converted value is discarded; only whether CInt throws matters.
                            numberTmp = CInt(ClaveTrabajador.Trim)

                        Catch ex As Exception
                            retval = mRelojBAL.DeleteTrabTBCHECA(CInt(id))
                        End Try

                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Limpia : " & ex.Message)
        Finally
            MessageBox.Show("Proceso Terminado")
        End Try
    End Sub

    ' CIERRA FORMA
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Posts every row of dtCHECADAS in load order. Each row's CLAVE_RELOJ must be present in
    ''' mRELOJES. Only connected readers are added there, and only they contribute rows. Without a
    ''' prior interface run, mRelojInfo is Nothing, reading HorasCorteDia throws, and the loop ends
    ''' in the catch.
    ''' </summary>
    Private Sub btnAfectar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAfectar.Click
        Dim recContador As Integer
        Dim ClaveTrabajador, ClaveReloj As String
        Dim FechaMovimiento As DateTime
        ' Saved so Finally restores the erase button's own state instead of tying it to habilita.
        Dim borrarHabilitado As Boolean = btnBorrarReg.Enabled

        Try
            If MessageBox.Show("¿Desea realizar la afectación de registros?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then

                Me.Cursor = Cursors.WaitCursor

                ' Controls stay disabled during the loop because DoEvents keeps processing UI
                ' messages between rows.
                habilita(False)
                btnBorrarReg.Enabled = False

                lblProgress.Visible = True
                lblProgress.Text = String.Format("{0} / {1}", "0", dtCHECADAS.Rows.Count)

                Application.DoEvents()

                LBLog.Visible = False

                progressBar.Minimum = 0
                ' The maximum is one above the row count, so the bar stops one step short of full.
                ' With 10 rows the maximum is 11 and the bar ends at 10.
                progressBar.Maximum = dtCHECADAS.Rows.Count + 1
                progressBar.Step = 1
                progressBar.Value = 0
                progressBar.Visible = True

                Application.DoEvents()

                ' Asignacion de registros
                If Not dtCHECADAS Is Nothing Then
                    If dtCHECADAS.Rows.Count > 0 Then
                        For Each dr As DataRow In dtCHECADAS.Rows

                            recContador += 1

                            lblProgress.Text = String.Format("{0} / {1}", recContador, dtCHECADAS.Rows.Count)
                            Application.DoEvents()

                            ClaveTrabajador = dr("CLAVE_TRABAJADOR").ToString()
                            ClaveReloj = dr("CLAVE_RELOJ").ToString()
                            FechaMovimiento = CDate(dr("fecha"))

                            ' Get the configuration for the Reloj pasing the CLAVE_RELOJ
                            mRelojInfo = mRELOJES.Find(Function(p) p.Clave = ClaveReloj)

                            ' Se agrega tiempo maximo para calcular el Check In por lector
                            MAX_HOURStoCHECKin = mRelojInfo.HorasCorteDia

                            PerformCheckInCheckOut(ClaveTrabajador, ClaveReloj, FechaMovimiento, 1)

                            progressBar.PerformStep()

                        Next
                    End If
                End If

                progressBar.Visible = False

                ' Reached only when the user confirmed. recContador counts every row visited,
                ' including rows whose worker was not found.
                LineaLog(String.Format("Registros procesados: [{0}]", recContador))

                LBLog.Visible = True
                Application.DoEvents()

            End If

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            MessageBox.Show("btnAfectar_Click: " & ex.Message)
        Finally
            ' Finally runs whether or not the user confirmed, so habilita(True) enables the
            ' controls in every case.
            habilita(True)
            btnBorrarReg.Enabled = borrarHabilitado
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnInterface_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInterface.Click
        IniciaInterface()
    End Sub

    ''' <summary>
    ''' Binds the reader catalog to chkRelojes, using DESC_RELOJ for display and CLAVE_RELOJ as the
    ''' value. Controls are enabled only when the catalog has rows; a Nothing or empty table leaves
    ''' them disabled.
    ''' </summary>
    Private Sub SetCatalogos()
        ' Se cargan los catalogos de Lectores
        Dim bObj As New CLS_RelojBusinessObject

        dtLECTORES = bObj.GetCatalogoLectores()
        If Not dtLECTORES Is Nothing AndAlso dtLECTORES.Rows.Count > 0 Then
            Call infoLstconceptos(chkRelojes, dtLECTORES, "DESC_RELOJ", "CLAVE_RELOJ")
            habilita(True)
        Else
            habilita(False)
        End If
    End Sub

    ' Inicia Obtencion de Movimientos de los Lectores y tranferencia de Sucursal a Oficina
    Private Sub IniciaInterface()
        ' Both in-memory tables are emptied before any reader is contacted, so each run replaces
        ' the previous results instead of appending to them.
        Dim _clave As String

        Try
            mRelojBAL = New CLS_RelojBusinessObject
            LBLog.Items.Clear()

            ' Obtenemos Relojes Seleccionados
            Dim relojes As CheckedListBox.CheckedItemCollection = chkRelojes.CheckedItems

            ' Reiniciamos las tablas de memoria 
            dtCHECADAS.Clear()
            mRELOJES.Clear()

            If relojes.Count > 0 Then

                ' Vaciamos listview de logs
                lvLogs.Items.Clear()

                ' Buscamos Movimientos de cada uno de los lectores seleccionados en el interface
                For idx As Integer = 0 To relojes.Count - 1

                    ' Obtiene el Siguiente Reloj en el combo
                    chkRelojes.SelectedItem() = (relojes.Item(idx))
                    ' Assigning the checked item to SelectedItem moves the selection, so
                    ' SelectedValue yields that item's CLAVE_RELOJ through the ValueMember set in
                    ' infoLstconceptos. The loop depends on this side effect to get each key.
                    _clave = chkRelojes.SelectedValue.ToString().Trim()

                    ' Obtenemos los Datos del Reloj
                    mRelojInfo = mRelojBAL.GetConfiguracionRelojByClave(_clave)
                    ' mRelojInfo is set just above, so ConexionLector connects to this reader.
                    LineaLog("Conectando a Lector : " & mRelojInfo.Clave.Trim & " - " & mRelojInfo.DescripcionReloj & "   IP: " & mRelojInfo.Ip & "   Puerto : " & mRelojInfo.Puerto & "   Id : " & mRelojInfo.IdLector)

                    ' Intenta conectar al Lector
                    If ConexionLector() Then

                        ' En memoria Lista de Relojes a procesar
                        mRELOJES.Add(mRelojInfo)

                        ' Obtenemos los movimientos del Lector
                        CargaMovimientos(mRelojInfo)

                        ' Desconecta el lector
                        axCZKEM1.Disconnect()

                    Else
                        ' A reader that fails to connect is logged and skipped. It is not added to
                        ' mRELOJES and contributes no rows.
                        LineaLog("** ERROR LECTOR NO CONECTADO **")
                    End If

                    LineaLog(" ")
                    LineaLog(" ")

                Next

                ' Muestra Mensaje de Finalizo el ciclo de Muestra
                MessageBox.Show("Interface Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Else
                ' Muestra Mensaje de Finalizo el ciclo de Muestra
                MessageBox.Show("Debe Seleccionar Lectores", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As Exception
            MessageBox.Show("IniciaInterface : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the result of Connect_Net for the current mRelojInfo. Any exception, such as a
    ''' non-numeric Puerto rejected by CInt, yields False. On success the device is enabled and
    ''' events are registered under IdLector.
    ''' </summary>
    Private Function ConexionLector() As Boolean
        Try
            ConexionLector = axCZKEM1.Connect_Net(mRelojInfo.Ip, CInt(mRelojInfo.Puerto))

            If ConexionLector Then
                LineaLog("Lector Conectado OK ...")
                LineaLog("EnableDevice Id : " & mRelojInfo.IdLector)
                axCZKEM1.EnableDevice(mRelojInfo.IdLector, True)

                LineaLog("RegEvent Id : " & mRelojInfo.IdLector)
                axCZKEM1.RegEvent(mRelojInfo.IdLector, 32767)
            End If

        Catch ex As Exception
            ConexionLector = False
        End Try
    End Function

    ' Carga Movimientos
    Private Sub CargaMovimientos(ByVal RelojInfo As CLS_RelojInfo)

        Dim vnLastError As Integer
        Dim vnCount As Integer
        Dim vsTrabajador As Integer
        Dim vnMovimiento As Integer
        Dim vnVerificacion As Integer
        Dim vnEntSal As Integer
        Dim vnYear As Integer
        Dim vnMonth As Integer
        Dim vnDay As Integer
        Dim vnHour As Integer
        Dim vnMinut As Integer
        Dim vnSegundos As Integer
        Dim vsMovimiento As String

        Dim item As New ListViewItem("Items", 0)
        Dim consecutivo As Object = 0

        Try
            ' Obtiene Total de Logs que tiene el Lector
            axCZKEM1.GetDeviceStatus(mRelojInfo.IdLector, 6, vnCount)

            ' vnCount is used only for this message. The read loop below runs until
            ' SSR_GetGeneralLogData returns False, not up to this count.
            LineaLog("Cargando " & Format(vnCount, "#,##0") & " movimientos ...")
            Me.Cursor = Cursors.WaitCursor

            ' The device is disabled while its log is read and re-enabled near the end. That
            ' re-enable runs only if nothing throws before it.
            axCZKEM1.EnableDevice(mRelojInfo.IdLector, False)

            ' Carga Informacion de Reloj
            If axCZKEM1.ReadGeneralLogData(mRelojInfo.IdLector) Then
                ' Each successful call fills the ByRef variables with the next log record.
                While axCZKEM1.SSR_GetGeneralLogData(mRelojInfo.IdLector, vsTrabajador, vnVerificacion, vnEntSal, vnYear, vnMonth, vnDay, vnHour, vnMinut, vnSegundos, vnMovimiento)

                    ' consecutivo is an Object, so += is late-bound. It starts at 0 on every call,
                    ' so IDs restart for each reader.
                    consecutivo += 1
                    ' Builds a "year-month-day hour:minute:second" string. Month, day, hour,
                    ' minute and second are padded to two digits; the year is not.
                    vsMovimiento = vnYear.ToString & "-" & vnMonth.ToString.PadLeft(2, "0") & "-" & vnDay.ToString.PadLeft(2, "0") & " " & vnHour.ToString.PadLeft(2, "0") & ":" & vnMinut.ToString.PadLeft(2, "0") & ":" & vnSegundos.ToString.PadLeft(2, "0")

                    item = lvLogs.Items.Add(consecutivo.ToString())
                    item.SubItems.Add(vsTrabajador.ToString())
                    item.SubItems.Add(vnEntSal.ToString)
                    item.SubItems.Add(vsMovimiento)
                    item.SubItems.Add(RelojInfo.Clave)

                    Dim dr As DataRow = dtCHECADAS.NewRow()

                    dr("ID") = consecutivo
                    dr("CLAVE_TRABAJADOR") = vsTrabajador.ToString
                    dr("CLAVE_RELOJ") = RelojInfo.Clave

                    Try
                        ' If the string does not parse, the row gets today's date at midnight, and
                        ' the punch time is lost.
                        dr("fecha") = DateTime.Parse(vsMovimiento)
                    Catch ex As Exception
                        dr("fecha") = Now.Date
                    End Try

                    dtCHECADAS.Rows.Add(dr)

                End While
            Else
                ' When ReadGeneralLogData returns False, the last error code is shown; a zero code
                ' is reported as "no data loaded".
                Me.Cursor = Cursors.Default
                axCZKEM1.GetLastError(vnLastError)
                If vnLastError <> 0 Then
                    MsgBox("Error en la lectura de datos de la terminal, Codigo Error : " & vnLastError, MsgBoxStyle.Exclamation, "Error")
                Else
                    MsgBox("No cargo datos de la terminal", MsgBoxStyle.Exclamation, "Error")
                End If
            End If

            axCZKEM1.EnableDevice(mRelojInfo.IdLector, True)
            Me.Cursor = Cursors.Default

        Catch ex As Exception
            MessageBox.Show("CargaMovimientos : " & ex.Message)
        End Try
    End Sub

    ' Carga Movimientos
    Private Sub CargaMovimientosEx(ByVal RelojInfo As CLS_RelojInfo)

        ' Follows the same flow as CargaMovimientos but reads records with GetGeneralLogData,
        ' which supplies no seconds. vnSegundos stays 0, so every timestamp ends in :00, and the
        ' list shows vnHerramienta where the other method shows vnEntSal.
        Dim vnSinInforme As Integer = 0
        Dim vnLastError As Integer
        Dim vnCount As Integer
        Dim vsTrabajador As Integer = 0
        Dim vnVerificacion As Integer = 0
        Dim vnEntSal As Integer = 0
        Dim vnHerramienta As Integer = 0
        Dim vnYear As Integer = 0
        Dim vnMonth As Integer = 0
        Dim vnDay As Integer = 0
        Dim vnHour As Integer = 0
        Dim vnMinut As Integer = 0
        Dim vnSegundos As Integer = 0
        Dim vsMovimiento As String

        Dim item As New ListViewItem("Items", 0)
        Dim consecutivo As Object = 0

        Try
            ' Obtiene Total de Logs que tiene el Lector
            axCZKEM1.GetDeviceStatus(mRelojInfo.IdLector, 6, vnCount)

            LineaLog("Cargando " & Format(vnCount, "#,##0") & " movimientos ...")
            Me.Cursor = Cursors.WaitCursor

            axCZKEM1.EnableDevice(mRelojInfo.IdLector, False)

            ' Carga Informacion de Reloj
            If axCZKEM1.ReadGeneralLogData(mRelojInfo.IdLector) Then
                While axCZKEM1.GetGeneralLogData(mRelojInfo.IdLector, vnSinInforme, vsTrabajador, vnVerificacion, vnEntSal, vnHerramienta, vnYear, vnMonth, vnDay, vnHour, vnMinut)

                    consecutivo += 1
                    ' Seconds are always "00" here because vnSegundos is never written.
                    vsMovimiento = vnYear.ToString & "-" & vnMonth.ToString.PadLeft(2, "0") & "-" & vnDay.ToString.PadLeft(2, "0") & " " & vnHour.ToString.PadLeft(2, "0") & ":" & vnMinut.ToString.PadLeft(2, "0") & ":" & vnSegundos.ToString.PadLeft(2, "0")

                    item = lvLogs.Items.Add(consecutivo.ToString())
                    item.SubItems.Add(vsTrabajador.ToString())
                    item.SubItems.Add(vnHerramienta.ToString)
                    item.SubItems.Add(vsMovimiento)
                    item.SubItems.Add(RelojInfo.Clave)

                    Dim dr As DataRow = dtCHECADAS.NewRow()

                    dr("ID") = consecutivo
                    dr("CLAVE_TRABAJADOR") = vsTrabajador.ToString
                    dr("CLAVE_RELOJ") = RelojInfo.Clave

                    Try
                        dr("fecha") = DateTime.Parse(vsMovimiento)
                    Catch ex As Exception
                        dr("fecha") = Now.Date
                    End Try

                    dtCHECADAS.Rows.Add(dr)

                End While
            Else
                Me.Cursor = Cursors.Default
                axCZKEM1.GetLastError(vnLastError)
                If vnLastError <> 0 Then
                    MsgBox("Error en la lectura de datos de la terminal, Codigo Error : " & vnLastError, MsgBoxStyle.Exclamation, "Error")
                Else
                    MsgBox("No cargo datos de la terminal", MsgBoxStyle.Exclamation, "Error")
                End If
            End If

            axCZKEM1.EnableDevice(mRelojInfo.IdLector, True)
            Me.Cursor = Cursors.Default

        Catch ex As Exception
            MessageBox.Show("CargaMovimientos : " & ex.Message)
        End Try
    End Sub


    ' Realiza CheckIn y/o CheckOut   
    Private Sub PerformCheckInCheckOut(ByVal ClaveTrabajador As String, ByVal ClaveReloj As String, ByVal fecha As DateTime, ByVal movimiento As Integer)

        ' For each punch, this reloads the active workers for the clave, finds the worker, asks
        ' for the next check-in or check-out and executes it. It reads mRelojInfo and
        ' MAX_HOURStoCHECKin as set by the caller's loop. An unknown worker is skipped silently.
        ' An exception shows a message for that row only, and the caller moves on to the next row.
        Dim result As Integer
        Dim checadaInfo As CLS_ChecadaInfo
        Dim trabajadorInfo As CLS_TrabajadorInfo
        Dim Clave As String

        Try
            Clave = ClaveTrabajador

            ' Loads the valid trabajadores to be used by the mRelojBAL later,
            ' for example, when doing CheckIn or CheckOut.
            LoadTrabajadoresActivos(Clave)

            ' Gets the trabajador from the loaded trabajadores
            trabajadorInfo = mRelojBAL.GetTrabajadorByClave(Clave)

            ' We have our trabajador
            If Not trabajadorInfo Is Nothing Then
                ' Get the next CheckIn or CheckOut.
                checadaInfo = mRelojBAL.GetNextCheckInCheckOut(trabajadorInfo, MAX_HOURStoCHECKin, fecha, mRelojInfo.ModeloLector, 1, Now, "")
                ' The reader key on the posted record is always taken from the current reader.
                checadaInfo.ClaveLector = mRelojInfo.Clave

                ' Commit changes to datasets (DB)
                result = mRelojBAL.ExecuteCheckInOrCheckOut(checadaInfo)

            End If
        Catch ex As Exception
            MessageBox.Show("PerformCheckInCheckOut : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' When the lookup returns no workers, the previously loaded list stays assigned to
    ''' mTRABAJADORES and mRelojBAL.Trabajadores. A Nothing result throws on Count, and
    ''' PerformCheckInCheckOut's handler catches it.
    ''' </summary>
    Private Sub LoadTrabajadoresActivos(ByVal ClaveTrabajador As String)

        Dim lstTrabajadores As List(Of CLS_TrabajadorInfo) = mRelojBAL.GetTrabajadoresVigentes(ClaveTrabajador.Trim)

        If lstTrabajadores.Count > 0 Then
            mTRABAJADORES = lstTrabajadores
            mRelojBAL.Trabajadores = mTRABAJADORES
        End If

    End Sub

    Private Sub btnBorrarReg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarReg.Click
        BorrarRegistros()
    End Sub

    ''' <summary>
    ''' Uses the same connect loop as IniciaInterface but calls ClearGLog on each connected reader
    ''' instead of reading it. Because dtCHECADAS and mRELOJES are emptied first, a later affect has
    ''' nothing to process until the interface runs again.
    ''' </summary>
    Private Sub BorrarRegistros()
        Dim totCheckedReloj As CheckedListBox.CheckedItemCollection
        Dim _clave As String
        Dim idwErrorCode As Integer

        Try
            mRelojBAL = New CLS_RelojBusinessObject
            LBLog.Items.Clear()

            ' Obtenemos Relojes Seleccionados
            totCheckedReloj = chkRelojes.CheckedItems()

            ' Reiniciamos las tablas de memoria 
            dtCHECADAS.Clear()
            mRELOJES.Clear()

            If totCheckedReloj.Count > 0 Then

                ' Vaciamos listview de logs
                lvLogs.Items.Clear()

                ' Buscamos Movimientos de cada uno de los lectores seleccionados en el interface
                For idx As Integer = 0 To totCheckedReloj.Count - 1

                    ' Obtiene el Siguiente Reloj en el combo
                    chkRelojes.SelectedItem() = (totCheckedReloj.Item(idx))
                    _clave = chkRelojes.SelectedValue.ToString().Trim()

                    ' Obtenemos los Datos del Reloj
                    mRelojInfo = mRelojBAL.GetConfiguracionRelojByClave(_clave)
                    LineaLog("Conectando a Lector : " & mRelojInfo.Clave.Trim & " - " & mRelojInfo.DescripcionReloj & "   IP: " & mRelojInfo.Ip & "   Puerto : " & mRelojInfo.Puerto & "   Id : " & mRelojInfo.IdLector)

                    ' Intenta conectar al Lector
                    If ConexionLector() Then

                        ' En memoria Lista de Relojes a procesar
                        mRELOJES.Add(mRelojInfo)

                        If (axCZKEM1.ClearGLog(mRelojInfo.IdLector)) Then
                            ' RefreshData runs only after a successful clear. A failed clear
                            ' reports the SDK error code instead.
                            axCZKEM1.RefreshData(mRelojInfo.IdLector)
                            MsgBox("Se borraron registros del lector", MsgBoxStyle.Information, "Satisfactoriamente")
                        Else
                            axCZKEM1.GetLastError(idwErrorCode)
                            MsgBox(("ERROR al Borrar ,ErrorCode=" + idwErrorCode.ToString()), MsgBoxStyle.Critical, "Error")
                        End If

                        ' Desconecta el lector
                        axCZKEM1.Disconnect()

                    Else
                        LineaLog("** ERROR LECTOR NO CONECTADO **")
                    End If

                    LineaLog(" ")
                    LineaLog(" ")

                Next

                ' Muestra Mensaje de Finalizo el ciclo de Muestra
                MessageBox.Show("Borrado de Registros Terminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Else
                ' Muestra Mensaje de Finalizo el ciclo de Muestra
                MessageBox.Show("Debe Seleccionar Lectores", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As Exception
            MessageBox.Show("BorrarRegistros : " & ex.Message)
        End Try
    End Sub

#Region "Interface Controls "

    Private Sub infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Sub

    Private Sub habilita(ByVal Valor As Boolean)
        btnSeleccionar.Enabled = Valor
        btnInterface.Enabled = Valor
        btnAfectar.Enabled = Valor
        chkRelojes.Enabled = Valor
    End Sub

    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        selecdeselec(chkRelojes, btnSeleccionar, 1)
    End Sub

    ''' <summary>
    ''' Checks all items when none are checked or when the caption starts with "S" (in either case,
    ''' because of Option Compare Text). Otherwise it unchecks all. The caption swap is
    ''' case-sensitive: "Seleccionar" becomes "Deseleccionar" and back again.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim mensaje As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or mensaje = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            Call UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Sets every item, by index, to the checked state; an empty list does nothing.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim x As System.Int32
        For x = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(x, CheckState.Checked)
            chkList.SetItemChecked(x, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim x As System.Int32
        For x = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(x, CheckState.Unchecked)
            chkList.SetItemChecked(x, False)
        Next
    End Sub

    ''' <summary>
    ''' Trimming turns LineaLog(" ") into an empty separator line. Selecting the last index scrolls
    ''' the list to the newest entry.
    ''' </summary>
    Private Sub LineaLog(ByVal Valor As String)
        LBLog.Items.Add(Valor.Trim())
        LBLog.Refresh()

        LBLog.SelectedIndex = LBLog.Items.Count - 1
    End Sub


#End Region

End Class
End Namespace
