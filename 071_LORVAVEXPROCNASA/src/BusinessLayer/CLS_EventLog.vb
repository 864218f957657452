Imports System.IO

Namespace BusinessLayer
    Public Class CLS_EventLog
        ''' <summary>Agrega un renglón con fecha y hora al archivo de bitácora; crea la carpeta si falta.</summary>
        Public Shared Sub AppendToLogFile(ByVal cMENSAJE As String, ByVal cARCHIVO As String)
            Dim carpeta As String = Path.GetDirectoryName(Path.GetFullPath(cARCHIVO))
            If carpeta <> "" AndAlso Not Directory.Exists(carpeta) Then Directory.CreateDirectory(carpeta)
            File.AppendAllText(cARCHIVO, String.Format("{0:yyyy-MM-dd HH:mm:ss} {1}{2}", DateTime.Now, cMENSAJE, Environment.NewLine))
        End Sub
    End Class
End Namespace
