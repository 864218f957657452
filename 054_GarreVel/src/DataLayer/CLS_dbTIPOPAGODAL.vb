' Executes the dbTIPOSPAGO resource script on the system connection, and exposes the dbTIPOPAGO
' table name as HeaderTableName.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbTIPOPAGODAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbTIPOPAGO"
    Public Const DetailTableName As String = ""

    Public Function CreaEstructura() As Boolean
        Try
            ' The resource is named dbTIPOSPAGO, while the table constant is dbTIPOPAGO, so
            ' renaming one does not change the other.
            SqlHelper.ExecuteNonQuery(My.Resources.dbTIPOSPAGO, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbTIPOPAGODAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
