' Executes the dbPOLIZA_Path resource script on the system connection, and exposes the
' dbPOLIZA_PATH table name as HeaderTableName.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbPOLIZA_PATHDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbPOLIZA_PATH"
    Public Const DetailTableName As String = ""

    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbPOLIZA_Path, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            ' Prefixes the class and method name and keeps the caught exception as the inner
            ' exception for the caller.
            Throw New Exception($"CLS_dbPOLIZA_PATHDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
