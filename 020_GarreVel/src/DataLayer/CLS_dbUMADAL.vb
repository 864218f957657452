' Builds the dbUMA table structure by executing its SQL script resource on the system connection
' string from the global configuration.
Imports LORVAVEX.PROCNASA


Namespace DataLayer
Public Class CLS_dbUMADAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbUMA"
    Public Const DetailTableName As String = ""
    ''' <summary>
    ''' True after a successful run; any error is rethrown with a class-and-method prefix, keeping
    ''' the original exception as inner exception.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            '
            DataAccess.SqlHelper.ExecuteNonQuery(My.Resources.dbUMA, [GLOBAL].CONFIG.SystemConnectionString)
            '
            Return True
            '
        Catch ex As Exception
            '
            Dim strMessage As String = String.Format("CLS_dbUMADAL.CreaEstructura: {0}", ex.Message)
            '
            Throw New Exception(strMessage, ex)
            '
        End Try
    End Function
End Class
End Namespace
