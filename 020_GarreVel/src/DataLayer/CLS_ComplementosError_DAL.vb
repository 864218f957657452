' Reads the largest Bitacora value in the ComplementosError table as a one-row, one-column
' DataTable, and ISNULL gives 0 when the table has no rows.
Imports System.Text
Namespace DataLayer
Public Class CLS_ComplementosError_DAL
    Public Const BooKName As String = "ComplementosError"

    Public Function GetIdBitacora() As DataTable
        Try
            Dim sSQL As New StringBuilder
            sSQL.AppendLine("select ")
            sSQL.AppendFormat("isnull(max({0}),0) as {0} ", "Bitacora")
            sSQL.AppendFormat("FROM {0}", BooKName)
            Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sSQL.ToString(), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Catch ex As Exception
            ' Failures are rethrown with the method name put in front of the message.
            Throw New Exception(String.Format("GetIdBitacora:{0}", ex.Message))
        End Try
    End Function

End Class
End Namespace
