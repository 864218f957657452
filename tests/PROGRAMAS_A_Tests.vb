Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports LORVAVEX.ESPIRIT.TELVIZO
Imports LORVAVEX.ESPIRIT.PROPINAS
Imports LORVAVEX.ESPIRIT.MELRETIX
Imports CONTABILIDAD.ZALBENO.CONTABILIDAD
Imports LORVAVEX.ESPIRIT.LAYOUTS
Imports TelCatalogos = LORVAVEX.ESPIRIT.TELVIZO.CLS_CATALOGOS
Imports LayCatalogos = LORVAVEX.ESPIRIT.LAYOUTS.CLS_CATALOGOS

''' <summary>
''' Los programas chicos TELVIZO (008), PROPINAS (013), MELRETIX (011), CONTABILIDAD (041) y LAYOUTS (057) por sus
''' propias clases, como las llaman sus pantallas, contra db/ (008, 011, 041, 042, 043, 057 y lo que leen de 030, 031,
''' 067, 083) a través del stand-in. Cada prueba deja la base como la encontró.
''' </summary>
Public Class PROGRAMAS_A_Tests

    Public Sub New()
        ConectaSistema()
        ' CONTABILIDAD y LAYOUTS abren con gCONFIG.SystemConnectionString, que arma la configuración de PROCNASA.
        Dim cadena As New SqlConnectionStringBuilder(Conexion)
        With Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG
            .Server = cadena.DataSource
            .DbSystem = cadena.InitialCatalog
            .Username = cadena.UserID
            .Password = cadena.Password
        End With
    End Sub

    Private Shared Function Ejecuta(ByVal sql As String, ParamArray valores() As Object) As Object
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand(sql, cn)
            For i As Integer = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@P" & i, valores(i))
            Next
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function Carpeta() As String
        Dim ruta As String = Path.Combine(Path.GetTempPath(), "lorvavex-programas-a-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(ruta)
        Return ruta & Path.DirectorySeparatorChar
    End Function

    ' ------------------------------------------------------------------------------------------------------------
    ' TELVIZO
    ' ------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' La botella 77 de C001 se abre (A: sale una del almacén), se repite la lectura (ES IGUAL), pasa a 50 % (C), no
    ''' puede regresar a 75 % (ES MENOR) y sale del bar (E) con su motivo.
    ''' </summary>
    <Fact>
    Public Sub Telvizo_Bar_LaBotellaAvanzaPorEtapasYDescuentaElAlmacen()
        Dim antes As Double = CDbl(Ejecuta("SELECT Stock FROM dbENC28 WHERE ClaveProducto = 'C001'"))
        Try
            Dim textos As List(Of String) = Avisos(
                Sub()
                    Assert.Equal("ES MAYOR", TelCatalogos.GetMovimientoMaximoProducto("AC001077"))
                    CLS_INSERT.InsertControlAlmacen("AC001077", Date.Now)
                    CLS_INSERT.DescuentaAlmacen("AC001077")
                    Assert.Equal("ES IGUAL", TelCatalogos.GetMovimientoMaximoProducto("AC001077"))
                    CLS_INSERT.InsertControlAlmacen("CC001077", Date.Now)
                    Assert.Equal("ES MENOR", TelCatalogos.GetMovimientoMaximoProducto("BC001077"))
                    CLS_INSERT.InsertControlAlmacen("EC001077", Date.Now)
                    CLS_INSERT.InsertaMotivoSalida("EC001077", "02", "SE CAYO")
                End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            Assert.Equal(antes - 1, CDbl(Ejecuta("SELECT Stock FROM dbENC28 WHERE ClaveProducto = 'C001'")))
            Assert.Equal(3, CInt(Ejecuta("SELECT count(*) FROM dbENC32 WHERE Clave = 'C001' AND NoBotella = 77")))
            Assert.Equal("02", CStr(Ejecuta("SELECT ClaveMotivo FROM dbENC32 WHERE Clave = 'C001' AND NoBotella = 77 AND TipoMov = 'E'")))
        Finally
            Ejecuta("DELETE FROM dbENC32 WHERE Clave = 'C001' AND NoBotella = 77")
            Ejecuta("UPDATE dbENC28 SET Stock = @P0 WHERE ClaveProducto = 'C001'", antes)
        End Try
    End Sub

    ''' <summary>El alta de un producto lo deja en el catálogo con su existencia y como primera entrada al almacén.</summary>
    <Fact>
    Public Sub Telvizo_Productos_AltaConSuEntradaInicial()
        Try
            Avisos(Sub() CLS_INSERT.InsertProductos("C922", "TEQUILA", "PRUEBA 22A", "700", "ML", "350", "ALMACEN GENERAL", "6", "7509220000001"))
            Dim producto As DataRow = TelCatalogos.GetCatalogoProductos().Select("ClaveProducto = 'C922'").Single()
            Assert.Equal(6.0, CDbl(producto("Stock")))
            Assert.Equal("7509220000001", CStr(producto("CodigoBarra")))
            Assert.Equal(6.0, CDbl(Ejecuta("SELECT Stock FROM dbENC31 WHERE ClaveProducto = 'C922'")))
        Finally
            Ejecuta("DELETE FROM dbENC31 WHERE ClaveProducto = 'C922'")
            Ejecuta("DELETE FROM dbENC28 WHERE ClaveProducto = 'C922'")
        End Try
    End Sub

    ' ------------------------------------------------------------------------------------------------------------
    ' PROPINAS
    ' ------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Del 1 al 10 de diciembre, 0002 faltó 3 días (F): reparte 7 días contra los 10 de 0001 (mismo grupo de
    ''' confianza) y el monto completo se reparte; con F también para el séptimo día pierde medio día más.
    ''' </summary>
    <Fact>
    Public Sub Propinas_Calculo_RepartePorDiasTrabajadosMenosAusentismos()
        Try
            Ejecuta("INSERT INTO dbENC97 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve146, clave_empresa) VALUES (922001, 922001, now(), 'ADMIN', '0002', '001')")
            Ejecuta("INSERT INTO dbDET97 (idDet, CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, fha194, cve147, txt195, num106, fha326) " &
                    "VALUES (922001, 922001, 922001, now(), 'ADMIN', '2026-12-02', 'F', 'FALTA', 3, '2026-12-04')")
            Dim mPRP As New CLS_PROPINAS
            Dim dt As DataTable = mPRP.CalculoDePtu(#12/1/2026#, #12/10/2026#, 1000, " AND (D.cve147 IN ('F'))", " ", 0, " ")
            Dim t1 As DataRow = dt.Select("CLAVE_TRABAJADOR = '0001'").Single()
            Dim t2 As DataRow = dt.Select("CLAVE_TRABAJADOR = '0002'").Single()
            Assert.Equal(10.0, CDbl(t1("Dias_Trabajados")))
            Assert.Equal(7.0, CDbl(t2("Dias_Trabajados")))
            Assert.Equal(0.7, CDbl(t2("Total")) / CDbl(t1("Total")), 3)
            Assert.Equal(1000.0, dt.AsEnumerable().Sum(Function(r) CDbl(r("Total"))), 1)

            dt = mPRP.CalculoDePtu(#12/1/2026#, #12/10/2026#, 1000, " AND (D.cve147 IN ('F'))", " ", 0, " AND (D.cve147 IN ('F'))")
            Assert.Equal(3.5, CDbl(dt.Select("CLAVE_TRABAJADOR = '0002'").Single()("Ausentismo")))
        Finally
            Ejecuta("DELETE FROM dbDET97 WHERE idDet = 922001")
            Ejecuta("DELETE FROM dbENC97 WHERE CVE_ENC = 922001")
        End Try
    End Sub

    ' ------------------------------------------------------------------------------------------------------------
    ' MELRETIX
    ' ------------------------------------------------------------------------------------------------------------
    Private Shared Function Declaracion(ByVal archivo As String, ByVal acumMeses As String, ByVal sumaMeses As String) As String()
        Ejecuta("SELECT sp_CLS_DECLARACION_CreaTablaTrabajadores_('C', '')")
        Ejecuta("SELECT sp_CLS_DECLARACION_CreaTablaTrabajadores_('I', '0001')")
        Avisos(Sub() CLS_DECLARACION.GeneraArchivoMelretix2011(archivo, "2026", "01", "19", 0, True, False, False, "", 360, "SI", "001", acumMeses, sumaMeses))
        Return File.ReadAllLines(archivo)(1).Split("|"c)
    End Function

    ''' <summary>
    ''' La declaración 2011 de 0001 en 2026: sueldo (renglón 1, gravado) 182,400 + 7,500 en el campo 58, ISR retenido
    ''' 21,850.40 (campo 116) y el ISR de la tarifa anual sobre 189,900 (campo 128); con acumulados mensuales de enero
    ''' y febrero sólo 30,400.
    ''' </summary>
    <Fact>
    Public Sub Melretix_Declaracion2011_CamposDelTrabajadorDesdeSusAcumulados()
        Dim archivo As String = Carpeta() & "melretix2026.txt"
        Dim campos As String() = Declaracion(archivo, "NO", "")
        Assert.Equal(136, campos.Length)
        Assert.Equal("0001", campos(0))
        Assert.Equal("PELJ800101AB1", campos(3))
        Assert.Equal("PEREZ", campos(5))
        Assert.Equal(189900.0, CDbl(campos(58)), 2)
        Assert.Equal(21850.4, CDbl(campos(116)), 2)
        Assert.Equal(19682.13 + (189900 - 185852.58) * 0.2136, CDbl(campos(128)), 1)

        campos = Declaracion(archivo, "SI", "Enero + Febrero")
        Assert.Equal(30400.0, CDbl(campos(58)), 2)
        Assert.Equal(3641.74, CDbl(campos(116)), 2)
    End Sub

    ' ------------------------------------------------------------------------------------------------------------
    ' CONTABILIDAD
    ' ------------------------------------------------------------------------------------------------------------
    ''' <summary>Los renglones de un .dbf de dBASE III (campo por nombre, texto recortado).</summary>
    Private Shared Function LeeDbf(ByVal archivo As String) As List(Of Dictionary(Of String, String))
        Dim b As Byte() = File.ReadAllBytes(archivo)
        Dim registros As Integer = BitConverter.ToInt32(b, 4)
        Dim encabezado As Integer = BitConverter.ToInt16(b, 8)
        Dim largo As Integer = BitConverter.ToInt16(b, 10)
        Dim campos As New List(Of Tuple(Of String, Integer))
        For i As Integer = 32 To encabezado - 2 Step 32
            campos.Add(Tuple.Create(Encoding.ASCII.GetString(b, i, 11).TrimEnd(ChrW(0)), CInt(b(i + 16))))
        Next
        Dim lista As New List(Of Dictionary(Of String, String))
        For r As Integer = 0 To registros - 1
            Dim p As Integer = encabezado + r * largo + 1
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each c In campos
                d(c.Item1) = Encoding.ASCII.GetString(b, p, c.Item2).Trim()
                p += c.Item2
            Next
            lista.Add(d)
        Next
        Return lista
    End Function

    ''' <summary>
    ''' Clave 90, formato estándar: la nómina cerrada 202623 de la empresa 001 (sueldo 7,600 e ISR 910.43 de 0001) va a
    ''' ENL_OK.dbf, copiado de la plantilla ENL_OK_00.dbf: cada importe cargado a su cuenta de cargo y abonado a la de
    ''' crédito, con la fecha de pago en los renglones con referencia numérica.
    ''' </summary>
    <Fact>
    Public Sub Contabilidad_Poliza90_EscribeLaPolizaEstandarEnElDbf()
        Dim salida As String = Carpeta()
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ENL_OK_00.dbf"), salida & "ENL_OK_00.dbf")
        Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02 = New Global.LORVAVEX.ESPIRIT.CLS_PARAMETROS
        Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.LoadParametrosSistema()
        Dim textos As List(Of String) = Avisos(
            Sub() Call New CLS_CONTABILIDADb().GeneraPolizaContable(MOD_GENERAL.PolizaContableType.vbNominaActual, "202623", #12/1/2026#,
                        #12/15/2026#, salida, True, False, "CLAVE_SUCURSAL in ('MTY')", 0, 0, "NO", "001", "1", 0))
        Assert.Equal({"Póliza ha sido generada"}, textos.ToArray())
        Dim renglones As List(Of Dictionary(Of String, String)) = LeeDbf(salida & "ENL_OK.dbf")
        Assert.Equal(4, renglones.Count)
        Assert.Equal("6101-001", renglones(0)("CUENTA"))
        Assert.Equal(7600.0, CDbl(renglones(0)("CARGOS")), 2)
        Assert.Equal(8510.43, renglones.Sum(Function(r) CDbl(r("CARGOS"))), 2)
        Assert.Equal(8510.43, renglones.Sum(Function(r) CDbl(r("CREDITOS"))), 2)
        Assert.True(renglones.All(Function(r) r("REFERN") = "202623" AndAlso r("FHAPAGO") = "20261215"))
    End Sub

    ''' <summary>Un concepto que aplica a póliza con importe en el periodo y sin cuenta detiene la interfase (APLICA 'N').</summary>
    <Fact>
    Public Sub Contabilidad_ValidaCuentas_ConceptoDePolizaSinCuentaDetieneLaInterfase()
        Try
            Ejecuta("INSERT INTO dbENC49 (CVE_ENC, NUM_DOC, cve93, txt79, cve94, APLICA_POLIZA) VALUES (922001, 922001, 'T22', 'PRUEBA 22A', 'P', 'SI')")
            Ejecuta("INSERT INTO dbTRABNOMI_HIS (CLAVE_TRABAJADOR, clave_empresa, CLAVE_NOMINA, CLAVE_PERIODO, CLAVE_CONCEPTO, TOTAL) VALUES ('0001', '001', '1', '202623', 'T22', 100)")
            Assert.Equal("N", CStr(CLS_CONTABILIDADb.ValidaCuentas(0, "202623", #12/1/2026#, #12/15/2026#).Rows(0)("APLICA")))
            Ejecuta("INSERT INTO dbCUENTAS_CONTABLES (CLAVE_CONCEPTO, cuenta_cargo, cuenta_credito) VALUES ('T22', '6199-001', '2105-001')")
            Assert.Equal("S", CStr(CLS_CONTABILIDADb.ValidaCuentas(0, "202623", #12/1/2026#, #12/15/2026#).Rows(0)("APLICA")))
        Finally
            Ejecuta("DELETE FROM dbCUENTAS_CONTABLES WHERE CLAVE_CONCEPTO = 'T22'")
            Ejecuta("DELETE FROM dbTRABNOMI_HIS WHERE CLAVE_CONCEPTO = 'T22'")
            Ejecuta("DELETE FROM dbENC49 WHERE CVE_ENC = 922001")
        End Try
    End Sub

    ''' <summary>Clave 91: la póliza mensual de diciembre en nomina.txt, un renglón de formato por cuenta con importe.</summary>
    <Fact>
    Public Sub Contabilidad_Poliza91_EscribeLaPolizaMensualEnTexto()
        Dim salida As String = Carpeta()
        Avisos(Sub() Call New CLS_CONTABILIDAD().GeneraPolizaNominaToTxtMensual("diciembre", #12/1/2026#, #12/31/2026#, salida, True, False))
        Dim lineas As String() = File.ReadAllLines(salida & "nomina.txt")
        Assert.Contains(lineas, Function(l) l.StartsWith("202612156101-001        7600.00           0.00CC01N"))
        Assert.Contains(lineas, Function(l) l.StartsWith("202612152105-001       -7600.00        7600.00"))
    End Sub

    ''' <summary>Clave 92: los registros GARVEREX de 77 posiciones del periodo 202623 de la sucursal MTY.</summary>
    <Fact>
    Public Sub Contabilidad_Poliza92_RegistrosGarverex()
        Dim dt As DataTable = CLS_CONTABILIDAD.GetPolizaNominaGARVEREX("001", "('MTY')", "1", "202623", 0, #12/1/2026#, #12/15/2026#, 0, "NO", 0)
        Dim registros As List(Of String) = dt.AsEnumerable().Select(Function(r) CStr(r("REGISTRO"))).ToList()
        Assert.Equal(4, registros.Count)
        Assert.All(registros, Sub(r) Assert.Equal(77, r.Length))
        Assert.Equal("202612156101-001            CC01  C000000007600.00SUELDO", registros(0).TrimEnd())
        Assert.Equal("202612152160-001            CC01  A000000000910.43ISR", registros(3).TrimEnd())
    End Sub

    ''' <summary>
    ''' Clave 93: la póliza electrónica del periodo cerrado 202623 cuadra lo pagado a 0001 (7,600 - 910.43) con su recibo
    ''' timbrado y sus cargos con sus abonos; sin el recibo timbrado, queda con error.
    ''' </summary>
    <Fact>
    Public Sub Contabilidad_Poliza93_CuadraLaNominaConLosUUID()
        Dim trab As DataTable = Nothing
        Dim poliza As DataTable = Nothing
        Avisos(Sub()
                   CLS_CONTABILIDAD.GeneraPolizaElectronica("001", "1", "202623", "('MTY')", #12/1/2026#, #12/15/2026#, "Detalle Trabajador", 0, #12/15/2026#, #12/15/2026#)
                   trab = CLS_CONTABILIDAD.GetPolizaElectronicaTrabajadores()
                   poliza = CLS_CONTABILIDAD.GetPolizaElectronicaPoliza()
               End Sub)
        Assert.Equal(1, trab.Rows.Count)
        Assert.Equal("NO", CStr(trab.Rows(0)("ERROR")))
        Assert.Equal(6689.57, CDbl(trab.Rows(0)("SUMA_UUID")), 2)
        Assert.Equal(8510.43, CDbl(poliza.Rows(0)("TOTAL_CARGO")), 2)
        Assert.Equal(8510.43, CDbl(poliza.Rows(0)("TOTAL_CREDITO")), 2)
        Assert.True(poliza.AsEnumerable().All(Function(r) CStr(r("UUID")).StartsWith("6F1C2A3B")))

        Dim uuid As String = CStr(Ejecuta("SELECT UUID FROM dbRECIBOS_TIMBRADOS WHERE CLAVE_TRABAJADOR = '0001' AND CLAVE_PERIODO = '202623'"))
        Try
            Ejecuta("DELETE FROM dbRECIBOS_TIMBRADOS WHERE CLAVE_TRABAJADOR = '0001' AND CLAVE_PERIODO = '202623'")
            Avisos(Sub()
                       CLS_CONTABILIDAD.GeneraPolizaElectronica("001", "1", "202623", "('MTY')", #12/1/2026#, #12/15/2026#, "Empresa", 0, #12/15/2026#, #12/15/2026#)
                       trab = CLS_CONTABILIDAD.GetPolizaElectronicaTrabajadores()
                   End Sub)
            Assert.Equal("SI", CStr(trab.Rows(0)("ERROR")))
            Assert.Equal(6689.57, CDbl(trab.Rows(0)("SUMA_DIFERENCIA")), 2)
        Finally
            Ejecuta("INSERT INTO dbRECIBOS_TIMBRADOS (CLAVE_EMPRESA, TIPO_NOMINA, CLAVE_PERIODO, CLAVE_TRABAJADOR, UUID, TOTAL, ID_RECIBONET) " &
                    "VALUES ('001', '1', '202623', '0001', @P0, 6689.57, 1) ON CONFLICT DO NOTHING", uuid)
        End Try
    End Sub

    ' ------------------------------------------------------------------------------------------------------------
    ' LAYOUTS
    ' ------------------------------------------------------------------------------------------------------------
    ''' <summary>Registro patronal de la sucursal MTY y número de seguro social de 0001 (lo que capturan 57, 58 y el ABC).</summary>
    Private Shared Sub PreparaIMSS()
        Ejecuta("INSERT INTO dbENC128 (CVE_ENC, NUM_DOC, cve13, txt8) VALUES (922001, 922001, 'Y9220000108', 'PRUEBA 22A')")
        Ejecuta("UPDATE dbENC7 SET txt163 = 'Y9220000108' WHERE cve16 = 'MTY' AND clave_empresa = '001'")
        Ejecuta("INSERT INTO dbENC70 (NUM_DOC, txt106, txt107, txt109) VALUES (922001, '12345678901', 'PELJ800101HNLRPN09', '005')")
        Ejecuta("UPDATE dbENC77 SET num74 = 922001 WHERE cve107 = '0001'")
    End Sub

    Private Shared Sub QuitaIMSS()
        Ejecuta("UPDATE dbENC77 SET num74 = NULL WHERE cve107 = '0001' AND num74 = 922001")
        Ejecuta("DELETE FROM dbENC70 WHERE NUM_DOC = 922001")
        Ejecuta("UPDATE dbENC7 SET txt163 = NULL WHERE txt163 = 'Y9220000108'")
        Ejecuta("DELETE FROM dbENC128 WHERE CVE_ENC = 922001")
    End Sub

    ''' <summary>
    ''' El layout OPAM (NL9F0010) corta el nombre completo a un largo: si con el primer nombre aún sobra, el apellido
    ''' materno (o, sin él, el paterno) pierde sólo lo que sobra.
    ''' </summary>
    <Fact>
    Public Sub Layouts_OPAM_CortaElApellidoPorLoQueSobra()
        Assert.Equal("GONZAL", CLS_LAYOUTS.CortaNombreOPAM("JUAN CARLOS", "PEREZ", "GONZALEZ", 17, 3))
        Assert.Equal("MARTIN", CLS_LAYOUTS.CortaNombreOPAM("JUAN", "MARTINEZ", "DE", 12, 2))
    End Sub

    ''' <summary>
    ''' Clave 811: la modificación de salario de 0001 del 1 de enero de 2026 sale como renglón de 168 posiciones del lote
    ''' de IDSE; ya enviada, no vuelve a salir salvo que se pidan también las generadas.
    ''' </summary>
    <Fact>
    Public Sub Layouts_InterfaseIDSE_LoteDeMovimientosSinRepetirLosEnviados()
        Try
            PreparaIMSS()
            Dim dt As DataTable = CLS_LAYOUTS.GetDataLevicom_("001", "Y9220000108", "07", #1/1/2026#, #12/31/2026#, "NO")
            Dim registro As String = CStr(dt.Rows.Cast(Of DataRow).Single()("REGISTRO"))
            Assert.Equal(168, registro.Length)
            Assert.StartsWith("Y922000010812345678901PEREZ", registro)
            Assert.Equal("052274", registro.Substring(103, 6))
            Assert.Equal("01012026", registro.Substring(118, 8))
            Assert.Equal("07", registro.Substring(131, 2))

            CLS_LAYOUTS.AfectaGeneraIDSE("001", "0001", #1/1/2026#, "07")
            Assert.Equal(0, CLS_LAYOUTS.GetDataLevicom_("001", "Y9220000108", "07", #1/1/2026#, #12/31/2026#, "NO").Rows.Count)
            Assert.Equal(1, CLS_LAYOUTS.GetDataLevicom_("001", "Y9220000108", "07", #1/1/2026#, #12/31/2026#, "SI").Rows.Count)
        Finally
            Ejecuta("DELETE FROM dbLAY_IDSE_GENERADOS WHERE CLAVE_COMPANIA = '001' AND CLAVE_TRABAJADOR = '0001'")
            QuitaIMSS()
        End Try
    End Sub

    ''' <summary>
    ''' Clave 9J: del acuse de un lote, la modificación de 0001 del 1 de enero se concilia con su movimiento del sistema;
    ''' un alta de 0001 el 2 de febrero no existe en el sistema y queda como error.
    ''' </summary>
    <Fact>
    Public Sub Layouts_ConciliaIDSE_MovimientoSinRespaldoEsError()
        Try
            PreparaIMSS()
            Dim trabajadores As DataTable = LayCatalogos.GetTrabajadoresEmpresaRegPatronalIDSE("001", "Y9220000108")
            Assert.Equal("12345678901", CStr(trabajadores.Rows.Cast(Of DataRow).Single()("NUMERO_AFILIACION")))
            LayCatalogos.CargaTrabajadoresIDSE("001", "Y9220000108", "0001", "PEREZ LOPEZ JUAN", "12345678901", "922", "14/12/2026", "7", #1/1/2026#, "", 522.74)
            LayCatalogos.CargaTrabajadoresIDSE("001", "Y9220000108", "0001", "PEREZ LOPEZ JUAN", "12345678901", "922", "14/12/2026", "8", #2/2/2026#, "", 522.74)
            Assert.Equal("NO", LayCatalogos.ValidaExisteCargaTrabajadoresIDSE("001", "Y9220000108", "922"))
            Assert.Equal(1, LayCatalogos.AfectaCargaTrabajadoresIDSE("001", "Y9220000108", "922"))
            Dim errores As DataTable = LayCatalogos.GetErroresCargaTrabajadoresIDSE("001", "Y9220000108", "922")
            Assert.Equal(#2/2/2026#, CDate(errores.Rows.Cast(Of DataRow).Single()("FECHA_MOV")))
            Assert.Equal("SI", LayCatalogos.ValidaExisteCargaTrabajadoresIDSE("001", "Y9220000108", "922"))
        Finally
            Ejecuta("DELETE FROM dbLAY_CARGA_IDSE WHERE FOLIO = '922'")
            QuitaIMSS()
        End Try
    End Sub

    ''' <summary>
    ''' Clave 9I, Banorte: el neto de 0001 en el periodo abierto 202624 (percepciones menos deducciones; el sueldo del
    ''' periodo es 8,000) va a su cuenta en el archivo de pagos: encabezado H con el total en centavos y un renglón D por
    ''' trabajador. 0001 lleva en la prueba su propio registro de nómina (dbENC73) con la cuenta.
    ''' </summary>
    <Fact>
    Public Sub Layouts_BancosIntegral_DispersionBanorte()
        Dim salida As String = Carpeta() & "NI123401.PAG"
        Dim num75 As Object = Ejecuta("SELECT num75 FROM dbENC77 WHERE cve107 = '0001' AND cve340 = '001' AND NUM_DOC > 0")
        Try
            Ejecuta("INSERT INTO dbENC73 (NUM_DOC, txt125, banco) VALUES (922001, '0123456789012', '072')")
            Ejecuta("UPDATE dbENC77 SET num75 = 922001 WHERE cve107 = '0001' AND cve340 = '001'")
            Ejecuta("UPDATE dbTRABNOMI_ACT SET TOTAL = 8000 WHERE id = 1")
            Dim neto As Decimal = CDec(Ejecuta("SELECT round(sum(CASE c.cve94 WHEN 'P' THEN m.TOTAL WHEN 'D' THEN -m.TOTAL ELSE 0 END)::numeric, 2) " &
                                               "FROM dbTRABNOMI_ACT m JOIN dbENC49 c ON c.cve93 = m.CLAVE_CONCEPTO " &
                                               "WHERE m.CLAVE_TRABAJADOR = '0001' AND m.clave_empresa = '001' AND m.CLAVE_NOMINA = '1' AND m.CLAVE_PERIODO = '202624'"))
            Assert.True(neto > 0)
            Dim dt As New DataTable
            Using cn As New SqlConnection(Conexion), cmd As New SqlCommand("sp_CLS_LAYOUT_GetDatosToTransferenciaGeneral_", cn)
                cmd.CommandType = CommandType.StoredProcedure
                Dim pares As Object() = {"@CLAVE_NOMINA", "1", "@CLAVE_EMPRESA", "001", "@FiltroSucursal", "kdx.cve111 in ('MTY')",
                                         "@BANCO", "01", "@PRODUCTO", "NOMINA", "@FORMAPAGO", "ELECTRONICA", "@PRODVALES", "0246",
                                         "@PRODNOMINA", "0230", "@FRECUENCIA", 0, "@CATEGORIA", "", "@FECDEL", #12/1/2026#,
                                         "@FECAL", #12/31/2026#, "@ESTADOFIN", 2, "@IMPDISPERSAR", 0}
                For i As Integer = 0 To pares.Length - 1 Step 2
                    cmd.Parameters.AddWithValue(CStr(pares(i)), pares(i + 1))
                Next
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
            Dim renglon As DataRow = dt.Rows.Cast(Of DataRow).Single()
            Assert.Equal("0001", CStr(renglon("CLAVE_TRABAJADOR")))
            Assert.Equal(CDbl(neto), CDbl(renglon("total")), 2)
            Assert.Equal("202624", CStr(renglon("periodo_actual")))

            Using forma As New NL9I0010
                Avisos(Sub() forma.Layout_Banorte(dt, salida, "072", "0123", "45678", "1234", "01", #12/14/2026#, "0123456789", "ELECTRONICA"))
            End Using
            Dim centavos As String = CLng(neto * 100).ToString().PadLeft(15, "0"c)
            Dim lineas As String() = File.ReadAllLines(salida)
            Assert.Equal(2, lineas.Length)
            Assert.StartsWith("HNE123420261214" & "01" & "000001" & centavos, lineas(0))
            Assert.StartsWith("D202612140000000001", lineas(1))
            Assert.Contains(centavos & "072010000001234567890120", lineas(1))

            ' Banamex TEF C con el mismo renglón: el importe del encabezado 2 va en centavos, como el del renglón 3.
            Dim tefc As String = Carpeta() & "TEFC.txt"
            Using forma As New NL9I0010
                Avisos(Sub() forma.LayOut_BanamexTefC(dt, tefc, "002", "0123", "C", "1234", "1", #12/14/2026#, "1234567", "ELECTRONICA"))
            End Using
            Dim tef As String() = File.ReadAllLines(tefc)
            Assert.StartsWith("21001" & centavos.PadLeft(18, "0"c), tef(1))
            Assert.StartsWith("30001" & centavos.PadLeft(18, "0"c), tef(2))
        Finally
            Ejecuta("UPDATE dbTRABNOMI_ACT SET TOTAL = 0 WHERE id = 1")
            Ejecuta("UPDATE dbENC77 SET num75 = @P0 WHERE cve107 = '0001' AND cve340 = '001'", If(num75, DBNull.Value))
            Ejecuta("DELETE FROM dbENC73 WHERE NUM_DOC = 922001")
        End Try
    End Sub

End Class
