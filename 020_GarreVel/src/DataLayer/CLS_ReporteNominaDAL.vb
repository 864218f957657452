' Reads payroll receipt data for one issuer RFC and returns DataTables for reports. It covers
' yearly totals by SAT key for perceptions, deductions and other payments, per-payroll-key detail
' under those keys, and monthly tax figures that can be split by employee; a date-range report
' comes from stored procedures. Four methods build one T-SQL batch in a StringBuilder. Each joins
' ComplementoNomina_INV to ReciboNomina_INV and to the detail table of each movement kind, keeps
' non-cancelled receipts of one year, and runs through SqlHelper on CONFIG.SystemConnectionString.
' The monthly tax methods stage sums in session temp tables, combine them with month names from
' the table Maestra reports for the "Meses" book, and drop the temp tables in the same batch.
' Errors are rethrown as plain Exceptions carrying the original message.
Imports System.Text
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Namespace DataLayer
''' <summary>
''' Apart from Maestra the class keeps no state, so its methods are independent and can be called in
''' any order on one instance.
''' </summary>
Public Class CLS_ReporteNominaDAL
    ''' <summary>
    ''' Used by the two monthly tax methods only, to look up the physical table name of the "Meses"
    ''' book so month numbers can be turned into month names.
    ''' </summary>
    Dim Maestra As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book
    ''' <summary>
    ''' Returns one row per SAT key and catalog description for each of the three movement kinds in
    ''' the year Fecha. Rows are tagged 'P', 'D' or 'O', and only perceptions carry separate exempt
    ''' and taxed amounts.
    ''' </summary>
    Public Function GetImportCatalog(ByVal RFC As String, ByVal Fecha As Integer) As DataTable
        Try
            ' Doubling single quotes keeps RFC inside the quoted literal it is spliced into, e.g.
            ' O'X becomes O''X; a Nothing RFC becomes an empty string, which matches only an empty
            ' EmisorRFC.
            RFC = If(RFC, "").Replace("'", "''")

            ' The whole statement is one text batch built from fragments, so each fragment's
            ' leading or trailing space is what keeps keywords and names apart.
            Dim Cadena As New StringBuilder

            '_________________________________________________________________________________________
            'PERCEPCIONES
            Cadena.AppendLine("SELECT ")
            ' In a UNION ALL the result column names come from the first SELECT, so this block
            ' fixes the names every later block's values are read under.
            Cadena.AppendLine("'P' AS Tipo, ")
            Cadena.AppendFormat("{0}.{1} as ClaveSat ,", "PercepcionesNomina_INV", "TipoPercepcion")
            Cadena.AppendFormat("{0}.{1} as DescripcionSat, ", "dbPERCDEDUSAT", "Descripcion")
            ' ISNULL turns a group whose values are all NULL into 0 instead of a NULL cell.
            Cadena.AppendFormat("ISNULL(sum({0}.{1}),0) as ImporteExento ,", "PercepcionesNomina_INV", "ImporteExento")
            Cadena.AppendFormat("ISNULL(sum({0}.{1}),0) as ImporteGravado ,", "PercepcionesNomina_INV", "ImporteGravado")
            ' The sum adds exempt and taxed per row before summing, e.g. rows (100, 400) and (0,
            ' 250) give TotalImporte 750.
            Cadena.AppendFormat("Sum({0}.{1} + {0}.{2}) as TotalImporte ", "PercepcionesNomina_INV", "ImporteExento", "ImporteGravado")
            Cadena.AppendFormat("FROM {0} ", "ComplementoNomina_INV")
            ' Join chain: the complement points at its receipt through IdReciboNomina, and each
            ' detail row points back at the complement's NUM_DOC through IdComplementoNomina.
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1}= {2}.{3}  ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "PercepcionesNomina_INV", "IdComplementoNomina", "ComplementoNomina_INV", "NUM_DOC")
            ' The catalog join also requires the catalog Tipo to match this block's letter.
            ' Because it is an INNER JOIN, a key missing from dbPERCDEDUSAT for that Tipo drops
            ' those amounts from the result.
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4}='P' ", "dbPERCDEDUSAT", "Clave", "PercepcionesNomina_INV", "TipoPercepcion", "Tipo")
            Cadena.AppendLine("WHERE ")

            ' Cancelado and EmisorRFC are left unqualified, so SQL Server resolves them against
            ' whichever joined table has them. It raises an ambiguity error if more than one table
            ' does.
            Cadena.AppendFormat("{0} = 0 AND ", "Cancelado")
            ' Fecha is formatted into a quoted literal, e.g. 2024 becomes '2024'; SQL Server
            ' converts it back to a number to compare with YEAR(FechaPago).
            Cadena.AppendFormat("{0}='{1}' AND YEAR({2}.{3})='{4}' ", "EmisorRFC", RFC, "ComplementoNomina_INV", "FechaPago", Fecha)
            ' Grouping by key and description gives one row per SAT key; a key listed twice in the
            ' catalog with different descriptions would yield two rows.
            Cadena.AppendFormat("GROUP BY {0}.{1},{2}.{3} ", "PercepcionesNomina_INV", "TipoPercepcion", "dbPERCDEDUSAT", "Descripcion")


            ' UNION ALL keeps every row from each block without removing duplicates; blocks are
            ' matched by column position, so all three must list six columns in the same order.
            Cadena.AppendLine("UNION ALL ")
            'DEDUCCIONES
            Cadena.AppendLine("SELECT ")
            Cadena.AppendLine("'D' AS Tipo, ")
            Cadena.AppendFormat("{0}.{1} as ClaveSat ,", "DeduccionesNomina_INV", "TipoDeduccion")
            Cadena.AppendFormat("{0}.{1} as DescripcionSat, ", "dbPERCDEDUSAT", "Descripcion")
            ' Deductions have no exempt/taxed split, so constant zeros hold the positions of those
            ' two columns.
            Cadena.AppendFormat("0 as ImporteExento , ")
            Cadena.AppendFormat("0 as ImporteGravado , ")
            Cadena.AppendFormat("ISNULL(sum({0}.Importe),0) as TotalImporte ", "DeduccionesNomina_INV", "Importe")
            Cadena.AppendFormat("FROM {0} ", "ComplementoNomina_INV")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1}= {2}.{3}  ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "DeduccionesNomina_INV", "IdComplementoNomina", "ComplementoNomina_INV", "NUM_DOC")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4}='D' ", "dbPERCDEDUSAT", "Clave", "DeduccionesNomina_INV", "TipoDeduccion", "Tipo")
            Cadena.AppendLine("WHERE ")

            Cadena.AppendFormat("{0} = 0 AND ", "Cancelado")
            Cadena.AppendFormat("{0}='{1}' AND YEAR({2}.{3})='{4}' ", "EmisorRFC", RFC, "ComplementoNomina_INV", "FechaPago", Fecha)
            Cadena.AppendFormat("GROUP BY {0}.{1},{2}.{3} ", "DeduccionesNomina_INV", "TipoDeduccion", "dbPERCDEDUSAT", "Descripcion")


            Cadena.AppendLine("UNION ALL ")
            'OTROS PAGOS
            Cadena.AppendLine("SELECT ")

            ' The alias TipoMovimiento here does not rename anything; the output column is still
            ' Tipo from the first block.
            Cadena.AppendLine("'O' AS TipoMovimiento, ")
            Cadena.AppendFormat("{0}.{1} as ClaveSat ,", "OtrosPagosNomina_INV", "TipoOtroPago")
            Cadena.AppendFormat("{0}.{1} as DescripcionSat, ", "dbPERCDEDUSAT", "Descripcion")
            Cadena.AppendFormat("0 as ImporteExento , ")
            Cadena.AppendFormat("0 as ImporteGravado , ")
            Cadena.AppendFormat("ISNULL(sum({0}.Importe),0) as TotalImporte ", "OtrosPagosNomina_INV", "Importe")
            Cadena.AppendFormat("FROM {0} ", "ComplementoNomina_INV")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1}= {2}.{3}  ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "OtrosPagosNomina_INV", "IdComplementoNomina", "ComplementoNomina_INV", "NUM_DOC")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4}='O' ", "dbPERCDEDUSAT", "Clave", "OtrosPagosNomina_INV", "TipoOtroPago", "Tipo")
            Cadena.AppendLine("WHERE ")

            Cadena.AppendFormat("{0} = 0 AND ", "Cancelado")
            Cadena.AppendFormat("{0}='{1}' AND YEAR({2}.{3})='{4}' ", "EmisorRFC", RFC, "ComplementoNomina_INV", "FechaPago", Fecha)
            Cadena.AppendFormat("GROUP BY {0}.{1},{2}.{3} ", "OtrosPagosNomina_INV", "TipoOtroPago", "dbPERCDEDUSAT", "Descripcion")


            ' The same query text and 9999 argument are used by GetImportCatalogDetal; only the
            ' resulting DataTable is returned.
            Return SqlHelper.ExecuteDatatable(Cadena.ToString, CONFIG.SystemConnectionString, 9999)

        Catch ex As Exception
            ' Only the message survives, prefixed with a label; the original exception type and
            ' stack trace are not attached.
            Throw New Exception(String.Format("GetCatalogtotalsSAT:{0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Same three-block layout as GetImportCatalog, but grouped by payroll Clave and Concepto under
    ''' each SAT key, with no catalog join. Like GetImportCatalog, it counts only Cancelado = 0.
    ''' </summary>
    Public Function GetImportCatalogDetal(ByVal RFC As String, ByVal Fecha As Integer) As DataTable
        Try
            ' Same quote doubling and Nothing handling as in GetImportCatalog.
            RFC = If(RFC, "").Replace("'", "''")

            Dim Cadena As New StringBuilder

            '_________________________________________________________________________________________
            'PERCEPCIONES
            Cadena.AppendLine("SELECT ")
            ' Here the first block names the tag column TipoMovimiento, so callers of the two
            ' catalog methods must read different column names, also ClaveSAT versus ClaveSat.
            Cadena.AppendLine("'P' AS TipoMovimiento, ")
            Cadena.AppendFormat("{0}.{1} as ClaveSAT ,", "PercepcionesNomina_INV", "TipoPercepcion")
            Cadena.AppendFormat("{0}.{1} as ClaveNomina ,", "PercepcionesNomina_INV", "Clave")
            Cadena.AppendFormat("{0}.{1} as DescripcionNomina, ", "PercepcionesNomina_INV", "Concepto")
            Cadena.AppendFormat("ISNULL(sum({0}.{1}),0) as ImporteExento ,", "PercepcionesNomina_INV", "ImporteExento")
            Cadena.AppendFormat("ISNULL(sum({0}.{1}),0) as ImporteGravado ,", "PercepcionesNomina_INV", "ImporteGravado")
            ' As in GetImportCatalog, exempt and taxed are added per row before summing.
            Cadena.AppendFormat("Sum({0}.{1} + {0}.{2}) as TotalImporte ", "PercepcionesNomina_INV", "ImporteExento", "ImporteGravado")
            Cadena.AppendFormat("FROM {0} ", "ComplementoNomina_INV")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1}= {2}.{3}  ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "PercepcionesNomina_INV", "IdComplementoNomina", "ComplementoNomina_INV", "NUM_DOC")

            Cadena.AppendLine("WHERE ")

            Cadena.AppendFormat("{0} = 0 AND ", "Cancelado")
            Cadena.AppendFormat("{0}='{1}' AND YEAR({2}.{3})='{4}' ", "EmisorRFC", RFC, "ComplementoNomina_INV", "FechaPago", Fecha)
            ' Two payroll keys under the same SAT key, or one key with two concept texts, give
            ' separate rows.
            Cadena.AppendFormat("GROUP BY {0}.{1},{0}.{2},{0}.{3} ", "PercepcionesNomina_INV", "Clave", "Concepto", "TipoPercepcion")
            Cadena.AppendLine("UNION ALL ")


            '_________________________________________________________________________________________
            'DEDUCCIONES
            Cadena.AppendLine("SELECT ")
            Cadena.AppendLine("'D' AS TipoMovimiento, ")
            Cadena.AppendFormat("{0}.{1} as ClaveSAT ,", "DeduccionesNomina_INV", "TipoDeduccion")
            Cadena.AppendFormat("{0}.{1} as ClaveNomina ,", "DeduccionesNomina_INV", "Clave")
            Cadena.AppendFormat("{0}.{1} as DescripcionNomina, ", "DeduccionesNomina_INV", "Concepto")
            ' Zeros keep the deduction block aligned with the six-column perception block.
            Cadena.AppendFormat("0 as ImporteExento , ")
            Cadena.AppendFormat("0 as ImporteGravado , ")
            Cadena.AppendFormat("ISNULL(sum({0}.Importe),0) as TotalImporte ", "DeduccionesNomina_INV", "Importe")
            Cadena.AppendFormat("FROM {0} ", "ComplementoNomina_INV")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1}= {2}.{3}  ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "DeduccionesNomina_INV", "IdComplementoNomina", "ComplementoNomina_INV", "NUM_DOC")

            Cadena.AppendLine("WHERE ")

            Cadena.AppendFormat("{0} = 0 AND ", "Cancelado")
            Cadena.AppendFormat("{0}='{1}' AND YEAR({2}.{3})='{4}' ", "EmisorRFC", RFC, "ComplementoNomina_INV", "FechaPago", Fecha)
            Cadena.AppendFormat("GROUP BY {0}.{1},{0}.{2},{0}.{3} ", "DeduccionesNomina_INV", "Clave", "Concepto", "TipoDeduccion")

            Cadena.AppendLine("UNION ALL ")

            '_________________________________________________________________________________________
            'OTROS PAGOS
            Cadena.AppendLine("SELECT ")
            Cadena.AppendLine("'O' AS TipoMovimiento, ")
            Cadena.AppendFormat("{0}.{1} as ClaveSAT ,", "OtrosPagosNomina_INV", "TipoOtroPago")
            Cadena.AppendFormat("{0}.{1} as ClaveNomina ,", "OtrosPagosNomina_INV", "Clave")
            Cadena.AppendFormat("{0}.{1} as DescripcionNomina, ", "OtrosPagosNomina_INV", "Concepto")
            Cadena.AppendFormat("0 as ImporteExento , ")
            Cadena.AppendFormat("0 as ImporteGravado , ")
            Cadena.AppendFormat("ISNULL(sum({0}.Importe),0) as TotalImporte ", "OtrosPagosNomina_INV", "Importe")
            Cadena.AppendFormat("FROM {0} ", "ComplementoNomina_INV")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1}= {2}.{3}  ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "OtrosPagosNomina_INV", "IdComplementoNomina", "ComplementoNomina_INV", "NUM_DOC")

            Cadena.AppendLine("WHERE ")

            Cadena.AppendFormat("{0} = 0 AND ", "Cancelado")
            Cadena.AppendFormat("{0}='{1}' AND YEAR({2}.{3})='{4}' ", "EmisorRFC", RFC, "ComplementoNomina_INV", "FechaPago", Fecha)
            Cadena.AppendFormat("GROUP BY {0}.{1},{0}.{2},{0}.{3} ", "OtrosPagosNomina_INV", "Clave", "Concepto", "TipoOtroPago")


            ' Runs the three-block batch and returns its single result set.
            Return SqlHelper.ExecuteDatatable(Cadena.ToString, CONFIG.SystemConnectionString, 9999)

        Catch ex As Exception
            ' The label differs from GetImportCatalog's, so the message shows which query failed.
            Throw New Exception(String.Format("GetCatalogtotalsSATDetal:{0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Without an As clause the function returns Object, so callers get the DataTable as Object. It
    ''' returns one row per month, or per month and employee when WithTrab is set, with perceptions,
    ''' subsidy, tax and refund figures.
    ''' </summary>
    Public Function ImpuestosReciboANTERIOR(ByVal RFC As String, ByVal Anio As Integer, ByVal WithTrab As Boolean)
        Try
            ' The RFC literal is quoted the same way in each of the three staging queries.
            RFC = If(RFC, "").Replace("'", "''")

            Dim Cadena As New Text.StringBuilder

            '_________________________________________________________________________________________
            'TABLA TEMPORAL PARA LAS PERCEPCIONES

            Cadena.AppendLine("SELECT ")
            ' Month is the grouping key; because every staging query filters on one year, a month
            ' number identifies a single month.
            Cadena.AppendFormat("MONTH({0}.{1}) AS MES,", "ComplementoNomina_INV", "FechaPago")
            ' WithTrab must add NumEmpleado consistently in the select list, the GROUP BY and the
            ' later joins of every staging table, or the final joins would pair the wrong rows.
            If WithTrab Then
                Cadena.AppendFormat("{0}.{1},", "ComplementoNomina_INV", "NumEmpleado")
            End If
            ' PERC is total exempt plus total taxed for the month, e.g. EXEN 1200 and PGR1 8800
            ' give PERC 10000.
            Cadena.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS PERC,", "PercepcionesNomina_INV", "ImporteExento", "ImporteGravado")
            Cadena.AppendFormat("SUM({0}.{1}) AS EXEN,", "PercepcionesNomina_INV", "ImporteExento")
            Cadena.AppendFormat("SUM({0}.{1}) AS PGR1 ", "PercepcionesNomina_INV", "ImporteGravado")
            ' SELECT ... INTO creates the temp table and returns no result set, so only the last
            ' SELECT of the batch reaches the DataTable.
            Cadena.AppendLine("INTO #PERC ")
            Cadena.AppendFormat("FROM {0} ", "PercepcionesNomina_INV")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ComplementoNomina_INV", "NUM_DOC", "PercepcionesNomina_INV", "IdComplementoNomina")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
            Cadena.AppendFormat("WHERE ")
            ' Anio is spliced unquoted as a number here, unlike Fecha in the catalog methods.
            Cadena.AppendFormat("YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            Cadena.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFC)
            Cadena.AppendFormat("AND {0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")

            Cadena.AppendLine("GROUP BY ")
            Cadena.AppendFormat("MONTH({0}.{1})", "ComplementoNomina_INV", "FechaPago")
            If WithTrab Then
                Cadena.AppendFormat(",{0}.{1} ", "ComplementoNomina_INV", "NumEmpleado")
            End If

            '_________________________________________________________________________________________
            'OBTENCION DE LOS IMPUESTOS
            Cadena.AppendLine("SELECT ")
            Cadena.AppendFormat("MONTH({0}.{1}) AS MES,", "ComplementoNomina_INV", "FechaPago")
            If WithTrab Then
                Cadena.AppendFormat("{0}.{1},", "ComplementoNomina_INV", "NumEmpleado")
            End If
            ' CRED in #IMP is the monthly sum of deductions of type '002' only, filtered below.
            Cadena.AppendFormat("SUM({0}.{1}) AS CRED ", "DeduccionesNomina_INV", "Importe")
            Cadena.AppendLine("INTO #IMP ")
            Cadena.AppendFormat("FROM {0} ", "DeduccionesNomina_INV")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ComplementoNomina_INV", "NUM_DOC", "DeduccionesNomina_INV", "IdComplementoNomina")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
            Cadena.AppendFormat("WHERE ")
            Cadena.AppendFormat("YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            Cadena.AppendFormat("And {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFC)
            Cadena.AppendFormat("AND {0}.{1} = '002'", "DeduccionesNomina_INV", "TipoDeduccion")
            Cadena.AppendFormat("AND {0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            Cadena.AppendLine("GROUP BY ")
            Cadena.AppendFormat("MONTH({0}.{1})", "ComplementoNomina_INV", "FechaPago")
            If WithTrab Then
                Cadena.AppendFormat(",{0}.{1} ", "ComplementoNomina_INV", "NumEmpleado")
            End If
            '_________________________________________________________________________________________
            'OBTENCION PARA LAS DEVOLUCIONES
            Cadena.AppendLine("SELECT ")
            Cadena.AppendFormat("MONTH({0}.{1}) AS MES,", "ComplementoNomina_INV", "FechaPago")
            If WithTrab Then
                Cadena.AppendFormat("{0}.{1},", "ComplementoNomina_INV", "NumEmpleado")
            End If
            ' Each sum is aliased to its own column name, so #SUB exposes columns Importe and
            ' SubsidioCausado.
            Cadena.AppendFormat("SUM({0}.{1}) As {1}, ", "OtrosPagosNomina_INV", "Importe")
            Cadena.AppendFormat("SUM({0}.{1}) As {1} ", "OtrosPagosNomina_INV", "SubsidioCausado")
            Cadena.AppendLine("INTO #SUB ")
            Cadena.AppendFormat("FROM {0} ", "OtrosPagosNomina_INV")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ComplementoNomina_INV", "NUM_DOC", "OtrosPagosNomina_INV", "IdComplementoNomina")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
            Cadena.AppendFormat("WHERE ")
            Cadena.AppendFormat("YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            Cadena.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFC)
            Cadena.AppendFormat("AND {0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            ' Only other payments of type '002' feed #SUB.
            Cadena.AppendFormat("AND {0}.{1} = '002'", "OtrosPagosNomina_INV", "TipoOtroPago")
            Cadena.AppendLine("GROUP BY ")
            Cadena.AppendFormat("MONTH({0}.{1})", "ComplementoNomina_INV", "FechaPago")
            If WithTrab Then
                Cadena.AppendFormat(",{0}.{1} ", "ComplementoNomina_INV", "NumEmpleado")
            End If

            '_________________________________________________________________________________________
            'DATOS PARA MOSTRAR CON LOS TRABAJADORES
            Dim oMeses As CLS_BookInfo = Maestra.GetBook("Meses")
            ' The months table is joined later on NumeroMes, and its NombreMes replaces the month
            ' number in the output column MES.
            Cadena.AppendFormat("SELECT {0}.NombreMes AS MES ", oMeses.HeaderTableName)
            If WithTrab Then
                Cadena.AppendLine(", #PERC.NumEmpleado ")
            End If
            Cadena.AppendLine(", ISNULL(#PERC.PERC,0) AS PERC, ISNULL(#PERC.EXEN,0) AS EXEN, ISNULL(#PERC.PGR1,0) AS PGR1,")
            ' The output column CRED holds SubsidioCausado from #SUB, while #IMP's CRED comes out
            ' under [51] and #SUB's Importe under [51A].
            Cadena.AppendLine(" ISNULL(#SUB.SubsidioCausado,0) AS CRED, ")
            Cadena.AppendLine("ISNULL(#IMP.CRED,0) [51],")
            Cadena.AppendLine("ISNULL(#SUB.IMPORTE,0)[51A],")
            ' Multiplication binds first, so only the refund is negated, e.g. subsidy 100, tax 500
            ' and refund 80 give IMP1 = 100 + 500 - 80 = 520.
            Cadena.AppendLine("ISNULL(#SUB.SubsidioCausado,0)+ ISNULL(#IMP.CRED,0) + ISNULL(#SUB.IMPORTE,0) * -1  AS IMP1 ")
            ' #PERC drives the result: a month (or employee) with deductions or other payments but
            ' no perceptions gets no row, while missing #IMP or #SUB rows become zeros.
            Cadena.AppendLine("FROM #PERC ")
            Cadena.AppendLine("LEFT JOIN #IMP ON  #PERC.MES = #IMP.MES ")
            If WithTrab Then
                Cadena.AppendLine("AND #PERC.NumEmpleado = #IMP.NumEmpleado ")
            End If
            Cadena.AppendLine("LEFT JOIN #SUB ON  #SUB.MES =  #PERC.MES ")
            If WithTrab Then
                Cadena.AppendLine("AND #PERC.NumEmpleado = #SUB.NumEmpleado ")
            End If

            Cadena.AppendFormat("LEFT JOIN {0} on {0}.NumeroMes = #PERC.MES ", oMeses.HeaderTableName)
            ' Dropping at the end of the batch lets the same connection run the batch again
            ' without a "table already exists" error on the SELECT ... INTO steps.
            Cadena.AppendLine("DROP TABLE #PERC ")
            Cadena.AppendLine("DROP TABLE #IMP ")
            Cadena.AppendLine("DROP TABLE #SUB ")


            ' No timeout-style third argument is passed here, unlike the catalog queries.
            Return SqlHelper.ExecuteDatatable(Cadena.ToString, CONFIG.SystemConnectionString)

        Catch ex As Exception
            ' Rethrows only the message, without the original exception attached.
            Throw New Exception(ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Same result shape as ImpuestosReciboANTERIOR, but before the final SELECT, PERC in #PERC is
    ''' reduced by the month's deductions whose Clave is in a fixed list.
    ''' </summary>
    Public Function ImpuestosRecibo(ByVal RFC As String, ByVal Anio As Integer, ByVal WithTrab As Boolean)
        Try
            RFC = If(RFC, "").Replace("'", "''")

            Dim Cadena As New Text.StringBuilder

            '_________________________________________________________________________________________
            'TABLA TEMPORAL PARA LAS PERCEPCIONES

            Cadena.AppendLine("SELECT ")
            Cadena.AppendFormat("MONTH({0}.{1}) AS MES,", "ComplementoNomina_INV", "FechaPago")
            If WithTrab Then
                Cadena.AppendFormat("{0}.{1},", "ComplementoNomina_INV", "NumEmpleado")
            End If
            Cadena.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS PERC,", "PercepcionesNomina_INV", "ImporteExento", "ImporteGravado")
            Cadena.AppendFormat("SUM({0}.{1}) AS EXEN,", "PercepcionesNomina_INV", "ImporteExento")
            Cadena.AppendFormat("SUM({0}.{1}) AS PGR1 ", "PercepcionesNomina_INV", "ImporteGravado")
            Cadena.AppendLine("INTO #PERC ")
            Cadena.AppendFormat("FROM {0} ", "PercepcionesNomina_INV")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ComplementoNomina_INV", "NUM_DOC", "PercepcionesNomina_INV", "IdComplementoNomina")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
            Cadena.AppendFormat("WHERE ")
            Cadena.AppendFormat("YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            Cadena.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFC)
            Cadena.AppendFormat("AND {0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")

            Cadena.AppendLine("GROUP BY ")
            Cadena.AppendFormat("MONTH({0}.{1})", "ComplementoNomina_INV", "FechaPago")
            If WithTrab Then
                Cadena.AppendFormat(",{0}.{1} ", "ComplementoNomina_INV", "NumEmpleado")
            End If

            '_________________________________________________________________________________________
            'OBTENCION DE LOS IMPUESTOS
            Cadena.AppendLine("SELECT ")
            Cadena.AppendFormat("MONTH({0}.{1}) AS MES,", "ComplementoNomina_INV", "FechaPago")
            If WithTrab Then
                Cadena.AppendFormat("{0}.{1},", "ComplementoNomina_INV", "NumEmpleado")
            End If
            Cadena.AppendFormat("SUM({0}.{1}) AS CRED ", "DeduccionesNomina_INV", "Importe")
            Cadena.AppendLine("INTO #IMP ")
            Cadena.AppendFormat("FROM {0} ", "DeduccionesNomina_INV")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ComplementoNomina_INV", "NUM_DOC", "DeduccionesNomina_INV", "IdComplementoNomina")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
            Cadena.AppendFormat("WHERE ")
            Cadena.AppendFormat("YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            Cadena.AppendFormat("And {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFC)
            Cadena.AppendFormat("AND {0}.{1} = '002'", "DeduccionesNomina_INV", "TipoDeduccion")
            Cadena.AppendFormat("AND {0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            Cadena.AppendLine("GROUP BY ")
            Cadena.AppendFormat("MONTH({0}.{1})", "ComplementoNomina_INV", "FechaPago")
            If WithTrab Then
                Cadena.AppendFormat(",{0}.{1} ", "ComplementoNomina_INV", "NumEmpleado")
            End If
            ' #TMPREST sums the listed deduction keys per month (and employee), regardless of
            ' TipoDeduccion.
            Cadena.AppendLine("SELECT ")
            Cadena.AppendFormat("MONTH({0}.{1}) AS MES,", "ComplementoNomina_INV", "FechaPago")
            If WithTrab Then
                Cadena.AppendFormat("{0}.{1},", "ComplementoNomina_INV", "NumEmpleado")
            End If
            Cadena.AppendFormat("SUM({0}.{1}) AS RESTAR ", "DeduccionesNomina_INV", "Importe")
            Cadena.AppendLine("INTO #TMPREST ")
            Cadena.AppendFormat("FROM {0} ", "DeduccionesNomina_INV")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ComplementoNomina_INV", "NUM_DOC", "DeduccionesNomina_INV", "IdComplementoNomina")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
            Cadena.AppendFormat("WHERE ")
            Cadena.AppendFormat("YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            Cadena.AppendFormat("And {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFC)
            Cadena.AppendFormat("AND {0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            ' Only these eight Clave values are subtracted; deductions under any other Clave leave
            ' PERC unchanged.
            Cadena.AppendFormat("AND {0}.{1} IN ('02A','02B','02C','02D','02E','02F','02G','02H') ", "DeduccionesNomina_INV", "Clave")

            Cadena.AppendLine("GROUP BY ")
            Cadena.AppendFormat("MONTH({0}.{1})", "ComplementoNomina_INV", "FechaPago")
            If WithTrab Then
                Cadena.AppendFormat(",{0}.{1} ", "ComplementoNomina_INV", "NumEmpleado")
            End If
            'ACTUALIZAR LA TABLA TEMPORAL AJUSTANDO EL IMSS
            Cadena.AppendFormat("SELECT P.MES, ")
            If WithTrab Then
                Cadena.AppendFormat("R.{0}, ", "NumEmpleado")
            End If
            ' Both inputs are already unique per month (and employee), so each group has one row
            ' and the SUM is just PERC minus RESTAR, e.g. 10000 - 350 gives 9650.
            Cadena.AppendFormat("SUM(P.PERC-R.RESTAR) AS PERC INTO #TMPUPDATE FROM #PERC P ")
            ' INNER JOIN means a month with no listed deductions gets no #TMPUPDATE row and keeps
            ' its original PERC.
            Cadena.AppendFormat("INNER JOIN #TMPREST  R ")
            Cadena.AppendFormat("ON R.MES=P.MES ")
            If WithTrab Then
                Cadena.AppendFormat("AND R.{0}=P.{0} ", "NumEmpleado")
            End If
            Cadena.AppendFormat("GROUP BY P.MES ")
            If WithTrab Then
                Cadena.AppendFormat(",R.{0} ", "NumEmpleado")
            End If

            ' The UPDATE must run after #PERC and #TMPUPDATE exist and before the final SELECT. It
            ' changes PERC only, so afterwards PERC can differ from EXEN plus PGR1.
            Cadena.AppendFormat("UPDATE  P SET ")
            Cadena.AppendFormat("P.PERC= R.PERC ")
            Cadena.AppendFormat("FROM #PERC P ")
            Cadena.AppendFormat("INNER JOIN #TMPUPDATE R ")
            Cadena.AppendFormat("ON R.MES=P.MES ")
            If WithTrab Then
                Cadena.AppendFormat("AND R.{0}=P.{0} ", "NumEmpleado")
            End If
            '_________________________________________________________________________________________
            'OBTENCION PARA LAS DEVOLUCIONES
            Cadena.AppendLine("SELECT ")
            Cadena.AppendFormat("MONTH({0}.{1}) AS MES,", "ComplementoNomina_INV", "FechaPago")
            If WithTrab Then
                Cadena.AppendFormat("{0}.{1},", "ComplementoNomina_INV", "NumEmpleado")
            End If
            Cadena.AppendFormat("SUM({0}.{1}) As {1}, ", "OtrosPagosNomina_INV", "Importe")
            Cadena.AppendFormat("SUM({0}.{1}) As {1} ", "OtrosPagosNomina_INV", "SubsidioCausado")
            Cadena.AppendLine("INTO #SUB ")
            Cadena.AppendFormat("FROM {0} ", "OtrosPagosNomina_INV")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ComplementoNomina_INV", "NUM_DOC", "OtrosPagosNomina_INV", "IdComplementoNomina")
            Cadena.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
            Cadena.AppendFormat("WHERE ")
            Cadena.AppendFormat("YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            Cadena.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFC)
            Cadena.AppendFormat("AND {0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            Cadena.AppendFormat("AND {0}.{1} = '002'", "OtrosPagosNomina_INV", "TipoOtroPago")
            Cadena.AppendLine("GROUP BY ")
            Cadena.AppendFormat("MONTH({0}.{1})", "ComplementoNomina_INV", "FechaPago")
            If WithTrab Then
                Cadena.AppendFormat(",{0}.{1} ", "ComplementoNomina_INV", "NumEmpleado")
            End If

            '_________________________________________________________________________________________
            'DATOS PARA MOSTRAR CON LOS TRABAJADORES
            Dim oMeses As CLS_BookInfo = Maestra.GetBook("Meses")
            Cadena.AppendFormat("SELECT {0}.NombreMes AS MES ", oMeses.HeaderTableName)
            If WithTrab Then
                Cadena.AppendLine(", #PERC.NumEmpleado ")
            End If
            Cadena.AppendLine(", ISNULL(#PERC.PERC,0) AS PERC, ISNULL(#PERC.EXEN,0) AS EXEN, ISNULL(#PERC.PGR1,0) AS PGR1,")
            Cadena.AppendLine(" ISNULL(#SUB.SubsidioCausado,0) AS CRED, ")
            Cadena.AppendLine("ISNULL(#IMP.CRED,0) [51],")
            Cadena.AppendLine("ISNULL(#SUB.IMPORTE,0)[51A],")
            ' IMP1 does not depend on PERC, so the adjustment above does not change it.
            Cadena.AppendLine("ISNULL(#SUB.SubsidioCausado,0)+ ISNULL(#IMP.CRED,0) + ISNULL(#SUB.IMPORTE,0) * -1  AS IMP1 ")
            Cadena.AppendLine("FROM #PERC ")
            Cadena.AppendLine("LEFT JOIN #IMP ON  #PERC.MES = #IMP.MES ")
            If WithTrab Then
                Cadena.AppendLine("AND #PERC.NumEmpleado = #IMP.NumEmpleado ")
            End If
            Cadena.AppendLine("LEFT JOIN #SUB ON  #SUB.MES =  #PERC.MES ")
            If WithTrab Then
                Cadena.AppendLine("AND #PERC.NumEmpleado = #SUB.NumEmpleado ")
            End If

            Cadena.AppendFormat("LEFT JOIN {0} on {0}.NumeroMes = #PERC.MES ", oMeses.HeaderTableName)
            Cadena.AppendLine("DROP TABLE #PERC ")
            Cadena.AppendLine("DROP TABLE #IMP ")
            Cadena.AppendLine("DROP TABLE #SUB ")
            ' The two extra staging tables of this method are dropped as well, for the same rerun
            ' reason.
            Cadena.AppendLine("DROP TABLE #TMPUPDATE ")
            Cadena.AppendLine("DROP TABLE #TMPREST")

            ' Runs the whole batch; the single result set is the final SELECT.
            Return SqlHelper.ExecuteDatatable(Cadena.ToString, CONFIG.SystemConnectionString)

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Selects one of two stored procedures for the date range FechaInicio to FechaFin and returns
    ''' the table it produces.
    ''' </summary>
    Public Function CatalogoSatORNomina(ByVal RFC As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal SelectItem As Integer) As DataTable
        Try


            ' Values are passed as named parameters in a Hashtable, so RFC is not quote-doubled
            ' here as it is in the other methods.
            Dim lParams As New Hashtable
            lParams.Add("@RFC", RFC)
            lParams.Add("@FECHA_I", FechaInicio)
            lParams.Add("@FECHA_F", FechaFin)
            '0 SIN SAT
            '1 CON SAT
            If SelectItem = 0 Then
                ' Only SelectItem 0 picks the plain procedure; any other value, such as 2 or -1,
                ' picks the SAT variant.
                Return SqlHelper.GetTableFromStoredProcedure("usp_RPT_NOMIEXCELRECIBO", lParams, CONFIG.SystemConnectionString, 900)
            Else
                Return SqlHelper.GetTableFromStoredProcedure("usp_RPT_NOMIEXCELRECIBOSAT", lParams, CONFIG.SystemConnectionString, 900)
            End If

        Catch ex As Exception
            ' Rethrows only the message, so a failure from either procedure looks the same to
            ' callers.
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
End Namespace
