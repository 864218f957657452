' Reads payroll receipt rows from the eRecibos table and related header tables. Each method
' composes a multi-statement SQL batch in a StringBuilder and runs it through
' SqlHelper.ExecuteDatatable with the system connection string. Lookup methods return years,
' employee numbers and per-employee receipt keys. The GetRecibos overloads take such keys, stage
' them in a #TMP table and join them to the header table that CLS_MAESTRA names for a
' ComprobanteBookId. The two concept reports stage one year of receipts in #RECIBO, total them
' into 'P', 'D' and 'O' groups, and either return those rows per employee or pivot them into
' twelve month columns.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Namespace DataLayer
''' <summary>
''' Every query reads the connection string from [GLOBAL].CONFIG directly; the class keeps only one
''' CLS_MAESTRA as shared state.
''' </summary>
Public Class CLS_ComprobanteRecibo_DAL
    ''' <summary>
    ''' Created at declaration and then replaced in the constructor by an instance carrying the
    ''' system connection string; only the concept reports use it, to resolve the "Meses" table
    ''' name.
    ''' </summary>
    Dim MaestraDal As New CLS_MAESTRA
    Public Sub New()
        MaestraDal = New CLS_MAESTRA With {
            .ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
        }
    End Sub
    ''' <summary>
    ''' Returns every column of the header table rows whose NUM_DOC matches a ComprobanteId in
    ''' Recibos. The temp table, inserts, select and drop go to the server as one string, so #TMP
    ''' exists only for that execution.
    ''' </summary>
    Public Function GetRecibos(Recibos As DataTable) As DataTable
        Try
            Dim SQL As New Text.StringBuilder
            SQL.AppendLine("CREATE TABLE #TMP(ID INT) ")
            SQL.AppendLine("INSERT INTO #TMP VALUES ")
            Dim cont As Integer = 0
            For Each row As DataRow In Recibos.Rows
                ' Starts a new INSERT after each 89 values, so 200 rows produce inserts of 89, 89
                ' and 22 tuples.
                If cont = 89 Then
                    SQL.AppendLine("INSERT INTO #TMP VALUES ")
                    cont = 0
                End If
                ' A comma goes only between tuples of the same INSERT: three rows give
                ' (5),(7),(9), and the first tuple after a restart gets none.
                SQL.AppendFormat("{0}", IIf(cont = 0, "", ","))
                SQL.AppendFormat("({0})", row("ComprobanteId"))
                cont += 1
            Next
            ' The book id comes from the first row alone, so all rows are read against that one
            ' book's header table; the table needs at least one row.
            Dim ComprobanteBookId As Integer = CInt(Recibos.Rows(0)("ComprobanteBookId").ToString)
            Dim Maestra As New CLS_MAESTRA With {
                .ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            }
            ' The header table name is interpolated into the FROM clause, so the table read
            ' changes with the book.
            Dim HeaderTable As String = Maestra.GetHeaderTableName(ComprobanteBookId)

            SQL.AppendFormat("SELECT COMP.* FROM {0} AS COMP ", HeaderTable)
            ' ComprobanteId values are matched against the header's NUM_DOC column; ids with no
            ' matching header row simply drop out of the result.
            SQL.AppendFormat("INNER JOIN #TMP ON #TMP.ID = COMP.NUM_DOC ")
            SQL.AppendLine("drop table #TMP ")
            Dim DT As DataTable = SqlHelper.ExecuteDatatable(SQL.ToString, [GLOBAL].CONFIG.SystemConnectionString, 999)
            Return DT

        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Periodo filters YEAR(FechaPago). With Detallado, NumEmpleado and RazonSocial are added to
    ''' every select list and GROUP BY and the union rows are returned as they are. Without it, the
    ''' rows go to #REC and are pivoted by month.
    ''' </summary>
    Public Function ConceptosSAT(Periodo As Integer, ByVal Detallado As Boolean) As DataTable
        Try

            Dim SQL As New Text.StringBuilder
            SQL.AppendFormat("SELECT ")
            If Detallado Then
                SQL.AppendFormat("{0},", "NumEmpleado")
                SQL.AppendFormat("{0},", "RazonSocial")
            End If

            SQL.AppendFormat("{0},", "FechaPago")
            SQL.AppendFormat("{0},", "TipoMovimiento")
            SQL.AppendFormat("{0},", "TipoPercepcion_Deduccion")
            SQL.AppendFormat("{0},", "Clave")
            SQL.AppendFormat("{0},", "Concepto")
            SQL.AppendFormat("{0},", "ImporteExento")
            SQL.AppendFormat("{0},", "ImporteGravado")
            SQL.AppendFormat("{0},", "TipoOtroPago")
            SQL.AppendFormat("{0},", "OtroPagoImporte")
            SQL.AppendFormat("{0} ", "OtroPagoClave")
            ' SELECT ... INTO creates #RECIBO with only the listed columns, and later selects read
            ' only from it, so a column needed downstream must be added here too.
            SQL.AppendFormat("INTO #RECIBO FROM {0} WHERE ", "eRecibos")
            SQL.AppendFormat("YEAR({0}) = {1} ", "FechaPago", Periodo)
            SQL.AppendFormat("And {0} = 1 ", "Procesado")
            SQL.AppendFormat("And ISNULL({0},0) > 0 ", "ComprobanteBookId")
            SQL.AppendFormat("And ISNULL({0},0) > 0 ", "ComprobanteId")
            SQL.AppendFormat("And {0} = 'OK' ", "ErrorMessage")
            ' Only processed receipts with both ids positive, ErrorMessage exactly 'OK' and
            ' IsCanceled null or 0 enter #RECIBO.
            SQL.AppendFormat("AND isnull({0},0) = 0 ", "IsCanceled")
            SQL.AppendFormat("SELECT ")
            ' The literal TIPO tags each union branch: 'P' for movement types P, H, S and J, 'D'
            ' for D and I, 'O' for O. Any other TipoMovimiento appears in no branch.
            SQL.AppendLine("'P' as TIPO, ")
            SQL.AppendFormat("MONTH({0}) as MES, ", "FechaPago")
            If Detallado Then
                SQL.AppendFormat("{0},", "NumEmpleado")
                SQL.AppendFormat("{0},", "RazonSocial")
            End If
            SQL.AppendFormat("{0},", "TipoPercepcion_Deduccion")
            SQL.AppendFormat("{0},", "Descripcion")
            SQL.AppendFormat("SUM({0}) AS {0},", "ImporteGravado")
            SQL.AppendFormat("SUM({0}) AS {0},", "ImporteExento")
            ' IMPORTE is the exento sum plus the gravado sum; for example, 400 exento and 600
            ' gravado give 1000.
            SQL.AppendFormat("SUM({0})+SUM({1}) AS IMPORTE ", "ImporteExento", "ImporteGravado")
            ' In SQL Server an INTO in the first select of a UNION ALL stores the whole union, so
            ' #REC receives all three branches, not just the 'P' rows.
            If Detallado = False Then
                SQL.AppendLine(" INTO #REC ")
            End If

            SQL.AppendLine("FROM #RECIBO ")
            ' The inner join keeps only rows whose key has a SATTipoPercepcion entry and takes
            ' Descripcion from that catalog; keys missing from the catalog leave the totals.
            SQL.AppendFormat("INNER JOIN {0} ON {0}.{1} = #RECIBO.{2} ", "SATTipoPercepcion", "Clave", "TipoPercepcion_Deduccion")
            SQL.AppendLine("WHERE ")
            SQL.AppendFormat("#RECIBO.{0} IN('P','H','S','J') ", "TipoMovimiento")
            SQL.AppendFormat("GROUP BY MONTH({0}), {1},{2}.{3} ", "FechaPago", "TipoPercepcion_Deduccion", "SATTipoPercepcion", "Descripcion")
            If Detallado = True Then
                SQL.AppendFormat(",{0},{1} ", "NumEmpleado", "RazonSocial")
            End If
            SQL.AppendLine("UNION ALL ")
            SQL.AppendFormat("SELECT ")
            SQL.AppendLine("'D' as TIPO, ")
            SQL.AppendFormat("MONTH({0}) as MES, ", "FechaPago")
            If Detallado Then
                SQL.AppendFormat("{0},", "NumEmpleado")
                SQL.AppendFormat("{0},", "RazonSocial")
            End If
            SQL.AppendFormat("{0},", "TipoPercepcion_Deduccion")
            SQL.AppendFormat("{0},", "Descripcion")
            ' Deduction rows report zero gravado and exento so the columns line up with the 'P'
            ' branch; their total sits only in IMPORTE.
            SQL.AppendFormat("0 AS {0},", "ImporteGravado")
            SQL.AppendFormat("0 AS {0},", "ImporteExento")
            SQL.AppendFormat("SUM({0})+SUM({1}) AS IMPORTE ", "ImporteExento", "ImporteGravado")
            SQL.AppendLine("FROM #RECIBO ")
            SQL.AppendFormat("INNER JOIN {0} ON {0}.{1} = #RECIBO.{2} ", "SATTipoDeduccion", "Clave", "TipoPercepcion_Deduccion")
            SQL.AppendLine("WHERE ")
            SQL.AppendFormat("#RECIBO.{0} IN ('D','I') ", "TipoMovimiento")
            SQL.AppendFormat("GROUP BY MONTH({0}), {1},{2}.{3} ", "FechaPago", "TipoPercepcion_Deduccion", "SATTipoDeduccion", "Descripcion")
            If Detallado = True Then
                SQL.AppendFormat(",{0},{1} ", "NumEmpleado", "RazonSocial")
            End If

            SQL.AppendLine("UNION ALL ")
            SQL.AppendFormat("SELECT ")
            SQL.AppendLine("'O' as TIPO, ")
            SQL.AppendFormat("MONTH({0}) as MES, ", "FechaPago")
            If Detallado Then
                SQL.AppendFormat("{0},", "NumEmpleado")
                SQL.AppendFormat("{0},", "RazonSocial")
            End If
            ' TipoOtroPago fills the position of TipoPercepcion_Deduccion; a UNION takes column
            ' names from its first select, so other-payment keys appear under
            ' TipoPercepcion_Deduccion.
            SQL.AppendFormat("{0},", "TipoOtroPago")
            SQL.AppendFormat("{0},", "Descripcion")
            SQL.AppendFormat("0 AS {0},", "ImporteGravado")
            SQL.AppendFormat("0 AS {0},", "ImporteExento")
            SQL.AppendFormat("SUM({0}) AS IMPORTE ", "OtroPagoImporte")
            SQL.AppendLine("FROM #RECIBO ")
            SQL.AppendFormat("INNER JOIN {0} ON {0}.{1} = #RECIBO.{2} ", "SATTipoOtroPago", "Clave", "TipoOtroPago")
            SQL.AppendLine("WHERE ")
            SQL.AppendFormat("#RECIBO.{0} = 'O' ", "TipoMovimiento")
            ' Grouping also by TipoPercepcion_Deduccion splits one other-payment key into separate
            ' rows when that column differs among its receipts.
            SQL.AppendFormat("GROUP BY MONTH({0}), {1},{2}.{3}, {4} ", "FechaPago", "TipoPercepcion_Deduccion", "SATTipoOtroPago", "Descripcion", "TipoOtroPago")
            If Detallado = True Then
                SQL.AppendFormat(",{0},{1} ", "NumEmpleado", "RazonSocial")
                ' This ORDER BY follows the last branch and so sorts the whole union by
                ' NumEmpleado; it is only added in the detailed case.
                SQL.AppendFormat("order by {0} ", "NumEmpleado")
            End If
            ' #RECIBO is no longer needed once the union has run; the pivot reads only #REC.
            SQL.AppendLine(" DROP TABLE #RECIBO ")
            If Detallado = False Then
                ' The month table's NumeroMes joins to MES, and its NombreMes values must match
                ' the twelve bracketed pivot columns, or that month's amounts vanish from the
                ' result.
                Dim HT As String = MaestraDal.GetHeaderTableName("Meses")
                ' The pivot groups by the remaining columns Tipo, TipoPercepcion_Deduccion and
                ' Descripcion; the gravado and exento sums are left out of the derived table. When
                ' one #REC row feeds a cell, AVG returns its IMPORTE: a 'P' row with MES 3 and
                ' IMPORTE 1500 puts 1500 in the column matching month 3, and ISNULL turns the
                ' other eleven into 0. Several rows sharing key and month give their average, not
                ' their sum. TIPO descending lists 'P', then 'O', then 'D'.
                SQL.AppendFormat(" 
                        select Tipo,TipoPercepcion_Deduccion,Descripcion,isnull([Enero],0) as Enero,isnull([Febrero],0) as [Febrero],isnull([Marzo],0) as Marzo,isnull([Abril],0) as Abril,isnull([Mayo], 0) as Mayo,isnull([Junio],0) as Junio,isnull([Julio],0) as Julio ,isnull([Agosto],0) as Agosto,isnull([Septiembre],0) as Septiembre,isnull([Octubre],0) as Octubre,isnull([Noviembre],0) as Noviembre,isnull([Diciembre],0) as Diciembre from (
                        SELECT Tipo,Importe, {0}.NombreMes, TipoPercepcion_Deduccion, Descripcion FROM #REC
                        INNER JOIN {0} ON {0}.NUMEROMES =  #REC.MES
                        ) t
                        pivot (
	                        AVG(IMPORTE)
	                        FOR NombreMes IN ([Enero],[Febrero],[Marzo],[Abril],[Mayo],[Junio],[Julio],[Agosto],[Septiembre],[Octubre],[Noviembre],[Diciembre])
                        ) AS Res order by Res.TIPO DESC, Res.TipoPercepcion_Deduccion;
                ", HT)
                SQL.AppendLine("DROP TABLE #REC ")
            End If
            Dim DT As DataTable = SqlHelper.ExecuteDatatable(SQL.ToString, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            Return DT

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Runs the same staging, branches and pivot as ConceptosSAT, but keys are the receipts' own
    ''' Clave and Concepto, so no catalog join removes rows. The 'O' branch takes OtroPagoClave and
    ''' OtroPagoConcepto, which land under the Clave and Concepto names of the first select.
    ''' </summary>
    Public Function ConceptosNomina(Periodo As Integer, ByVal Detallado As Boolean) As DataTable
        Try
            Dim SQL As New Text.StringBuilder
            SQL.AppendFormat("SELECT ")
            If Detallado Then
                SQL.AppendFormat("{0},", "NumEmpleado")
                SQL.AppendFormat("{0},", "RazonSocial")
            End If
            SQL.AppendFormat("{0},", "FechaPago")
            SQL.AppendFormat("{0},", "TipoMovimiento")
            SQL.AppendFormat("{0},", "TipoPercepcion_Deduccion")
            SQL.AppendFormat("{0},", "Clave")
            SQL.AppendFormat("{0},", "Concepto")
            SQL.AppendFormat("{0},", "ImporteExento")
            SQL.AppendFormat("{0},", "ImporteGravado")
            SQL.AppendFormat("{0},", "TipoOtroPago")
            SQL.AppendFormat("{0},", "OtroPagoImporte")
            ' OtroPagoConcepto is staged here because the 'O' branch reports it; ConceptosSAT does
            ' not stage it.
            SQL.AppendFormat("{0},", "OtroPagoConcepto")
            SQL.AppendFormat("{0} ", "OtroPagoClave")
            SQL.AppendFormat("INTO #RECIBO FROM {0} WHERE ", "eRecibos")
            SQL.AppendFormat("YEAR({0}) = {1} ", "FechaPago", Periodo)
            SQL.AppendFormat("AND {0} = 1 ", "Procesado")
            SQL.AppendFormat("AND ISNULL({0},0) > 0 ", "ComprobanteBookId")
            SQL.AppendFormat("AND ISNULL({0},0) > 0 ", "ComprobanteId")
            SQL.AppendFormat("AND {0} = 'OK' ", "ErrorMessage")
            SQL.AppendFormat("AND isnull({0},0) = 0 ", "IsCanceled")
            SQL.AppendFormat("SELECT ")
            SQL.AppendLine("'P' as TIPO, ")
            SQL.AppendFormat("MONTH({0}) as MES, ", "FechaPago")
            If Detallado Then
                SQL.AppendFormat("{0},", "NumEmpleado")
                SQL.AppendFormat("{0},", "RazonSocial")
            End If
            SQL.AppendFormat("{0},", "TipoPercepcion_Deduccion")
            SQL.AppendFormat("{0},", "Clave")
            SQL.AppendFormat("{0},", "Concepto")
            SQL.AppendFormat("SUM({0}) AS {0},", "ImporteGravado")
            SQL.AppendFormat("SUM({0}) AS {0},", "ImporteExento")
            SQL.AppendFormat("SUM({0})+SUM({1}) AS IMPORTE ", "ImporteExento", "ImporteGravado")
            ' As in ConceptosSAT, this INTO captures all three union branches in #REC.
            If Detallado = False Then
                SQL.AppendLine("INTO #REC ")
            End If
            SQL.AppendLine("FROM #RECIBO ")
            SQL.AppendLine("WHERE ")
            SQL.AppendFormat("#RECIBO.{0} IN ('P','H','S','J') ", "TipoMovimiento")
            SQL.AppendFormat("GROUP BY MONTH({0}), {1},{2},{3} ", "FechaPago", "TipoPercepcion_Deduccion", "Clave", "Concepto")
            If Detallado = True Then
                SQL.AppendFormat(" ,{0},{1} ", "NumEmpleado", "RazonSocial")
            End If
            SQL.AppendLine("UNION ALL ")
            SQL.AppendFormat("SELECT ")
            SQL.AppendLine("'D' as TIPO, ")
            SQL.AppendFormat("MONTH({0}) as MES, ", "FechaPago")
            If Detallado Then
                SQL.AppendFormat("{0},", "NumEmpleado")
                SQL.AppendFormat("{0},", "RazonSocial")
            End If
            SQL.AppendFormat("{0},", "TipoPercepcion_Deduccion")
            SQL.AppendFormat("{0},", "Clave")
            SQL.AppendFormat("{0},", "Concepto")
            SQL.AppendFormat("0 AS {0},", "ImporteGravado")
            SQL.AppendFormat("0 AS {0},", "ImporteExento")
            SQL.AppendFormat("SUM({0})+SUM({1}) AS IMPORTE ", "ImporteExento", "ImporteGravado")
            SQL.AppendLine("FROM #RECIBO ")
            SQL.AppendLine("WHERE ")
            SQL.AppendFormat("#RECIBO.{0} IN('D','I') ", "TipoMovimiento")
            SQL.AppendFormat("GROUP BY MONTH({0}), {1},{2},{3} ", "FechaPago", "TipoPercepcion_Deduccion", "Clave", "Concepto")
            If Detallado = True Then
                SQL.AppendFormat(" ,{0},{1} ", "NumEmpleado", "RazonSocial")
            End If
            SQL.AppendLine("UNION ALL ")
            SQL.AppendFormat("SELECT ")
            SQL.AppendLine("'O' as TIPO, ")
            SQL.AppendFormat("MONTH({0}) as MES, ", "FechaPago")
            If Detallado Then
                SQL.AppendFormat("{0},", "NumEmpleado")
                SQL.AppendFormat("{0},", "RazonSocial")
            End If
            SQL.AppendFormat("{0},", "TipoOtroPago")
            SQL.AppendFormat("{0},", "OtroPagoClave")
            SQL.AppendFormat("{0},", "OtroPagoConcepto")
            SQL.AppendFormat("0 AS {0},", "ImporteGravado")
            SQL.AppendFormat("0 AS {0},", "ImporteExento")
            SQL.AppendFormat("SUM({0}) ", "OtroPagoImporte")
            SQL.AppendLine("FROM #RECIBO ")
            SQL.AppendLine("WHERE ")
            SQL.AppendFormat("#RECIBO.{0} = 'O' ", "TipoMovimiento")
            ' The 'O' branch groups by its own key columns, giving one row per month,
            ' other-payment type, clave and concepto.
            SQL.AppendFormat("GROUP BY MONTH({0}), {1},{2},{3} ", "FechaPago", "TipoOtroPago", "OtroPagoClave", "OtroPagoConcepto")
            If Detallado = True Then
                SQL.AppendFormat(" ,{0},{1} ", "NumEmpleado", "RazonSocial")
                SQL.AppendFormat("order by {0} ", "NumEmpleado")
            End If
            SQL.AppendLine("DROP TABLE #RECIBO ")
            If Detallado = False Then
                Dim HT As String = MaestraDal.GetHeaderTableName("Meses")
                ' The pivot groups by Tipo, TipoPercepcion_Deduccion, CLAVE and CONCEPTO. Each
                ' cell holds the average IMPORTE of the #REC rows sharing those values and the
                ' month, which is the single row's amount when only one exists. No ORDER BY is
                ' applied to this result.
                SQL.AppendFormat(" 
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
                    ", HT)
                SQL.AppendLine("DROP TABLE #REC ")
            End If
            Dim DT As DataTable = SqlHelper.ExecuteDatatable(SQL.ToString, [GLOBAL].CONFIG.SystemConnectionString, 999)
            Return DT
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Lists distinct positive employee numbers with any eRecibos row in the given year and months;
    ''' no Procesado, ErrorMessage or cancellation filter applies here.
    ''' </summary>
    Public Function GetNumEmpleados(Anio As Integer, Meses As String) As DataTable
        Try
            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine("SELECT ")
            SQL.AppendFormat("{0} ", "NumEmpleado")
            SQL.AppendFormat("FROM {0} ", "eRecibos")
            SQL.AppendLine("WHERE ")
            SQL.AppendFormat("YEAR({0}) = {1} ", "FechaPago", Anio)
            ' Meses is a comma list, and each piece goes through Val and CLng so only numbers are
            ' written into the SQL; for example, "3, 4,x" becomes 3,4,0, and month 0 matches
            ' nothing.
            SQL.AppendFormat("AND MONTH({0}) IN ({1}) ", "FechaPago", String.Join(",", Split(Meses, ",").Select(Function(m) CLng(Val(m)))))
            SQL.AppendFormat("and {0} > {1} ", "NumEmpleado", 0)
            SQL.AppendFormat("GROUP BY {0} ", "NumEmpleado")
            SQL.AppendFormat("ORDER BY {0} ", "NumEmpleado")
            Dim DT As DataTable = SqlHelper.ExecuteDatatable(SQL.ToString, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            Return DT

        Catch ex As Exception
            Throw New Exception("GetNumEmpleados: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Returns each distinct year of FechaPago, newest first, in a column aliased FechaPago that
    ''' holds the year number rather than a date.
    ''' </summary>
    Public Function GetAnios() As DataTable
        Try
            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine("SELECT ")
            SQL.AppendFormat("YEAR({0}) as {0} ", "FechaPago")
            SQL.AppendFormat("FROM {0} ", "eRecibos")
            SQL.AppendFormat("GROUP BY YEAR({0}) ", "FechaPago")
            SQL.AppendFormat("ORDER BY YEAR({0}) DESC ", "FechaPago")
            Dim DT As DataTable = SqlHelper.ExecuteDatatable(SQL.ToString, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            Return DT

        Catch ex As Exception
            Throw New Exception(": " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Declared without a return type, so callers receive Object and cast it to DataTable. Returns
    ''' one row per distinct receipt of the employee in the given year and months that passed
    ''' processing and is not canceled.
    ''' </summary>
    Public Function GetDataOfNum(Anio As String, Months As String, NumEmpleado As String)
        Try
            Dim SQL As New System.Text.StringBuilder
            SQL.AppendLine("SELECT DISTINCT ")
            SQL.AppendFormat("{0} ,", "NumEmpleado")
            SQL.AppendFormat("{0} ,", "ComprobanteBookId")
            SQL.AppendFormat("{0} ,", "ComprobanteId")
            SQL.AppendFormat("{0} ,", "FechaPago")
            SQL.AppendFormat("{0} ", "Sucursal")
            SQL.AppendFormat("FROM {0} ", "eRecibos")
            SQL.AppendLine("WHERE ")
            SQL.AppendFormat("{0} > 0 ", "NUM_DOC")
            SQL.AppendFormat("AND {0} = 1 ", "Procesado")
            SQL.AppendFormat("AND {0} = 'OK' ", "ErrorMessage")
            SQL.AppendFormat("AND ISNULL({0},0) = 0 ", "IsCanceled")
            ' Anio is reduced to a number with Val, so "12abc" becomes 12, and text without a
            ' leading number becomes 0, which matches no year.
            SQL.AppendFormat("AND YEAR({0}) = {1} ", "FechaPago", CLng(Val(Anio)))
            SQL.AppendFormat("AND MONTH({0}) IN({1}) ", "FechaPago", String.Join(",", Split(Months, ",").Select(Function(m) CLng(Val(m)))))
            ' NumEmpleado is compared as a quoted string with each single quote doubled, so a
            ' value like O'B is written as 'O''B'.
            SQL.AppendFormat("AND {0}  = '{1}' ", "NumEmpleado", Replace(NumEmpleado, "'", "''"))
            ' Sorting by book and then receipt keeps the rows of each ComprobanteBookId together,
            ' matching the DataRow() overload of GetRecibos, which takes one book's rows plus that
            ' book's id.
            SQL.AppendFormat("ORDER BY {0},{1}", "ComprobanteBookId", "ComprobanteId")
            Dim DT As DataTable = SqlHelper.ExecuteDatatable(SQL.ToString, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            Return DT
        Catch ex As Exception
            Throw New Exception(":" & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works like the DataTable overload, but the caller passes the ComprobanteBookId separately
    ''' instead of it being read from the first row, and errors are rethrown with a ": " prefix. The
    ''' array needs at least one row; otherwise the INSERT has no values list and the batch fails.
    ''' </summary>
    Public Function GetRecibos(Recibos As DataRow(), ComprobanteBookId As String) As DataTable
        Try
            Dim SQL As New Text.StringBuilder
            SQL.AppendLine("CREATE TABLE #TMP(ID INT) ")
            SQL.AppendLine("INSERT INTO #TMP VALUES ")
            Dim cont As Integer = 0
            For Each row As DataRow In Recibos
                If cont = 89 Then
                    SQL.AppendLine("INSERT INTO #TMP VALUES ")
                    cont = 0
                End If
                SQL.AppendFormat("{0}", IIf(cont = 0, "", ","))
                SQL.AppendFormat("({0})", row("ComprobanteId"))
                cont += 1
            Next
            Dim Maestra As New CLS_MAESTRA With {
                .ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            }
            ' Convert.ToInt32 throws on a non-numeric id, and the Catch below rethrows it as a
            ' plain Exception carrying the original message.
            Dim HeaderTable As String = Maestra.GetHeaderTableName(Convert.ToInt32(ComprobanteBookId))

            SQL.AppendFormat("SELECT COMP.* FROM {0} AS COMP ", HeaderTable)
            SQL.AppendFormat("INNER JOIN #TMP ON #TMP.ID = COMP.NUM_DOC ")
            SQL.AppendLine("drop table #TMP ")
            Dim DT As DataTable = SqlHelper.ExecuteDatatable(SQL.ToString, [GLOBAL].CONFIG.SystemConnectionString, 999)
            Return DT

        Catch ex As Exception
            Throw New Exception(": " & ex.Message)
        End Try
    End Function
End Class
End Namespace
