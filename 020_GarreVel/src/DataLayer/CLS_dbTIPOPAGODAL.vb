' Builds the dbTIPOPAGO table structure by running the dbTIPOSPAGO SQL script resource against the
' system connection string.
Imports LORVAVEX.PROCNASA

Namespace DataLayer
Public Class CLS_dbTIPOPAGODAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbTIPOPAGO"
    Public Const DetailTableName As String = ""
    ''' <summary>
    ''' Never returns False: any exception from the script is rethrown with a class-qualified
    ''' message prefix and the original kept as inner exception.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            '
            DataAccess.SqlHelper.ExecuteNonQuery(My.Resources.dbTIPOSPAGO, [GLOBAL].CONFIG.SystemConnectionString)
            '
            Return True
            '
        Catch ex As Exception
            '
            Dim strMessage As String = String.Format("CLS_dbTIPOPAGODAL.CreaEstructura: {0}", ex.Message)
            '
            Throw New Exception(strMessage, ex)
            '
        End Try
    End Function
End Class
End Namespace
