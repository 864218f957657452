' Runs the dbREGIMENCONTRATA resource script against CONFIG.SystemConnectionString, and publishes
' the table name as HeaderTableName for other code.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbREGIMENCONTRATADAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbREGIMENCONTRATA"
    Public Const DetailTableName As String = ""

    ''' <summary>
    ''' The method only returns True on success; a failure reaches the caller as a wrapped
    ''' exception.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbREGIMENCONTRATA, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbREGIMENCONTRATADAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
