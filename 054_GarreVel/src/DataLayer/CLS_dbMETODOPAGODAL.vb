' Runs the dbMetodoPago resource script on the system connection and exposes the dbMETODOPAGO
' table name as HeaderTableName.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbMETODOPAGODAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbMETODOPAGO"
    Public Const DetailTableName As String = ""

    Public Function CreaEstructura() As Boolean
        Try
            ' The resource name, not HeaderTableName, chooses which script runs, so changing one
            ' does not change the other.
            SqlHelper.ExecuteNonQuery(My.Resources.dbMetodoPago, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbMETODOPAGODAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

End Class
End Namespace
