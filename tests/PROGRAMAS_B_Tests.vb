' Drives several small Windows Forms programs and their data classes against one shared database,
' with one xUnit test per behaviour, then reads the resulting rows back with scalar SQL. Each test
' sets up only the rows it needs and removes them afterwards, mostly in a Finally block, so no
' test depends on what another leaves behind. Private controls and handlers are reached through
' the Ctl and Llama reflection helpers, and message texts come from Avisos. Valor runs
' parameterised scalar queries for both the checks and the cleanup. Hoja and Renglon build the
' Excel and fixed-width input files that some of the programs import.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Programas chicos contra db/ por el stand-in, cada uno por sus propias clases: calendarios de
''' ALVEVO (006), respaldos de RESPALDO (050), interfaz .DAT de INTDAT (049), etiquetas de MIBEMEX (061), contratos que
''' usa TORVIRIO (021, CLS_CONTRATOS de 005), consolidación de CONSOLIDA (010), horas extra de ExportaHorasExtras (035)
''' y carga de percepciones de MigracionPerDeduc (017). Los controles y procedimientos privados de las formas se
''' alcanzan por reflexión. La prueba de ExportaHorasExtras escribe en dbENC196 (db/065).
''' </summary>
Public Class PROGRAMAS_B_Tests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test and sets the
    ''' global user, connection string and system key before any form or class is created.
    ''' </summary>
    Public Sub New()
        ConectaSistema()
        Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO = New Global.LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Login = "ADMIN"}
        Global.LORVAVEX.PROCNASA.[GLOBAL].CONFIG.CONN_STRING_SIST = Conexion
        Global.LORVAVEX.PROCNASA.[GLOBAL].CONFIG.CLAVE_SISTEMA = "ESTUDER"
    End Sub

    ''' <summary>
    ''' Tries a property first and then a field, public or not. In Visual Basic a WithEvents control
    ''' is exposed as a property, so the property lookup finds those controls. If neither member
    ''' exists, GetField returns Nothing and the call fails with a NullReferenceException. A member
    ''' of another type fails the CType cast.
    ''' </summary>
    Private Shared Function Ctl(Of T)(ByVal frm As Object, ByVal nombre As String) As T
        Dim p As PropertyInfo = frm.GetType().GetProperty(nombre, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        If p IsNot Nothing Then Return CType(p.GetValue(frm), T)
        Return CType(frm.GetType().GetField(nombre, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(frm), T)
    End Function

    ''' <summary>
    ''' The name must match exactly one method: an overloaded name makes GetMethod throw for an
    ''' ambiguous match, and an unknown name returns Nothing. Exceptions raised inside the invoked
    ''' method arrive wrapped in a TargetInvocationException.
    ''' </summary>
    Private Shared Sub Llama(ByVal obj As Object, ByVal metodo As String, ByVal ParamArray args() As Object)
        obj.GetType().GetMethod(metodo, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(obj, args)
    End Sub

    Private Shared Function Valor(ByVal sql As String, ByVal ParamArray pares() As Object) As Object
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand(sql, cn)
            cn.Open()
            For i As Integer = 0 To pares.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(pares(i)), pares(i + 1))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Writes the rows to a new .xlsx in the temp folder and returns its path, which the caller
    ''' must delete. Row r and column c land in cell (r + 1, c + 1), because worksheet cells are
    ''' numbered from one.
    ''' </summary>
    Private Shared Function Hoja(ByVal ParamArray renglones()() As Object) As String
        Dim archivo As String = Path.Combine(Path.GetTempPath(), "lorvavex_b_" & Guid.NewGuid().ToString("N") & ".xlsx")
        Using libro As New ClosedXML.Excel.XLWorkbook()
            Dim hoja1 = libro.AddWorksheet("Hoja1")
            For r As Integer = 0 To renglones.Length - 1
                For c As Integer = 0 To renglones(r).Length - 1
                    ' A Nothing entry leaves the cell empty, which is how a test feeds a blank
                    ' cell to an importer.
                    If renglones(r)(c) Is Nothing Then
                        Continue For
                    ElseIf TypeOf renglones(r)(c) Is String Then
                        hoja1.Cell(r + 1, c + 1).SetValue(CStr(renglones(r)(c)))
                    Else
                        ' Every value that is not a string goes through CDbl, so only numbers and
                        ' strings may be passed.
                        hoja1.Cell(r + 1, c + 1).SetValue(CDbl(renglones(r)(c)))
                    End If
                Next
            Next
            libro.SaveAs(archivo)
        End Using
        Return archivo
    End Function

    ' ---------------------------------------------------------------------------------------------- ALVEVO (006)

    ''' <summary>Clave 45 genera y aplica el calendario de la nómina 1 (días corridos); la 47 lo lista y cambia un
    ''' periodo; un periodo que no existe se rechaza.</summary>
    <Fact>
    Public Sub ALVEVO_GeneraAplicaYCambiaCalendario()
        ' The Finally removes every 2030 period this test creates, even when an assertion fails.
        Try
            Dim cal As New Global.ALVEVO.ESPIRIT.ALVEVO.CLS_CALENDARIOS With {.tipo_nomina = 1, .FechaInicial = #2/1/2030#, .FechaFinal = #2/28/2030#, .Dias = 14}
            ' Expected split: 1 to 28 February in 14-day periods gives 1–14 and 15–28, numbered
            ' 203001 and 203002.
            Dim propuesto As DataTable = cal.GenerarCalendariosNomina()
            Assert.Equal({"203001", "203002"}, propuesto.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CVE_PERIODOACTUAL"))).ToArray())
            cal.InsertCalendariosNomina()
            Dim lista As DataTable = cal.GetCalendariosNomina()
            Dim p2 As DataRow = lista.Select("NAPP = '203002'").Single()
            ' Period 203002 must come back as type 1, 15 to 28 February, 14 days, the second of
            ' two periods in the month, with the end flag SI.
            Assert.Equal("1|15/02/2030|28/02/2030|14|2|2|SI", String.Join("|", p2("CVE_TIPONOMINA"), CDate(p2("FI_PERIODONOMINA")).ToString("dd/MM/yyyy"),
                         CDate(p2("FF_PERIODONOMINA")).ToString("dd/MM/yyyy"), p2("DIAS"), p2("PERIODOACTUAL"), p2("PERIODOSXMES"), p2("FIN_PERIODO")))

            ' Shortens period 203002 by one day, to 15–27 February and 13 days, and sets the end
            ' flag to NO. The next query reads this back as 13|NO.
            With New Global.ALVEVO.ESPIRIT.ALVEVO.CLS_CALENDARIOS With {.tipo_nomina = 1, .NAPP = "203002", .FechaInicial = #2/15/2030#,
                                                                         .FechaFinal = #2/27/2030#, .PeriodoActual = 2, .PeriodosMes = 2, .FinPeriodo = "NO", .Dias = 13}
                .UpdateCalendariosNomina()
            End With
            Assert.Equal("13|NO", Valor("SELECT d.num48 || '|' || p.cve66 FROM dbDET46 d JOIN dbENC45 p ON p.CVE_ENC = d.num49 WHERE d.cve64 = '203002'"))

            ' The Call with a New expression runs UpdateCalendariosNomina on a throwaway object.
            ' Period 209999 was never generated, so the update must report it as missing.
            Dim mensajes As List(Of String) = Avisos(Sub() Call New Global.ALVEVO.ESPIRIT.ALVEVO.CLS_CALENDARIOS With {.tipo_nomina = 1, .NAPP = "209999",
                                                       .FechaInicial = #1/1/2099#, .FechaFinal = #1/2/2099#, .FinPeriodo = "NO"}.UpdateCalendariosNomina())
            Assert.Contains(mensajes, Function(a) a.Contains("No existe el periodo 209999"))
        Finally
            ' The header rows are deleted first because their subquery finds them through dbDET46.
            ' Deleting the detail rows first would leave the headers behind.
            Valor("DELETE FROM dbENC45 WHERE CVE_ENC IN (SELECT num49 FROM dbDET46 WHERE cve64 LIKE '2030%')")
            Valor("DELETE FROM dbDET46 WHERE cve64 LIKE '2030%'")
        End Try
    End Sub

    ''' <summary>Clave 45: en la nómina quincenal (tipo 2) un periodo que empieza el día 16 también revisa el día final;
    ''' del 16 al 20 se rechaza.</summary>
    <Fact>
    Public Sub ALVEVO_QuincenalDel16RevisaElDiaFinal()
        Dim mensajes As List(Of String) = Avisos(
            Sub()
                Using frm As New Global.ALVEVO.ESPIRIT.ALVEVO.NC450010
                    ' Show raises the form's Load event, so any start-up work in the form is done
                    ' before the fields below are filled in.
                    frm.Show()
                    Ctl(Of TextBox)(frm, "txtTipoNomina").Text = "2"
                    Ctl(Of TextBox)(frm, "txtDiasPeriodo").Text = "15"
                    ' 16 to 20 February spans five days in a 15-day biweekly period, the case
                    ' ValidaCampos must reject.
                    Ctl(Of DateTimePicker)(frm, "dtpFechaInicial").Value = #2/16/2030#
                    Ctl(Of DateTimePicker)(frm, "dtpFechaFinal").Value = #2/20/2030#
                    Llama(frm, "ValidaCampos")
                End Using
            End Sub)
        Assert.Contains("FECHA FINAL INCORRECTA", mensajes)
    End Sub

    ' ---------------------------------------------------------------------------------------------- RESPALDO (050)

    ''' <summary>Clave 30: alta de un respaldo (NR100040), su configuración (NR100010), clave repetida rechazada y borrado
    ''' (NR100030); la bitácora (clave 20) lee lo que registra sp_ActualizaBitacoraRespaldo_.</summary>
    <Fact>
    Public Sub RESPALDO_AltaConfiguracionBitacoraYBorrado()
        Dim textos As List(Of String) = Avisos(
            Sub()
                Using frm As New Global.LORVAVEX.ESPIRIT.RESPALDO.NR100040 With {.Operacion = "A", .CveRespa = "", .usuario = "ADMIN"}
                    frm.Show()
                    Ctl(Of TextBox)(frm, "txtcveGrupo").Text = "PRUEBA"
                    Ctl(Of TextBox)(frm, "txtDescripcion").Text = "RESPALDO DE PRUEBA"
                    Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                    ' After Aceptar saves PRUEBA, the same key is typed again so that ValidaExiste
                    ' meets an existing key, which must clear the box.
                    Ctl(Of TextBox)(frm, "txtcveGrupo").Text = "PRUEBA"
                    Llama(frm, "ValidaExiste")
                    Assert.Equal("", Ctl(Of TextBox)(frm, "txtcveGrupo").Text)
                End Using
                Using cfg As New Global.LORVAVEX.ESPIRIT.RESPALDO.NR100010 With {.ModoOperacion = "M", .ClaveResp = "PRUEBA"}
                    cfg.Show()
                    Ctl(Of TextBox)(cfg, "txtRutaLocal").Text = "/tmp/respaldos"
                    Ctl(Of CheckBox)(cfg, "chkComprimeZip").Checked = True
                    Ctl(Of Button)(cfg, "btnGuardar").PerformClick()
                End Using
            End Sub)
        ' Once deduplicated and sorted, the messages must be exactly these three, whatever order
        ' or number of times the forms showed them.
        Assert.Equal({"Configuración guardada", "La clave del Respaldo ya Existe.", "Registro Actualizado"}, textos.Distinct().OrderBy(Function(a) a).ToArray())
        ' Both the catalogue row and the settings row for PRUEBA must exist, carrying the path and
        ' zip flag saved through NR100010.
        Assert.Equal("SI|/tmp/respaldos|true", Valor("SELECT c.activado || '|' || r.rutalocal || '|' || r.comprimezip FROM dbCATRESPALDOS c JOIN dbRESPALDOS r ON r.clave_respaldo = c.clave WHERE c.clave = 'PRUEBA'"))

        ' Writes one log entry directly through the class and reads it back by base name, without
        ' going through the forms above.
        Global.LORVAVEX.ZALBENO.RESPALDO.CLS_CATALOGOS.ActualizaBitacoraRespaldo(#12/13/2026#, "23:00:00", "PRUEBA", "/tmp/respaldos/PRUEBA.bak", "", "", "ADMIN", "OK", "MANUAL")
        Assert.Equal("OK", Global.LORVAVEX.ZALBENO.RESPALDO.CLS_CATALOGOS.GetBitacoraRespaldo().Select("BASE = 'PRUEBA'").Single()("ESTATUS"))

        Avisos(Sub()
                   Using lista As New Global.LORVAVEX.ESPIRIT.RESPALDO.NR100030
                       lista.Show()
                       Dim grid As DataGrid = Ctl(Of DataGrid)(lista, "dgDatos")
                       ' DataGrid has no row search, so the index of PRUEBA in the bound DataTable
                       ' is made the current row before Borrar is pressed.
                       grid.CurrentRowIndex = CType(grid.DataSource, DataTable).Rows.IndexOf(CType(grid.DataSource, DataTable).Select("CLAVE = 'PRUEBA'").Single())
                       Ctl(Of Button)(lista, "btnBorrar").PerformClick()
                   End Using
               End Sub)
        ' The two counts are summed, so a leftover row in either table fails the check.
        Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM dbCATRESPALDOS WHERE clave = 'PRUEBA'")) + CInt(Valor("SELECT COUNT(*) FROM dbRESPALDOS WHERE clave_respaldo = 'PRUEBA'")))
        Valor("DELETE FROM dbBITACORA_RESPALDOS WHERE base = 'PRUEBA'")
    End Sub

    ' ---------------------------------------------------------------------------------------------- INTDAT (049)

    Private Shared Function Renglon(ByVal tipo As String, ByVal ParamArray campos() As Object) As String
        ' Builds one 550-character fixed-width record: a 28-character common prefix, the record
        ' type in column 29, then each (column, text) pair written over the blanks from that
        ' 1-based column. For example, Renglon("A", 77, "CLI777") puts CLI777 in columns 77 to 82.
        ' Text running past column 550 makes Remove throw.
        Dim linea As New System.Text.StringBuilder(("VEN1010020261201FAC000000777" & tipo).PadRight(550))
        For i As Integer = 0 To campos.Length - 1 Step 2
            Dim texto As String = CStr(campos(i + 1))
            linea.Remove(CInt(campos(i)) - 1, texto.Length).Insert(CInt(campos(i)) - 1, texto)
        Next
        Return linea.ToString()
    End Function

    ''' <summary>Importa un .DAT (encabezado, plazo, IVA, dos líneas y control) y muestra el estado de cuenta; un control
    ''' que no cuadra con los registros cargados se avisa.</summary>
    <Fact>
    Public Sub INTDAT_ImportaArchivoYRevisaControl()
        ' Five records of types A, B, C, L and L come first. They are followed by a control line
        ' whose count, 00000005, starts in column 42, after the prefix is padded to 41 characters.
        Dim lineas As New List(Of String) From {
            Renglon("A", 77, "CLI777", 121, "000000002320.00"), Renglon("B", 40, "20261231", 48, "000000002320.00"),
            Renglon("C", 40, "16", 46, "16.00", 66, "000000000320.00"), Renglon("L", 40, "4101-001", 70, "VENTAS", 100, "C", 116, "000000002000.00"),
            Renglon("L", 40, "2108-001", 70, "IVA", 100, "C", 116, "000000000320.00"),
            ("VEN1010020261201" & New String(" "c, 13)).PadRight(41) & "00000005"}
        Dim archivo As String = Path.GetTempFileName()
        Try
            File.WriteAllLines(archivo, lineas)
            Dim textos As List(Of String) = Avisos(
                Sub()
                    Using frm As New Global.LORVAVEX.ZALBENO.INTDAT.INTDAT
                        frm.Show()
                        Ctl(Of TextBox)(frm, "txtRuta").Text = archivo
                        ' The click handler is called directly with a Nothing sender and reads the
                        ' path from txtRuta.
                        Llama(frm, "Button1_Click", Nothing, EventArgs.Empty)
                    End Using
                End Sub)
            Assert.Contains("Interfase Realizada Satisfactoriamente", textos)
            ' The first import gets id_liga 1, and its two L records are read back in file order
            ' through renglon.
            Assert.Equal("CLI777|000000002320.00", Valor("SELECT hd_doccust || '|' || hd_amdocur FROM dbINTDAT_A WHERE id_liga = 1"))
            Assert.Equal("4101-001,2108-001", Valor("SELECT string_agg(ln_account, ',' ORDER BY renglon) FROM dbINTDAT_L WHERE id_liga = 1"))

            ' Only the count in the control line changes, from 5 to 9, while five records remain.
            ' The import must then stop with the mismatch message and without the success text.
            lineas(5) = lineas(5).Substring(0, 41) & "00000009"
            File.WriteAllLines(archivo, lineas)
            textos = Avisos(Sub()
                                Using frm As New Global.LORVAVEX.ZALBENO.INTDAT.INTDAT
                                    frm.Show()
                                    ' This time Leer receives the path directly instead of through
                                    ' the text box.
                                    Llama(frm, "Leer", archivo)
                                End Using
                            End Sub)
            Assert.Contains(textos, Function(t) t.Contains("El control del archivo dice 00000009 registros y se cargaron 5"))
            Assert.DoesNotContain("Interfase Realizada Satisfactoriamente", textos)
        Finally
            File.Delete(archivo)
        End Try
    End Sub

    ' ---------------------------------------------------------------------------------------------- MIBEMEX (061)

    ''' <summary>Aceptar manda cada clave a su subreporte de la hoja de etiquetas.</summary>
    <Fact>
    Public Sub MIBEMEX_ImprimeEtiquetasConLasClaves()
        Dim texto As String = Nothing
        ' The report viewer is expected to open modally, so PerformClick does not return until it
        ' closes. A Windows Forms timer, whose ticks the modal message loop still handles, finds
        ' the viewer, exports its report to PDF and closes it.
        Using reloj As New Timer With {.Interval = 100}
            AddHandler reloj.Tick,
                Sub()
                    ' The open forms are copied to a list first, because closing a form changes
                    ' Application.OpenForms while it is being walked.
                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                        If TypeOf f Is Global.LORVAVEX.CR_VISOR AndAlso f.Modal Then
                            Dim archivo As String = Path.GetTempFileName()
                            CType(CType(f, Global.LORVAVEX.CR_VISOR).crvVisor.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument).ExportToDisk(
                                CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, archivo)
                            ' The checks below look for the report file name and the C2 and C30
                            ' parameter values in this text.
                            texto = File.ReadAllText(archivo)
                            File.Delete(archivo)
                            f.Close()
                        End If
                    Next
                End Sub
            reloj.Start()
            Using frm As New Global.MIBEMEX.ZALBENO.MIBEMEX.ETIQUETASBASICAS
                frm.Show()
                Ctl(Of TextBox)(frm, "C1").Text = "0001"
                Ctl(Of TextBox)(frm, "C2").Text = "0002"
                Ctl(Of TextBox)(frm, "C30").Text = "0003"
                Ctl(Of Button)(frm, "btnAceptar").PerformClick()
            End Using
            ' If no viewer ever appeared, texto stays Nothing and the Contains checks fail.
            reloj.Stop()
        End Using
        Assert.Contains("EtiquetasBasicas30Peldador.rpt", texto)
        Assert.Contains("DOS: @C2=0002", texto)
        Assert.Contains("30: @C30=0003", texto)
    End Sub

    ' ---------------------------------------------------------------------------------------------- TORVIRIO (021)

    ''' <summary>Clave 43: el contrato activo que vence en el rango se propone para renovar, la duración cambiada se
    ''' respeta, los contratos masivos se generan y quedan activos, y al desacumularlos vuelve el anterior.</summary>
    <Fact>
    Public Sub TORVIRIO_RenuevaContratosVencidosYDesacumula()
        Try
            ' A contract for worker 0001 from 1 to 28 March 2031, 28 days, inside the 1–31 March
            ' range queried below.
            With New Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.CLS_CONTRATOS With {.ClaveTrabajador = "0001", .ClaveContrato = "02", .TipoDocumento = "02",
                                                                               .FechaInicial = #3/1/2031#, .FechaFinal = #3/28/2031#, .Duracion = 28}
                .Insert()
            End With
            Dim venc As DataTable = Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.CLS_CONTRATOS.GetVencimientosContratos(#3/1/2031#, #3/31/2031#, 30)
            Dim r As DataRow = venc.Select("CLAVE_TRABAJADOR = '0001'").Single()
            ' With 30 days, the proposal starts the day after the old end and runs 30 days
            ' counting both ends: 29 March plus 29 days is 27 April.
            Assert.Equal("29/03/2031|27/04/2031", CDate(r("fecha_inicio")).ToString("dd/MM/yyyy") & "|" & CDate(r("fecha_final")).ToString("dd/MM/yyyy"))
            ' Shortening the proposal to 15 days moves its end to 12 April, again counting both
            ' ends: 29 March plus 14 days.
            Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.CLS_CONTRATOS.ActualizaDuracionVencimientos(CInt(r("ID")), 15, #4/12/2031#)
            Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.CLS_CONTRATOS.InsertContratosMasivos("02", "02")

            Dim activo As DataRow = Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.CLS_CONTRATOS.GetContratosByTrabajador("0001").Rows(0)
            ' The renewal is now the active contract and keeps the changed duration of 15, not the
            ' proposed 30.
            Assert.Equal("29/03/2031|15|12/04/2031", CDate(activo("fecha_inicial")).ToString("dd/MM/yyyy") & "|" & activo("duracion") & "|" & CDate(activo("fecha_final")).ToString("dd/MM/yyyy"))
            Assert.Equal(1, Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.CLS_CONTRATOS.GetHistoricoVencimientos(#3/1/2031#, #3/31/2031#).Select("CLAVE_TRABAJADOR = '0001'").Length)

            ' Undoing the bulk renewals in the March range must leave the contract ending 28 March
            ' as the active one again.
            Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.CLS_CONTRATOS.DeleteMasivos(#3/1/2031#, #3/31/2031#)
            activo = Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.CLS_CONTRATOS.GetContratosByTrabajador("0001").Rows(0)
            Assert.Equal("28/03/2031", CDate(activo("fecha_final")).ToString("dd/MM/yyyy"))
        Finally
            ' Removes every renewal proposal, not only this worker's, along with every contract
            ' starting in 2031 or later.
            Valor("DELETE FROM dbCONTRATOS_VENCIMIENTOS")
            Valor("DELETE FROM dbCONTRATOS WHERE FECHA_INICIAL >= '2031-01-01'")
        End Try
    End Sub

    ''' <summary>Clave 33: el contrato nuevo queda como el activo; al borrarlo, el más reciente que queda vuelve a serlo.
    ''' Un contrato que no está en el catálogo no se graba.</summary>
    <Fact>
    Public Sub TORVIRIO_ContratoActivoPorTrabajador()
        Try
            ' 21 December 2031 to 17 January 2032 is 28 days counting both ends (11 + 17). This is
            ' later than the 20 December 2026 end of the worker's other active contract, checked
            ' below.
            Dim nuevo As New Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.CLS_CONTRATOS With {.ClaveTrabajador = "0002", .ClaveContrato = "02", .TipoDocumento = "02",
                                                                                      .FechaInicial = #12/21/2031#, .FechaFinal = #1/17/2032#, .Duracion = 28}
            nuevo.Insert()
            Dim todos As DataTable = Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.CLS_CONTRATOS.GetContratosByTrabajadorAll("0002")
            ' Rows are expected newest first: the new contract active and the one before it
            ' inactive.
            Assert.Equal({True, False}, todos.Rows.Cast(Of DataRow).Select(Function(r) CBool(r("estatus"))).Take(2).ToArray())
            nuevo.Id = CInt(todos.Rows(0)("ID"))
            ' Given the first row's Id, Delete removes the inserted contract.
            ' ActualizaEstatusAfterDelete must then make the most recent remaining contract active
            ' again.
            nuevo.Delete()
            Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.CLS_CONTRATOS.ActualizaEstatusAfterDelete("0002")
            Assert.Equal("20/12/2026", CDate(Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.CLS_CONTRATOS.GetContratosByTrabajador("0002").Rows(0)("fecha_final")).ToString("dd/MM/yyyy"))

            ' Contract key 99 is not in the catalogue, so Insert must report it and write nothing.
            Dim textos As List(Of String) = Avisos(Sub() Call New Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.CLS_CONTRATOS With {.ClaveTrabajador = "0002", .ClaveContrato = "99",
                                                      .TipoDocumento = "02", .FechaInicial = #1/1/2032#, .FechaFinal = #1/2/2032#}.Insert())
            Assert.Contains(textos, Function(t) t.Contains("No existe el contrato 99"))
        Finally
            Valor("DELETE FROM dbCONTRATOS WHERE FECHA_INICIAL >= '2031-01-01'")
            ' Leaves every contract of worker 0002 active after the test.
            Valor("UPDATE dbCONTRATOS SET ESTATUS = true WHERE CLAVE_TRABAJADOR = '0002'")
        End Try
    End Sub

    ' ---------------------------------------------------------------------------------------------- CONSOLIDA (010)

    ''' <summary>Clave 20 junta ESPIRIT y ESPIRIT_GDL en CONSOLIDADA: las empresas de las dos bases con folios nuevos y
    ''' su referencia única, el periodo de la segunda ligado a sus parámetros renumerados, el log escrito.</summary>
    <Fact>
    Public Sub CONSOLIDA_JuntaDosBasesEnLaConsolidada()
        ' Makes ESPIRIT and ESPIRIT_GDL the origins ('O') and CONSOLIDADA the destination ('D'),
        ' replacing whatever list was there.
        Valor("DELETE FROM dbCONS_BASES")
        Valor("INSERT INTO dbCONS_BASES (BASES, TIPO) VALUES ('ESPIRIT', 'O'), ('ESPIRIT_GDL', 'O'), ('CONSOLIDADA', 'D')")
        Dim ruta As String = Path.Combine(Path.GetTempPath(), "lorvavex_cons_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(ruta)
        ' Logging is switched on into a fresh temp folder, so the log file checked at the end can
        ' only come from this run.
        Valor("UPDATE dbCONS_CONFIG SET CREA_LOG = true, RUTA_LOG = @R", "@R", ruta)
        Try
            Dim textos As List(Of String) = Avisos(
                Sub()
                    Using frm As New Global.LORVAVEX.ZALBENO.CONSOLIDA.CS200010
                        frm.Show()
                        Ctl(Of Button)(frm, "Button5").PerformClick()
                        ' Label4 must be hidden once the click handler returns.
                        Assert.False(Ctl(Of Label)(frm, "Label4").Visible)
                    End Using
                End Sub)
            Assert.Contains("Consolidacion Terminada", textos)
            ' The consolidated company keys must equal the union of both origins, with duplicates
            ' counted once.
            Assert.Equal(Valor("SELECT string_agg(cve153, ',' ORDER BY cve153) FROM (SELECT cve153 FROM espirit.dbENC102 UNION SELECT cve153 FROM espirit_gdl.dbENC102) c"),
                         Valor("SELECT string_agg(cve153, ',' ORDER BY cve153) FROM consolidada.dbENC102"))
            ' Companies 001 and 002 must get reference numbers 1 and 2. The next query requires
            ' that no reference number repeats across all companies.
            Assert.Equal("1|2", Valor("SELECT string_agg(refunica::text, '|' ORDER BY cve153) FROM consolidada.dbENC102 WHERE cve153 IN ('001', '002')"))
            Assert.Equal(0L, CLng(Valor("SELECT COUNT(*) - COUNT(DISTINCT refunica) FROM consolidada.dbENC102")))
            ' Company 005's period must still reach its parameter rows through the detail in the
            ' consolidated base, read back as MENSUAL|DICIEMBRE.
            Assert.Equal("MENSUAL|DICIEMBRE", Valor("SELECT e.txt60 || '|' || p.cve73 FROM consolidada.dbENC46 e JOIN consolidada.dbDET46 d ON d.NUM_DOC = e.NUM_DOC JOIN consolidada.dbENC45 p ON p.CVE_ENC = d.num49 WHERE e.clave_empresa = '005'"))
            ' The folio counter of block 102 must end equal to the reference number given to
            ' company 005.
            Assert.Equal(CInt(Valor("SELECT refunica FROM consolidada.dbENC102 WHERE cve153 = '005'")), CInt(Valor("SELECT FOL_ACT FROM consolidada.dbCONF_BLOQ WHERE CVE_BLOQ = 102")))
            Assert.Contains("Terminado", File.ReadAllText(Path.Combine(ruta, "log_consolida.txt")))
        Finally
            ' Resets the log path to /tmp and empties the base list, so later tests start without
            ' an origin list.
            Valor("UPDATE dbCONS_CONFIG SET RUTA_LOG = '/tmp'")
            Valor("DELETE FROM dbCONS_BASES")
            Directory.Delete(ruta, True)
        End Try
    End Sub

    ''' <summary>Una tabla que la base de origen no tiene es un error de la copia (la consolidación lo registra); una
    ''' tabla "una vez" no se vuelve a copiar de la segunda base.</summary>
    <Fact>
    Public Sub CONSOLIDA_TablaFaltanteYTablaUnaVez()
        Valor("DELETE FROM dbCONS_BASES")
        ' Only the destination is listed for these direct calls.
        Valor("INSERT INTO dbCONS_BASES (BASES, TIPO) VALUES ('CONSOLIDADA', 'D')")
        Try
            ' The dbENC49 copy from ESPIRIT_GDL must return True, the error case. The calls that
            ' follow must return False.
            Assert.True(Global.LORVAVEX.ESPIRIT.CONSOLIDA.CLS_GENERAL.MigrarTabla("ESPIRIT_GDL", "dbENC49", "N"))
            Assert.False(Global.LORVAVEX.ESPIRIT.CONSOLIDA.CLS_GENERAL.Depura_Tabla("dbENC93", "N", "T", ""))
            ' dbENC93 is emptied first and then copied from ESPIRIT with flag "S". Its row count
            ' becomes the baseline for the next copy.
            Assert.False(Global.LORVAVEX.ESPIRIT.CONSOLIDA.CLS_GENERAL.MigrarTabla("ESPIRIT", "dbENC93", "S"))
            Dim copiados As Integer = CInt(Valor("SELECT COUNT(*) FROM consolidada.dbENC93"))
            Assert.False(Global.LORVAVEX.ESPIRIT.CONSOLIDA.CLS_GENERAL.MigrarTabla("ESPIRIT_GDL", "dbENC93", "S"))
            ' Copying the same table again from ESPIRIT_GDL with "S" must leave the row count
            ' unchanged.
            Assert.Equal(copiados, CInt(Valor("SELECT COUNT(*) FROM consolidada.dbENC93")))
        Finally
            Valor("DELETE FROM dbCONS_BASES")
        End Try
    End Sub

    ' ---------------------------------------------------------------------------------------------- ExportaHorasExtras (035)

    ''' <summary>Clave 01: la hoja de horas extra se valida y sus semanas quedan en el book 196 del trabajador y periodo;
    ''' una segunda carga de la misma semana la reemplaza; una celda vacía cuenta como 0.</summary>
    <Fact>
    Public Sub HORASEXTRAS_CargaSemanasEnElBook196()
        ' A header row plus weeks 50 and 51 for worker 0001. The columns are week, overtime, rest
        ' days, holidays and night hours.
        Dim archivo As String = Hoja(New Object() {"Clave", "Semana", "TiempoExtra", "Descansos", "Festivos", "HorasNoc"},
                                     New Object() {"0001", 50.0, 4.0, 0.0, 1.0, 0.0}, New Object() {"0001", 51.0, 6.0, 1.0, 0.0, 2.0})
        Try
            ' Runs the same load twice. horas only marks the pass: after the first pass, the sheet
            ' is replaced by one that changes week 50 and adds week 52 with blank cells.
            For Each horas As Double In {4.0, 5.0}
                Dim textos As List(Of String) = Avisos(
                    Sub()
                        Using frm As New Global.ExportaHorasExtras.ZALBENO.HORAS_EXTRAS.Form11
                            frm.Show()
                            Ctl(Of TextBox)(frm, "txtarchivo").Text = archivo
                            ' Aceptar validates the sheet and Exportar writes it; both handlers
                            ' are called directly with a Nothing sender.
                            Llama(frm, "btnAceptar_Click", Nothing, EventArgs.Empty)
                            Llama(frm, "btnexportar_Click", Nothing, EventArgs.Empty)
                        End Using
                    End Sub)
                ' Messages starting with Detalle are ignored. What remains, deduplicated, must be
                ' just the validation and export confirmations.
                Assert.Equal({"Exportación Finalizada", "Validacion OK"}, textos.Where(Function(t) Not t.StartsWith("Detalle")).Distinct().OrderBy(Function(t) t).ToArray())
                If horas = 4.0 Then
                    File.Delete(archivo)
                    ' VB lambdas capture the variable itself, so the next pass's Avisos lambda
                    ' reads this new path. The Finally deletes it.
                    archivo = Hoja(New Object() {"Clave", "Semana", "TiempoExtra", "Descansos", "Festivos", "HorasNoc"}, New Object() {"0001", 50.0, 5.0, 0.0, 1.0, 0.0},
                                   New Object() {"0001", 52.0, 2.0, Nothing, Nothing, Nothing})
                End If
            Next
            ' Week 50 shows the second load's 5 hours, and week 51 survives from the first load.
            ' The third value follows the Festivos column, giving 1, 0 and 0, with week 52's blank
            ' cell stored as 0.
            Assert.Equal("50:5:1,51:6:0,52:2:0", Valor("SELECT string_agg(d.num303 || ':' || d.num304 || ':' || d.num315, ',' ORDER BY d.num303) FROM dbENC196 e JOIN dbDET196 d ON d.NUM_DOC = e.NUM_DOC WHERE e.cve312 = '0001' AND e.cve313 = '202624'"))
        Finally
            File.Delete(archivo)
            ' Detail rows are removed before their headers, because the subquery finds them
            ' through dbENC196.
            Valor("DELETE FROM dbDET196 WHERE NUM_DOC IN (SELECT NUM_DOC FROM dbENC196 WHERE cve312 = '0001' AND cve313 = '202624')")
            Valor("DELETE FROM dbENC196 WHERE cve312 = '0001' AND cve313 = '202624'")
        End Try
    End Sub

    ''' <summary>El UPDATE con JOIN de T-SQL que arma la carga de cuentas (Form12) corre contra la nómina de un solo
    ''' trabajador.</summary>
    <Fact>
    Public Sub HORASEXTRAS_CuentaBancariaDeUnTrabajador()
        Try
            ' A T-SQL UPDATE … FROM with an alias and an inner join, limited to worker 0002 of
            ' company 001.
            Global.LORVAVEX.ESPIRIT.CLS_CATALOGOS.AfectaCargaMPD("UPDATE N SET N.BANCO = '012', N.txt125 = '0123456789' FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC WHERE (T.cve340 = '001') AND (T.cve107 = '0002')")
            ' Company 001's workers are ordered by key, and only the middle one, 0002, gets bank
            ' 012 and the account. COALESCE turns the others' NULLs into empty text.
            Assert.Equal("|,012|0123456789,|", Valor("SELECT string_agg(COALESCE(n.banco, '') || '|' || COALESCE(n.txt125, ''), ',' ORDER BY t.cve107) FROM dbENC77 t JOIN dbENC73 n ON n.NUM_DOC = t.num75 WHERE t.cve340 = '001'"))
        Finally
            ' Clears the two columns on 0002's payroll rows, leaving them NULL like the others in
            ' the expected string.
            Valor("UPDATE dbENC73 SET banco = NULL, txt125 = NULL WHERE NUM_DOC IN (SELECT num75 FROM dbENC77 WHERE cve107 = '0002')")
        End Try
    End Sub

    ' ---------------------------------------------------------------------------------------------- MigracionPerDeduc (017)

    ''' <summary>Form2 (Importar) escribe las capturas en dbTRABNOMI_ACT; sin tipo de nómina en el INSERT le queda el de la
    ''' nómina del trabajador en ese periodo. Lee su conexión de Config.xml junto al programa.</summary>
    <Fact>
    Public Sub PERDEDUC_SubeCapturasALaNomina()
        ' Application.StartupPath is the folder of the process's executable, which under a test
        ' runner need not hold the test assembly. Config.xml is therefore copied there when it is
        ' missing.
        Dim config As String = Path.Combine(Application.StartupPath, "Config.xml")
        ' copiado records whether this test placed the file, so the Finally deletes only a copy it
        ' made.
        Dim copiado As Boolean = Not File.Exists(config)
        If copiado Then File.Copy(Path.Combine(Path.GetDirectoryName(GetType(PROGRAMAS_B_Tests).Assembly.Location), "Config.xml"), config)
        Try
            ' One concept row: worker 0001, concept 13, 2 in Cap1 and 0 elsewhere. Text columns
            ' are String and amounts are Double.
            Dim conceptos As New DataTable("Resultado")
            For Each col As String In {"ClaveEmpleado", "Nombre", "ClaveConcepto", "Descripción"}
                conceptos.Columns.Add(col, GetType(String))
            Next
            For Each col As String In {"Cap1", "Cap2", "Cap3", "Total"}
                conceptos.Columns.Add(col, GetType(Double))
            Next
            conceptos.Rows.Add("0001", "JUAN PEREZ LOPEZ", "13", "GRATIFICACIONES", 2.0, 0.0, 0.0, 0.0)
            Dim reporte As New DataTable
            For Each col As String In {"Clave Concepto", "Descripción", "Cap1", "Cap2", "Cap3", "Total"}
                reporte.Columns.Add(col)
            Next
            Dim textos As List(Of String) = Avisos(
                Sub()
                    ' The form gets all its inputs through properties: both tables, the period,
                    ' company, target table and file name, with Subir set to 0.
                    Using frm As New Global.MigracionPerDeduc.ZALBENO.PERDEDUC.Form2 With {.dtReporte = reporte, .dtConceptos = conceptos, .Periodo = "202624",
                                                                                       .CveEmpresa = "001", .TablaDestino = "dbTRABNOMI_ACT", .ArchivoXLS = "prueba.xlsx", .Subir = 0}
                        frm.Show()
                        Llama(frm, "btnexportar_Click", Nothing, EventArgs.Empty)
                    End Using
                End Sub)
            Assert.Contains("Exportación Finalizada", textos)
            ' Expected: payroll type 1, Cap1 2, CALCULADO NO and CAPTURADO 1.
            Assert.Equal("1|2|NO|1", Valor("SELECT CLAVE_NOMINA || '|' || CAP1 || '|' || CALCULADO || '|' || CAPTURADO FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = '0001' AND CLAVE_CONCEPTO = '13' AND CLAVE_PERIODO = '202624'"))
        Finally
            Valor("DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = '0001' AND CLAVE_CONCEPTO = '13' AND CLAVE_PERIODO = '202624'")
            If copiado Then File.Delete(config)
        End Try
    End Sub

End Class
