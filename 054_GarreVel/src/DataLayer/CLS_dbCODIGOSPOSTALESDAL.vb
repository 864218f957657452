' Executes the dbCODIGOSPOSTALES resource script on the system connection, and exposes
' HeaderTableName so other code can refer to the table.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbCODIGOSPOSTALESDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbCODIGOSPOSTALES"
    Public Const DetailTableName As String = ""

    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbCODIGOSPOSTALES, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            ' Wraps the error with a class and method prefix and keeps the original as the inner
            ' exception for diagnosis.
            Throw New Exception($"CLS_dbCODIGOSPOSTALESDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
