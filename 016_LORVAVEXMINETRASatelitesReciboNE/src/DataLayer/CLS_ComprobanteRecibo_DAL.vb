' Builds and runs ad hoc SQL against the receipt table eRecibos and the voucher (comprobante)
' books, returning DataTables for payroll-receipt reports and lookups. The constructor copies the
' system connection string and creates the CLS_MAESTRA helper, which later turns a logical name or
' book id into a table name placed in the SQL text. The summary pivots of the concept reports and
' GetComprobantesCancelados depend on that helper having been created. Each query method assembles
' one batch, often with temp tables that the same batch creates and drops, and sends it to
' SqlHelper.ExecuteDatatable in a single call. Month lists and year strings pass through
' ListaEnteros or Integer.Parse before they are placed in the text.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.EVRERA.GLOBAL
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.Facturak.DataLayer
Imports System.Text

Namespace DataLayer
    ''' <summary>
    ''' Keeps no per-call state besides MaestraDal and ConnectionString; most query methods read
    ''' CONFIG.SystemConnectionString directly, while GetComprobantesCancelados uses the
    ''' ConnectionString property.
    ''' </summary>
    Public Class CLS_ComprobanteRecibo_DAL

        ''' <summary>
        ''' Assigned only when CONFIG.SystemConnectionString is non-empty at construction, so the
        ''' non-detailed ConceptosSAT and ConceptosNomina and GetComprobantesCancelados require a
        ''' configured connection when the object is created.
        ''' </summary>
        Private MaestraDal As CLS_MAESTRA
        ''' <summary>
        ''' Used as a LIKE prefix against des_bloq in dbCONF_BLOQ, so every active book whose
        ''' description starts with this text takes part in GetComprobantesCancelados.
        ''' </summary>
        Public Const BookNameComprobantes As String = "eFact_Cfds"

        ''' <summary>
        ''' Among the query methods, only GetComprobantesCancelados reads it, for both the book
        ''' lookup and the final batch.
        ''' </summary>
        Public Property ConnectionString As String

        Public Sub New()

            ' An empty configured connection leaves both ConnectionString and MaestraDal unset
            ' instead of building a helper with no connection.
            If Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then
                ConnectionString = CONFIG.SystemConnectionString
                MaestraDal = New CLS_MAESTRA With {.ConnectionString = ConnectionString}
            End If

        End Sub

        ''' <summary>
        ''' Fetches the header rows of one voucher book whose NUM_DOC matches the ComprobanteId of
        ''' each input row. The book comes from ComprobanteBookId of the first row only, so all rows
        ''' are expected to share a book, and the table needs at least one row both for that lookup
        ''' and for the INSERT to have a values list.
        ''' </summary>
        Public Function GetRecibos(ByVal Recibos As DataTable) As DataTable
            Dim Result As DataTable
            Try
                Dim sql As New System.Text.StringBuilder
                ' #TMP holds the ids so the final SELECT can join on them; the batch creates,
                ' fills, reads and drops it in one execution.
                sql.AppendLine("CREATE TABLE #TMP(ID INT) ")
                Dim cont As Integer = 0
                sql.AppendLine("INSERT INTO #TMP VALUES ")
                For Each Recibo As DataRow In Recibos.Rows
                    ' Starts a new INSERT every 89 values: for 200 rows the text gets three INSERT
                    ' statements with 89, 89 and 22 tuples. Resetting cont to 0 makes the
                    ' separator logic below treat the next tuple as the first of its statement.
                    If cont = 89 Then
                        sql.AppendLine("INSERT INTO #TMP VALUES ")
                        cont = 0
                    End If
                    ' No comma before the first tuple of each INSERT and a comma before every
                    ' later one, producing e.g. (10),(11),(12).
                    sql.AppendFormat("{0}", IIf(cont = 0, "", ","))
                    ' The id is written into the SQL text as it stands, so ComprobanteId must hold
                    ' a numeric value for the INT column.
                    sql.AppendFormat("({0})", Recibo("ComprobanteId"))
                    cont += 1
                Next

                ' CInt on the ToString result requires the first row's book id to be numeric text.
                Dim compBookId = CInt(Recibos.Rows(0).Item("ComprobanteBookId").ToString)
                ' A separate CLS_MAESTRA is built from CONFIG here instead of using MaestraDal, so
                ' this lookup does not depend on the constructor having created it.
                Dim compBookTableName As String = New CLS_MAESTRA With {.ConnectionString = CONFIG.SystemConnectionString
                                    }.GetHeaderTableName(compBookId)
                ' Returns every column of the book table for rows whose NUM_DOC is in #TMP; an id
                ' listed twice yields the matching row twice because the join matches each #TMP
                ' row.
                sql.AppendFormat("SELECT COMP.* FROM {0} AS COMP ", compBookTableName)
                sql.AppendFormat("INNER JOIN #TMP ON #TMP.ID = COMP.NUM_DOC ")
                ' The drop follows the SELECT in the same batch, so the result set is already
                ' produced when the temp table goes away.
                sql.AppendLine("drop table #TMP ")
                Result = SqlHelper.ExecuteDatatable(sql.ToString, CONFIG.SystemConnectionString, 999)
            Catch ex As Exception

            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Builds a yearly summary of stamped, uncanceled receipt concepts for year Periodo,
        ''' described through the SAT catalogs. With Detallado the per-employee monthly rows come
        ''' back directly, sorted by NumEmpleado; without it they are pivoted into one column per
        ''' month using the Meses table resolved through MaestraDal.
        ''' </summary>
        Public Function ConceptosSAT(ByVal Periodo As Integer, ByVal Detallado As Boolean) As DataTable
            Dim result As DataTable
            Try
                Dim sql As New System.Text.StringBuilder
                ' The first statement copies qualifying receipts into #RECIBO so the three grouped
                ' queries below read the same filtered set; employee columns are copied only when
                ' Detallado because only then do later statements reference them.
                sql.AppendFormat("SELECT ")
                If Detallado Then
                    sql.AppendFormat("{0},", "NumEmpleado")
                    sql.AppendFormat("{0},", "RazonSocial")
                End If
                sql.AppendFormat("{0},", "FechaPago")
                sql.AppendFormat("{0},", "TipoMovimiento")
                sql.AppendFormat("{0},", "TipoPercepcion_Deduccion")
                sql.AppendFormat("{0},", "Clave")
                sql.AppendFormat("{0},", "Concepto")
                sql.AppendFormat("{0},", "ImporteExento")
                sql.AppendFormat("{0},", "ImporteGravado")
                sql.AppendFormat("{0},", "TipoOtroPago")
                sql.AppendFormat("{0},", "OtroPagoImporte")
                sql.AppendFormat("{0} ", "OtroPagoClave")
                sql.AppendFormat("INTO #RECIBO FROM {0} WHERE ", "eRecibos")
                ' Periodo is an Integer, so only digits reach the text. The filters keep receipts
                ' that are processed, linked to a positive book and voucher id, with ErrorMessage
                ' exactly 'OK', and with IsCanceled 0 or NULL.
                sql.AppendFormat("YEAR({0}) = {1} ", "FechaPago", Periodo)
                sql.AppendFormat("And {0} = 1 ", "Procesado")
                sql.AppendFormat("And ISNULL({0},0) > 0 ", "ComprobanteBookId")
                sql.AppendFormat("And ISNULL({0},0) > 0 ", "ComprobanteId")
                sql.AppendFormat("And {0} = 'OK' ", "ErrorMessage")
                sql.AppendFormat("AND isnull({0},0) = 0 ", "IsCanceled")

                'Percepciones
                sql.AppendFormat("SELECT ")
                ' Percepciones branch: movement types P, H, S and J, labeled 'P'. IMPORTE is
                ' exento plus gravado, e.g. exento 200 and gravado 800 give 1000.
                sql.AppendLine("'P' as TIPO, ")
                sql.AppendFormat("MONTH({0}) as MES, ", "FechaPago")
                If Detallado Then
                    sql.AppendFormat("{0},", "NumEmpleado")
                    sql.AppendFormat("{0},", "RazonSocial")
                End If

                sql.AppendFormat("{0},", "TipoPercepcion_Deduccion")
                sql.AppendFormat("{0},", "Descripcion")
                sql.AppendFormat("SUM({0}) AS {0},", "ImporteGravado")
                sql.AppendFormat("SUM({0}) AS {0},", "ImporteExento")
                sql.AppendFormat("SUM({0})+SUM({1}) AS IMPORTE ", "ImporteExento", "ImporteGravado")
                ' In summary mode, INTO #REC in the first SELECT of the UNION ALL makes SQL Server
                ' store the combined result of all three branches in #REC for the pivot below.
                If Not Detallado Then
                    sql.AppendLine(" INTO #REC ")
                End If
                sql.AppendLine("FROM #RECIBO ")
                ' The inner join keeps only receipts whose code exists in SATTipoPercepcion and
                ' takes Descripcion from that catalog, so codes missing from the catalog do not
                ' appear in this report.
                sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = #RECIBO.{2} ", "SATTipoPercepcion", "Clave", "TipoPercepcion_Deduccion")
                sql.AppendLine("WHERE ")
                sql.AppendFormat("#RECIBO.{0} IN('P','H','S','J') ", "TipoMovimiento")
                ' Groups per month, code and catalog description; with Detallado also per
                ' employee, giving one row per employee, month and concept.
                sql.AppendFormat("GROUP BY MONTH({0}), {1},{2}.{3} ", "FechaPago", "TipoPercepcion_Deduccion", "SATTipoPercepcion", "Descripcion")
                If Detallado Then
                    sql.AppendFormat(",{0},{1} ", "NumEmpleado", "RazonSocial")
                End If
                ' Each branch after UNION ALL must keep the column count and order of this first
                ' branch, which also supplies the column names of the combined result.
                sql.AppendLine("UNION ALL ")

                'Deducciones
                sql.AppendFormat("SELECT ")
                ' Deducciones branch: types D and I. Gravado and exento are forced to 0 and the
                ' total appears only in IMPORTE, so summing the gravado and exento columns over
                ' the result counts perceptions alone.
                sql.AppendLine("'D' as TIPO, ")
                sql.AppendFormat("MONTH({0}) as MES, ", "FechaPago")
                If Detallado Then
                    sql.AppendFormat("{0},", "NumEmpleado")
                    sql.AppendFormat("{0},", "RazonSocial")
                End If
                sql.AppendFormat("{0},", "TipoPercepcion_Deduccion")
                sql.AppendFormat("{0},", "Descripcion")
                sql.AppendFormat("0 AS {0},", "ImporteGravado")
                sql.AppendFormat("0 AS {0},", "ImporteExento")
                sql.AppendFormat("SUM({0})+SUM({1}) AS IMPORTE ", "ImporteExento", "ImporteGravado")
                sql.AppendLine("FROM #RECIBO ")
                ' Deduction codes are looked up in SATTipoDeduccion, so codes absent from that
                ' catalog are likewise dropped.
                sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = #RECIBO.{2} ", "SATTipoDeduccion", "Clave", "TipoPercepcion_Deduccion")
                sql.AppendLine("WHERE ")
                sql.AppendFormat("#RECIBO.{0} IN ('D','I') ", "TipoMovimiento")
                sql.AppendFormat("GROUP BY MONTH({0}), {1},{2}.{3} ", "FechaPago", "TipoPercepcion_Deduccion", "SATTipoDeduccion", "Descripcion")
                If Detallado Then
                    sql.AppendFormat(",{0},{1} ", "NumEmpleado", "RazonSocial")
                End If
                sql.AppendLine("UNION ALL ")

                'Otros Pagos
                sql.AppendFormat("SELECT ")
                ' Otros pagos branch: type O, keyed by TipoOtroPago, described from
                ' SATTipoOtroPago and valued by OtroPagoImporte alone.
                sql.AppendLine("'O' as TIPO, ")
                sql.AppendFormat("MONTH({0}) as MES, ", "FechaPago")
                If Detallado Then
                    sql.AppendFormat("{0},", "NumEmpleado")
                    sql.AppendFormat("{0},", "RazonSocial")
                End If
                sql.AppendFormat("{0},", "TipoOtroPago")
                sql.AppendFormat("{0},", "Descripcion")
                sql.AppendFormat("0 AS {0},", "ImporteGravado")
                sql.AppendFormat("0 AS {0},", "ImporteExento")
                sql.AppendFormat("SUM({0}) AS IMPORTE ", "OtroPagoImporte")
                sql.AppendLine("FROM #RECIBO ")
                sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = #RECIBO.{2} ", "SATTipoOtroPago", "Clave", "TipoOtroPago")
                sql.AppendLine("WHERE ")
                sql.AppendFormat("#RECIBO.{0} = 'O' ", "TipoMovimiento")
                sql.AppendFormat("GROUP BY MONTH({0}), {1},{2}.{3}, {4} ", "FechaPago", "TipoPercepcion_Deduccion", "SATTipoOtroPago", "Descripcion", "TipoOtroPago")
                If Detallado Then
                    sql.AppendFormat(",{0},{1} ", "NumEmpleado", "RazonSocial")
                    ' With Detallado this ORDER BY closes the whole UNION ALL, so rows from all
                    ' three branches come back sorted together by NumEmpleado.
                    sql.AppendFormat("order by {0} ", "NumEmpleado")
                End If
                ' #RECIBO is no longer needed once the union has been returned or stored in #REC.
                sql.AppendLine(" DROP TABLE #RECIBO ")

                ' Summary mode pivots #REC: rows join the Meses table on month number to get
                ' NombreMes, and PIVOT spreads IMPORTE into twelve named columns, so NombreMes
                ' values must match those names exactly. Example: a 'P' row for month 3 with
                ' IMPORTE 1000 fills Marzo with 1000, and with no other months ISNULL leaves the
                ' other eleven at 0. TIPO descending lists P, then O, then D.
                If Not Detallado Then
                    Dim Meses As String = MaestraDal.GetHeaderTableName("Meses")
                    sql.AppendFormat(" 
                        select Tipo,TipoPercepcion_Deduccion,Descripcion,isnull([Enero],0) as Enero,isnull([Febrero],0) as [Febrero],isnull([Marzo],0) as Marzo,isnull([Abril],0) as Abril,isnull([Mayo], 0) as Mayo,isnull([Junio],0) as Junio,isnull([Julio],0) as Julio ,isnull([Agosto],0) as Agosto,isnull([Septiembre],0) as Septiembre,isnull([Octubre],0) as Octubre,isnull([Noviembre],0) as Noviembre,isnull([Diciembre],0) as Diciembre from (
                        SELECT Tipo,Importe, {0}.NombreMes, TipoPercepcion_Deduccion, Descripcion FROM #REC
                        INNER JOIN {0} ON {0}.NUMEROMES =  #REC.MES
                        ) t
                        pivot (
	                        AVG(IMPORTE)
	                        FOR NombreMes IN ([Enero],[Febrero],[Marzo],[Abril],[Mayo],[Junio],[Julio],[Agosto],[Septiembre],[Octubre],[Noviembre],[Diciembre])
                        ) AS Res order by Res.TIPO DESC, Res.TipoPercepcion_Deduccion;
                ", Meses)
                    ' #REC is dropped after the pivot SELECT within the same batch.
                    sql.AppendLine("DROP TABLE #REC ")
                End If

                ' In each mode one statement returns rows, the union when detailed and the pivot
                ' otherwise, so that set fills the DataTable.
                result = SqlHelper.ExecuteDatatable(sql.ToString, CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                ' Rethrows as a plain Exception carrying only the message; the original exception
                ' type and stack trace are not attached.
                Throw New Exception(ex.Message)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Same shape as ConceptosSAT, but concepts come from the receipt's own Clave and Concepto
        ''' rather than SAT catalog joins, so codes absent from the catalogs still appear. Other
        ''' payments are grouped by TipoOtroPago, OtroPagoClave and OtroPagoConcepto.
        ''' </summary>
        Public Function ConceptosNomina(ByVal Periodo As Integer, ByVal Detallado As Boolean) As DataTable
            Dim result As DataTable
            Try
                Dim sql As New System.Text.StringBuilder
                sql.AppendFormat("SELECT ")
                If Detallado Then
                    sql.AppendFormat("{0},", "NumEmpleado")
                    sql.AppendFormat("{0},", "RazonSocial")
                End If
                sql.AppendFormat("{0},", "FechaPago")
                sql.AppendFormat("{0},", "TipoMovimiento")
                sql.AppendFormat("{0},", "TipoPercepcion_Deduccion")
                sql.AppendFormat("{0},", "Clave")
                sql.AppendFormat("{0},", "Concepto")
                sql.AppendFormat("{0},", "ImporteExento")
                sql.AppendFormat("{0},", "ImporteGravado")
                sql.AppendFormat("{0},", "TipoOtroPago")
                sql.AppendFormat("{0},", "OtroPagoImporte")
                ' OtroPagoConcepto is copied here, unlike in ConceptosSAT, because the
                ' other-payments branch groups on it and shows it.
                sql.AppendFormat("{0},", "OtroPagoConcepto")
                sql.AppendFormat("{0} ", "OtroPagoClave")
                sql.AppendFormat("INTO #RECIBO FROM {0} WHERE ", "eRecibos")
                sql.AppendFormat("YEAR({0}) = {1} ", "FechaPago", Periodo)
                sql.AppendFormat("AND {0} = 1 ", "Procesado")
                sql.AppendFormat("AND ISNULL({0},0) > 0 ", "ComprobanteBookId")
                sql.AppendFormat("AND ISNULL({0},0) > 0 ", "ComprobanteId")
                sql.AppendFormat("AND {0} = 'OK' ", "ErrorMessage")
                sql.AppendFormat("AND isnull({0},0) = 0 ", "IsCanceled")

                'Percepciones
                sql.AppendFormat("SELECT ")
                sql.AppendLine("'P' as TIPO, ")
                sql.AppendFormat("MONTH({0}) as MES, ", "FechaPago")
                If Detallado Then
                    sql.AppendFormat("{0},", "NumEmpleado")
                    sql.AppendFormat("{0},", "RazonSocial")
                End If
                sql.AppendFormat("{0},", "TipoPercepcion_Deduccion")
                sql.AppendFormat("{0},", "Clave")
                sql.AppendFormat("{0},", "Concepto")
                sql.AppendFormat("SUM({0}) AS {0},", "ImporteGravado")
                sql.AppendFormat("SUM({0}) AS {0},", "ImporteExento")
                sql.AppendFormat("SUM({0})+SUM({1}) AS IMPORTE ", "ImporteExento", "ImporteGravado")
                ' As in ConceptosSAT, INTO #REC in the first branch captures the whole union for
                ' the summary pivot.
                If Not Detallado Then
                    sql.AppendLine("INTO #REC ")
                End If
                sql.AppendLine("FROM #RECIBO ")
                sql.AppendLine("WHERE ")
                sql.AppendFormat("#RECIBO.{0} IN ('P','H','S','J') ", "TipoMovimiento")
                ' With no catalog join, grouping on Clave and Concepto gives one row per distinct
                ' code and text pair per month.
                sql.AppendFormat("GROUP BY MONTH({0}), {1},{2},{3} ", "FechaPago", "TipoPercepcion_Deduccion", "Clave", "Concepto")
                If Detallado Then
                    sql.AppendFormat(" ,{0},{1} ", "NumEmpleado", "RazonSocial")
                End If
                sql.AppendLine("UNION ALL ")


                'Deducciones
                sql.AppendFormat("SELECT ")
                sql.AppendLine("'D' as TIPO, ")
                sql.AppendFormat("MONTH({0}) as MES, ", "FechaPago")
                If Detallado Then
                    sql.AppendFormat("{0},", "NumEmpleado")
                    sql.AppendFormat("{0},", "RazonSocial")
                End If
                sql.AppendFormat("{0},", "TipoPercepcion_Deduccion")
                sql.AppendFormat("{0},", "Clave")
                sql.AppendFormat("{0},", "Concepto")
                ' Deductions again carry their total only in IMPORTE, with gravado and exento set
                ' to 0.
                sql.AppendFormat("0 AS {0},", "ImporteGravado")
                sql.AppendFormat("0 AS {0},", "ImporteExento")
                sql.AppendFormat("SUM({0})+SUM({1}) AS IMPORTE ", "ImporteExento", "ImporteGravado")

                sql.AppendLine("FROM #RECIBO ")
                sql.AppendLine("WHERE ")
                sql.AppendFormat("#RECIBO.{0} IN('D','I') ", "TipoMovimiento")
                sql.AppendFormat("GROUP BY MONTH({0}), {1},{2},{3} ", "FechaPago", "TipoPercepcion_Deduccion", "Clave", "Concepto")
                If Detallado Then
                    sql.AppendFormat(" ,{0},{1} ", "NumEmpleado", "RazonSocial")
                End If
                sql.AppendLine("UNION ALL ")

                'Otros Pagos
                sql.AppendFormat("SELECT ")
                sql.AppendLine("'O' as TIPO, ")
                sql.AppendFormat("MONTH({0}) as MES, ", "FechaPago")
                If Detallado Then
                    sql.AppendFormat("{0},", "NumEmpleado")
                    sql.AppendFormat("{0},", "RazonSocial")
                End If
                ' TipoOtroPago, OtroPagoClave and OtroPagoConcepto sit in the
                ' TipoPercepcion_Deduccion, Clave and Concepto positions, since UNION ALL matches
                ' columns by position and names come from the first branch.
                sql.AppendFormat("{0},", "TipoOtroPago")
                sql.AppendFormat("{0},", "OtroPagoClave")
                sql.AppendFormat("{0},", "OtroPagoConcepto")
                sql.AppendFormat("0 AS {0},", "ImporteGravado")
                sql.AppendFormat("0 AS {0},", "ImporteExento")
                sql.AppendFormat("SUM({0}) ", "OtroPagoImporte")
                sql.AppendLine("FROM #RECIBO ")
                sql.AppendLine("WHERE ")
                sql.AppendFormat("#RECIBO.{0} = 'O' ", "TipoMovimiento")
                sql.AppendFormat("GROUP BY MONTH({0}), {1},{2},{3} ", "FechaPago", "TipoOtroPago", "OtroPagoClave", "OtroPagoConcepto")
                If Detallado Then
                    sql.AppendFormat(" ,{0},{1} ", "NumEmpleado", "RazonSocial")
                    sql.AppendFormat("order by {0} ", "NumEmpleado")
                End If
                sql.AppendLine("DROP TABLE #RECIBO ")

                ' The pivot keeps TIPO, TipoPercepcion_Deduccion, CLAVE and CONCEPTO as row keys;
                ' unlike ConceptosSAT there is no ORDER BY, so row order is whatever the server
                ' returns.
                If Not Detallado Then
                    Dim Meses As String = MaestraDal.GetHeaderTableName("Meses")
                    sql.AppendFormat(" 
                    SELECT Tipo,TipoPercepcion_Deduccion,CLAVE, CONCEPTO,isnull([Enero],0) as Enero,isnull([Febrero],0) as [Febrero],isnull([Marzo],0) as Marzo,isnull([Abril],0) as Abril,isnull([Mayo], 0) as Mayo,isnull([Junio],0) as Junio,isnull([Julio],0) as Julio ,isnull([Agosto],0) as Agosto,isnull([Septiembre],0) as Septiembre,isnull([Octubre],0) as Octubre,isnull([Noviembre],0) as Noviembre,isnull([Diciembre],0) as Diciembre FROM (
                        SELECT  {0}.NombreMes, TIPO,TipoPercepcion_Deduccion, CLAVE, CONCEPTO, IMPORTE FROM #REC
                        INNER JOIN {0} ON {0}.NumeroMes =  #REC.MES
                        ) T
                        PIVOT (
	                        AVG(IMPORTE)
	                        FOR NombreMes IN (
		                        [Enero],[Febrero],[Marzo],[Abril],[Mayo],[Junio],[Julio],[Agosto],[Septiembre],[Octubre],[Noviembre],[Diciembre]
	                        )
                        ) AS RES;
                    ", Meses)
                    sql.AppendLine("DROP TABLE #REC ")
                End If

                ' Runs the whole batch in one call; only the union (detailed) or the pivot
                ' (summary) statement returns rows.
                result = SqlHelper.ExecuteDatatable(sql.ToString, CONFIG.SystemConnectionString, 999)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Lists each positive NumEmpleado with at least one receipt paid in year Anio and in any
        ''' month of Meses, a comma-separated list such as "1,2,3". No processed or canceled filter
        ''' is applied here.
        ''' </summary>
        Public Function GetNumEmpleados(ByVal Anio As Integer, ByVal Meses As String) As DataTable
            Try
                Dim sql As New StringBuilder
                sql.AppendLine("SELECT ")
                sql.AppendFormat("{0} ", "NumEmpleado")
                sql.AppendFormat("FROM {0} ", "eRecibos")
                sql.AppendLine("WHERE ")
                sql.AppendFormat("YEAR({0}) = {1} ", "FechaPago", Anio)
                ' ListaEnteros rewrites the month list so only parsed integers reach the IN
                ' clause; a non-numeric entry throws before any query runs.
                sql.AppendFormat("AND MONTH({0}) IN ({1}) ", "FechaPago", ListaEnteros(Meses))
                sql.AppendFormat("and {0} > {1} ", "NumEmpleado", 0)
                ' GROUP BY yields one row per employee, and ORDER BY returns them in ascending
                ' order.
                sql.AppendFormat("GROUP BY {0} ", "NumEmpleado")
                sql.AppendFormat("ORDER BY {0} ", "NumEmpleado")
                Return SqlHelper.ExecuteDatatable(sql.ToString, CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                ' Prefixes the method name to the message of the rethrown plain Exception.
                Throw New Exception("GetNumEmpleados: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Normalizes a comma-separated integer list: each piece is trimmed, parsed with the
        ''' invariant culture and rejoined with commas. " 01, 2 ,10" becomes "1,2,10" and duplicates
        ''' are kept; an empty string or a piece like "a" makes Integer.Parse throw FormatException,
        ''' and a value beyond the Int32 range throws OverflowException.
        ''' </summary>
        Private Shared Function ListaEnteros(ByVal valores As String) As String
            Dim numeros As New System.Collections.Generic.List(Of String)
            For Each valor As String In valores.Split(","c)
                numeros.Add(Integer.Parse(valor.Trim(), System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
            Next
            Return String.Join(",", numeros)
        End Function

        ''' <summary>
        ''' Returns the distinct years found in FechaPago, newest first, in a column aliased
        ''' FechaPago; every receipt counts, whatever its status.
        ''' </summary>
        Public Function GetAnios() As DataTable
            Try
                Dim sql As New StringBuilder
                sql.AppendLine("SELECT ")
                sql.AppendFormat("YEAR({0}) as {0} ", "FechaPago")
                sql.AppendFormat("FROM {0} ", "eRecibos")
                sql.AppendFormat("GROUP BY YEAR({0}) ", "FechaPago")
                sql.AppendFormat("ORDER BY YEAR({0}) DESC ", "FechaPago")
                Return SqlHelper.ExecuteDatatable(sql.ToString, CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(": " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Lists the distinct vouchers of one employee for a year and set of months, limited to
        ''' processed, error-free, uncanceled receipts. Ordering by book and then voucher id keeps
        ''' rows of one book together, and the rows carry ComprobanteBookId and ComprobanteId, the
        ''' columns the GetRecibos overloads read.
        ''' </summary>
        Public Function GetDataOfNum(ByVal Anio As String, ByVal Months As String, ByVal NumEmpleado As String)
            Try

                Dim sql As New StringBuilder
                sql.AppendLine("SELECT DISTINCT ")
                sql.AppendFormat("{0} ,", "NumEmpleado")
                sql.AppendFormat("{0} ,", "ComprobanteBookId")
                sql.AppendFormat("{0} ,", "ComprobanteId")
                sql.AppendFormat("{0} ,", "FechaPago")
                sql.AppendFormat("{0} ", "Sucursal")
                sql.AppendFormat("FROM {0} ", "eRecibos")
                sql.AppendLine("WHERE ")
                sql.AppendFormat("{0} > 0 ", "NUM_DOC")
                sql.AppendFormat("AND {0} = 1 ", "Procesado")
                sql.AppendFormat("AND {0} = 'OK' ", "ErrorMessage")
                sql.AppendFormat("AND ISNULL({0},0) = 0 ", "IsCanceled")
                ' Anio is parsed before insertion, so a non-numeric year throws FormatException
                ' here.
                sql.AppendFormat("AND YEAR({0}) = {1} ", "FechaPago", Integer.Parse(Anio, System.Globalization.CultureInfo.InvariantCulture))
                sql.AppendFormat("AND MONTH({0}) IN({1}) ", "FechaPago", ListaEnteros(Months))
                ' NumEmpleado is compared as a quoted string; doubling each single quote keeps it
                ' a single literal, e.g. 12'3 becomes '12''3'.
                sql.AppendFormat("AND {0}  = '{1}' ", "NumEmpleado", Replace(NumEmpleado, "'", "''"))
                sql.AppendFormat("ORDER BY {0},{1}", "ComprobanteBookId", "ComprobanteId")
                Return SqlHelper.ExecuteDatatable(sql.ToString, CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(":" & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same as the DataTable overload, but the book comes from the ComprobanteBookId argument
        ''' rather than the first row, and errors are rethrown with a ': ' prefix. The array needs
        ''' at least one row so the INSERT has values, and a non-numeric book id makes
        ''' Convert.ToInt32 throw FormatException.
        ''' </summary>
        Public Function GetRecibos(ByVal Recibos As DataRow(), ByVal ComprobanteBookId As String) As DataTable
            Dim Result As DataTable
            Try
                Dim sql As New System.Text.StringBuilder
                sql.AppendLine("CREATE TABLE #TMP(ID INT) ")
                Dim cont As Integer = 0
                sql.AppendLine("INSERT INTO #TMP VALUES ")
                For Each Recibo As DataRow In Recibos
                    ' Same 89-tuple batching as the other overload.
                    If cont = 89 Then
                        sql.AppendLine("INSERT INTO #TMP VALUES ")
                        cont = 0
                    End If
                    sql.AppendFormat("{0}", IIf(cont = 0, "", ","))
                    sql.AppendFormat("({0})", Recibo("ComprobanteId"))
                    cont += 1
                Next
                Dim compBookTableName As String = New CLS_MAESTRA With {.ConnectionString = CONFIG.SystemConnectionString
                                   }.GetHeaderTableName(Convert.ToInt32(ComprobanteBookId))
                sql.AppendFormat("SELECT COMP.* FROM {0} AS COMP ", compBookTableName)
                sql.AppendFormat("INNER JOIN #TMP ON #TMP.ID = COMP.NUM_DOC ")
                sql.AppendLine("drop table #TMP ")
                Result = SqlHelper.ExecuteDatatable(sql.ToString, CONFIG.SystemConnectionString, 999)
            Catch ex As Exception
                Throw New Exception(": " & ex.Message)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Returns cancelled vouchers (isCancelled = 1, NUM_DOC &gt; 0) from every active voucher
        ''' book, limited to payroll series and, when user assignments exist, to the series and
        ''' branches assigned to the current login. One SELECT per book is built and they are joined
        ''' with UNION into a single batch.
        ''' </summary>
        Public Function GetComprobantesCancelados() As DataTable
            Dim Result As DataTable
            Try
                ' Debe estar asigando a las diferentes sucursales y departamentos ya que solo estos tienen que 
                ' poder consultar los comprobantes
                Dim u2s As Boolean = False

                ' u2s becomes True only when the user-branch table name resolves and the DAO
                ' returns at least one row for the argument "0=0"; it then switches on the
                ' EmisorName filter below.
                Dim eFact_UserSucursal As String = MaestraDal.GetHeaderTableName("eFact_UserSucursal")
                If Not String.IsNullOrEmpty(eFact_UserSucursal) Then
                    Dim u2c As New Facturak.DataLayer.CLS_UserSucursalDAO
                    Dim lu2s As IList(Of LORVAVEX.MINETRA.Satelites.Facturak.Entities.CLS_UserSucursalEntity) = u2c.GetUserSucursal("0=0")
                    If lu2s.Count > 0 Then
                        u2s = True
                    End If
                End If

                ' Debe estar asigando a las diferentes series del sistema, ya que solo estos podran consultar 
                ' los comprobantes a su elegir o segun sus series permitidas
                Dim u2ser As Boolean = False
                ' u2ser follows the same rule with the user-series table and switches on the
                ' FolioSeries assignment filter.
                Dim eFact_UserSerie As String = MaestraDal.GetHeaderTableName("eFact_UserSerie")
                If Not String.IsNullOrEmpty(eFact_UserSerie) Then
                    Dim u2sc As New Facturak.DataLayer.CLS_UserSerieDAO
                    Dim lu2sc As IList(Of Facturak.Entities.CLS_UserSerieEntity) = u2sc.GetUserSerie("0=0")
                    If lu2sc.Count > 0 Then
                        u2ser = True
                    End If
                End If

                Dim sqlObtenerBooks As String
                ' Picks active books (estatus 'A') whose des_bloq starts with
                ' BookNameComprobantes; each cve_bloq is a book id resolved to its table through
                ' GetHeaderTableName.
                sqlObtenerBooks = String.Format("select cve_bloq,des_bloq from dbCONF_BLOQ where (des_bloq like '{0}%') and estatus = 'A'", BookNameComprobantes)

                Dim windows As DataTable = SqlHelper.ExecuteDatatable(sqlObtenerBooks, ConnectionString)

                Dim sql As String = ""
                ' Cada libro forma parte de la union de resultados
                Dim unioncomando As String
                unioncomando = "UNION"

                ' NumBooks and cont decide where UNION goes; cont starts at 1 and is compared
                ' before it is incremented.
                Dim NumBooks As Integer = windows.Rows.Count

                Dim cont As Integer = 1
                Dim CompBookId As Integer
                Dim compBookTableName As String
                ' The login is quote-doubled because it is embedded in single-quoted literals in
                ' the assignment subqueries.
                Dim usuarioLogin As String = Replace(gUsuario.Login, "'", "''")

                'Obtencion de todas las series de nomina
                Dim Eop_OperType As String = MaestraDal.GetHeaderTableName("eFact_OperType")
                Dim Eop_Folios As String = MaestraDal.GetHeaderTableName("eFact_Folios")
                ' The batch opens by filling table variable @series with payroll series:
                ' @operationType gets NUM_DOC of one operation type whose TypeDescription contains
                ' NOMINA, and @series gets the series of that type with NUM_DOC > 0. If no type
                ' matches, @operationType stays NULL, @series stays empty and every per-book
                ' SELECT returns nothing.
                sql = "declare @series table(Series nvarchar(100));" & vbCrLf
                sql += "declare @operationType FLOAT;" & vbCrLf
                sql += String.Format("SET @operationType = (SELECT TOP 1 NUM_DOC FROM {0} WHERE TypeDescription LIKE '%NOMINA%');", Eop_OperType) & vbCrLf
                sql += String.Format("INSERT INTO @series(Series) Select [Series] FROM {0} WHERE OperationType = @operationType And NUM_DOC > 0;", Eop_Folios) & vbCrLf
                ' Each book contributes one SELECT with the same column list in the same order;
                ' UNION depends on that alignment, so a column change has to be made in all four
                ' variants.
                For Each window As DataRow In windows.Rows
                    CompBookId = CInt(window("cve_bloq"))
                    compBookTableName = MaestraDal.GetHeaderTableName(CompBookId)
                    ' Both flags filter by the user's series and by EmisorName in the user's
                    ' branches; one flag applies only its own filter; neither keeps only the
                    ' payroll-series and cancellation conditions.
                    If u2ser Then
                        If u2s Then
                            'Cuadno esta asignado usuario a serie y sucursal no importa el departamento
                            sql &= String.Format("Select tbl.CVE_BLOQ,tbl.NUM_DOC,tbl.FHA_ALTA," & _
                                "tbl.USUARIO,tbl.ULTIMOUSR,tbl.Email,tbl.FolioSeries,tbl.FolioNumber," & _
                                "tbl.UUID,tbl.FechaTimbrado,tbl.FolioApprovalYear,tbl.FolioApprovalNumber,tbl.InvoiceDate,tbl.ReceptorRFC," & _
                                "tbl.ReceptorName,tbl.SubTotal,tbl.Descuento,tbl.IVA,tbl.IvaRetenido,tbl.IsrRetenido,tbl.Total,tbl.isSent," & _
                                "tbl.isCancelled,tbl.CancelledOn, tbl.NoControl, tbl.CVE_BLOQ As BookId, tbl.OperationType, tbl.Moneda, tbl.Paridad, " & _
                                "tbl.CancelledOnSAT, IsNull(tbl.IsCancelledSAT,0) As IsCancelledSAT, tbl.Departamento, tbl.MotivoSAT, tbl.FolioSustitucion from {0} tbl " & _
                                "where (tbl.num_doc>0) And (tbl.isCancelled=1) and (tbl.FolioSeries IN(SELECT Series FROM @series)) " & _
                                "And tbl.FolioSeries In (Select us.serie from {1} us where us.asignadoausuario='{2}') and tbl.EmisorName in " & _
                                "(select Sucursal from {3} where AsignadoAUsuario='{2}')", _
                                compBookTableName, eFact_UserSerie, usuarioLogin, eFact_UserSucursal)
                        Else


                            'Cuadno esta asignado usuario a serie y no a sucursal no importa el departamento
                            sql &= String.Format("select tbl.CVE_BLOQ,tbl.NUM_DOC,tbl.FHA_ALTA,tbl.USUARIO,tbl.ULTIMOUSR,tbl.Email,tbl.FolioSeries,tbl.FolioNumber," & _
                                "tbl.UUID,tbl.FechaTimbrado,tbl.FolioApprovalYear,tbl.FolioApprovalNumber,tbl.InvoiceDate,tbl.ReceptorRFC,tbl.ReceptorName,tbl.SubTotal," & _
                                "tbl.Descuento,tbl.IVA,tbl.IvaRetenido,tbl.IsrRetenido,tbl.Total,tbl.isSent,tbl.isCancelled,tbl.CancelledOn, tbl.NoControl, tbl.CVE_BLOQ as BookId," & _
                                " tbl.OperationType, tbl.Moneda, tbl.Paridad, tbl.CancelledOnSAT, IsNull(tbl.IsCancelledSAT,0) As IsCancelledSAT, tbl.Departamento, " & _
                                "tbl.MotivoSAT, tbl.FolioSustitucion from {0} tbl " & _
                                "where (tbl.num_doc>0) and (tbl.isCancelled=1) and (tbl.FolioSeries IN(SELECT Series FROM @series)) and tbl.FolioSeries in (select us.serie from {1} us where us.asignadoausuario='{2}')", _
                                compBookTableName, eFact_UserSerie, usuarioLogin)
                        End If
                    Else
                        ' EmisorName is matched against the Sucursal values assigned to the login.
                        If u2s Then


                            'Cuadno no esta asignado usuario a serie y si a sucursal no importa el departamento
                            sql &= String.Format("select " & _
                                "tbl.CVE_BLOQ," & _
                                " tbl.NUM_DOC," & _
                                " tbl.FHA_ALTA," & _
                                " tbl.USUARIO," & _
                                " tbl.ULTIMOUSR," & _
                                " tbl.Email," & _
                                " tbl.FolioSeries," & _
                                " tbl.FolioNumber, " & _
                                " tbl.UUID," & _
                                " tbl.FechaTimbrado," & _
                                " tbl.FolioApprovalYear," & _
                                " tbl.FolioApprovalNumber," & _
                                " tbl.InvoiceDate," & _
                                " tbl.ReceptorRFC," & _
                                " tbl.ReceptorName," & _
                                " tbl.SubTotal," & _
                                " tbl.Descuento," & _
                                " tbl.IVA," & _
                                " tbl.IvaRetenido," & _
                                " tbl.IsrRetenido," & _
                                " tbl.Total," & _
                                " tbl.isSent," & _
                                " tbl.isCancelled," & _
                                " tbl.CancelledOn, " & _
                                " tbl.NoControl, " & _
                                " tbl.CVE_BLOQ as BookId, " & _
                                " tbl.OperationType, " & _
                                " tbl.Moneda, " & _
                                " tbl.Paridad, " & _
                                " tbl.CancelledOnSAT, IsNull( tbl.IsCancelledSAT,0) As IsCancelledSAT, " & _
                                " tbl.Departamento," & _
                                " tbl.MotivoSAT," & _
                                " tbl.FolioSustitucion from {0} tbl " & _
                                "where (tbl.num_doc>0) and (tbl.isCancelled=1) and (tbl.FolioSeries IN(SELECT Series FROM @series)) and tbl.EmisorName in " & _
                                "(select Sucursal from {1} where AsignadoAUsuario='{2}')", _
                                compBookTableName, _
                                eFact_UserSucursal, _
                                usuarioLogin)
                        Else


                            'Cuadno no esta asignado usuario a serie y no a sucursal no importa el departamento
                            sql &= String.Format("select " & _
                                "tbl.CVE_BLOQ," & _
                                "tbl.NUM_DOC," & _
                                "tbl.FHA_ALTA," & _
                                "tbl.USUARIO," & _
                                "tbl.ULTIMOUSR," & _
                                "tbl.Email," & _
                                "tbl.FolioSeries," & _
                                "tbl.FolioNumber, " & _
                                "tbl.UUID, " & _
                                "tbl.FechaTimbrado," & _
                                "tbl.FolioApprovalYear," & _
                                "tbl.FolioApprovalNumber," & _
                                "tbl.InvoiceDate," & _
                                "tbl.ReceptorRFC," & _
                                "tbl.ReceptorName," & _
                                "tbl.SubTotal," & _
                                "tbl.Descuento," & _
                                "tbl.IVA," & _
                                "tbl.IvaRetenido," & _
                                "tbl.IsrRetenido," & _
                                "tbl.Total," & _
                                "tbl.isSent," & _
                                "tbl.isCancelled," & _
                                "tbl.CancelledOn, " & _
                                "tbl.NoControl, " & _
                                "tbl.CVE_BLOQ as BookId, " & _
                                "tbl.OperationType, " & _
                                "tbl.Moneda, " & _
                                "tbl.Paridad, " & _
                                "tbl.CancelledOnSAT, IsNull(tbl.IsCancelledSAT,0) As IsCancelledSAT, " & _
                                "tbl.Departamento, " & _
                                "tbl.MotivoSAT, " & _
                                "tbl.FolioSustitucion from {0} tbl " & _
                                "where (tbl.num_doc>0) and (tbl.isCancelled=1) and (tbl.FolioSeries IN(SELECT Series FROM @series))", compBookTableName)
                        End If
                    End If
                    ' Adds UNION between books but not after the last: with 3 books cont is 1 and
                    ' 2 for the first two (3 > cont) and 3 for the last, giving SELECT UNION
                    ' SELECT UNION SELECT. UNION also removes rows that are identical across
                    ' books.
                    sql &= IIf(NumBooks > cont, String.Format("{0} {1} {0}", vbCrLf, unioncomando), "")
                    cont += 1
                Next
                sql = sql + vbCrLf + "DROP TABLE IF EXISTS #series;"

                ' Declarations, inserts and the unioned SELECT run as one batch on
                ' ConnectionString, which @series requires because a table variable only lives
                ' within its batch.
                Result = SqlHelper.ExecuteDatatable(sql, ConnectionString, 999)
            Catch ex As Exception
                ' Wraps errors with the method name, keeping only the original message.
                Throw New Exception(String.Format("GetComprobantesCancelados: {0}", ex.Message))
            End Try
            Return Result
        End Function

    End Class

End Namespace
