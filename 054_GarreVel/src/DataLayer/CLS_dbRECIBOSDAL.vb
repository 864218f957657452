' Runs the dbRECIBOS SQL resource through SqlHelper on CONFIG.SystemConnectionString, with
' HeaderTableName holding the table name.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbRECIBOSDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbRECIBOS"
    Public Const DetailTableName As String = ""

    ''' <summary>
    ''' Returns True after the script runs; any failure is thrown wrapped, so False is never
    ''' returned.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbRECIBOS, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbRECIBOSDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
