' Executes the dbDEMRENGLON resource script against CONFIG.SystemConnectionString, with
' HeaderTableName giving the table name to other code.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbDEMRENGLONDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbDEMRENGLON"
    Public Const DetailTableName As String = ""

    ''' <summary>
    ''' Returns True after the script runs; any error is rethrown wrapped, so this method never
    ''' returns False.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbDEMRENGLON, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbDEMRENGLONDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
