' Runs the dbSTPSProbatorios resource script against CONFIG.SystemConnectionString, and holds the
' dbSTPSPROBATORIOS table name in HeaderTableName.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbSTPSPROBATORIOSDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbSTPSPROBATORIOS"
    Public Const DetailTableName As String = ""

    Public Function CreaEstructura() As Boolean
        Try
            ' The script is taken from the resource name, not from HeaderTableName, so the two
            ' must be kept in step by hand.
            SqlHelper.ExecuteNonQuery(My.Resources.dbSTPSProbatorios, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbSTPSPROBATORIOSDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
