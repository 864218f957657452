Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Threading
Imports IndexPDFCore.BussinesLayer
Imports IndexPDFCore.EntityObject
Imports LORVAVEX.PROCNASA.BackgroundTask

''' <summary>
''' IndexPDF (055/056): la verificación de sus books (clave CHK), la configuración de un registro patronal (BAA) y la
''' importación de los acuses IDSE en PDF de su carpeta de entrada (CAA) con el PDF de prueba de tests/data/indexpdf
''' (registro Y1234567890, dos movimientos de reingreso).
''' </summary>
Public Class INDEXPDF_Tests

    Private Const Registro As String = "Y1234567890"
    Private Shared ReadOnly Pdf As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "tests", "data", "indexpdf", "IDSE_Y1234567890_9876543.pdf")

    Public Sub New()
        ConectaSistema()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
        LORVAVEX.PROCNASA.GLOBAL.gUsuario = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_("ADMIN")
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

    ''' <summary>El acuse queda en el book IndexPDF con su encabezado y sus dos movimientos, y el PDF pasa a
    ''' Procesados\202612 de la carpeta de salida.</summary>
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
        Dim acuse As DataTable = Consulta("SELECT CVE_ENC, NumeroDeLote, RFCPatron, RegistroPatrona, FechaLote, TotalIMSS FROM gIndexPDF WHERE NumeroDeFolio = @P0", folio)
        Assert.Equal(1, acuse.Rows.Count)
        Assert.Equal("EPR010101AB1", acuse.Rows(0)("RFCPatron").ToString)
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

End Class
