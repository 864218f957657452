Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports ClosedXML.Excel
Imports IndexPDFCore.BussinesLayer
Imports IndexPDFCore.EntityObject
Imports LORVAVEX.PROCNASA.BackgroundTask

''' <summary>
''' IndexPDF (055/056): la verificación de sus books (clave CHK), la configuración de un registro patronal (BAA) y la
''' importación de los acuses IDSE en PDF de su carpeta de entrada (CAA) con el PDF de prueba de tests/data/indexpdf
''' (registro Y1234567890, dos movimientos de reingreso); la consulta de los acuses importados (DAA), la importación de
''' las hojas del IMSS que arma la prueba (GAA: EMA, EBA, SUA mensual y bimestral, créditos Infonavit) y sus confrontas (HAA).
''' </summary>
Public Class INDEXPDF_Tests

    Private Const Registro As String = "Y1234567890"
    Private Shared ReadOnly Pdf As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "tests", "data", "indexpdf", "IDSE_Y1234567890_9876543.pdf")

    Public Sub New()
        ConectaSistema()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
        LORVAVEX.PROCNASA.GLOBAL.gUsuario = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_("ADMIN")
        LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        Call New CHK_BAL().ExecuteAssemblyBookStructure()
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

    ''' <summary>Copia del PDF de prueba con otro folio (mismo largo: el PDF no cambia de tamaño) en la carpeta dada.</summary>
    Private Shared Function CopiaConFolio(ByVal carpeta As String, ByVal folio As String) As String
        Dim bytes As Byte() = File.ReadAllBytes(Pdf)
        Dim texto As String = Encoding.GetEncoding(1252).GetString(bytes).Replace("(9876543)", "(" & folio & ")")
        Dim destino As String = Path.Combine(carpeta, "IDSE_" & folio & ".pdf")
        File.WriteAllBytes(destino, Encoding.GetEncoding(1252).GetBytes(texto))
        Return destino
    End Function

    ''' <summary>Configura el registro patronal con carpetas nuevas de entrada y salida (pantalla BAA).</summary>
    Private Shared Function Configura() As String()
        Dim entrada As String = Path.Combine(Path.GetTempPath(), "idse_in_" & Guid.NewGuid.ToString("N"))
        Dim salida As String = entrada.Replace("idse_in_", "idse_out_")
        Directory.CreateDirectory(entrada)
        Directory.CreateDirectory(salida)
        Consulta("DELETE FROM gConfig WHERE RegistroPatronal = @P0; SELECT 1", Registro)
        Call New CLS_Config_BAL().Save(New CLS_Config_INFO With {.EmployerRegistry = Registro, .DirectoryIn = entrada, .DirectoryOut = salida})
        Return {entrada, salida}
    End Function

    ''' <summary>El acuse queda en el book IndexPDF con su encabezado (la razón social, entre sus dos marcas) y sus dos
    ''' movimientos, y el PDF pasa a Procesados\202612 de la carpeta de salida.</summary>
    <Fact>
    Public Sub ImportacionPDF_IndexaElAcuseIDSEYMueveElArchivo()
        Dim carpetas As String() = Configura()
        Dim folio As String = (1000000 + New Random().Next(8999999)).ToString
        Dim archivo As String = CopiaConFolio(carpetas(0), folio)
        Dim pasos As New List(Of String)
        Dim CallBack As New CLS_BackgroundCallBack
        AddHandler CallBack.GralCallBack, Sub(s, e) pasos.Add(e.Response.StepCustom & ":" & e.Response.StrValue)
        Call New CLS_Process_BAL().ProcessDataIDSE(CallBack, Nothing)
        Assert.Contains("FINISHED:", pasos)
        Dim acuse As DataTable = Consulta("SELECT CVE_ENC, NumeroDeLote, RFCPatron, RegistroPatrona, FechaLote, TotalIMSS, Razonsocial FROM gIndexPDF WHERE NumeroDeFolio = @P0", folio)
        Assert.Equal(1, acuse.Rows.Count)
        Assert.Equal("EPR010101AB1", acuse.Rows(0)("RFCPatron").ToString)
        Assert.Equal("EMPRESA DE PRUEBAS SA DE CV", acuse.Rows(0)("Razonsocial").ToString)
        Assert.Equal(New DateTime(2026, 12, 15), CDate(acuse.Rows(0)("FechaLote")))
        Assert.Equal(2, CDbl(acuse.Rows(0)("TotalIMSS")))
        Dim movimientos As DataTable = Consulta("SELECT NSS, SalarioBase, TipoMovimiento FROM gIndexPDFdet WHERE CVE_ENC = @P0 ORDER BY NSS", acuse.Rows(0)("CVE_ENC"))
        Assert.Equal(2, movimientos.Rows.Count)
        Assert.Equal("12345678901", movimientos.Rows(0)("NSS").ToString)
        Assert.Equal(889.18, CDbl(movimientos.Rows(1)("SalarioBase")), 2)
        Assert.False(File.Exists(archivo))
        Assert.True(File.Exists(Path.Combine(carpetas(1), "Procesados", "202612", Path.GetFileName(archivo))))
    End Sub

    ''' <summary>Un PDF que no es acuse del IMSS, uno de un registro patronal sin configurar y uno ya importado no se
    ''' indexan: la importación regresa la causa.</summary>
    <Fact>
    Public Sub ImportacionPDF_RechazaLoQueNoEsAcuseLoNoConfiguradoYLoRepetido()
        Dim carpetas As String() = Configura()
        Dim Importa As New CLS_Import_BAL
        Dim otro As String = Path.Combine(carpetas(0), "otro.pdf")
        File.WriteAllBytes(otro, Encoding.GetEncoding(1252).GetBytes(Encoding.GetEncoding(1252).GetString(File.ReadAllBytes(Pdf)).Replace("(INSTITUTO MEXICANO DEL SEGURO SOCIAL)", "(INSTITUTO MEXICANO DEL SEGURO SOCIA_)")))
        Assert.Equal("Archivo no valido para importar", Importa.ImportPDF(New FileInfo(otro)))
        Dim folio As String = (1000000 + New Random().Next(8999999)).ToString
        Dim archivo As String = CopiaConFolio(carpetas(0), folio)
        Consulta("DELETE FROM gConfig WHERE RegistroPatronal = @P0; SELECT 1", Registro)
        Assert.Equal("Registro Patronal no configurado", Importa.ImportPDF(New FileInfo(archivo)))
        Configura()
        Assert.Equal("", Importa.ImportPDF(New FileInfo(CopiaConFolio(carpetas(0), folio))))
        Assert.Equal("Registro ya se tiene en la base de datos", Importa.ImportPDF(New FileInfo(CopiaConFolio(carpetas(0), folio))))
    End Sub

    ''' <summary>Los empleados importados (DAA): los acuses del registro por fecha de lote y, del elegido, sus movimientos
    ''' como origen del reporte IDSEPDF (TMPI\data.xml).</summary>
    <Fact>
    Public Sub EmpleadosImportados_AcusesPorFechaYMovimientosDelReporte()
        Dim carpetas As String() = Configura()
        Dim folio As String = (1000000 + New Random().Next(8999999)).ToString
        Assert.Equal("", New CLS_Import_BAL().ImportPDF(New FileInfo(CopiaConFolio(carpetas(0), folio))))
        Dim acuses As DataTable = New CLS_IndexPDF_BAL().GetImportOfDate(New DateTime(2026, 12, 15), New DateTime(2026, 12, 15), Registro)
        Dim acuse As DataRow = acuses.Select(String.Format("NumeroDeFolio = '{0}'", folio)).Single
        Assert.Empty(New CLS_IndexPDF_BAL().GetImportOfDate(New DateTime(2026, 12, 16), New DateTime(2026, 12, 31), Registro).Rows)
        Dim reporte As DataSet = New LoadCrystal().GetReportDataSource(CInt(acuse("CVE_ENC")))
        Assert.Equal("BookHeader", reporte.Tables(0).TableName)
        Assert.Equal({"12345678901", "12345678902"}, reporte.Tables(0).AsEnumerable.Select(Function(r) r("NSS").ToString).OrderBy(Function(n) n).ToArray)
        Assert.Contains(folio, File.ReadAllText(Path.Combine("TMPI", "data.xml")))
    End Sub

    ''' <summary>EMA (movimientos en la segunda hoja) o EBA (en la tercera) de diciembre de 2022 del registro dado: la
    ''' portada lleva el periodo y el registro en la segunda columna.</summary>
    Private Shared Function LibroIMSS(ByVal carpeta As String, ByVal registroHoja As String, ByVal hojaDetalle As Integer, ByVal encabezados As String(), ByVal ParamArray filas()() As Object) As String
        Dim archivo As String = Path.Combine(carpeta, String.Format("IMSS{0}_202212.xls", hojaDetalle))
        Using libro As New XLWorkbook
            Dim portada As IXLWorksheet = libro.Worksheets.Add("Portada")
            Dim textos As String() = {"EMISION DEL IMSS", "Instituto", "Empresa", "Emision", "Periodo", "Registro"}
            For i As Integer = 0 To textos.Length - 1
                portada.Cell(i + 1, 1).Value = textos(i)
            Next
            portada.Cell(5, 2).Value = "12/2022"
            portada.Cell(6, 2).Value = registroHoja
            If hojaDetalle = 2 Then libro.Worksheets.Add("Resumen").Cell(1, 1).Value = "Resumen"
            Renglones(libro.Worksheets.Add("Movimientos"), "Movimientos del periodo", encabezados, filas)
            Guarda(libro, archivo)
        End Using
        Return archivo
    End Function

    ''' <summary>EMA: Juan con alta y una modificación (tipo 7) que suman 31 días, Ana y Luis (sólo en la EMA).</summary>
    Private Shared Function LibroEMA(ByVal carpeta As String, ByVal registroHoja As String) As String
        Return LibroIMSS(carpeta, registroHoja, 1,
                  {"NSS", "Nombre", "Origen del Movimiento", "Tipo del Movimiento", "Fecha del Movimiento", "Dias", "Salario Diario", "Cuota Fija", "Excedente Patronal", "Excedente Obrero",
                   "Prestaciones en Dinero Patronal", "Prestaciones en Dinero Obrero", "Gastos Medicos y Pensionados Patronal", "Gastos Medicos y Pensionados Obrero", "Riesgos de Trabajo",
                   "Invalidez y Vida Patronal", "Invalidez y Vida Obrero", "Guarderias y Prestaciones Sociales", "Total"},
                  {"12345678901", "PEREZ LOPEZ JUAN", 1, 7, "16/DIC/2022", 16, 500, 50, 5, 2.5, 3.5, 1.5, 4, 1, 2, 3, 2, 2.5, 77},
                  {"12345678901", "PEREZ LOPEZ JUAN", 1, 1, "01/DIC/2022", 15, 450, 50, 5, 2.5, 3.5, 1.5, 4, 1, 2, 3, 2, 2.5, 77},
                  {"23456789012", "GARCIA RUIZ ANA", 1, 1, "01/DIC/2022", 31, 400, 80, 8, 4, 5, 3, 6, 2, 3, 5, 3, 4, 123},
                  {"34567890123", "SOTO DIAZ LUIS", 1, 1, "10/DIC/2022", 22, 300, 40, 0, 0, 2, 1, 3, 1, 1, 2, 1, 2, 53})
    End Function

    ''' <summary>EBA: Juan con su crédito Infonavit (10 dígitos) y su amortización, Ana y Luis (sólo en la EBA), y los
    ''' movimientos que se pidan además.</summary>
    Private Shared Function LibroEBA(ByVal carpeta As String, ByVal ParamArray otros()() As Object) As String
        Return LibroIMSS(carpeta, Registro, 2,
                  {"NSS", "Nombre", "Origen del Movimiento", "Tipo del Movimiento", "Fecha del Movimiento", "Dias", "Salario Diario", "Retiro", "Cesantia en Edad Avanzada y Vejez Patronal",
                   "Cesantia en Edad Avanzada y Vejez Obrero", "Subtotal RCV", "Aportacion Patronal", "Tipo de Descuento", "Valor de Descuento", "Numero de Credito", "Amortizacion", "Subtotal Infonavit", "Total"},
                  New Object()() {
                  New Object() {"12345678901", "PEREZ LOPEZ JUAN", 1, 1, "01/DIC/2022", 61, 500, 20, 30, 10, 60, 25, "1", 40, "1234567890", 40, 65, 125},
                  New Object() {"23456789012", "GARCIA RUIZ ANA", 1, 1, "01/DIC/2022", 61, 400, 16, 24, 8, 48, 20, "", 0, "", 0, 20, 68},
                  New Object() {"34567890123", "SOTO DIAZ LUIS", 1, 1, "10/DIC/2022", 22, 300, 6, 9, 3, 18, 7, "", 0, "", 0, 7, 25}}.Concat(otros).ToArray)
    End Function

    ''' <summary>SUA de diciembre de 2022: movimientos, trabajadores (encabezados en su segundo renglón) y datos del
    ''' registro.</summary>
    Private Shared Function LibroSUA(ByVal carpeta As String, ByVal encabezados As String(), ByVal ParamArray filas()() As Object) As String
        Dim archivo As String = Path.Combine(carpeta, String.Format("SUA{0}_202212.xls", encabezados.Length))
        Using libro As New XLWorkbook
            libro.Worksheets.Add("Portada").Cell(1, 1).Value = "SISTEMA UNICO DE AUTODETERMINACION"
            libro.Worksheets.Add("Resumen").Cell(1, 1).Value = "Resumen"
            Renglones(libro.Worksheets.Add("Movimientos"), "Movimientos", {"NSS", "Fecha de movimiento"}, {"12345678901", "12/16/2022"})
            Renglones(libro.Worksheets.Add("Trabajadores"), "Trabajadores", encabezados, filas)
            Renglones(libro.Worksheets.Add("Datos"), "", {"Registro Patronal", "Periodo"}, {Registro, "202212"})
            Guarda(libro, archivo)
        End Using
        Return archivo
    End Function

    ''' <summary>SUA mensual: Juan cuadra con la EMA, Ana tiene otro salario y Marta sólo está en el SUA.</summary>
    Private Shared Function LibroSUAM(ByVal carpeta As String) As String
        Return LibroSUA(carpeta, {"Numero de Afiliacion", "Nombre Trabajador", "Numero de Movimientos", "Ultimo salario", "Dias Mes", "Dias Incapacidad Mes", "Dias Ausentismo Mes", "Cuota Fija",
                                  "Cuota Excedente", "Prestaciones en Dinero", "Gastos Medicos Pensionados", "Riesgos de Trabajo", "Invalidez y Vida", "Guarderias y Prestaciones Sociales"},
                        {"12345678901", "PEREZ$LOPEZ$JUAN", 2, 500, 31, 0, 0, 100, 15, 10, 10, 4, 10, 5},
                        {"23456789012", "GARCIA$RUIZ$ANA", 1, 410, 31, 0, 0, 80, 12, 8, 8, 3, 8, 4},
                        {"45678901234", "LUNA$ROJAS$MARTA", 1, 350, 31, 0, 0, 60, 0, 5, 5, 2, 5, 3})
    End Function

    ''' <summary>SUA bimestral: Juan cuadra con la EBA (crédito en 11 dígitos), Ana tiene otro salario y Marta sólo está
    ''' en el SUA.</summary>
    Private Shared Function LibroSUAB(ByVal carpeta As String) As String
        Return LibroSUA(carpeta, {"Numero de Afiliacion", "Nombre Trabajador", "Numero de Movimientos", "Numero de Credito", "Ultimo salario", "Dias Bimestre", "Dias Incapacidad Bimestre",
                                  "Dias Ausentismo Bimestre", "Retiro", "Cesantia y Vejez Patronal", "Cesantia y Vejez Obrera", "Aportacion Patronal", "Amortizacion"},
                        {"12345678901", "PEREZ$LOPEZ$JUAN", 1, "01234567890", 500, 61, 0, 0, 20, 30, 10, 25, 40},
                        {"23456789012", "GARCIA$RUIZ$ANA", 1, "", 410, 61, 0, 0, 16, 24, 8, 20, 0},
                        {"45678901234", "LUNA$ROJAS$MARTA", 1, "", 350, 61, 0, 0, 14, 21, 7, 17, 0})
    End Function

    ''' <summary>Créditos Infonavit de la nómina: el de Juan con lo que se le descontó en el bimestre.</summary>
    Private Shared Function LibroCIN(ByVal carpeta As String) As String
        Dim archivo As String = Path.Combine(carpeta, "CIN_202212.xls")
        Using libro As New XLWorkbook
            Renglones(libro.Worksheets.Add("Creditos"), "", {"NSS", "NUM INFO", "Total"}, {"12345678901", "01234567890", 40})
            Guarda(libro, archivo)
        End Using
        Return archivo
    End Function

    ''' <summary>Los libros van como .xlsx con el nombre .xls que pide la pantalla (el lector los distingue por su contenido).</summary>
    Private Shared Sub Guarda(ByVal libro As XLWorkbook, ByVal archivo As String)
        Using hoja As FileStream = File.Create(archivo)
            libro.SaveAs(hoja)
        End Using
    End Sub

    ''' <summary>Una hoja: el título en A1 y los encabezados en el renglón 2 (sin título, en el 1), luego los renglones;
    ''' el texto va como texto (números de seguridad social, fechas) y lo demás como número.</summary>
    Private Shared Sub Renglones(ByVal hoja As IXLWorksheet, ByVal titulo As String, ByVal encabezados As String(), ByVal ParamArray filas()() As Object)
        Dim renglon As Integer = 1
        If titulo <> "" Then
            hoja.Cell(1, 1).Value = titulo
            renglon = 2
        End If
        For i As Integer = 0 To encabezados.Length - 1
            hoja.Cell(renglon, i + 1).Value = encabezados(i)
        Next
        For Each fila As Object() In filas
            renglon += 1
            For i As Integer = 0 To fila.Length - 1
                If TypeOf fila(i) Is String Then hoja.Cell(renglon, i + 1).Value = CStr(fila(i)) Else hoja.Cell(renglon, i + 1).Value = CDbl(fila(i))
            Next
        Next
    End Sub

    ''' <summary>Importa una hoja como la pantalla GAA (registro, año, mes, archivo y tipo) y regresa los pasos del proceso.</summary>
    Private Shared Function ImportaHoja(ByVal archivo As String, ByVal tipo As PARAMSFILE_INFO.TypesImport) As List(Of String)
        Dim pasos As New List(Of String)
        Dim CallBack As New CLS_BackgroundCallBack
        AddHandler CallBack.GralCallBack, Sub(s, e) pasos.Add(e.Response.StepCustom & ":" & e.Response.StrValue)
        Call New CLS_Process_BAL().ProcessDataEMAEBAV2(CallBack, New PARAMSFILE_INFO With {.EmployerRegistry = Registro, .YearProcess = "2022", .MonthProcess = "12", .NameFile = archivo, .TypeImport = tipo})
        Return pasos
    End Function

    ''' <summary>Importa una hoja; sin FINIMPORT, o con un paso ERROR, la prueba falla con los pasos del proceso.</summary>
    Private Shared Sub Importa(ByVal archivo As String, ByVal tipo As PARAMSFILE_INFO.TypesImport)
        Dim pasos As List(Of String) = ImportaHoja(archivo, tipo)
        Assert.True(pasos.Contains("FINIMPORT:") AndAlso Not pasos.Any(Function(p) p.StartsWith("ERROR:")), String.Join(" | ", pasos))
    End Sub

    ''' <summary>La EMA y el SUA mensual (GAA) quedan en sus books con el registro y el periodo; una EMA de otro registro
    ''' no se importa.</summary>
    <Fact>
    Public Sub ImportacionEMAySUA_LlenaSusBooks()
        Dim carpeta As String = Configura()(0)
        Dim pasos As List(Of String) = ImportaHoja(LibroEMA(carpeta, "Z9999999990"), PARAMSFILE_INFO.TypesImport.EMA)
        Assert.Contains("ERROR:Registro patronal no es correcto.", pasos)
        Assert.DoesNotContain(pasos, Function(p) p.StartsWith("FINIMPORT"))
        Importa(LibroEMA(carpeta, Registro), PARAMSFILE_INFO.TypesImport.EMA)
        Dim ema As DataTable = Consulta("SELECT NSS, tipoDelMovimiento, fechaDelMovimiento, dias, salarioDiario, Total, registroPatronal, anioproceso, mesproceso FROM gEMA WHERE NUM_DOC > 0 ORDER BY NSS, fechaDelMovimiento")
        Assert.Equal(4, ema.Rows.Count)
        Assert.Equal(New DateTime(2022, 12, 16), CDate(ema.Rows(1)("fechaDelMovimiento")))
        Assert.Equal(500, CDbl(ema.Rows(1)("salarioDiario")))
        Assert.Equal(Registro, ema.Rows(0)("registroPatronal").ToString)
        Assert.Equal(12, CInt(ema.Rows(3)("mesproceso")))
        Importa(LibroSUAM(carpeta), PARAMSFILE_INFO.TypesImport.SUAM)
        Dim sua As DataTable = Consulta("SELECT NumerodeAfiliacion, nombreTrabajador, ultimosalario, diasMes, cuotaExcedente FROM gSUAM WHERE NUM_DOC > 0 ORDER BY NumerodeAfiliacion")
        Assert.Equal({"12345678901", "23456789012", "45678901234"}, sua.AsEnumerable.Select(Function(r) r(0).ToString).ToArray)
        Assert.Equal(410, CDbl(sua.Rows(1)("ultimosalario")))
        Importa(LibroEBA(carpeta), PARAMSFILE_INFO.TypesImport.EBA)
        Assert.Equal(3, CInt(Consulta("SELECT COUNT(*) FROM gEBA WHERE NUM_DOC > 0 AND registroPatronal = @P0", Registro).Rows(0)(0)))
        Importa(LibroSUAB(carpeta), PARAMSFILE_INFO.TypesImport.SUAB)
        Assert.Equal(61, CInt(Consulta("SELECT diasBimestre FROM gSUAB WHERE NUM_DOC > 0 AND NumerodeAfiliacion = '12345678901'").Rows(0)(0)))
        Importa(LibroCIN(carpeta), PARAMSFILE_INFO.TypesImport.CIN)
        Assert.Equal(40, CDbl(Consulta("SELECT Total FROM gCIN WHERE NUM_DOC > 0 AND NSS = '12345678901'").Rows(0)(0)))
    End Sub

    ''' <summary>La importación de hojas (GAA) abierta en un año que su lista no tiene (2019 a 2022) queda sin año: con el
    ''' archivo elegido, Iniciar pide el año y el botón sigue habilitado.</summary>
    <Fact>
    Public Sub ImportacionHojas_SinAnioPideElAnio()
        Dim archivo As String = LibroEMA(Configura()(0), Registro)
        Using frm As New IndexPDF.Forms.xINEM100010
            Assert.Empty(Avisos(Sub() frm.Show()))
            Dim Campo As Func(Of String, Object) = Function(nombre) GetType(IndexPDF.Forms.xINEM100010).GetField(nombre, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm)
            CType(Campo("buttonEditFile"), Control).Text = archivo
            Assert.Equal({"Campo requerido: Año"}, Avisos(Sub() GetType(IndexPDF.Forms.xINEM100010).GetMethod("barButtonItem1_ItemClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm, {Nothing, Nothing})))
            Assert.True(CType(Campo("barButtonItem1"), DevExpress.XtraBars.BarItem).Enabled)
        End Using
    End Sub

    ''' <summary>Corre la confronta como el botón de HAA y regresa el renglón de cada NSS de la rejilla.</summary>
    Private Shared Function Confronta(ByVal paso As String, ByVal corre As Action(Of CLS_Report_BAL, CLS_BackgroundCallBack)) As Func(Of String, DataRow)
        Dim resultado As DataTable = Nothing
        Dim CallBack As New CLS_BackgroundCallBack
        AddHandler CallBack.GralCallBack, Sub(s, e)
                                              If e.Response.StepCustom = paso Then resultado = e.Response.TableValue
                                          End Sub
        corre(New CLS_Report_BAL(), CallBack)
        Return Function(nss) resultado.Select(String.Format("NSS = '{0}'", nss)).Single
    End Function

    ''' <summary>La confronta mensual (HAA): Juan cuadra (los días y las cuotas de sus dos movimientos suman lo del SUA),
    ''' Ana difiere en el salario, Luis sólo está en la EMA y Marta sólo en el SUA. Juan es el primer renglón de la EMA y
    ''' del SUA: en los books recién creados por CHK también aparece (FOL_ACT empieza en 1).</summary>
    <Fact>
    Public Sub ConfrontaMensual_EMAContraSUA()
        Dim carpeta As String = Configura()(0)
        Importa(LibroEMA(carpeta, Registro), PARAMSFILE_INFO.TypesImport.EMA)
        Importa(LibroSUAM(carpeta), PARAMSFILE_INFO.TypesImport.SUAM)
        Dim Renglon As Func(Of String, DataRow) = Confronta("LOADONGRIDMONTHLY", Sub(r, c) r.GetDataMonthly(c))
        Assert.True(CBool(Renglon("12345678901")("CORRECTO")))
        Assert.Equal("31", Renglon("12345678901")("DiasIMSS").ToString)
        Assert.Equal("CORRECTOS", Renglon("12345678901")("TOTAL").ToString)
        Assert.False(CBool(Renglon("23456789012")("CORRECTO")))
        Assert.True(CBool(Renglon("23456789012")("DifSalario")))
        Assert.False(CBool(Renglon("23456789012")("DifDays")))
        Assert.False(CBool(Renglon("34567890123")("SUA")))
        Assert.True(CBool(Renglon("45678901234")("SUA")))
        Assert.False(CBool(Renglon("45678901234")("IMSS")))
    End Sub

    ''' <summary>La confronta bimestral (HAA): Juan cuadra con la EBA (su crédito de 10 dígitos es el de 11 del SUA, lo
    ''' descontado en la nómina es su amortización y los días de su baja, tipo 2, no cuentan, como en la mensual), Ana
    ''' difiere en el salario, Luis sólo está en la EBA y Marta sólo en el SUA.</summary>
    <Fact>
    Public Sub ConfrontaBimestral_EBAContraSUAYCreditos()
        Dim carpeta As String = Configura()(0)
        Importa(LibroEBA(carpeta, New Object() {"12345678901", "PEREZ LOPEZ JUAN", 1, 2, "31/DIC/2022", 5, 500, 0, 0, 0, 0, 0, "", 0, "", 0, 0, 0}), PARAMSFILE_INFO.TypesImport.EBA)
        Importa(LibroSUAB(carpeta), PARAMSFILE_INFO.TypesImport.SUAB)
        Importa(LibroCIN(carpeta), PARAMSFILE_INFO.TypesImport.CIN)
        Dim Renglon As Func(Of String, DataRow) = Confronta("LOADONGRIDBIMONTHLY", Sub(r, c) r.GetDataBiMonthly(c))
        Assert.True(CBool(Renglon("12345678901")("CORRECTO")))
        Assert.Equal("61", Renglon("12345678901")("DiasIMSS").ToString)
        Assert.False(CBool(Renglon("12345678901")("DifNC")))
        Assert.Equal("0", Renglon("12345678901")("DifTotalCIN").ToString)
        Assert.False(CBool(Renglon("23456789012")("CORRECTO")))
        Assert.Equal("True", Renglon("23456789012")("DifSalario").ToString)
        Assert.False(CBool(Renglon("34567890123")("SUA")))
        Assert.False(CBool(Renglon("45678901234")("IMSS")))
    End Sub

End Class
