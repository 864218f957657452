' Reads and writes whole files as bytes or UTF-8 text. Each call opens and closes the file itself.
' Both writers call CreaCarpeta_ first, so a missing folder is created before the write instead of
' making it fail, and an existing file is replaced.
Imports System.IO
Imports System.Text

Namespace BusinessLayer
    Public Class CLS_FileAccess

        ''' <summary>Escribe los bytes en el archivo (lo reemplaza); crea la carpeta si falta.</summary>
        Public Shared Sub WriteFile(ByVal cARCHIVO As String, ByVal datos As Byte())
            CreaCarpeta_(cARCHIVO)
            ' A Nothing array writes an empty file instead of throwing.
            File.WriteAllBytes(cARCHIVO, If(datos, New Byte() {}))
        End Sub

        ''' <summary>Igual, para recursos de texto.</summary>
        Public Shared Sub WriteFile(ByVal cARCHIVO As String, ByVal cTEXTO As String)
            WriteTextFile(cARCHIVO, cTEXTO)
        End Sub

        Public Shared Function GetFileAsByteArray(ByVal cARCHIVO As String) As Byte()
            Return File.ReadAllBytes(cARCHIVO)
        End Function

        Public Shared Function ReadTextFile(ByVal cARCHIVO As String) As String
            Return File.ReadAllText(cARCHIVO, Encoding.UTF8)
        End Function

        Public Shared Sub WriteTextFile(ByVal cARCHIVO As String, ByVal cTEXTO As String)
            CreaCarpeta_(cARCHIVO)
            File.WriteAllText(cARCHIVO, If(cTEXTO, ""), Encoding.UTF8)
        End Sub

        Private Shared Sub CreaCarpeta_(ByVal cARCHIVO As String)
            ' GetFullPath resolves a bare file name against the current directory, so there is
            ' still a folder to check.
            Dim carpeta As String = Path.GetDirectoryName(Path.GetFullPath(cARCHIVO))
            If carpeta <> "" AndAlso Not Directory.Exists(carpeta) Then Directory.CreateDirectory(carpeta)
        End Sub

    End Class
End Namespace
