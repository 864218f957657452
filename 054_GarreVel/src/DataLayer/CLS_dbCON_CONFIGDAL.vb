' Runs the dbCON_CONFIG resource script through SqlHelper on CONFIG.SystemConnectionString;
' HeaderTableName holds the table name.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbCON_CONFIGDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbCON_CONFIG"
    Public Const DetailTableName As String = ""

    ''' <summary>
    ''' Either returns True after the script succeeds or throws, so callers only need the exception
    ''' path for failures.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbCON_CONFIG, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbCON_CONFIGDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
