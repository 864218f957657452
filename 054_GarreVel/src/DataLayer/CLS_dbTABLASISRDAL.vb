' Runs the dbTABLASISR resource script through SqlHelper on CONFIG.SystemConnectionString, with
' HeaderTableName giving the table name.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbTABLASISRDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbTABLASISR"
    Public Const DetailTableName As String = ""

    ''' <summary>
    ''' Returns True when the script runs; any failure is thrown wrapped, so False is never
    ''' returned.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbTABLASISR, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbTABLASISRDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
