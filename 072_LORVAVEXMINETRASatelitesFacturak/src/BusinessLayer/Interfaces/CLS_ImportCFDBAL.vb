Imports System.Text

Namespace BusinessLayer.Interfaces
    ''' <summary>
    ''' Lectura de archivos CFDI para importarlos.
    ''' </summary>
    Public Class CLS_ImportCFDBAL

        ''' <summary>
        ''' Texto completo del archivo. Con Codificacion = Nothing la decide el archivo: su marca de orden de bytes
        ''' si la trae; si no, UTF-8 cuando los bytes son UTF-8 válido, y si no lo son, la página de códigos de
        ''' Windows 1252 (archivos guardados en ANSI), para que ñ y acentos lleguen bien en ambos casos.
        ''' </summary>
        Public Shared Function ReadTextFile(ByVal FileName As String, ByVal Codificacion As Encoding) As String
            Try
                Dim Bytes As Byte() = File.ReadAllBytes(FileName)
                If Codificacion IsNot Nothing Then
                    Return Codificacion.GetString(Bytes)
                End If
                Using Lector As New StreamReader(New MemoryStream(Bytes), New UTF8Encoding(False, True), True)
                    Try
                        Return Lector.ReadToEnd()
                    Catch exDecodificacion As DecoderFallbackException
                        Return Encoding.GetEncoding(1252).GetString(Bytes)
                    End Try
                End Using
            Catch ex As Exception
                Throw New Exception(String.Format("ReadTextFile: {0}", ex.Message), ex)
            End Try
        End Function

    End Class
End Namespace
