' Executes the dbTIPOSJORNADAS resource script through SqlHelper on the system connection, and
' HeaderTableName names the table for other code.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbTIPOSJORNADASDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbTIPOSJORNADAS"
    Public Const DetailTableName As String = ""

    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbTIPOSJORNADAS, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            ' Adds the class and method prefix to the message and keeps the original error as the
            ' inner exception.
            Throw New Exception($"CLS_dbTIPOSJORNADASDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
