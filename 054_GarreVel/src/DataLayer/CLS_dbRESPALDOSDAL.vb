' Runs the dbRESPALDOS resource script through SqlHelper on CONFIG.SystemConnectionString, and
' exposes HeaderTableName as the table name.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbRESPALDOSDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbRESPALDOS"
    Public Const DetailTableName As String = ""

    ''' <summary>
    ''' Returns True after the script succeeds; errors are thrown wrapped instead of returning
    ''' False.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbRESPALDOS, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbRESPALDOSDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
