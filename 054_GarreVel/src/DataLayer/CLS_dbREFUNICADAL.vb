' Executes the dbREFUNICA script from the project resources on the system connection, and
' HeaderTableName names the table for other code.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbREFUNICADAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbREFUNICA"
    Public Const DetailTableName As String = ""

    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbREFUNICA, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            ' The message is prefixed with the class and method, and the original exception is
            ' kept as the inner one.
            Throw New Exception($"CLS_dbREFUNICADAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
