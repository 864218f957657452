' Creates the dbCATRESPALDOS table by running a script stored in the project resources over the
' system connection. It belongs to no book, so the book-related constants are empty.
Imports LORVAVEX.PROCNASA

Namespace DataLayer
  Public Class CLS_dbCATRESPALDOSDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbCATRESPALDOS"
    Public Const DetailTableName As String = ""

    ''' <summary>
    ''' Returns True on success and otherwise throws with the original exception as inner.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
      Try
        DataAccess.SqlHelper.ExecuteNonQuery(My.Resources.dbCATRESPALDOS, GLOBAL.CONFIG.SystemConnectionString)
        Return True
      Catch ex As Exception
        Dim ErrMessage As String
        ErrMessage = String.Format("CLS_dbCATRESPALDOSDAL.CreaEstructura: {0}", ex.Message)
        Throw New Exception(ErrMessage, ex)
      End Try
    End Function
  End Class
End Namespace
