Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports LORVAVEX.PROCNASA.Classes

''' <summary>
''' ReciboNETEjemplo.exe usuario password layout.txt [CANCELA]: ejemplo de la parte del que llama a ReciboNETCore
''' (016/018/059), en el lugar de ReciboNET.exe y sus pantallas de configuración. Lee la
''' configuración de bin/ y valida al usuario como los programas del suite; instala ReciboNET (RECIBONET_CHK); captura lo
''' que darían esas pantallas (la empresa EPR010101AB1, su sucursal, el certificado de prueba de tests/data/recibonet,
''' la serie R, CFDI 4.0 con el PAC Solución Factible en pruebas y 100 folios); inicia el PAC de stubs/PAC; importa el
''' layout de texto 1.2; con CANCELA cancela lo timbrado antes para esos trabajadores; genera, sella y timbra sus
''' recibos e imprime el folio y el UUID de cada trabajador.
''' </summary>
Public Module SUB_MAIN

    Public Sub Main(ByVal aArrgs() As String)
        Try
            If aArrgs.Length < 3 Then
                Console.WriteLine("Argumentos invalidos: ReciboNETEjemplo.exe usuario password layout.txt [CANCELA]")
                Return
            End If
            Dim mCONFIG As New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")
            mCONFIG.Read()
            mCONFIG.CONN_STRING_SIST = mCONFIG.SystemConnectionString
            mCONFIG.CONN_STRING_PASS = mCONFIG.PassConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG = mCONFIG
            Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
            If Not CLS_USUARIO.ExistUsuario_(aArrgs(0), aArrgs(1)) Then
                Console.WriteLine("Usuario NO registrado")
                Return
            End If
            LORVAVEX.PROCNASA.GLOBAL.gUsuario = CLS_USUARIO.GetUsuaurioByLogin_(aArrgs(0))

            Instala(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "tests", "data", "recibonet"))
            Dim Pac As Process = IniciaPac()
            Try
                Dim Recibos As CLS_BookDataset = Nothing
                Dim Errores As String = Importa(aArrgs(2), Recibos)
                If Not String.IsNullOrEmpty(Errores) Then
                    Console.WriteLine(Errores)
                    Return
                End If
                If aArrgs.Length > 3 AndAlso aArrgs(3).ToUpper() = "CANCELA" Then Cancela(Recibos)
                Call New Nomina.NominaBLL().GenerarReciboNomina12(Nothing, Recibos, False)
                For Each Fila As DataRow In Timbrados(Recibos).DefaultView.ToTable(True, "NumEmpleado", "Series_Folios", "UUID", "ErrorMessage").Rows
                    Console.WriteLine("{0} {1} {2} {3}", Fila("NumEmpleado"), Fila("Series_Folios"), Fila("UUID"), Fila("ErrorMessage"))
                Next
            Finally
                If Not Pac.HasExited Then Pac.Kill()
            End Try
        Catch ex As Exception
            Console.WriteLine("Main : " & ex.Message)
        End Try
    End Sub

    ''' <summary>Instala ReciboNET y deja en sus libros lo que capturarían sus pantallas de configuración, con el
    ''' certificado (.cer) y la llave (.pfx) de la carpeta Datos.</summary>
    Public Sub Instala(ByVal Datos As String)
        Call New CLS_ReciboNet().ExecuteAssemblyBookStructure()
        Alta("CompanyInfo", "Rfc", "EPR010101AB1", "RazonSocial", "EMPRESA DE PRUEBAS SA DE CV", "CodigoPostal", "64000")
        Alta("eFact_Sucursales", "Nombre", "MATRIZ", "Serie", "R", "CodigoPostal", "64000", "Estado", "NLE", "Pais", "MEX")
        Alta("eFact_Certificados", "SerialNumber", "30001000000500003416", "Certificado", Convert.ToBase64String(File.ReadAllBytes(Path.Combine(Datos, "csd_EPR010101AB1.cer"))),
             "Llave", Convert.ToBase64String(File.ReadAllBytes(Path.Combine(Datos, "csd_EPR010101AB1.pfx"))), "ValidFrom", New Date(2026, 1, 1), "ValidTo", New Date(2036, 12, 1),
             "Active", 1, "PrivateKeyLength", 2048)
        Dim TipoR As Object = Valor(String.Format("SELECT NUM_DOC FROM {0} WHERE TypeKey = 'R' AND NUM_DOC > 0", TablaDe("eFact_OperType")))
        Alta("eFact_Series", "Serie", "R", "Rfc", "EPR010101AB1", "OperationType", TipoR, "FirstFolio", 1, "LastFolio", 0, "NextFolio", 1, "Sucursal", 1)
        Alta("eFact_GeneralConfig", "CFDVersion", 4, "PSECFDI", 3, "CFDIEnProduccion", 0, "NoDecimalesCFD", 2, "RegimenFiscal", "601")
        Alta("eFact_FoliosControl", "FoliosComprados", 100, "FolioConsumidos", 0)
        Valor(String.Format("UPDATE {0} SET Cuenta = 'EPR010101AB1', Password = 'YmFleg==' WHERE PSECFDI = 3", TablaDe("eFact_ConfiguracionPac")))
        LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig = Nothing
    End Sub

    ''' <summary>Inicia el PAC de stubs/PAC (PACStandIn.exe de bin/) en un puerto libre y apunta a él LORVAVEX_PAC.</summary>
    Public Function IniciaPac() As Process
        Dim Escucha As New TcpListener(IPAddress.Loopback, 0)
        Escucha.Start()
        Dim Puerto As Integer = CType(Escucha.LocalEndpoint, IPEndPoint).Port
        Escucha.Stop()
        Dim Pac As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1}", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PACStandIn.exe"), Puerto)) With {
                                               .UseShellExecute = False, .RedirectStandardOutput = True})
        Pac.StandardOutput.ReadLine()
        Environment.SetEnvironmentVariable("LORVAVEX_PAC", String.Format("http://127.0.0.1:{0}/", Puerto))
        Return Pac
    End Function

    ''' <summary>Importa a eRecibos el layout de texto 1.2; regresa el error de la importación (vacío si no hubo).</summary>
    Public Function Importa(ByVal Archivo As String, ByRef Recibos As CLS_BookDataset) As String
        Dim Layout As New LORVAVEX.MINETRA.Satelites.ReciboNETCore.Interfaces.CLS_InterfaceTxt_12
        Layout.ImportDocument(Archivo, Recibos)
        If String.IsNullOrEmpty(Layout.ErroMessage) Then Layout.Save(Recibos)
        Return Layout.ErroMessage
    End Function

    ''' <summary>Cancela, como Recibos Cancelados, lo timbrado antes para los trabajadores (RFC) de lo importado.</summary>
    Public Sub Cancela(ByVal Recibos As CLS_BookDataset)
        For Each Rfc As String In Recibos.HeaderTable.Rows.Cast(Of DataRow).Select(Function(f) CStr(f("RFC"))).Distinct()
            For Each Previo As DataRow In Consulta("SELECT DISTINCT ComprobanteId, ComprobanteBookId FROM eRecibos WHERE Procesado = 1 AND ISNULL(IsCanceled, 0) = 0 AND RFC = @P0", Rfc).Rows
                Call New CLS_ReciboBAL().SetCancelledRecibo(CInt(Previo(0)), CInt(Previo(1)), Rfc)
            Next
        Next
    End Sub

    ''' <summary>Los renglones de eRecibos de lo importado, con el folio y el UUID del comprobante que se les timbró.</summary>
    Public Function Timbrados(ByVal Recibos As CLS_BookDataset) As DataTable
        Dim Filas As DataTable = Consulta("SELECT NumEmpleado, Procesado, ErrorMessage, Series_Folios, ComprobanteId, ComprobanteBookId FROM eRecibos WHERE IdBitacora = @P0 ORDER BY NUM_DOC", Recibos.HeaderTable.Rows(0)("IdBitacora"))
        Filas.Columns.Add("UUID")
        For Each Fila As DataRow In Filas.Rows
            If Not IsDBNull(Fila("ComprobanteId")) Then Fila("UUID") = Valor(String.Format("SELECT UUID FROM DBENC{0} WHERE NUM_DOC = @P0", Fila("ComprobanteBookId")), Fila("ComprobanteId"))
        Next
        Return Filas
    End Function

    ''' <summary>La tabla (DBENCnn) del libro.</summary>
    Public Function TablaDe(ByVal Libro As String) As String
        Return CStr(Valor("SELECT M.TAB_ENC FROM dbMAESTRA M JOIN dbCONF_BLOQ B ON B.CVE_BLOQ = M.CVE_BLOQ WHERE B.DES_BLOQ = @P0", Libro))
    End Function

    Public Function Valor(ByVal Sql As String, ByVal ParamArray Valores() As Object) As Object
        Using cn As New SqlConnection(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString), cmd As New SqlCommand(Sql, cn)
            For i As Integer = 0 To Valores.Length - 1
                cmd.Parameters.AddWithValue("@P" & i, Valores(i))
            Next
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Function Consulta(ByVal Sql As String, ByVal ParamArray Valores() As Object) As DataTable
        Using cn As New SqlConnection(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString), da As New SqlDataAdapter(Sql, cn)
            For i As Integer = 0 To Valores.Length - 1
                da.SelectCommand.Parameters.AddWithValue("@P" & i, Valores(i))
            Next
            Dim dt As New DataTable
            da.Fill(dt)
            Return dt
        End Using
    End Function

    ''' <summary>Da de alta en el libro, si aún no tiene renglones, uno con los valores dados (columna, valor, ...): la
    ''' configuración se captura una vez (otra corrida sigue con la serie en su siguiente folio).</summary>
    Private Sub Alta(ByVal Libro As String, ByVal ParamArray Pares() As Object)
        Dim Tabla As String = TablaDe(Libro)
        If CInt(Valor(String.Format("SELECT COUNT(*) FROM {0} WHERE NUM_DOC > 0", Tabla))) > 0 Then Return
        Dim Columnas As New List(Of String) From {"CVE_ENC", "CVE_BLOQ", "NUM_DOC", "FHA_ALTA"}
        Dim Parametros As New List(Of Object) From {1, Valor("SELECT CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = @P0", Tabla), 1, Date.Now}
        For i As Integer = 0 To Pares.Length - 1 Step 2
            Columnas.Add(CStr(Pares(i)))
            Parametros.Add(Pares(i + 1))
        Next
        Valor(String.Format("INSERT INTO {0} ({1}) VALUES ({2}); UPDATE dbCONF_BLOQ SET FOL_ACT = 1 WHERE DES_BLOQ = '{3}'", Tabla, String.Join(", ", Columnas),
                            String.Join(", ", Columnas.Select(Function(c, i) "@P" & i)), Libro), Parametros.ToArray())
    End Sub

End Module
