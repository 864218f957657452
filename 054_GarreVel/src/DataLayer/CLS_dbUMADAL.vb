' Executes the dbUMA resource script on the system connection through SqlHelper, and exposes
' HeaderTableName as the table name.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbUMADAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbUMA"
    Public Const DetailTableName As String = ""

    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbUMA, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            ' Rethrows with the class and method prefix, keeping the caught exception as the inner
            ' exception.
            Throw New Exception($"CLS_dbUMADAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
