' Executes the dbMODOOPERACION script stored in My.Resources through SqlHelper on the system
' connection, with HeaderTableName naming the table.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbMODOOPERACIONDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbMODOOPERACION"
    Public Const DetailTableName As String = ""

    Public Function CreaEstructura() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(My.Resources.dbMODOOPERACION, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            ' Adds the class and method prefix to the message and keeps the original error as the
            ' inner exception.
            Throw New Exception($"CLS_dbMODOOPERACIONDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
