' Creates the dbPERCDEDUSAT table from a resource SQL script and reads its rows back as a
' DataTable. The read query left-joins dbENC49 on key and type columns, can filter by one type,
' and formats display columns from Clave, Tipo and Descripcion, ordered by Clave.
Imports System.Text
Imports LORVAVEX.PROCNASA

Namespace DataLayer
Public Class CLS_dbPERCDEDUSATDAL
    Public Const BookName As String = ""
    Public Const SubSetName As String = ""
    Public Const HeaderTableName As String = "dbPERCDEDUSAT"
    Public Const DetailTableName As String = ""
    ''' <summary>
    ''' Returns True or throws a wrapping exception prefixed with this method's name; it never
    ''' returns False.
    ''' </summary>
    Public Function CreaEstructura() As Boolean
        Try
            '
            DataAccess.SqlHelper.ExecuteNonQuery(My.Resources.dbPERCDEDUSAT, [GLOBAL].CONFIG.SystemConnectionString)
            '
            Return True
            '
        Catch ex As Exception
            '
            Dim strMessage As String = String.Format("CLS_dbPERCDEDUSATDAL.CreaEstructura: {0}", ex.Message)
            '
            Throw New Exception(strMessage, ex)
            '
        End Try
    End Function
    ''' <summary>
    ''' On any error the exception is written to the trace listeners and the function ends without a
    ''' return value, so callers get Nothing instead of a DataTable.
    ''' </summary>
    Public Function GetConcetpOfType(Type As String) As DataTable
        Try
            Dim sd = New StringBuilder
            sd.AppendLine("Select  DISTINCT ")
            sd.AppendFormat("{0} as CLAVE_CONCEPTO, ", "Clave")
            sd.AppendFormat("{0}, ", "Descripcion")
            sd.AppendFormat("{0} as concepto_pdc, ", "Tipo")
            ' clave_nombre joins Tipo and Clave with no separator, then ' - ' and Descripcion;
            ' Tipo A, Clave 01, Descripcion Base gives A01 - Base, and clave_tipo for that row is
            ' 01_A.
            sd.AppendFormat("{0}+''+{1}+' - '+{2} as clave_nombre, ", "Tipo", "Clave", "Descripcion")
            sd.AppendFormat("{0}+'_'+{1} as clave_tipo ", "Clave", "Tipo")
            sd.AppendFormat("FROM {0} ", HeaderTableName)
            ' The left join keeps rows that have no dbENC49 match, and DISTINCT drops repeats when
            ' several dbENC49 rows match one row.
            sd.AppendFormat("LEFT JOIN {0} ON {0}.{2} = {1}.{3} AND {0}.{4} = {1}.{5} ", "dbENC49", HeaderTableName, "cve93", "Clave", "cve94", "Tipo")

            ' A Nothing, empty or whitespace Type skips the filter and returns all types;
            ' otherwise single quotes are doubled so the value stays inside the SQL literal, e.g.
            ' O'X becomes O''X.
            If Not String.IsNullOrWhiteSpace(Type) Then sd.AppendFormat("WHERE {0}.{1} = '{2}' ", HeaderTableName, "Tipo", Type.Replace("'", "''"))
            sd.AppendFormat("ORDER BY {0} ASC", "Clave")
            Return DataAccess.SqlHelper.ExecuteDatatable(sd.ToString, [GLOBAL].CONFIG.SystemConnectionString)
        Catch ex As Exception
            Global.System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
    End Function
End Class
End Namespace
