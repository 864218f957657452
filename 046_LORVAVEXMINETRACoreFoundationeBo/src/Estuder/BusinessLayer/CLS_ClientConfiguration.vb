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

        Private Sub Guarda(ByVal Clave As String, ByVal Valor As String)
            Dim Filas As Integer = CLS_Conexion.Ejecutar("UPDATE dbCLIENT_CONFIG SET VALOR = @VALOR WHERE CLAVE = @CLAVE", CLS_Conexion.Estuder,
                                                         "@CLAVE", Clave, "@VALOR", Valor)
            If Filas = 0 Then
                CLS_Conexion.Ejecutar("INSERT INTO dbCLIENT_CONFIG (CLAVE, VALOR) VALUES (@CLAVE, @VALOR)", CLS_Conexion.Estuder, "@CLAVE", Clave, "@VALOR", Valor)
            End If
        End Sub

    End Class

End Namespace
