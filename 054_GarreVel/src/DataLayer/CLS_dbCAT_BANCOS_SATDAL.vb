' Runs the dbCAT_BANCOS_SAT SQL script stored in the project resources against
' CONFIG.SystemConnectionString, and publishes the table name as HeaderTableName.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbCAT_BANCOS_SATDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbCAT_BANCOS_SAT"
    Public Const DetailTableName As String = ""

    ''' <summary>
    ''' Returns True once the script has run; on any failure it throws instead, so False is never
    ''' returned.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbCAT_BANCOS_SAT, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbCAT_BANCOS_SATDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
