' Runs the dbPERCDEDUSAT setup script and reads rows from that table. GetConcetpOfType builds a
' SELECT DISTINCT over HeaderTableName, left-joined to dbENC49. When a type is given, the query is
' filtered by the Tipo column. Results are returned as a DataTable.
Imports System.Data
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_dbPERCDEDUSATDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbPERCDEDUSAT"
    Public Const DetailTableName As String = ""

    ''' <summary>
    ''' Unlike the query method, this method rethrows its errors wrapped with a prefix, so it never
    ''' returns False.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            Dim _Cmd As String = My.Resources.dbPERCDEDUSAT
            SqlHelper.ExecuteNonQuery(_Cmd, CONFIG.SystemConnectionString)

            Return True
        Catch ex As Exception
            Throw New Exception($"CLS_dbPERCDEDUSATDAL.CreaEstructura: {ex.Message}", ex)
        End Try
    End Function

    Public Function GetConcetpOfType(Type As String) As DataTable
        Try
            Dim _Sql As New StringBuilder
            ' DISTINCT merges the repeated rows that appear when several dbENC49 rows match one
            ' Clave and Tipo pair.
            _Sql.AppendLine("Select  DISTINCT ")
            _Sql.AppendFormat("{0} as CLAVE_CONCEPTO, ", "Clave")
            _Sql.AppendFormat("{0}, ", "Descripcion")
            _Sql.AppendFormat("{0} as concepto_pdc, ", "Tipo")
            ' For example, Tipo "P", Clave "001" and Descripcion "Sueldo" give clave_nombre "P001
            ' - Sueldo" and clave_tipo "001_P".
            _Sql.AppendFormat("{0}+''+{1}+' - '+{2} as clave_nombre, ", "Tipo", "Clave", "Descripcion")
            _Sql.AppendFormat("{0}+'_'+{1} as clave_tipo ", "Clave", "Tipo")
            _Sql.AppendFormat("FROM {0} ", CLS_dbPERCDEDUSATDAL.HeaderTableName)
            _Sql.AppendFormat("LEFT JOIN {0} ON {0}.{2} = {1}.{3} AND {0}.{4} = {1}.{5} ", "dbENC49", CLS_dbPERCDEDUSATDAL.HeaderTableName, "cve93", "Clave", "cve94", "Tipo")
            ' A null or blank Type means no WHERE clause, so every type is returned. Single quotes
            ' are doubled, so O'X becomes 'O''X'.
            If Not String.IsNullOrWhiteSpace(Type) Then
                _Sql.AppendFormat("WHERE {0}.{1} = '{2}' ", CLS_dbPERCDEDUSATDAL.HeaderTableName, "Tipo", Type.Replace("'", "''"))
            End If
            _Sql.AppendFormat("ORDER BY {0} ASC", "Clave")

            Return SqlHelper.ExecuteDatatable(_Sql.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            ' Errors are traced, not thrown, so callers get Nothing and must check for it.
            System.Diagnostics.Trace.TraceError($"CLS_dbPERCDEDUSATDAL.GetConcetpOfType: {ex}")
        End Try
        Return Nothing
    End Function

End Class
End Namespace
