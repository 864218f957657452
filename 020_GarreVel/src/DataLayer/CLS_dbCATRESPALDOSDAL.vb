' Creates the dbCATRESPALDOS structure by running the dbCATRESPALDOS resource script on the system
' connection.
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess


Namespace DataLayer
Public Class CLS_dbCATRESPALDOSDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbCATRESPALDOS"
    Public Const DetailTableName As String = ""

    Function CreaEstructura() As Boolean
        Try
            ' Creamos el libro
            SqlHelper.ExecuteNonQuery(My.Resources.dbCATRESPALDOS, CONFIG.SystemConnectionString)
            ' True is the only value returned; any failure in the script leaves through the Catch
            ' as an exception instead of False.
            Return True
        Catch ex As Exception
            Dim cadMessage As String = String.Format("CLS_dbCATRESPALDOSDAL.CreaEstructura: {0}", ex.Message)
            Throw New Exception(cadMessage, ex)
        End Try
    End Function
End Class
End Namespace
