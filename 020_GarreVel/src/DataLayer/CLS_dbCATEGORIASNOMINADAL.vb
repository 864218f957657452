' Creates the dbCATEGORIASNOMINA structure by running the SQL script stored in the
' dbCATEGORIASNOMINA resource on the system connection.
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
Public Class CLS_dbCATEGORIASNOMINADAL
    Public Const BookName As String = "PERIODICIDADPAGO"
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbCATEGORIASNOMINA"
    Public Const DetailTableName As String = "dbCATEGORIASNOMINA_DET"

    Function CreaEstructura() As Boolean
        Try
            ' Creamos el libro
            SqlHelper.ExecuteNonQuery(My.Resources.dbCATEGORIASNOMINA, CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            Dim cadMessage As String = String.Format("CLS_dbCATEGORIASNOMINADAL.CreaEstructura: {0}", ex.Message)
            ' The original exception is kept as the inner exception, so the caller gets both the
            ' prefixed message and the details of the SQL error.
            Throw New Exception(cadMessage, ex)
        End Try
    End Function
End Class
End Namespace
