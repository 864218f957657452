' Executes the dbINSTITUCIONES script from the project resources on CONFIG.SystemConnectionString,
' and publishes HeaderTableName for other code.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbINSTITUCIONESDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbINSTITUCIONES"
    Public Const DetailTableName As String = ""

    ''' <summary>
    ''' The result is True when the script succeeds; a failure throws a wrapped exception instead of
    ''' returning False.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbINSTITUCIONES, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbINSTITUCIONESDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
