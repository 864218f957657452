' Reads the highest Bitacora value stored in the ComplementosError table and returns it as a
' one-row DataTable.
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_ComplementosError_DAL
    Public Const BooKName As String = "ComplementosError"

    Public Function GetIdBitacora() As DataTable
        Try
            Dim sb As New StringBuilder
            sb.AppendLine("select ")
            ' ISNULL turns the NULL that MAX yields on an empty table into 0, so callers get 0
            ' rather than a null value when no rows exist.
            sb.AppendFormat("isnull(max({0}),0) as {0} ", "Bitacora")
            sb.AppendFormat("FROM {0}", BooKName)
            Return SqlHelper.ExecuteDatatable(sb.ToString(), CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("GetIdBitacora:{0}", ex.Message))
        End Try
    End Function


End Class
End Namespace
