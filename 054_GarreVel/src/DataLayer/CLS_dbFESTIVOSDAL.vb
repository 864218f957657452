' Runs the dbFESTIVOS SQL resource on the system connection through SqlHelper, and HeaderTableName
' names the table.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbFESTIVOSDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbFESTIVOS"
    Public Const DetailTableName As String = ""

    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbFESTIVOS, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            ' Rethrows with a class and method prefix, keeping the original exception as the inner
            ' exception for the caller.
            Throw New Exception($"CLS_dbFESTIVOSDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
