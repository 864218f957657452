' Runs the dbTITULOSRE SQL resource against CONFIG.SystemConnectionString, with the table name
' published as HeaderTableName.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbTITULOSREDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbTITULOSRE"
    Public Const DetailTableName As String = ""

    ''' <summary>
    ''' Returns True on success; every error is rethrown wrapped, so False is never returned.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbTITULOSRE, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbTITULOSREDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
