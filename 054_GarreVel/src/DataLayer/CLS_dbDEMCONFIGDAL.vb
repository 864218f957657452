' Applies the dbDEMCONFIG script kept in My.Resources to the system database connection, and holds
' the table name as HeaderTableName.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbDEMCONFIGDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbDEMCONFIG"
    Public Const DetailTableName As String = ""

    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbDEMCONFIG, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            ' The message gains the class and method prefix, and the caught exception is kept as
            ' the inner exception.
            Throw New Exception($"CLS_dbDEMCONFIGDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
