Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask

''' <summary>
''' El instalador de VeltaRix (CHK_NORBERIA) una vez para la clase: crea los books de VeltaRix, sus catálogos y los
''' procedimientos de importación y del visor SAT (db/075_veltarix). Los catálogos que recarga también los siembran
''' 032/033/069 de otras partes (conceptos SAT, meses, ...). Antes corre el de Espirit (Espirit1.exe CHK), como dice el
''' README: la cinta de VeltaRix toma las opciones del menú que escribe. Cualquier aviso de los dos es una falla.
''' </summary>
Public Class VeltaRixInstalado
    Public ReadOnly Avisados As List(Of String)

    Public Sub New()
        ConectaSistema()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
        LORVAVEX.PROCNASA.GLOBAL.gUsuario = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_("ADMIN")
        Avisados = Avisos(Sub() DesdeBin(Sub() Call New LORVAVEX.ESPIRIT.Layers.BAL.CLS_CHKEspiritBAL().ExecuteAssemblyBookStructure()))
        Avisados.AddRange(Avisos(Sub() Call New CLS_CHKVeltaRixBAL().ExecuteAssemblyBookStructure()))
        Assert.True(Avisados.Count = 0, String.Join(" | ", Avisados))
    End Sub
End Class

''' <summary>
''' VeltaRix (058) sobre GarreVel (020/054/042): importación de recibos de nómina CFDI 4.0 (dos XML de prueba en
''' tests/data/veltarix, empresa EPR010101AB1, pago del 15/12/2026) a los books importados (_INV) y el lado de nómina
''' del visor SAT que calcula CALCULAVISORNOMINA con las reglas de ReglasConceptosVisor.
''' </summary>
Public Class VELTARIX_Tests
    Implements IClassFixture(Of VeltaRixInstalado), IDisposable

    Private Const RFC As String = "EPR010101AB1"
    Private Shared ReadOnly Datos As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "tests", "data", "veltarix")

    ''' <summary>
    ''' Lo que escriben las importaciones y cada prueba deja como lo encontró: de lo sembrado (030/031), los acumulados
    ''' de nómina de la empresa 001 en 2026 y los conceptos de los recibos de prueba (001 sueldo, 101 seguridad social,
    ''' 102 ISR), que la migración da de alta o liga a su clave SAT; de VeltaRix, los recibos importados y lo que
    ''' acumularon, para que cada importación empiece de cero y vuelva a migrar, la bitácora de importación, los
    ''' subsidios al empleo y la hoja del visor SAT cargada.
    ''' </summary>
    Private Shared ReadOnly Sembrado(,) As String = {
        {"dbTrabAcum_M", "clave_empresa = '001' AND anio = 2026"}, {"dbTrabAcum_B", "clave_empresa = '001' AND anio = 2026"},
        {"dbTrabAcum_A", "clave_empresa = '001' AND anio = 2026"}, {"dbENC49", "cve93 IN ('001', '101', '102')"},
        {"ReciboNomina_INV", "1 = 1"}, {"ComplementoNomina_INV", "1 = 1"}, {"PercepcionesNomina_INV", "1 = 1"}, {"DeduccionesNomina_INV", "1 = 1"},
        {"NominaXml_INV", "1 = 1"}, {"dbNorberiaAcum_M", "1 = 1"}, {"dbNorberiaAcum_B", "1 = 1"}, {"dbNorberiaAcum_A", "1 = 1"}, {"dbINVERTACUM_M", "1 = 1"},
        {"EmpleadosSubsidio", "1 = 1"}, {"BitacoraImportacion", "1 = 1"}, {"DetalleVisorSATNomina", "1 = 1"}, {"ConceptosVisorSat", "1 = 1"}}
    Private ReadOnly Guardado As New List(Of DataTable)

    Public Sub New(ByVal instalado As VeltaRixInstalado)
        ConectaSistema()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
        For i As Integer = 0 To Sembrado.GetUpperBound(0)
            Guardado.Add(Consulta(String.Format("SELECT * FROM {0} WHERE {1}", Sembrado(i, 0), Sembrado(i, 1))))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Using cn As New SqlConnection(Conexion)
            cn.Open()
            For i As Integer = 0 To Sembrado.GetUpperBound(0)
                Using borra As New SqlCommand(String.Format("DELETE FROM {0} WHERE {1}", Sembrado(i, 0), Sembrado(i, 1)), cn)
                    borra.ExecuteNonQuery()
                End Using
                Dim Columnas As List(Of DataColumn) = Guardado(i).Columns.Cast(Of DataColumn).ToList()
                For Each Renglon As DataRow In Guardado(i).Rows
                    Using alta As New SqlCommand(String.Format("INSERT INTO {0} ({1}) VALUES ({2})", Sembrado(i, 0), String.Join(", ", Columnas.Select(Function(c) c.ColumnName)),
                                                               String.Join(", ", Columnas.Select(Function(c) "@P" & c.Ordinal))), cn)
                        For Each c As DataColumn In Columnas
                            alta.Parameters.AddWithValue("@P" & c.Ordinal, Renglon(c))
                        Next
                        alta.ExecuteNonQuery()
                    End Using
                Next
            Next
        End Using
    End Sub

    Private Shared Function Consulta(ByVal sql As String, ByVal ParamArray valores() As Object) As DataTable
        Using cn As New SqlConnection(Conexion), da As New SqlDataAdapter(sql, cn)
            For i As Integer = 0 To valores.Length - 1
                da.SelectCommand.Parameters.AddWithValue("@P" & i, valores(i))
            Next
            Dim dt As New DataTable
            da.Fill(dt)
            Return dt
        End Using
    End Function

    ''' <summary>Origen XML con la carpeta dada (pantalla xINC100010) y corre Preparar y Complemento + Importar de
    ''' xINC120010; regresa los pasos que avisó el proceso.</summary>
    Private Shared Function Importa(ByVal carpeta As String, Optional ByVal Migra As Boolean = True) As List(Of CLS_BackgroundResponseInfo)
        Dim ConfigBAL As New CLS_NorberiaConfig_BAL
        Dim Config As CLS_NorberiaConfig_INFO = ConfigBAL.GetConfig
        Config.Origin = "XML"
        Config.TypeImport = "DETALLE"
        Config.InputPath = carpeta
        Config.MoveFile = False
        Config.ProcessAutomatic = False
        Config.Id = ConfigBAL.Save(Config)
        Dim Pasos As New List(Of CLS_BackgroundResponseInfo)
        Dim CallBack As New CLS_BackgroundCallBack
        AddHandler CallBack.GralCallBack, Sub(s, e) Pasos.Add(e.Response)
        Dim Importacion As New CLS_ImportNomiva_BAL With {.CallBack = CallBack}
        Importacion.ImportXMl()
        If Not Migra Then Return Pasos
        Importacion.ValidaReciboUNICO()
        Importacion.ExectStoredMigration()
        Return Pasos
    End Function

    '''<summary>Una copia de un recibo de prueba con otro UUID (terminación dada) y, si se da, otro régimen.</summary>
    Private Shared Sub Variante(ByVal carpeta As String, ByVal recibo As String, ByVal terminacion As String, Optional ByVal regimen As String = "02")
        Dim xml As String = File.ReadAllText(Path.Combine(Datos, recibo))
        xml = System.Text.RegularExpressions.Regex.Replace(xml, "6A1B2C3D-000\d-4E5F-8A9B-00000000000\d", "6A1B2C3D-" & terminacion & "-4E5F-8A9B-00000000" & terminacion)
        File.WriteAllText(Path.Combine(carpeta, "v" & terminacion & ".xml"), xml.Replace("TipoRegimen=""02""", "TipoRegimen=""" & regimen & """"))
    End Sub

    Private Shared Function CarpetaCon(ByVal ParamArray archivos() As String) As String
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), "veltarix_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(carpeta)
        For Each a As String In archivos
            File.Copy(Path.Combine(Datos, a), Path.Combine(carpeta, a))
        Next
        Return carpeta
    End Function

    <Fact>
    Public Sub VerificarTablas_CreaLosBooksYLosProcedimientosDeImportacion()
        Dim libros As DataTable = Consulta("SELECT B.DES_BLOQ, M.TAB_ENC FROM dbCONF_BLOQ B JOIN dbMAESTRA M ON M.CVE_BLOQ = B.CVE_BLOQ " &
                                          "WHERE B.DES_BLOQ IN ('ReciboNomina_INV', 'ComplementoNomina_INV', 'Meses', 'Tipos Nomina')")
        Assert.Equal(4, libros.Rows.Count)
        Assert.Equal("dbENC47", libros.Select("DES_BLOQ = 'Meses'")(0)("TAB_ENC").ToString, ignoreCase:=True)
        Assert.Equal("dbENC46", libros.Select("DES_BLOQ = 'Tipos Nomina'")(0)("TAB_ENC").ToString, ignoreCase:=True)
        Dim procedimientos As DataTable = Consulta("SELECT name FROM sys.procedures WHERE name IN ('usp_RPT_IMPORTNOMINAMAX', 'sp_processmigrate', 'usp_RPT_CALCULAVISORNOMINA')")
        Assert.Equal(3, procedimientos.Rows.Count)
        Assert.Equal(10, CInt(Consulta("SELECT COUNT(*) FROM ReglasConceptosVisor WHERE NUM_DOC > 0 AND NOT Condicion IS NULL").Rows(0)(0)))
    End Sub

    ''' <summary>Verificar tablas otra vez (la actualización de tablas de CHK_NORBERIA) conserva lo que la proyección guardó
    ''' en el tipo de contrato y el total de gratificación, que ya tienen su tipo.</summary>
    <Fact>
    Public Sub VerificarTablas_OtraVezConservaLaProyeccion()
        Consulta("INSERT INTO dbCALCULOPROYECCIONDET (TIPO_CONTRATO, TOTAL_GRATIFICACION) VALUES ('PLANTA', 1500); SELECT 1")
        Try
            Call New CLS_CHKVeltaRixBAL().ActualizaTablasCamposEspirit()
            Dim fila As DataRow = Consulta("SELECT TIPO_CONTRATO, TOTAL_GRATIFICACION FROM dbCALCULOPROYECCIONDET").Rows(0)
            Assert.Equal("PLANTA", fila("TIPO_CONTRATO").ToString)
            Assert.Equal(1500, CDbl(fila("TOTAL_GRATIFICACION")), 2)
        Finally
            Consulta("DELETE FROM dbCALCULOPROYECCIONDET; SELECT 1")
        End Try
    End Sub

    ''' <summary>Los dos recibos de nómina pasan a los books importados con sus totales, percepciones y deducciones.</summary>
    <Fact>
    Public Sub ImportacionXML_PasaLosRecibosALosBooksImportados()
        Dim pasos As List(Of CLS_BackgroundResponseInfo) = Importa(CarpetaCon("recibo_0001.xml", "recibo_0002.xml"))
        Assert.Contains(pasos, Function(p) p.StepCustom = "FINISHED")
        Dim recibos As DataTable = Consulta("SELECT R.ReceptorRFC, R.Total, C.NumEmpleado, C.TotalPercepciones, C.TotalDeducciones, R.NUM_DOC, C.NUM_DOC AS COMPLEMENTO " &
                                            "FROM ReciboNomina_INV R JOIN ComplementoNomina_INV C ON C.IdReciboNomina = R.NUM_DOC " &
                                            "WHERE R.UUID IN (@P0, @P1) ORDER BY C.NumEmpleado", "6A1B2C3D-0001-4E5F-8A9B-000000000001", "6A1B2C3D-0002-4E5F-8A9B-000000000002")
        Assert.Equal(2, recibos.Rows.Count)
        Assert.Equal("PELJ800101AB1", recibos.Rows(0)("ReceptorRFC").ToString)
        Assert.Equal(6595.47, CDbl(recibos.Rows(0)("Total")), 2)
        Assert.Equal(12757.5, CDbl(recibos.Rows(1)("TotalPercepciones")), 2)
        Assert.Equal(2014.07, CDbl(recibos.Rows(1)("TotalDeducciones")), 2)
        Dim isr As DataTable = Consulta("SELECT Importe FROM DeduccionesNomina_INV WHERE IdComplementoNomina = @P0 AND TipoDeduccion = '002'", recibos.Rows(1)("COMPLEMENTO"))
        Assert.Equal(1703.82, CDbl(isr.Rows(0)(0)), 2)
        Assert.Equal(2, CInt(Consulta("SELECT COUNT(*) FROM NominaXml_INV X JOIN ReciboNomina_INV R ON R.NUM_DOC = X.IdReciboNomina AND R.UUID = X.UUID " &
                                      "WHERE R.UUID IN (@P0, @P1)", "6A1B2C3D-0001-4E5F-8A9B-000000000001", "6A1B2C3D-0002-4E5F-8A9B-000000000002").Rows(0)(0)))
        Assert.Equal(0, CInt(Consulta("SELECT COUNT(*) FROM ReciboNomina").Rows(0)(0)))
    End Sub

    ''' <summary>
    ''' Un comprobante que no es de nómina y uno timbrado en modo de prueba (certificado del SAT que empieza en 2) no se
    ''' preparan: quedan en la bitácora de errores con su causa (la que muestra Preparar, antes de importar).
    ''' </summary>
    <Fact>
    Public Sub ImportacionXML_RechazaLoQueNoEsNominaYLoTimbradoEnPrueba()
        Dim carpeta As String = CarpetaCon()
        Dim nomina As String = File.ReadAllText(Path.Combine(Datos, "recibo_0001.xml"))
        File.WriteAllText(Path.Combine(carpeta, "factura.xml"), nomina.Replace("TipoDeComprobante=""N""", "TipoDeComprobante=""I""").Replace("000000000001", "00000000F001"))
        File.WriteAllText(Path.Combine(carpeta, "prueba.xml"), nomina.Replace("NoCertificadoSAT=""0000", "NoCertificadoSAT=""2000").Replace("000000000001", "00000000F002"))
        Dim pasos As List(Of CLS_BackgroundResponseInfo) = Nothing
        Avisos(Sub() pasos = Importa(carpeta, Migra:=False))
        Dim causas As DataTable = Consulta("SELECT NombreArchivo, Causa FROM dbLogsErrorNomina WHERE NombreArchivo IN ('factura.xml', 'prueba.xml') ORDER BY NombreArchivo")
        Assert.Equal("TipoComprobante", causas.Select("NombreArchivo = 'factura.xml'")(0)("Causa").ToString)
        Assert.Equal("Recino modo Prueba", causas.Select("NombreArchivo = 'prueba.xml'")(0)("Causa").ToString)
        Assert.Equal(0, CInt(Consulta("SELECT COUNT(*) FROM ReciboNomina WHERE UUID LIKE '%00000000F00%'").Rows(0)(0)))
    End Sub

    ''' <summary>
    ''' El visor SAT (xINC190010 calcula, xINC200010 muestra) del año 2026: sueldos 7,500 + 12,757.50, ISR 724.03 +
    ''' 1,703.82, seguridad social 180.50 + 310.25, todo en diciembre; los grupos suman sus conceptos.
    ''' </summary>
    <Fact>
    Public Sub VisorSAT_CalculaConceptosYTotalesDeLosRecibosImportados()
        Importa(CarpetaCon("recibo_0001.xml", "recibo_0002.xml"))
        Dim pasos As New List(Of String)
        Dim CallBack As New CLS_BackgroundCallBack
        AddHandler CallBack.GralCallBack, Sub(s, e) pasos.Add(e.Response.StepCustom & ":" & e.Response.MssgDet)
        Dim Visor As New CLS_VISORSATNOMINA_BAL With {.CallBack = CallBack}
        Visor.LoadDetalleVisorNomina(RFC, 2026)
        Assert.Contains("FIN:", pasos)
        Dim datos As DataTable = Visor.GetData(RFC, 2026)
        Dim total = Function(clave As Integer) CDbl(datos.Select("Clave = " & clave)(0)("Total"))
        Assert.Equal(20257.5, total(11), 2)
        Assert.Equal(20257.5, total(1), 2)
        Assert.Equal(2427.85, total(5), 2)
        Assert.Equal(490.75, total(21), 2)
        Assert.Equal(2918.6, total(2), 2)
        Assert.Equal(20257.5, total(51), 2)
        Assert.Equal(0, total(52), 2)
        Assert.Equal(2427.85, CDbl(datos.Select("Clave = 5")(0)("Diciembre")), 2)
        Assert.Equal(0, CDbl(datos.Select("Clave = 5")(0)("Noviembre")), 2)
    End Sub

    ''' <summary>Corre un paso de fondo de GarreVel y regresa los avisos que dio (su CallBack los recibe).</summary>
    Private Shared Function Pasos(ByVal paso As Action(Of CLS_BackgroundCallBack)) As List(Of CLS_BackgroundResponseInfo)
        Dim Avisados As New List(Of CLS_BackgroundResponseInfo)
        Dim CallBack As New CLS_BackgroundCallBack
        AddHandler CallBack.GralCallBack, Sub(s, e) Avisados.Add(e.Response)
        paso(CallBack)
        Return Avisados
    End Function

    ''' <summary>Sustituir Meses + Importar de xINC140010: la hoja ya preparada reemplaza esos meses.</summary>
    Private Shared Function SustituyeMeses(ByVal ByRFC As Boolean) As List(Of CLS_BackgroundResponseInfo)
        Return Pasos(Sub(cb)
                         Dim Importa As New CLS_ImportCatalogoNomina_BAL With {.CallBack = cb}
                         Assert.True(Importa.SustituirAcum())
                         Importa.ExectStoredMigration(ByRFC, False)
                     End Sub)
    End Function

    ''' <summary>
    ''' Acumulados (VeltaRix AAE 0, AAG, AAH): la importación de los XML acumula lo timbrado por trabajador y concepto
    ''' (Norberia); la hoja de acumulados de nómina de la empresa 001 (tests/data/veltarix/acumulados_2026.xlsx, trabajador
    ''' 0002, diciembre) se prepara sin errores y sustituye ese mes; la confronta de diciembre da diferencia cero en
    ''' 0002 y, en 0001 (sueldo de 15,200 en los acumulados de nómina sembrados), lo que falta por timbrar.
    ''' </summary>
    <Fact>
    Public Sub Acumulados_ImportaLaHojaYConfrontaConLoTimbrado()
        Importa(CarpetaCon("recibo_0001.xml", "recibo_0002.xml"))
        Dim Norberia As DataTable = New CLS_AcumuladosMensualBAL().GetAcum("0002", "001", 2026, "NORBERIA")
        Assert.Equal(1703.82, CDbl(Norberia.Select("CLAVE_CONCEPTO = '102'")(0)("Diciembre")), 2)
        Dim Prepara = Pasos(Sub(cb) Call New CLS_ImportCatalogoNomina_BAL().Prepare(cb, Path.Combine(Datos, "acumulados_2026.xlsx"), False, Nothing))
        Dim Preparada = Prepara.Find(Function(p) p.StepCustom = "FINISHED")
        Assert.True(Preparada IsNot Nothing, String.Join("; ", Prepara.Select(Function(p) p.StepCustom & ":" & p.MssgError)))
        Assert.Equal(0, Preparada.TableValue.Rows.Count)
        Assert.Contains(SustituyeMeses(False), Function(p) p.StepCustom = "FINISHED")
        Assert.Equal(12757.5, CDbl(Consulta("SELECT Anual FROM dbTrabAcum_A WHERE CLAVE_TRABAJADOR = '0002' AND clave_empresa = '001' AND anio = 2026 AND CLAVE_CONCEPTO = '001'").Rows(0)(0)), 2)
        Dim Confronta As DataTable = New CLS_AcumuladosMensualBAL().ConfrontaInvertvsNomina("001", "2026", "Diciembre", New Dictionary(Of String, String) From {{"P", "'001'"}}, False)
        Dim Renglon = Function(trabajador As String) Confronta.Select(String.Format("CLAVE_TRABAJADOR = '{0}'", trabajador))(0)
        Assert.Equal(12757.5, CDbl(Renglon("0002")("NOMINA")), 2)
        Assert.Equal(0, CDbl(Renglon("0002")("DIFERENCIA")), 2)
        Assert.Equal(7500, CDbl(Renglon("0001")("NORBERIA")), 2)
        Assert.Equal(-7700, CDbl(Renglon("0001")("DIFERENCIA")), 2)
    End Sub

    ''' <summary>
    ''' Migración Espirit - VeltaRix (AAR, xINC260010 y su paso a xINC140010): con el proyecto Espirit 1 de Projects.xml
    ''' (la misma base) trae los acumulados mensuales de noviembre y diciembre del trabajador 0001 de la empresa
    ''' EPR010101AB1 y los importa (Forzar, Sustituir Meses) a los acumulados de nómina: quedan los mismos importes.
    ''' </summary>
    <Fact>
    Public Sub MigracionEspirit_TraeLosAcumuladosDelProyectoYLosImporta()
        Dim Proyectos As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Projects.xml")
        If Not File.Exists(Proyectos) Then
            File.WriteAllText(Proyectos, "<ArrayOfCLS_ProjectInfo><CLS_ProjectInfo><Id>1</Id><ConfigurationName>SISTEMA</ConfigurationName></CLS_ProjectInfo></ArrayOfCLS_ProjectInfo>")
        End If
        Dim ConfigBAL As New CLS_NorberiaConfig_BAL
        Dim Config As CLS_NorberiaConfig_INFO = ConfigBAL.GetConfig
        Config.IdProyectoEspirit = "1"
        ConfigBAL.Save(Config)
        Dim Antes As Double = CDbl(Consulta("SELECT Diciembre FROM dbTrabAcum_M WHERE CLAVE_TRABAJADOR = '0001' AND clave_empresa = '001' AND anio = 2026 AND CLAVE_CONCEPTO = '501'").Rows(0)(0))
        Dim Hoja As DataTable = New MigrateEspirit_BAL().GetAcumuladosEmpresa(RFC, 2026, "0001", "Noviembre,Diciembre")
        Dim Isr As DataRow = Hoja.Select("CLAVE_CONCEPTO = '501'")(0)
        Assert.Equal("EPR010101AB1", Isr("EMPRESA").ToString)
        Assert.Equal(Antes, CDbl(Isr("DICIEMBRE")), 2)
        Assert.Equal(0, CDbl(Isr("ENERO")), 2)
        Dim Prepara = Pasos(Sub(cb) Call New CLS_ImportCatalogoNomina_BAL().Prepare(cb, "", True, Hoja))
        Assert.Contains(Prepara, Function(p) p.StepCustom = "FINISHED")
        Assert.Contains(SustituyeMeses(True), Function(p) p.StepCustom = "FINISHED")
        Assert.Equal(Antes, CDbl(Consulta("SELECT Diciembre FROM dbTrabAcum_M WHERE CLAVE_TRABAJADOR = '0001' AND clave_empresa = '001' AND anio = 2026 AND CLAVE_CONCEPTO = '501'").Rows(0)(0)), 2)
    End Sub

    ''' <summary>Consulta anual (AAM, xINC210010) del 2026: dos trabajadores; nómina = percepciones de la regla 51 menos
    ''' el ISR de la regla 5 (20,257.50 - 2,427.85).</summary>
    <Fact>
    Public Sub ConsultaAnual_TrabajadoresNominaEISR()
        Importa(CarpetaCon("recibo_0001.xml", "recibo_0002.xml"))
        Dim Visor As New CLS_VISORSATNOMINA_BAL
        Assert.Equal(2, Visor.GetNumTrab(RFC, 2026))
        Assert.Equal(17829.65D, Visor.GetTotalNomina(RFC, 2026))
        Assert.Equal(2427.85D, Visor.GetISR(RFC, 2026))
    End Sub

    ''' <summary>Consulta mensual (AAN, xINC220010): doce meses, lo de diciembre en diciembre (usa las reglas 5 y 8).</summary>
    <Fact>
    Public Sub ConsultaMensual_TotalesPorMes()
        Importa(CarpetaCon("recibo_0001.xml", "recibo_0002.xml"))
        Dim Avisados = Pasos(Sub(cb) Call New CLS_VISORSATNOMINA_BAL().GetTotalNominaMesual(cb, RFC, 2026))
        Dim Meses As DataTable = CType(Avisados.Find(Function(p) p.StepCustom = "LOADDATA").Obj, DataTable)
        Assert.Equal(12, Meses.Rows.Count)
        Assert.Equal(17829.65, CDbl(Meses.Rows(11)("TotalNomina")), 2)
        Assert.Equal(2427.85, CDbl(Meses.Rows(11)("TotalISR")), 2)
        Assert.Equal(0, CDbl(Meses.Rows(10)("TotalNomina")), 2)
    End Sub

    ''' <summary>Recibos mal timbrados (AAO, xINC230010): un recibo de asimilados (régimen 09) con sueldo y seguridad social,
    ''' que el catálogo RegimenDeduPerc sólo admite en los regímenes 02 y 13; los de régimen 02 pasan.</summary>
    <Fact>
    Public Sub RecibosMalTimbrados_ConceptoQueElRegimenNoAdmite()
        Dim carpeta As String = CarpetaCon("recibo_0001.xml")
        Variante(carpeta, "recibo_0001.xml", "0009", "09")
        Importa(carpeta)
        Dim Avisados = Pasos(Sub(cb) Call New CLS_RegimenDeduPerc_BAL().GetValidaXML(cb, RFC, 2026))
        Dim Malos As DataTable = Avisados.Find(Function(p) p.StepCustom = "LOADDATA").TableValue
        Assert.Equal(2, Malos.Rows.Count)
        Assert.All(Malos.Rows.Cast(Of DataRow), Sub(r) Assert.Equal("09", r("Regimen").ToString))
        Assert.Equal("6A1B2C3D-0009-4E5F-8A9B-000000000009", Malos.Rows(0)("UUID").ToString)
        Assert.Equal("0001", Malos.Rows(0)("NUMTRAB").ToString)
    End Sub

    ''' <summary>Totales por clave SAT (AAP, xINC250010) e impuestos por mes (AAS, xINC290010) del 2026.</summary>
    <Fact>
    Public Sub TotalesCatalogoSatEImpuestos_DeLosRecibosImportados()
        Importa(CarpetaCon("recibo_0001.xml", "recibo_0002.xml"))
        Dim Reporte As New CLS_ReporteNominaBAL
        Dim Catalogo As DataTable = Pasos(Sub(cb) Reporte.GetImportCatalog(cb, RFC, 2026)).Find(Function(p) p.StepCustom = "LOADDATA").TableValue
        Assert.Equal(20257.5, CDbl(Catalogo.Select("Tipo = 'P' AND ClaveSat = '001'")(0)("TotalImporte")), 2)
        Assert.Equal(2427.85, CDbl(Catalogo.Select("Tipo = 'D' AND ClaveSat = '002'")(0)("TotalImporte")), 2)
        Dim Impuestos As DataTable = Pasos(Sub(cb) Reporte.GetImpuestos(cb, RFC, 2026, False)).Find(Function(p) p.StepCustom = "LOADDATA").TableValue
        Assert.Equal("DICIEMBRE", Impuestos.Rows(0)("MES").ToString)
        Assert.Equal(20257.5, CDbl(Impuestos.Rows(0)("PERC")), 2)
        Assert.Equal(2427.85, CDbl(Impuestos.Rows(0)("IMP1")), 2)
    End Sub

    ''' <summary>Subsidio al empleo por trabajador (AAQ, xINC270010): el subsidio del SAT de diciembre del trabajador 0001
    ''' junto a su recibo, con la descripción del régimen 02 (TipoRegimenDeduPerc).</summary>
    <Fact>
    Public Sub SubsidioEmpleado_JuntoASuRecibo()
        Importa(CarpetaCon("recibo_0001.xml", "recibo_0002.xml"))
        LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook("EmpleadosSubsidio", New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues) From {
            New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("RFCEmisor", RFC), New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("RFCReceptor", "PELJ800101AB1"),
            New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("Ejercicio", "2026"), New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("Periodo", "12"),
            New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("MontosPe", "250.00")}, Nothing, Conexion)
        Dim Subsidios As DataTable = Pasos(Sub(cb) Call New CLS_EmpleadosSubsidio_BAL().GetImportSubsidio(cb, RFC, 2026)).Find(Function(p) p.StepCustom = "LOADDATA").TableValue
        Assert.Equal(1, Subsidios.Rows.Count)
        Assert.Equal("0001", Subsidios.Rows(0)("NumEmpleado").ToString)
        Assert.StartsWith("Sueldos", Subsidios.Rows(0)("Descripcion").ToString)
    End Sub

    ''' <summary>Reporte de conceptos por catálogo de nómina (AAU, xINC310010) de diciembre: un renglón por concepto y recibo.</summary>
    <Fact>
    Public Sub ReporteCatalogoNomina_ConceptosDelPeriodo()
        Importa(CarpetaCon("recibo_0001.xml", "recibo_0002.xml"))
        Dim Avisados = Pasos(Sub(cb) Call New CLS_ReporteNominaBAL().GetCatalogoSatORCatalogoN(cb, RFC, New Date(2026, 12, 1), New Date(2026, 12, 31), 0))
        Dim Conceptos As DataTable = Avisados.Find(Function(p) p.StepCustom = "LOADDATA").TableValue
        Assert.Equal(6, Conceptos.Rows.Count)
        Assert.Equal(1703.82, CDbl(Conceptos.Select("numempleado = '0002' AND clave = '102'")(0)("importe")), 2)
    End Sub

    ''' <summary>Reglas del visor (AEC con la hoja, AEA las lista): la hoja reemplaza las reglas; la 8 (ajuste de ISR) está.</summary>
    <Fact>
    Public Sub ReglasVisor_LaHojaReemplazaLasReglas()
        Dim Hoja As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "020_GarreVel", "src", "Resources", "CatConceptosVisorSat.xlsx")
        Dim Reglas As New ReglasConceptosVisor_BAL
        Reglas.UpDateCatConceptVisorSAt(Hoja)
        Dim Todas As DataTable = Reglas.All()
        Assert.Equal(14, Todas.Rows.Count)
        Assert.Equal("101", Reglas.GetEntity("8").Condicion)
    End Sub

    ''' <summary>Recibos duplicados (AEB, xINC340010): otro UUID del mismo trabajador, tipo de nómina y periodo.</summary>
    <Fact>
    Public Sub RecibosDuplicados_MismoTrabajadorYPeriodo()
        Dim carpeta As String = CarpetaCon("recibo_0001.xml", "recibo_0002.xml")
        Variante(carpeta, "recibo_0001.xml", "0005")
        Importa(carpeta)
        Dim Recibos As New CLS_ReciboNomina_BAL
        Dim Duplicados As DataTable = Pasos(Sub(cb)
                                               Recibos.CallBack = cb
                                               Recibos.GetRecibosDuplicados(2026, RFC, False)
                                           End Sub).Find(Function(p) p.StepCustom = "FINISHED").TableValue
        Assert.Equal(2, Duplicados.Rows.Count)
        Assert.All(Duplicados.Rows.Cast(Of DataRow), Sub(r) Assert.Equal("0001", r("NumEmpleado").ToString))
    End Sub

    ''' <summary>Sólo impuestos (AED, xINC350010) de diciembre: ISR por recibo.</summary>
    <Fact>
    Public Sub SoloImpuestos_IsrPorRecibo()
        Importa(CarpetaCon("recibo_0001.xml", "recibo_0002.xml"))
        Dim Recibos As New CLS_ReciboNomina_BAL
        Dim Impuestos As DataTable = Pasos(Sub(cb)
                                              Recibos.CallBack = cb
                                              Recibos.GetOnlyImpuestos(2026, 12, RFC)
                                          End Sub).Find(Function(p) p.StepCustom = "LOADDATA").TableValue
        Assert.Equal(2, Impuestos.Rows.Count)
        Assert.Equal(1703.82, CDbl(Impuestos.Select("NumEmpleado = '0002'")(0)("ISR")), 2)
    End Sub

    ''' <summary>Importación por lotes (AEE, xINC360010): tras una carga inicial terminada, los XML de la carpeta pasan en
    ''' un lote a los books importados (carga ordinaria) y la bitácora lo registra.</summary>
    <Fact>
    Public Sub ImportacionPorLotes_PasaLaCarpetaALosBooksImportados()
        Importa(CarpetaCon("recibo_0001.xml"))
        Dim Bitacora As New CLS_BitacoraImportacion_BAL
        Bitacora.Save(New CLS_BitacoraImportacion_INFO With {.UsuarioLogin = "ADMIN", .Origen = "XML", .Fecha = Date.Now, .Proceso = "Manual", .TipoImportacion = "CI", .Estatus = "OK", .Anio = 2026, .Meses = "12"})
        Dim ConfigBAL As New CLS_NorberiaConfig_BAL
        Dim Config As CLS_NorberiaConfig_INFO = ConfigBAL.GetConfig
        Config.OutputPath = CarpetaCon()
        ConfigBAL.Save(Config)
        Dim Lotes = Pasos(Sub(cb)
                              Dim Lote As New ImportacionM With {.CallBack = cb}
                              Lote.ImportXML(CarpetaCon("recibo_0002.xml"), Guid.NewGuid.ToString)
                          End Sub)
        Assert.Contains(Lotes, Function(p) p.StepCustom = "END")
        Assert.Equal(1, CInt(Consulta("SELECT COUNT(*) FROM ReciboNomina_INV WHERE UUID = @P0", "6A1B2C3D-0002-4E5F-8A9B-000000000002").Rows(0)(0)))
        Assert.Equal(1, CInt(Consulta("SELECT COUNT(*) FROM BitacoraImportacion WHERE TipoImportacion = 'CO'").Rows(0)(0)))
    End Sub

    ''' <summary>El menú principal (VeltaRix.exe sin clave, xINM100010) muestra, tras sus páginas, la cinta que los
    ''' verificadores escriben en dbRIBBON (la de Espirit, p. ej.): una página por grupo y un botón por opción del menú que
    ''' abre un programa. La prueba da de alta su página con una opción de CAPTURAS con las clases de los verificadores; el
    ''' renglón escribe el programa en otras mayúsculas (capturas.EXE) y su botón inicia bin/CAPTURAS.exe, que se cierra aquí.</summary>
    <Fact>
    Public Sub MenuPrincipal_MuestraLaCintaDeLosModulos()
        Dim Cinta As New LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration
        Try
            Call New LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_MENU().CreateMenuOption(0, "PRUEBA OPCION", "PRUEBA OPCION", "EXE", "capturas.EXE", "&USR &PASS 30", Nothing, "", "PRUEBA")
            Cinta.RibbonAddItems(Cinta.RibbonAddGroup(Cinta.RibbonAddPage("PRUEBA CINTA", "PRUEBA"), 0, "PRUEBA GRUPO", "PRUEBA"), New List(Of String) From {"PRUEBA OPCION"}, "PRUEBA")
            Dim Textos As New List(Of String)
            Dim Mensajes As List(Of String) = Avisos(Sub()
                                                         Using frm As New VeltaRix.Forms.xINM100010
                                                             frm.Show()
                                                             Dim Barra As ToolStrip = frm.Controls.OfType(Of DevExpress.XtraBars.Ribbon.RibbonControl)().Single()
                                                             Textos.AddRange(Barra.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
                                                             Barra.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = "PRUEBA OPCION").PerformClick()
                                                             frm.Close()
                                                         End Using
                                                     End Sub)
            Dim Capturas As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CAPTURAS.exe") & vbNullChar
            Dim Iniciado As Process = Process.GetProcesses().FirstOrDefault(Function(p) LineaDeOrden(p.Id).Contains(Capturas))
            If Iniciado IsNot Nothing Then Iniciado.Kill()
            Assert.True(Mensajes.Count = 0, String.Join(" | ", Mensajes))
            Assert.NotNull(Iniciado)
            Assert.Contains("PRUEBA OPCION", Textos)
            Assert.True(Textos.IndexOf("Otros") < Textos.IndexOf("PRUEBA CINTA") AndAlso Textos.IndexOf("PRUEBA CINTA") < Textos.IndexOf("PRUEBA OPCION"), String.Join(" | ", Textos))
        Finally
            Consulta("DELETE FROM estuder.dbRIBBON WHERE PROGRAMCODE = 'PRUEBA'; DELETE FROM estuder.dbMENU WHERE PROGRAMCODE = 'PRUEBA'; SELECT 1")
        End Try
    End Sub

    ''' <summary>La línea de orden de un proceso (/proc, argumentos separados por NUL); vacía si ya terminó.</summary>
    Private Shared Function LineaDeOrden(ByVal Id As Integer) As String
        Try
            Return File.ReadAllText("/proc/" & Id & "/cmdline")
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>Carga Excel Visor SAT (AAJ, xINC180010): la hoja del visor del SAT (tests/data/veltarix/visor_sat_2026.xlsx)
    ''' queda en el visor junto al cálculo de la nómina, sin diferencia en sueldos de diciembre.</summary>
    <Fact>
    Public Sub CargaExcelVisorSat_QuedaJuntoALaNomina()
        Importa(CarpetaCon("recibo_0001.xml", "recibo_0002.xml"))
        Dim Visor As New CLS_VISORSATNOMINA_BAL With {.CallBack = New CLS_BackgroundCallBack}
        Visor.LoadDetalleVisorNomina(RFC, 2026)
        Visor.GetDataExcel(Path.Combine(Datos, "visor_sat_2026.xlsx"))
        Dim Sueldos As DataRow = Visor.GetData(RFC, 2026).Select("Clave = 11")(0)
        Assert.Equal(20257.5, CDbl(Sueldos("Diciembre_SAT")), 2)
        Assert.Equal(0, CDbl(Sueldos("Diciembre_DIF")), 2)
    End Sub

    ''' <summary>Los books que instala CHK_NORBERIA nombran cada columna una vez: en Períodos, txt270 es la Descripcion y
    ''' txt271 el Status; clave_empresa de Acumulados Mensual_TMP no se repite.</summary>
    <Fact>
    Public Sub Instalacion_CadaCampoDeLosBooksEnSuPropiaColumna()
        Dim Campos As DataTable = Consulta("SELECT d.desc_doc, g.nom_col, g.dato_gen FROM dbCONF_DOC d JOIN dbDOC_GRL g ON g.cve_doc = d.cve_doc " &
                                           "WHERE d.desc_doc IN (@P0, @P1) ORDER BY g.nom_col", "Períodos", "Acumulados Mensual_TMP")
        Dim Periodos = Campos.Select("desc_doc = 'Períodos' AND nom_col IN ('txt270', 'txt271')").Select(Function(r) r("nom_col") & " " & r("dato_gen"))
        Assert.Equal({"txt270 Descripcion", "txt271 Status"}, Periodos.ToArray())
        Assert.Single(Campos.Select("desc_doc = 'Acumulados Mensual_TMP' AND nom_col = 'clave_empresa'"))
    End Sub

End Class
