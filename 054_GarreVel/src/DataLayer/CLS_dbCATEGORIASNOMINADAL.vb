' Creates the dbCATEGORIASNOMINA table structure by running a script stored in the project
' resources over the system connection. CreaEstructura returns True on success and otherwise
' throws, keeping the original exception as inner.
Imports LORVAVEX.PROCNASA

Namespace DataLayer
  Public Class CLS_dbCATEGORIASNOMINADAL
    Public Const BookName As String = "PERIODICIDADPAGO"
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbCATEGORIASNOMINA"
    Public Const DetailTableName As String = "dbCATEGORIASNOMINA_DET"

    Public Function CreaEstructura() As Boolean
      Try
        ' The entire resource script is sent as one command.
        DataAccess.SqlHelper.ExecuteNonQuery(My.Resources.dbCATEGORIASNOMINA, GLOBAL.CONFIG.SystemConnectionString)
        Return True
      Catch ex As Exception
        Dim ErrMessage As String
        ErrMessage = String.Format("CLS_dbCATEGORIASNOMINADAL.CreaEstructura: {0}", ex.Message)
        Throw New Exception(ErrMessage, ex)
      End Try
    End Function
  End Class
End Namespace
