Imports LORVAVEX.PROCNASA

Namespace DataLayer
  ''' <summary>
  ''' Creates the dbCAMPOS_MELRETIX system table. This table belongs to no book, so the book-related
  ''' constants are empty.
  ''' </summary>
  Public Class CLS_dbCAMPOS_DEMDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbCAMPOS_MELRETIX"
    Public Const DetailTableName As String = ""

    ''' <summary>
    ''' Runs the stored dbCAMPOS_MELRETIX script. Failure never returns False; it throws with the
    ''' original exception kept as inner.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
      Try
        DataAccess.SqlHelper.ExecuteNonQuery(My.Resources.dbCAMPOS_MELRETIX, GLOBAL.CONFIG.SystemConnectionString)
        Return True
      Catch ex As Exception
        Dim ErrMessage As String
        ErrMessage = String.Format("CLS_dbCAMPOS_DEMDAL.CreaEstructura: {0}", ex.Message)
        Throw New Exception(ErrMessage, ex)
      End Try
    End Function
  End Class
End Namespace
