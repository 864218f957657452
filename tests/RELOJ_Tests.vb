' Runs the clock (RELOJ), supervisor and punch-file loader screens through their own forms and
' handlers, then checks the database rows they leave behind. Private methods and fields are
' reached by reflection (Invoca, Campo, Click), and controls are found by name (Control). Message
' boxes are either collected by Avisos or answered Yes by ContestaSi. Each test seeds its rows or
' files, drives the screen inside Try, asserts on values read back through Ejecuta and Cuenta, and
' undoes its changes in Finally so the shared seeded data is the same for the next test.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.Layers
Imports LORVAVEX.ESPIRIT.Layers.Business
Imports LORVAVEX.ESPIRIT.Layers.Entities

''' <summary>
''' Los trabajos de RELOJ.exe (060) por sus pantallas y la capa 038, el cargador 030 y REPSUPERVISOR.exe (031), contra
''' db/ (030, 060_reloj.sql, 062_reloj_pantallas.sql) por el stand-in de SQL Server: empresa 001, trabajadores 0001-0003,
''' el reloj 01 y, de la empresa 003 (084), el trabajador 3002.
''' </summary>
Public Class RELOJ_Tests

    ''' <summary>
    ''' Covers instance and shared members, public or not, so event handlers and fields that the
    ''' forms declare Private can still be invoked or read.
    ''' </summary>
    Private Const Miembro As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>
    ''' xUnit creates a new instance for each test, so ConectaSistema runs before every test and not
    ''' only once.
    ''' </summary>
    Public Sub New()
        ConectaSistema()
    End Sub

    ''' <summary>
    ''' Opens a new connection for each call and returns the first column of the first row, or
    ''' Nothing when the statement returns no row. INSERT, UPDATE and DELETE go through it too, and
    ''' their result is ignored.
    ''' </summary>
    Private Shared Function Ejecuta(ByVal sql As String, ParamArray valores() As Object) As Object
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand(sql, cn)
            ' Values are bound by position: the first value becomes @P0, the second @P1, and so
            ' on. Ejecuta("... = @P0", "0002") binds "0002" to @P0, so the SQL must name the
            ' parameters in the order the values are passed.
            For i As Integer = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@P" & i, valores(i))
            Next
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Meant for COUNT(*) queries. A query with no row gives Nothing, and CInt turns that into 0.
    ''' </summary>
    Private Shared Function Cuenta(ByVal sql As String, ParamArray valores() As Object) As Integer
        Return CInt(Ejecuta(sql, valores))
    End Function

    ''' <summary>
    ''' Looks the method up by name only. An overloaded name makes GetMethod throw
    ''' AmbiguousMatchException, and a missing one returns Nothing, which fails on Invoke.
    ''' </summary>
    Private Shared Function Invoca(ByVal obj As Object, ByVal metodo As String, ParamArray args() As Object) As Object
        Return obj.GetType().GetMethod(metodo, Miembro).Invoke(obj, args)
    End Function

    ''' <summary>
    ''' Reads a field by name with the same flags, so private form state such as mRelojInfo or
    ''' mConfiguracionInfo can be inspected or edited before a handler runs.
    ''' </summary>
    Private Shared Function Campo(ByVal obj As Object, ByVal nombre As String) As Object
        Return obj.GetType().GetField(nombre, Miembro).GetValue(obj)
    End Function

    ''' <summary>
    ''' Searches all nested containers and takes the first match. A missing name throws on index 0,
    ''' and a control of another type fails the DirectCast.
    ''' </summary>
    Private Shared Function Control(Of T As Windows.Forms.Control)(ByVal frm As Windows.Forms.Control, ByVal nombre As String) As T
        Return DirectCast(frm.Controls.Find(nombre, True)(0), T)
    End Function

    ''' <summary>
    ''' Calls the handler method directly with a Nothing sender and EventArgs.Empty. Unlike
    ''' PerformClick, this ignores whether the button is enabled or visible.
    ''' </summary>
    Private Shared Sub Click(ByVal frm As Object, ByVal manejador As String)
        Invoca(frm, manejador, Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Removes both the raw punches (dbTBCHECA) and the paired entry/exit rows (dbTBCHECADAS) of
    ''' each key. A test then starts with no earlier punch that could make a new one count as a
    ''' repeat or as an exit.
    ''' </summary>
    Private Shared Sub BorraChecadas(ByVal ParamArray claves() As String)
        For Each clave As String In claves
            Ejecuta("DELETE FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = @P0", clave)
            Ejecuta("DELETE FROM dbTBCHECADAS WHERE CLAVE_TRABAJADOR = @P0", clave)
        Next
    End Sub

    ''' <summary>Corre la acción contestando Sí a las preguntas (MessageBox Sí/No) que muestre.</summary>
    Private Shared Sub ContestaSi(ByVal accion As Action)
        ' A Forms timer only ticks while a message loop is pumping. That happens while a modal
        ' dialog opened inside accion runs its own loop, so every 100 ms any open modal form gets
        ' DialogResult Yes, which closes it.
        Using reloj As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler reloj.Tick,
                Sub()
                    ' Iterates over a copy because closing a form changes Application.OpenForms
                    ' during the loop.
                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                        If f.Modal Then
                            f.DialogResult = DialogResult.Yes
                        End If
                    Next
                End Sub
            ' Started before accion and stopped right after, so no tick can answer a dialog that
            ' belongs to a later step.
            reloj.Start()
            accion()
            reloj.Stop()
        End Using
    End Sub

    ''' <summary>
    ''' Pantalla de checadas (RM500010) con el reloj T1 de la estación (mensajes personales, 5 minutos entre checadas):
    ''' 0002 checa entrada en T1, ve su mensaje personal vigente; al volver a checar enseguida no se registra y se le
    ''' avisa que ya registró su ENTRADA; una clave que no es de un trabajador vigente no registra nada.
    ''' </summary>
    <Fact>
    Public Sub PantallaChecadas_RegistraEntradaMuestraMensajeYAvisaChecadaRepetida()
        ' Keeps the station's current clock selection so Finally can put it back. If the table had
        ' no row, it falls back to "01".
        Dim seleccionado As Object = Ejecuta("SELECT CLAVE FROM dtRELOJSEL")
        Try
            ' With no earlier punch for 0002, the first RegistraChecada must record an entry (tipo
            ' 1).
            BorraChecadas("0002")
            ' Clock T1 has msj_personal on, so the personal message shows, and tiempo_entre_chk 5
            ' minutes, so a second punch right after the first falls inside the blocked window.
            Ejecuta("INSERT INTO dbRECONFIG (CLAVE_RELOJ, CLAVE_EMPRESA, desc_reloj, mensaje, ID_LECTOR, ip, puerto, msj_personal, msj_vencimiento, " &
                    "msj_cumpleanios, msj_aniversario, msj_festividades, dias_anticipa, HORAS_CORTEDIA, tiempo_entre_chk) " &
                    "VALUES ('T1', '001', 'RELOJ PRUEBA', 'Bienvenido', 1, '127.0.0.1', '4370', true, false, false, false, false, 3, 12, 5)")
            ' Points the station at T1 so the form registers punches with that clock's rules.
            Ejecuta("UPDATE dtRELOJSEL SET CLAVE = 'T1'")
            ' The message is valid from yesterday to tomorrow, so it counts as current today at
            ' any hour the test runs.
            Ejecuta("INSERT INTO dbTRAMENSA (CLAVE_TRABAJADOR, CLAVE_EMPRESA, fecha_inicial, fecha_final, asunto, mensaje, estatus) " &
                    "VALUES ('0002', '001', @P0, @P1, 'PRUEBA RELOJ', 'Junta de supervisores a las 10', true)", Today.AddDays(-1), Today.AddDays(1))

            Dim primera As CLS_ChecadaInfo = Nothing, segunda As CLS_ChecadaInfo = Nothing, invalida As CLS_ChecadaInfo = Nothing
            Dim textoMensaje As String = "", textoAviso As String = "", mensajeVisible As Boolean
            ' Any message box shown while the form runs is collected as text. This case expects
            ' none.
            Dim textos As List(Of String) = Avisos(
                Sub()
                    Using frm As New LORVAVEX.ZALBENO.RELOJ.RM500010
                        frm.Show()
                        Application.DoEvents()
                        Dim mensajes As Control = Control(Of Control)(frm, "ctrlMensajes")
                        ' RegistraChecada returns the recorded punch, or Nothing when nothing is
                        ' stored. The message panel is read right after, while it still shows the
                        ' first punch's message.
                        primera = DirectCast(Invoca(frm, "RegistraChecada", "0002"), CLS_ChecadaInfo)
                        mensajeVisible = mensajes.Visible
                        textoMensaje = Control(Of RichTextBox)(mensajes, "rtxtMensaje").Text
                        ' This punch comes within the 5-minute window, so it is expected to return
                        ' Nothing and replace the panel text with the repeated-ENTRADA notice.
                        segunda = DirectCast(Invoca(frm, "RegistraChecada", "0002"), CLS_ChecadaInfo)
                        textoAviso = Control(Of RichTextBox)(mensajes, "rtxtMensaje").Text
                        ' 9999 is not a current worker, so nothing should be recorded.
                        invalida = DirectCast(Invoca(frm, "RegistraChecada", "9999"), CLS_ChecadaInfo)
                        frm.Close()
                    End Using
                End Sub)
            ' The collected texts are joined into the failure message so any unexpected prompt is
            ' visible.
            Assert.True(textos.Count = 0, String.Join(" | ", textos))

            Assert.Equal(1, primera.Tipo)
            Assert.Equal("T1", primera.ClaveLector)
            Assert.True(mensajeVisible)
            Assert.Contains("Junta de supervisores a las 10", textoMensaje)
            Assert.Null(segunda)
            Assert.Contains("ENTRADA", textoAviso)
            Assert.Null(invalida)
            ' Exactly one T1 entry for 0002 proves that the repeated punch wrote no second row.
            Assert.Equal(1, Cuenta("SELECT count(*) FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = '0002' AND CLAVE_RELOJ = 'T1' AND tipo = 1"))
            ' One open pair with no exit yet: the entry was paired but never closed.
            Assert.Equal(1, Cuenta("SELECT count(*) FROM dbTBCHECADAS WHERE CLAVE_TRABAJADOR = '0002' AND fecha_salida IS NULL"))
            Assert.Equal(0, Cuenta("SELECT count(*) FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = '9999'"))
        Finally
            BorraChecadas("0002")
            Ejecuta("DELETE FROM dbTRAMENSA WHERE asunto = 'PRUEBA RELOJ'")
            Ejecuta("DELETE FROM dbRECONFIG WHERE CLAVE_RELOJ = 'T1'")
            ' Puts back the saved selection, or 01 if there was none.
            Ejecuta("UPDATE dtRELOJSEL SET CLAVE = @P0", If(seleccionado, "01"))
        End Try
    End Sub

    ''' <summary>Selección de reloj (RC120000, clave 12): Seleccionar regresa la clave del reloj 01 a quien la abrió.</summary>
    <Fact>
    Public Sub SeleccionReloj_RegresaElRelojElegido()
        ' The form is not wrapped in Using, so RelojSeleccionado can still be read after Avisos
        ' returns.
        Dim frm As New LORVAVEX.ZALBENO.RELOJ.RC120000
        Dim textos As List(Of String) = Avisos(
            Sub()
                frm.Show()
                Application.DoEvents()
                ' PerformClick goes through the real button, so it only acts if btnEditar is
                ' enabled after the form loads.
                Control(Of Button)(frm, "btnEditar").PerformClick()
            End Sub)
        Assert.True(textos.Count = 0, String.Join(" | ", textos))
        Assert.Equal("01", frm.RelojSeleccionado)
    End Sub

    ''' <summary>
    ''' Mensajes Personales (RC130000, clave 13): el mensaje capturado para 0001 queda en dbTRAMENSA, se ve en
    ''' CTRL_MENSAJES y es el que la pantalla de checadas lee hoy; sin texto no se graba nada.
    ''' </summary>
    <Fact>
    Public Sub MensajesPersonales_GrabaElMensajeQueLeeLaPantallaDeChecadas()
        Try
            Dim textos As List(Of String) = Nothing
            Dim mostrado As String = ""
            textos = Avisos(
                Sub()
                    Using frm As New LORVAVEX.ZALBENO.RELOJ.RC130000
                        frm.Show()
                        ' Loads worker 0001 into the form by reflection, as picking the worker on
                        ' screen would.
                        Invoca(frm, "CargaTrabajador", "0001")
                        Control(Of DateTimePicker)(frm, "dtpInicial").Value = Today
                        Control(Of DateTimePicker)(frm, "dtpFinal").Value = Today.AddDays(3)
                        Control(Of TextBox)(frm, "txtAsunto").Text = "PRUEBA RELOJ"
                        ' First save has a subject but no message text. It must only show "Capture
                        ' el mensaje." and write no row.
                        Click(frm, "btnGrabar_Click")
                        Control(Of TextBox)(frm, "txtAsunto").Text = "PRUEBA RELOJ"
                        Control(Of TextBox)(frm, "txtMensaje").Text = "Recoge tu uniforme en almacen"
                        Click(frm, "btnGrabar_Click")
                        mostrado = Control(Of RichTextBox)(frm, "rtxtMensaje").Text
                        frm.Close()
                    End Using
                End Sub)
            ' A list with that one text means the second save, which has a message, raised no
            ' prompt.
            Assert.Equal(New List(Of String) From {"Capture el mensaje."}, textos)
            Assert.Equal(1, Cuenta("SELECT count(*) FROM dbTRAMENSA WHERE CLAVE_TRABAJADOR = '0001' AND asunto = 'PRUEBA RELOJ' AND estatus AND CLAVE_EMPRESA = '001'"))
            Assert.Contains("Recoge tu uniforme en almacen", mostrado)
            ' Reads through the business object the checadas screen uses. The message covers today
            ' through today plus 3 days, so it must be the one returned now.
            Dim leido As String = New CLS_RelojBusinessObject().GetPersonalMessageByTrabajador(New CLS_TrabajadorInfo With {.Clave = "0001"})
            Assert.Equal("Recoge tu uniforme en almacen", leido)
        Finally
            Ejecuta("DELETE FROM dbTRAMENSA WHERE asunto = 'PRUEBA RELOJ'")
        End Try
    End Sub

    ''' <summary>
    ''' Configuración Reloj (RC110011, clave 11.11): un reloj nuevo de la 001 se graba y se lee igual; cambiarlo lo
    ''' actualiza; otra alta con la misma clave en la empresa se rechaza.
    ''' </summary>
    <Fact>
    Public Sub ConfiguracionReloj_GrabaActualizaYRechazaClaveRepetida()
        Try
            Dim textos As List(Of String) = Avisos(
                Sub()
                    Using frm As New LORVAVEX.ZALBENO.RELOJ.RC110011
                        frm.Show()
                        ' New prepares a blank record. The test then edits the form's mRelojInfo
                        ' object directly instead of typing into controls.
                        Click(frm, "btnNuevo_Click")
                        Control(Of ComboBox)(frm, "cmbEmpresa").SelectedValue = "001"
                        Dim info As CLS_RelojInfo = DirectCast(Campo(frm, "mRelojInfo"), CLS_RelojInfo)
                        info.Clave = "T9" : info.DescripcionReloj = "RELOJ ALMACEN" : info.TiempoEntreChecada = 3 : info.ShowMensajePersonal = False
                        Click(frm, "btnGrabar_Click")
                        ' The field is read again after the first save rather than reusing the
                        ' earlier reference, so the update edits whatever record the form now
                        ' holds.
                        info = DirectCast(Campo(frm, "mRelojInfo"), CLS_RelojInfo)
                        info.DescripcionReloj = "RELOJ ALMACEN NORTE" : info.HorasCorteDia = 14
                        Click(frm, "btnGrabar_Click")
                        ' A second New with the same key T9 in company 001 must be rejected with
                        ' the duplicate-key message.
                        Click(frm, "btnNuevo_Click")
                        Control(Of ComboBox)(frm, "cmbEmpresa").SelectedValue = "001"
                        DirectCast(Campo(frm, "mRelojInfo"), CLS_RelojInfo).Clave = "T9"
                        Click(frm, "btnGrabar_Click")
                        frm.Close()
                    End Using
                End Sub)
            ' Only the rejection text may appear, so the insert and the update showed no prompt.
            Assert.Equal(New List(Of String) From {"La empresa ya tiene un reloj con esa clave."}, textos)
            Dim leido As CLS_RelojInfo = New CLS_RelojBusinessObject().GetConfiguracionRelojByEmpresa("001", "T9")
            Assert.Equal("RELOJ ALMACEN NORTE", leido.DescripcionReloj)
            Assert.Equal(14, leido.HorasCorteDia)
            Assert.Equal(3, leido.TiempoEntreChecada)
            Assert.False(leido.ShowMensajePersonal)
            ' The station PC was never set, so it reads back as an empty string.
            Assert.Equal("", leido.PcReloj)
            ' One T9 row proves that the update did not insert and the duplicate was not stored.
            Assert.Equal(1, Cuenta("SELECT count(*) FROM dbRECONFIG WHERE CLAVE_RELOJ = 'T9'"))
        Finally
            Ejecuta("DELETE FROM dbRECONFIG WHERE CLAVE_RELOJ = 'T9'")
        End Try
    End Sub

    ''' <summary>
    ''' Configuración del servicio (clave 10.20, RelojServiceConfiguracionBusinessObject): lo que se graba queda en el
    ''' único renglón de dbRELOJSERVICIO, que reemplaza al anterior. (La entidad toma sus carpetas de inicio de
    ''' Assembly.GetEntryAssembly, que en el dominio de las pruebas es Nothing: aquí se crea sin sus valores de inicio.)
    ''' </summary>
    <Fact>
    Public Sub ConfiguracionServicio_GrabaUnSoloRenglon()
        Try
            Dim bal As New RelojServiceConfiguracionBusinessObject
            For Each ip As String In {"127.0.0.2", "127.0.0.1"}
                ' GetUninitializedObject builds the entity without running its constructor. Every
                ' field the save needs is set by hand below; the rest stay Nothing, 0 or False.
                Dim info As RelojServiceConfiguracionEntityObject = DirectCast(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(RelojServiceConfiguracionEntityObject)), RelojServiceConfiguracionEntityObject)
                info.DeviceId = "7" : info.DeviceDescription = "SUCURSAL CENTRO" : info.DeviceIP = ip : info.DevicePort = "4370" : info.DeviceType = "TFT"
                info.StationName = "CAJA1" : info.TimerInteval = 600 : info.ClearAttendanceLogs = False
                info.BackupFileDirectory = "/srv/reloj/Backup/" : info.AttendanceFileDirectory = "/srv/reloj/Recursos/"
                bal.SaveConfigurationService(info)
            Next
            Assert.Equal(1, Cuenta("SELECT count(*) FROM dbRELOJSERVICIO"))
            Assert.Equal(1, Cuenta("SELECT count(*) FROM dbRELOJSERVICIO WHERE DEVICE_ID = '7' AND DEVICE_IP = '127.0.0.1' AND INTERVALO = 600 AND NOT BORRAR_CHECADAS " &
                                   "AND ESTACION = 'CAJA1' AND DIR_CHECADAS = '/srv/reloj/Recursos/' AND DIR_RESPALDO = '/srv/reloj/Backup/'"))
        Finally
            ' Empties the table because the test expects it to hold only its own row.
            Ejecuta("DELETE FROM dbRELOJSERVICIO")
        End Try
    End Sub

    ''' <summary>
    ''' Checadas HandPunch (RC100021, clave 10.21): el archivo PUNCH.DAT con entrada (*) y salida (#) de 0003 y un
    ''' renglón dañado deja la pareja en dbTBCHECA / dbTBCHECADAS (lector R00 + terminal) y pasa a la carpeta datos.
    ''' </summary>
    <Fact>
    Public Sub HandPunch_ImportaElArchivoYLoArchiva()
        ' A unique temporary folder keeps parallel or repeated runs from sharing files.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "RELOJ_Tests_" & Guid.NewGuid().ToString("N"))
        Dim recursos As String = Path.Combine(dir, "Recursos")
        Try
            BorraChecadas("0003")
            Directory.CreateDirectory(recursos)
            ' The exit (#) comes before the entry (*), and a third line has a malformed date. The
            ' import must pair by time, entry 07:02 and exit 07:15, and skip the bad line without
            ' a prompt.
            File.WriteAllLines(Path.Combine(recursos, "PUNCH.DAT"), {"4,20260105,071500,1,0003,#", "4,20260105,070200,1,0003,*", "4,2026,07,2,0003,*"})
            Dim textos As List(Of String) = Avisos(
                Sub()
                    Using frm As New LORVAVEX.ZALBENO.RELOJ.RC100021
                        frm.Show()
                        ' Points the form's input folder at the temporary Recursos folder just
                        ' before importing.
                        DirectCast(Campo(frm, "mConfiguracionInfo"), ConfiguracionEntityObject).ClockStationOutputPath = recursos
                        Click(frm, "btnImportar_Click")
                        frm.Close()
                    End Using
                End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            ' The first field, 4, shows up as reader R004.
            Assert.Equal(1, Cuenta("SELECT count(*) FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = '0003' AND CLAVE_RELOJ = 'R004' AND tipo = 1 AND hora = '07:02:00'"))
            Assert.Equal(1, Cuenta("SELECT count(*) FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = '0003' AND CLAVE_RELOJ = 'R004' AND tipo = 2 AND hora = '07:15:00'"))
            Assert.Equal("07:15:00", CStr(Ejecuta("SELECT hora_salida FROM dbTBCHECADAS WHERE CLAVE_TRABAJADOR = '0003' AND hora_entrada = '07:02:00'")))
            ' After the import, PUNCH.DAT must be gone from Recursos, with exactly one archived
            ' copy somewhere under the temporary folder.
            Assert.False(File.Exists(Path.Combine(recursos, "PUNCH.DAT")))
            Assert.Single(Directory.GetFiles(dir, "*PUNCH.DAT", SearchOption.AllDirectories))
        Finally
            BorraChecadas("0003")
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

    ''' <summary>Nómina actual (RC100022, clave 10.22): lista las capturas de dbTRABNOMI_ACT y su total.</summary>
    <Fact>
    Public Sub NominaActual_ListaLasCapturasConSuTotal()
        Dim renglones As Integer, total As String = ""
        Using frm As New LORVAVEX.ZALBENO.RELOJ.RC100022
            frm.Show()
            renglones = DirectCast(Control(Of DataGrid)(frm, "dgNomina").DataSource, DataTable).Rows.Count
            total = Control(Of Label)(frm, "lblTotal").Text
            frm.Close()
        End Using
        ' Only captures whose worker and company match a row in dbENC77 are counted, which matches
        ' what the grid is expected to list.
        Dim esperado As Integer = Cuenta("SELECT count(*) FROM dbTRABNOMI_ACT n JOIN dbENC77 t ON t.cve107 = n.CLAVE_TRABAJADOR AND t.cve340 = n.clave_empresa")
        Assert.True(esperado > 0)
        Assert.Equal(esperado, renglones)
        ' The label must begin with the same count, for example "3 capturas" when the query gives
        ' 3.
        Assert.StartsWith(esperado & " capturas", total)
    End Sub

    ''' <summary>
    ''' Interface lectores (RC410010, clave 41) y Limpia TBCHECA (RC400010, clave 40): las checadas del lector (el archivo
    ''' del stand-in de zkemkeeper) de 3002 quedan como entrada y salida en el reloj 01; Limpia borra la checada con
    ''' clave que no es número y deja las demás.
    ''' </summary>
    <Fact>
    Public Sub Lectores_ImportaChecadasYLimpiaBorraClavesNoNumericas()
        ' The device file is read from the base directory. Its earlier content is kept and
        ' restored afterward.
        Dim archivo As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "zkemkeeper.txt")
        Dim previo As String = If(File.Exists(archivo), File.ReadAllText(archivo), Nothing)
        Try
            ' Also clears 12-4, the non-numeric key inserted later, in case a previous run left it
            ' behind.
            BorraChecadas("3002", "12-4")
            ' Two tab-separated records for 3002 on the same day, 08:00 and 17:30, expected to
            ' become one entry and one exit on clock 01 for company 003.
            File.WriteAllText(archivo, "3002" & vbTab & "2026-01-06 08:00:00" & vbTab & "1" & vbTab & "0" & vbLf &
                                       "3002" & vbTab & "2026-01-06 17:30:00" & vbTab & "1" & vbTab & "1" & vbLf)
            ' The interface asks Yes/No questions while importing and applying, so every modal
            ' prompt is answered Yes.
            ContestaSi(
                Sub()
                    Using frm As New LORVAVEX.ESPIRIT.RELOJ.RC410010
                        frm.Show()
                        Click(frm, "btnSeleccionar_Click")
                        Click(frm, "btnInterface_Click")
                        Click(frm, "btnAfectar_Click")
                        frm.Close()
                    End Using
                End Sub)
            Assert.Equal(1, Cuenta("SELECT count(*) FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = '3002' AND CLAVE_RELOJ = '01' AND tipo = 1 AND clave_empresa = '003'"))
            Assert.Equal(1, Cuenta("SELECT count(*) FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = '3002' AND CLAVE_RELOJ = '01' AND tipo = 2"))

            ' A punch with a non-numeric key. Limpia must delete it and keep both 3002 rows.
            Ejecuta("INSERT INTO dbTBCHECA (CLAVE_TRABAJADOR, FECHA, hora, tipo, CLAVE_RELOJ, clave_empresa) VALUES ('12-4', '2026-01-06 09:00', '09:00:00', 1, 'R001', '001')")
            Avisos(
                Sub()
                    Using frm As New LORVAVEX.ESPIRIT.RELOJ.RC400010
                        frm.Show()
                        Click(frm, "Button1_Click")
                        frm.Close()
                    End Using
                End Sub)
            Assert.Equal(0, Cuenta("SELECT count(*) FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = '12-4'"))
            Assert.Equal(2, Cuenta("SELECT count(*) FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = '3002'"))
        Finally
            BorraChecadas("3002", "12-4")
            If previo Is Nothing Then File.Delete(archivo) Else File.WriteAllText(archivo, previo)
        End Try
    End Sub

    ''' <summary>
    ''' El cargador 030 (PUNCH.DAT separado por |): dos checadas del mismo día quedan como entrada y salida de la
    ''' empresa 001 con el lector del archivo; cargar otra vez las mismas no duplica nada.
    ''' </summary>
    <Fact>
    Public Sub CargadorPunchDat_RegistraEntradaYSalidaSinDuplicar()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "RELOJ_Tests_" & Guid.NewGuid().ToString("N"))
        Dim carga As String = Path.Combine(dir, "Backup")
        ' Loads the service add-on by assembly name and reaches its private shared processing
        ' method by reflection.
        Dim modulo As Type = Assembly.Load("EspiritRelojWindowsServiceAddOn").GetType("Espirit.Reloj.Windows.Service.AddOn.Module1")
        Dim procesa As MethodInfo = modulo.GetMethod("GetAndProccessTransactions", BindingFlags.Static Or BindingFlags.NonPublic)
        Try
            BorraChecadas("00000003")
            Directory.CreateDirectory(carga)
            For vez As Integer = 1 To 2
                ' Fields are reader|worker|date|time|... The later time is listed first, so entry
                ' and exit must come from the times and not the line order.
                File.WriteAllLines(Path.Combine(carga, "PUNCH.DAT"), {"5|00000003|20260107|16:40:10|1|0", "5|00000003|20260107|07:58:30|1|0"})
                ' Arguments are folder, file name and 0. A True result means the file was
                ' processed.
                Assert.True(CBool(procesa.Invoke(Nothing, New Object() {carga, "PUNCH.DAT", 0})))
                ' The folder is deleted and recreated so each pass starts empty, whatever the
                ' previous pass left in it.
                Directory.Delete(dir, True)
                Directory.CreateDirectory(carga)
            Next
            ' Seconds are dropped: 07:58:30 is stored as 07:58:00. The reader from the file (5),
            ' company 001 and autoriza 'LORVAVEX/I2' are stored with it.
            Assert.Equal("07:58:00", CStr(Ejecuta("SELECT hora FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = '00000003' AND tipo = 1 AND CLAVE_RELOJ = '5' AND clave_empresa = '001' AND autoriza = 'LORVAVEX/I2'")))
            Assert.Equal("16:40:00", CStr(Ejecuta("SELECT hora FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = '00000003' AND tipo = 2")))
            ' Still two rows after loading the same file twice, so the second pass added no
            ' duplicate.
            Assert.Equal(2, Cuenta("SELECT count(*) FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = '00000003'"))
            ' La fecha también puede venir como AAAA/MM/DD, la forma del ejemplo del cargador.
            File.WriteAllLines(Path.Combine(carga, "PUNCH.DAT"), {"5|00000003|2026/01/08|07:59:30|1|0"})
            ' Same worker on the next day with an AAAA/MM/DD date. A third row proves that format
            ' is read.
            Assert.True(CBool(procesa.Invoke(Nothing, New Object() {carga, "PUNCH.DAT", 0})))
            Assert.Equal(3, Cuenta("SELECT count(*) FROM dbTBCHECA WHERE CLAVE_TRABAJADOR = '00000003'"))
        Finally
            BorraChecadas("00000003")
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub


    ''' <summary>Marca en la lista de supervisores al de esta clave (los renglones son DataRowView de clave_trabajador).</summary>
    Private Shared Sub MarcaSupervisor(ByVal lista As CheckedListBox, ByVal clave As String)
        ' Keys are trimmed before comparing, and every matching row is checked, not just the
        ' first.
        For i As Integer = 0 To lista.Items.Count - 1
            If CStr(DirectCast(lista.Items(i), DataRowView)("clave_trabajador")).Trim = clave Then lista.SetItemChecked(i, True)
        Next
    End Sub

    ''' <summary>
    ''' REPSUPERVISOR PRO02 (CambioMasivoSupervisor): los trabajadores del supervisor 0002 (0001 y 0003) pasan al 0001 en
    ''' dbRELOJ_USERS y en el kárdex del reloj; una clave que no es supervisor en DEL se rechaza sin cambiar nada.
    ''' </summary>
    <Fact>
    Public Sub Supervisores_CambioMasivoPasaLosTrabajadoresAlOtroSupervisor()
        Try
            Dim textos As List(Of String) = Avisos(
                Sub()
                    Using frm As New LORVAVEX.ESPIRIT.REPSUPERVISOR.CambioMasivoSupervisor
                        frm.Show()
                        ' 0003 is not a supervisor in DEL, so the first run must be rejected and
                        ' change nothing.
                        Control(Of TextBox)(frm, "txtDel").Text = "0003"
                        Control(Of TextBox)(frm, "txtAl").Text = "0001"
                        Invoca(frm, "Reporte")
                        Control(Of TextBox)(frm, "txtDel").Text = "0002"
                        ' The second run moves 0002's workers to 0001, and only the success text
                        ' should follow the rejection.
                        Invoca(frm, "Reporte")
                        frm.Close()
                    End Using
                End Sub)
            ' The order of the texts proves the rejection came first and the success second.
            Assert.Equal(New List(Of String) From {"Supervisor NO valido campo (DEL)", "Supervisor Asignado Correctamente"}, textos)
            Assert.Equal(0, Cuenta("SELECT count(*) FROM dbRELOJ_USERS WHERE CLAVE_JEFE = '0002'"))
            Assert.Equal(3, Cuenta("SELECT count(*) FROM dbRELOJ_USERS WHERE CLAVE_JEFE = '0001'"))
            Assert.Equal(2, Cuenta("SELECT count(*) FROM dbRELOJ_KARDEX WHERE CLAVE_JEFE = '0001' AND CLAVE_TRABAJADOR IN ('0001', '0003')"))
        Finally
            ' Puts 0001 and 0003 back under supervisor 0002 in both tables.
            Ejecuta("UPDATE dbRELOJ_USERS SET CLAVE_JEFE = '0002' WHERE CLAVE_TRABAJADOR IN ('0001', '0003')")
            Ejecuta("UPDATE dbRELOJ_KARDEX SET CLAVE_JEFE = '0002' WHERE CLAVE_TRABAJADOR IN ('0001', '0003')")
        End Try
    End Sub

    ''' <summary>
    ''' REPSUPERVISOR PRO03 (BloqueoMasivoSupervisor): bloquear al 0002 lo saca de los activos y lo lista en bloqueados;
    ''' desbloquearlo lo regresa.
    ''' </summary>
    <Fact>
    Public Sub Supervisores_BloqueaYDesbloquea()
        Try
            Dim bloqueado As Boolean, activos As Integer
            Dim textos As List(Of String) = Avisos(
                Sub()
                    Using frm As New LORVAVEX.ESPIRIT.REPSUPERVISOR.BloqueoMasivoSupervisor
                        frm.Show()
                        Dim lista As CheckedListBox = Control(Of CheckedListBox)(frm, "chkSupervisores")
                        MarcaSupervisor(lista, "0002")
                        Click(frm, "btnBloquear_Click")
                        ' Counted right after blocking: with 0002 gone from the active list, 1
                        ' supervisor remains.
                        activos = lista.Items.Count
                        bloqueado = CBool(Ejecuta("SELECT bloqueado FROM dbRELOJ_USERS WHERE CLAVE_TRABAJADOR = '0002'"))
                        ' Index 1 of the status combo lists blocked supervisors, so 0002 can be
                        ' checked again and unblocked.
                        Control(Of ComboBox)(frm, "cmbEstatus").SelectedIndex = 1
                        MarcaSupervisor(lista, "0002")
                        Click(frm, "btnDesbloquear_Click")
                        frm.Close()
                    End Using
                End Sub)
            Assert.Equal(New List(Of String) From {"Supervisores Bloqueados Exitosamente", "Supervisores Desbloqueados Exitosamente"}, textos)
            Assert.True(bloqueado)
            Assert.Equal(1, activos)
            ' No blocked user remains, so unblocking undid the block.
            Assert.Equal(0, Cuenta("SELECT count(*) FROM dbRELOJ_USERS WHERE bloqueado"))
        Finally
            ' Unblocks everyone in case an assertion failed between the two clicks.
            Ejecuta("UPDATE dbRELOJ_USERS SET bloqueado = false")
        End Try
    End Sub

    ''' <summary>
    ''' REPSUPERVISOR PRO04 (ReporteSupervisores): los trabajadores a cargo del 0002 con su departamento y puesto.
    ''' </summary>
    <Fact>
    Public Sub Supervisores_ReporteListaLosTrabajadoresACargo()
        Dim dt As DataTable = Nothing
        Dim textos As List(Of String) = Avisos(
            Sub()
                Using frm As New LORVAVEX.ESPIRIT.REPSUPERVISOR.ReporteSupervisores
                    frm.Show()
                    MarcaSupervisor(Control(Of CheckedListBox)(frm, "chkSupervisores"), "0002")
                    Click(frm, "btnAceptar_Click")
                    dt = DirectCast(Control(Of DataGrid)(frm, "dgDatos").DataSource, DataTable)
                    frm.Close()
                End Using
            End Sub)
        Assert.True(textos.Count = 0, String.Join(" | ", textos))
        ' Rows must come in worker order, 0001 then 0003.
        Assert.Equal({"0001", "0003"}, dt.AsEnumerable().Select(Function(r) CStr(r("CLAVE_TRABAJADOR"))).ToArray())
        Assert.All(dt.AsEnumerable(), Sub(r) Assert.Equal("0002", CStr(r("CLAVE_SUPERVISOR"))))
        ' The first row, for 0001, carries the position and department joined from the worker
        ' data.
        Assert.Equal("AUXILIAR ADMINISTRATIVO", CStr(dt.Rows(0)("DES_PUESTO")))
        Assert.Equal("ADMINISTRACION", CStr(dt.Rows(0)("DES_DEPTO")))
    End Sub

    ''' <summary>
    ''' REPSUPERVISOR PRO01 (OpcionesMenu): cada usuario del suite con las opciones del menú de los programas y su ruta;
    ''' el filtro por login deja sólo los que empiezan así.
    ''' </summary>
    <Fact>
    Public Sub Supervisores_OpcionesDeMenuPorUsuario()
        With Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG
            .DbSystem = "ESPIRIT" : .DbPass = "PASSWORDS" : .DbEstuder = "ESTUDER"
        End With
        Try
            ' RETURNING ID makes the scalar the new menu id, which becomes the parent of the child
            ' option below.
            Dim padre As Integer = CInt(Ejecuta("INSERT INTO estuder.dbMENU (PARENT_ID, OPCION, TIPO) VALUES (0, 'PRUEBA MENU', 'MENU') RETURNING ID"))
            ' A child EXE option under the new menu. Its path and parameters must come back
            ' unchanged in the report.
            Ejecuta("INSERT INTO estuder.dbMENU (PARENT_ID, OPCION, TIPO, EJECUTABLE, PARAMETROS) VALUES (@P0, 'PRUEBA RELOJ', 'EXE', 'RELOJ.exe', '&USR &PASS 13')", padre)
            Dim dt As DataTable = Nothing, filtrados As Integer
            Dim textos As List(Of String) = Avisos(
                Sub()
                    Using frm As New LORVAVEX.ESPIRIT.REPSUPERVISOR.OpcionesMenu
                        frm.Show()
                        Click(frm, "btnCatProductos_Click")
                        dt = DirectCast(Control(Of DataGrid)(frm, "dgDatos").DataSource, DataTable)
                        ' The login filter applies to the grid's DefaultView. No login starts with
                        ' ZZ, so the view count must be 0.
                        Control(Of TextBox)(frm, "txtFClave").Text = "ZZ"
                        filtrados = dt.DefaultView.Count
                        frm.Close()
                    End Using
                End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            ' Single fails unless exactly one row exists for this option and user ADMIN.
            Dim renglon As DataRow = dt.Select("OPCION = 'PRUEBA RELOJ' AND LOGIN_ = 'ADMIN'").Single()
            ' The menu path joins the parent and child names with " > ".
            Assert.Equal("PRUEBA MENU > PRUEBA RELOJ", CStr(renglon("SecuenciainMENU")))
            Assert.Equal("RELOJ.exe", CStr(renglon("RUTA")))
            Assert.Equal("&USR &PASS 13", CStr(renglon("PARAMETROS")))
            Assert.Equal(0, filtrados)
        Finally
            ' Removes both test menu rows, parent and child, whether or not the assertions passed.
            Ejecuta("DELETE FROM estuder.dbMENU WHERE OPCION IN ('PRUEBA MENU', 'PRUEBA RELOJ')")
        End Try
    End Sub

End Class
