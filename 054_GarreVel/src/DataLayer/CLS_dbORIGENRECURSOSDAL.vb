' Runs the dbORIGENRECURSOS resource script against CONFIG.SystemConnectionString, and
' HeaderTableName gives the table name to other code.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbORIGENRECURSOSDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbORIGENRECURSOS"
    Public Const DetailTableName As String = ""

    ''' <summary>
    ''' Returns True on success; every failure is rethrown wrapped, so the Boolean is never False.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbORIGENRECURSOS, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbORIGENRECURSOSDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
