' Executes the dbREGIMENFISCALSAT script kept in My.Resources on the system connection, with
' HeaderTableName naming the table for callers.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbREGIMENFISCALSATDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbREGIMENFISCALSAT"
    Public Const DetailTableName As String = ""

    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbREGIMENFISCALSAT, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            ' Rethrows with the class and method prefix so the log shows which setup step failed,
            ' keeping the inner exception.
            Throw New Exception($"CLS_dbREGIMENFISCALSATDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
