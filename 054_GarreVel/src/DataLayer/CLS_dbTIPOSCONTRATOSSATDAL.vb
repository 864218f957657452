' Runs the dbTIPOSCONTRATOSSAT script stored in the project resources against
' CONFIG.SystemConnectionString, and publishes HeaderTableName so other code can refer to the
' table.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbTIPOSCONTRATOSSATDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbTIPOSCONTRATOSSAT"
    Public Const DetailTableName As String = ""

    ''' <summary>
    ''' Either returns True after success or throws a wrapped exception, so the Boolean result is
    ''' never False.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbTIPOSCONTRATOSSAT, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbTIPOSCONTRATOSSATDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
