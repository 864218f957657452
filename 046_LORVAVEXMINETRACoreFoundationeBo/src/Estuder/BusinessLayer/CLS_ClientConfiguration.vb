Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer

    ''' <summary>
    ''' Configuración del cliente (dbCLIENT_CONFIG, base Estuder): valores por clave que comparten
    ''' los programas, como la imagen de fondo de su ventana principal.
    ''' </summary>
    Public Class CLS_ClientConfiguration

        Private Const BACKGROUND_IMAGE As String = "BACKGROUND_IMAGE"

        ''' <summary>Registra la ruta de la imagen de fondo (el archivo debe existir).</summary>
        Public Sub InstallBackgroundImage(ByVal ImageFilePath As String)
            If String.IsNullOrEmpty(ImageFilePath) OrElse Not IO.File.Exists(ImageFilePath) Then
                Throw New IO.FileNotFoundException(String.Format("No existe la imagen de fondo '{0}'.", ImageFilePath))
            End If
            Guarda(BACKGROUND_IMAGE, ImageFilePath)
        End Sub

        ''' <summary>
        ''' La configuración de red del cliente (claves PROXY_* de dbCLIENT_CONFIG): si sale a internet por un proxy,
        ''' con qué servidor, puerto y cuenta. Sin claves, sin proxy.
        ''' </summary>
        Public Function GetConfig() As EntityObjects.CLS_ClientConfigurationInfo
            Dim Valores As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each Fila As DataRow In CLS_Conexion.Tabla("SELECT CLAVE, VALOR FROM dbCLIENT_CONFIG WHERE CLAVE LIKE 'PROXY%'", CLS_Conexion.Estuder).Rows
                Valores(CStr(Fila("CLAVE"))) = If(IsDBNull(Fila("VALOR")), "", CStr(Fila("VALOR")))
            Next
            Dim Valor = Function(Clave As String) If(Valores.ContainsKey(Clave), Valores(Clave), "")
            Dim Puerto As Integer
            Integer.TryParse(Valor("PROXY_PORT"), Puerto)
            Return New EntityObjects.CLS_ClientConfigurationInfo With {.IsProxy = Valor("PROXY") = "1", .ProxyServer = Valor("PROXY_SERVER"), .ProxyPort = Puerto,
                                                                        .ProxyLogin = Valor("PROXY_LOGIN"), .ProxyPass = Valor("PROXY_PASS")}
        End Function

        Private Sub Guarda(ByVal Clave As String, ByVal Valor As String)
            Dim Filas As Integer = CLS_Conexion.Ejecutar("UPDATE dbCLIENT_CONFIG SET VALOR = @VALOR WHERE CLAVE = @CLAVE", CLS_Conexion.Estuder,
                                                         "@CLAVE", Clave, "@VALOR", Valor)
            If Filas = 0 Then
                CLS_Conexion.Ejecutar("INSERT INTO dbCLIENT_CONFIG (CLAVE, VALOR) VALUES (@CLAVE, @VALOR)", CLS_Conexion.Estuder, "@CLAVE", Clave, "@VALOR", Valor)
            End If
        End Sub

    End Class

End Namespace
