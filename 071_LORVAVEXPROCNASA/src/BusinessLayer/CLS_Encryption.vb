Imports System.Security.Cryptography
Imports System.Text

Namespace BusinessLayer
    Public Class CLS_Encryption
        ''' <summary>
        ''' Descifra un texto AES-256 (CBC, PKCS7) en Base64 que trae el vector inicial (16 bytes) y
        ''' luego el cifrado. La llave es el SHA-256 de la variable de entorno LORVAVEX_AES_KEY; la
        ''' llave del producto no está en el repositorio, así que sin esa variable, con un texto vacío
        ''' o con uno que no descifra se regresa "".
        ''' </summary>
        Public Shared Function AES256_Decrypt(ByVal cCIFRADO As String) As String
            Dim clave As String = Environment.GetEnvironmentVariable("LORVAVEX_AES_KEY")
            If String.IsNullOrEmpty(cCIFRADO) OrElse String.IsNullOrEmpty(clave) Then Return ""
            Try
                Dim datos As Byte() = Convert.FromBase64String(cCIFRADO)
                If datos.Length <= 16 Then Return ""
                Using aes As Aes = Aes.Create()
                    Using sha As SHA256 = SHA256.Create()
                        aes.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(clave))
                    End Using
                    aes.IV = datos.Take(16).ToArray
                    aes.Mode = CipherMode.CBC
                    aes.Padding = PaddingMode.PKCS7
                    Using dec As ICryptoTransform = aes.CreateDecryptor()
                        Return Encoding.UTF8.GetString(dec.TransformFinalBlock(datos, 16, datos.Length - 16))
                    End Using
                End Using
            Catch ex As Exception
                Return ""
            End Try
        End Function
    End Class
End Namespace
