' Builds and runs SQL Server report queries over payroll receipt data for one issuer value and one
' year or date range, and returns the results as tables. Two catalog methods combine perceptions,
' deductions and other payments into one result. One groups by catalog key, with the description
' taken from dbPERCDEDUSAT; the other groups by the payroll concept itself. Two tax methods stage
' monthly totals in session temp tables inside a single command text, join them to a month-name
' table resolved through the Maestra field, and drop the temp tables at the end. The last method
' calls one of two stored procedures instead of building SQL, and every method rethrows failures
' as a plain Exception that carries only the message.
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Namespace DataLayer
    ''' <summary>
    ''' Each method builds its own command text independently; the only shared state is Maestra,
    ''' which only the two tax methods read.
    ''' </summary>
    Public Class CLS_ReporteNominaDAL
        ''' <summary>
        ''' Created once per instance. GetBook("Meses") is called on it in ImpuestosReciboANTERIOR
        ''' and ImpuestosRecibo, and the returned HeaderTableName is spliced unquoted into their
        ''' final SELECT and LEFT JOIN.
        ''' </summary>
        Dim Maestra As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book

        ''' <summary>
        ''' Returns one row per catalog key per movement kind for the issuer and calendar year,
        ''' using three UNION ALL branches: P from PercepcionesNomina_INV, D from
        ''' DeduccionesNomina_INV and O from OtrosPagosNomina_INV. Each branch inner joins
        ''' dbPERCDEDUSAT on Clave and the matching Tipo letter, so lines whose key has no catalog
        ''' row for that letter are left out.
        ''' </summary>
        Public Function GetImportCatalog(ByVal RFC As String, ByVal Fecha As Integer) As DataTable

            Try
                ' Doubling single quotes keeps the value inside the '...' literal written below;
                ' for example O'B becomes O''B, which SQL Server reads back as O'B.
                Dim RFCSql As String = Replace(RFC, "'", "''")

                Dim SBQuery As New StringBuilder()
                SBQuery.AppendLine("SELECT ")
                SBQuery.AppendLine("'P' AS Tipo, ")
                ' AppendFormat adds no line break, so each fragment ends with a space or comma to
                ' keep the tokens of the final text apart.
                SBQuery.AppendFormat("{0}.{1} as ClaveSat ,", "PercepcionesNomina_INV", "TipoPercepcion")
                SBQuery.AppendFormat("{0}.{1} as DescripcionSat, ", "dbPERCDEDUSAT", "Descripcion")
                SBQuery.AppendFormat("ISNULL(sum({0}.{1}),0) as ImporteExento ,", "PercepcionesNomina_INV", "ImporteExento")
                SBQuery.AppendFormat("ISNULL(sum({0}.{1}),0) as ImporteGravado ,", "PercepcionesNomina_INV", "ImporteGravado")
                ' TotalImporte has no ISNULL and adds the two parts per line before summing, so a
                ' line with a NULL part is skipped by SUM. For example, lines (100, 400) and
                ' (NULL, 50) give ImporteExento 100, ImporteGravado 450 and TotalImporte 500.
                SBQuery.AppendFormat("Sum({0}.{1} + {0}.{2}) as TotalImporte ", "PercepcionesNomina_INV", "ImporteExento", "ImporteGravado")
                SBQuery.AppendFormat("FROM {0} ", "ComplementoNomina_INV")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1}= {2}.{3}  ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "PercepcionesNomina_INV", "IdComplementoNomina", "ComplementoNomina_INV", "NUM_DOC")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4}='P' ", "dbPERCDEDUSAT", "Clave", "PercepcionesNomina_INV", "TipoPercepcion", "Tipo")
                SBQuery.AppendLine("WHERE ")
                ' Cancelado and EmisorRFC have no table prefix, so the query compiles only while
                ' exactly one of the joined tables has a column with each name.
                SBQuery.AppendFormat("{0} = 0 AND ", "Cancelado")
                ' Fecha is an integer year but is written inside quotes, so the int from
                ' YEAR(FechaPago) is compared with a string literal that SQL Server converts to
                ' int.
                SBQuery.AppendFormat("{0}='{1}' AND YEAR({2}.{3})='{4}' ", "EmisorRFC", RFCSql, "ComplementoNomina_INV", "FechaPago", Fecha)
                ' Grouping by both key and description gives one row per key only while each key
                ' has a single description for its letter in dbPERCDEDUSAT.
                SBQuery.AppendFormat("GROUP BY {0}.{1},{2}.{3} ", "PercepcionesNomina_INV", "TipoPercepcion", "dbPERCDEDUSAT", "Descripcion")

                SBQuery.AppendLine("UNION ALL ")
                SBQuery.AppendLine("SELECT ")
                ' Deductions and other payments carry only Importe, so their exempt and taxed
                ' columns are fixed at 0 to match the column count and order of the first branch,
                ' as UNION ALL requires.
                SBQuery.AppendLine("'D' AS Tipo, ")
                SBQuery.AppendFormat("{0}.{1} as ClaveSat ,", "DeduccionesNomina_INV", "TipoDeduccion")
                SBQuery.AppendFormat("{0}.{1} as DescripcionSat, ", "dbPERCDEDUSAT", "Descripcion")
                SBQuery.AppendFormat("0 as ImporteExento , ")
                SBQuery.AppendFormat("0 as ImporteGravado , ")
                ' The format string holds only {0}, so the extra Importe argument is ignored and
                ' the column name comes from the literal text.
                SBQuery.AppendFormat("ISNULL(sum({0}.Importe),0) as TotalImporte ", "DeduccionesNomina_INV", "Importe")
                SBQuery.AppendFormat("FROM {0} ", "ComplementoNomina_INV")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1}= {2}.{3}  ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "DeduccionesNomina_INV", "IdComplementoNomina", "ComplementoNomina_INV", "NUM_DOC")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4}='D' ", "dbPERCDEDUSAT", "Clave", "DeduccionesNomina_INV", "TipoDeduccion", "Tipo")
                SBQuery.AppendLine("WHERE ")
                SBQuery.AppendFormat("{0} = 0 AND ", "Cancelado")
                SBQuery.AppendFormat("{0}='{1}' AND YEAR({2}.{3})='{4}' ", "EmisorRFC", RFCSql, "ComplementoNomina_INV", "FechaPago", Fecha)
                SBQuery.AppendFormat("GROUP BY {0}.{1},{2}.{3} ", "DeduccionesNomina_INV", "TipoDeduccion", "dbPERCDEDUSAT", "Descripcion")

                SBQuery.AppendLine("UNION ALL ")
                SBQuery.AppendLine("SELECT ")
                ' UNION ALL takes column names from the first SELECT, so this alias is discarded
                ' and the first result column stays named Tipo for every row.
                SBQuery.AppendLine("'O' AS TipoMovimiento, ")
                SBQuery.AppendFormat("{0}.{1} as ClaveSat ,", "OtrosPagosNomina_INV", "TipoOtroPago")
                SBQuery.AppendFormat("{0}.{1} as DescripcionSat, ", "dbPERCDEDUSAT", "Descripcion")
                SBQuery.AppendFormat("0 as ImporteExento , ")
                SBQuery.AppendFormat("0 as ImporteGravado , ")
                SBQuery.AppendFormat("ISNULL(sum({0}.Importe),0) as TotalImporte ", "OtrosPagosNomina_INV", "Importe")
                SBQuery.AppendFormat("FROM {0} ", "ComplementoNomina_INV")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1}= {2}.{3}  ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "OtrosPagosNomina_INV", "IdComplementoNomina", "ComplementoNomina_INV", "NUM_DOC")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4}='O' ", "dbPERCDEDUSAT", "Clave", "OtrosPagosNomina_INV", "TipoOtroPago", "Tipo")
                SBQuery.AppendLine("WHERE ")
                SBQuery.AppendFormat("{0} = 0 AND ", "Cancelado")
                SBQuery.AppendFormat("{0}='{1}' AND YEAR({2}.{3})='{4}' ", "EmisorRFC", RFCSql, "ComplementoNomina_INV", "FechaPago", Fecha)
                SBQuery.AppendFormat("GROUP BY {0}.{1},{2}.{3} ", "OtrosPagosNomina_INV", "TipoOtroPago", "dbPERCDEDUSAT", "Descripcion")

                ' No ORDER BY is appended, so the order of P, D and O rows in the result is not
                ' guaranteed; sort on Tipo if order matters.
                Return SqlHelper.ExecuteDatatable(SBQuery.ToString(), CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception

                ' Only the message is kept, prefixed with GetCatalogtotalsSAT:, so the original
                ' exception type and stack trace do not reach the caller.
                Throw New Exception(String.Format("GetCatalogtotalsSAT:{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Uses the same issuer, year and Cancelado filters as GetImportCatalog, but each row is a
        ''' payroll concept: the description comes from the line table's Concepto instead of a
        ''' catalog table. Here every branch aliases its first column TipoMovimiento, so the result
        ''' column has that name.
        ''' </summary>
        Public Function GetImportCatalogDetal(ByVal RFC As String, ByVal Fecha As Integer) As DataTable

            Try
                Dim RFCSql As String = Replace(RFC, "'", "''")

                Dim SBQuery As New StringBuilder()
                SBQuery.AppendLine("SELECT ")
                SBQuery.AppendLine("'P' AS TipoMovimiento, ")
                SBQuery.AppendFormat("{0}.{1} as ClaveSAT ,", "PercepcionesNomina_INV", "TipoPercepcion")
                SBQuery.AppendFormat("{0}.{1} as ClaveNomina ,", "PercepcionesNomina_INV", "Clave")
                SBQuery.AppendFormat("{0}.{1} as DescripcionNomina, ", "PercepcionesNomina_INV", "Concepto")
                SBQuery.AppendFormat("ISNULL(sum({0}.{1}),0) as ImporteExento ,", "PercepcionesNomina_INV", "ImporteExento")
                SBQuery.AppendFormat("ISNULL(sum({0}.{1}),0) as ImporteGravado ,", "PercepcionesNomina_INV", "ImporteGravado")
                ' As in GetImportCatalog, the parts are added per line before SUM, so a line with
                ' one NULL part still counts in one side column but not in TotalImporte.
                SBQuery.AppendFormat("Sum({0}.{1} + {0}.{2}) as TotalImporte ", "PercepcionesNomina_INV", "ImporteExento", "ImporteGravado")
                SBQuery.AppendFormat("FROM {0} ", "ComplementoNomina_INV")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1}= {2}.{3}  ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "PercepcionesNomina_INV", "IdComplementoNomina", "ComplementoNomina_INV", "NUM_DOC")
                ' This query has no join to dbPERCDEDUSAT. Every receipt of the issuer and year
                ' with Cancelado = 0 is summed, including concepts that have no catalog row.
                SBQuery.AppendLine("WHERE ")
                SBQuery.AppendFormat("{0} = 0 AND ", "Cancelado")
                SBQuery.AppendFormat("{0}='{1}' AND YEAR({2}.{3})='{4}' ", "EmisorRFC", RFCSql, "ComplementoNomina_INV", "FechaPago", Fecha)
                ' Grouping on Clave, Concepto and TipoPercepcion together means a clave that
                ' appears with two Concepto spellings, or under two catalog types, produces two
                ' rows.
                SBQuery.AppendFormat("GROUP BY {0}.{1},{0}.{2},{0}.{3} ", "PercepcionesNomina_INV", "Clave", "Concepto", "TipoPercepcion")

                SBQuery.AppendLine("UNION ALL ")
                SBQuery.AppendLine("SELECT ")
                SBQuery.AppendLine("'D' AS TipoMovimiento, ")
                SBQuery.AppendFormat("{0}.{1} as ClaveSAT ,", "DeduccionesNomina_INV", "TipoDeduccion")
                SBQuery.AppendFormat("{0}.{1} as ClaveNomina ,", "DeduccionesNomina_INV", "Clave")
                SBQuery.AppendFormat("{0}.{1} as DescripcionNomina, ", "DeduccionesNomina_INV", "Concepto")
                SBQuery.AppendFormat("0 as ImporteExento , ")
                SBQuery.AppendFormat("0 as ImporteGravado , ")
                SBQuery.AppendFormat("ISNULL(sum({0}.Importe),0) as TotalImporte ", "DeduccionesNomina_INV", "Importe")
                SBQuery.AppendFormat("FROM {0} ", "ComplementoNomina_INV")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1}= {2}.{3}  ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "DeduccionesNomina_INV", "IdComplementoNomina", "ComplementoNomina_INV", "NUM_DOC")
                SBQuery.AppendLine("WHERE ")
                SBQuery.AppendFormat("{0} = 0 AND ", "Cancelado")
                SBQuery.AppendFormat("{0}='{1}' AND YEAR({2}.{3})='{4}' ", "EmisorRFC", RFCSql, "ComplementoNomina_INV", "FechaPago", Fecha)
                SBQuery.AppendFormat("GROUP BY {0}.{1},{0}.{2},{0}.{3} ", "DeduccionesNomina_INV", "Clave", "Concepto", "TipoDeduccion")

                SBQuery.AppendLine("UNION ALL ")
                SBQuery.AppendLine("SELECT ")
                SBQuery.AppendLine("'O' AS TipoMovimiento, ")
                SBQuery.AppendFormat("{0}.{1} as ClaveSAT ,", "OtrosPagosNomina_INV", "TipoOtroPago")
                SBQuery.AppendFormat("{0}.{1} as ClaveNomina ,", "OtrosPagosNomina_INV", "Clave")
                SBQuery.AppendFormat("{0}.{1} as DescripcionNomina, ", "OtrosPagosNomina_INV", "Concepto")
                SBQuery.AppendFormat("0 as ImporteExento , ")
                SBQuery.AppendFormat("0 as ImporteGravado , ")
                SBQuery.AppendFormat("ISNULL(sum({0}.Importe),0) as TotalImporte ", "OtrosPagosNomina_INV", "Importe")
                SBQuery.AppendFormat("FROM {0} ", "ComplementoNomina_INV")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1}= {2}.{3}  ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "OtrosPagosNomina_INV", "IdComplementoNomina", "ComplementoNomina_INV", "NUM_DOC")
                SBQuery.AppendLine("WHERE ")
                SBQuery.AppendFormat("{0} = 0 AND ", "Cancelado")
                SBQuery.AppendFormat("{0}='{1}' AND YEAR({2}.{3})='{4}' ", "EmisorRFC", RFCSql, "ComplementoNomina_INV", "FechaPago", Fecha)
                SBQuery.AppendFormat("GROUP BY {0}.{1},{0}.{2},{0}.{3} ", "OtrosPagosNomina_INV", "Clave", "Concepto", "TipoOtroPago")

                ' Sent as one command text with the same arguments as GetImportCatalog; only the
                ' error prefix below differs.
                Return SqlHelper.ExecuteDatatable(SBQuery.ToString(), CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception

                ' Same message-only rethrow, prefixed with GetCatalogtotalsSATDetal:.
                Throw New Exception(String.Format("GetCatalogtotalsSATDetal:{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Builds a monthly tax summary for one issuer and year. When WithTrab is True, NumEmpleado
        ''' is added to every staging SELECT, GROUP BY and temp-table join, so rows become one per
        ''' month per employee. The function declares no return type, so callers receive Object and
        ''' must cast it. Unlike ImpuestosRecibo, PERC here is never reduced by the 02A to 02H
        ''' deductions.
        ''' </summary>
        Public Function ImpuestosReciboANTERIOR(ByVal RFC As String, ByVal Anio As Integer, ByVal WithTrab As Boolean)
            Try
                Dim RFCSql As String = Replace(RFC, "'", "''")
                Dim SBQuery As New StringBuilder()
                SBQuery.AppendLine("SELECT ")
                ' MONTH() yields 1 to 12; this number is the key used to join #PERC to #IMP, #SUB
                ' and NumeroMes in the month table.
                SBQuery.AppendFormat("MONTH({0}.{1}) AS MES,", "ComplementoNomina_INV", "FechaPago")
                ' The comma is written after the column here because the SUM columns follow; in
                ' the GROUP BY below, the comma comes first instead.
                If WithTrab Then SBQuery.AppendFormat("{0}.{1},", "ComplementoNomina_INV", "NumEmpleado")

                ' SUM(a)+SUM(b) adds the column totals, so a NULL in one part of a line skips only
                ' that part. For example, lines (100, 400) and (0, 50) give PERC 550, EXEN 100 and
                ' PGR1 450.
                SBQuery.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS PERC,", "PercepcionesNomina_INV", "ImporteExento", "ImporteGravado")
                SBQuery.AppendFormat("SUM({0}.{1}) AS EXEN,", "PercepcionesNomina_INV", "ImporteExento")
                SBQuery.AppendFormat("SUM({0}.{1}) AS PGR1 ", "PercepcionesNomina_INV", "ImporteGravado")
                ' SELECT ... INTO creates #PERC as a session temp table; the final SELECT of this
                ' same command reads it, so all the statements must be sent together.
                SBQuery.AppendLine("INTO #PERC ")

                SBQuery.AppendFormat("FROM {0} ", "PercepcionesNomina_INV")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ComplementoNomina_INV", "NUM_DOC", "PercepcionesNomina_INV", "IdComplementoNomina")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
                SBQuery.AppendFormat("WHERE ")
                ' Anio is written unquoted, so this comparison is int to int.
                SBQuery.AppendFormat("YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
                SBQuery.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFCSql)
                SBQuery.AppendFormat("AND {0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
                SBQuery.AppendLine("GROUP BY ")
                SBQuery.AppendFormat("MONTH({0}.{1})", "ComplementoNomina_INV", "FechaPago")
                If WithTrab Then SBQuery.AppendFormat(",{0}.{1} ", "ComplementoNomina_INV", "NumEmpleado")
                '*************************************************************************************************


                SBQuery.AppendLine("SELECT ")
                SBQuery.AppendFormat("MONTH({0}.{1}) AS MES,", "ComplementoNomina_INV", "FechaPago")
                If WithTrab Then SBQuery.AppendFormat("{0}.{1},", "ComplementoNomina_INV", "NumEmpleado")

                ' #IMP holds, per month, the total of deduction lines whose TipoDeduccion is
                ' '002'; this total appears in the output as column [51].
                SBQuery.AppendFormat("SUM({0}.{1}) AS CRED ", "DeduccionesNomina_INV", "Importe")
                SBQuery.AppendLine("INTO #IMP ")

                SBQuery.AppendFormat("FROM {0} ", "DeduccionesNomina_INV")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ComplementoNomina_INV", "NUM_DOC", "DeduccionesNomina_INV", "IdComplementoNomina")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
                SBQuery.AppendFormat("WHERE ")
                SBQuery.AppendFormat("YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
                SBQuery.AppendFormat("And {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFCSql)
                SBQuery.AppendFormat("AND {0}.{1} = '002'", "DeduccionesNomina_INV", "TipoDeduccion")
                SBQuery.AppendFormat("AND {0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
                SBQuery.AppendLine("GROUP BY ")
                SBQuery.AppendFormat("MONTH({0}.{1})", "ComplementoNomina_INV", "FechaPago")
                If WithTrab Then SBQuery.AppendFormat(",{0}.{1} ", "ComplementoNomina_INV", "NumEmpleado")
                '****************************************************************************************************
                SBQuery.AppendLine("SELECT ")
                SBQuery.AppendFormat("MONTH({0}.{1}) AS MES,", "ComplementoNomina_INV", "FechaPago")
                If WithTrab Then SBQuery.AppendFormat("{0}.{1},", "ComplementoNomina_INV", "NumEmpleado")

                ' The {1} alias reuses the source column name, so #SUB gets columns Importe and
                ' SubsidioCausado, both limited to TipoOtroPago '002'.
                SBQuery.AppendFormat("SUM({0}.{1}) As {1}, ", "OtrosPagosNomina_INV", "Importe")
                SBQuery.AppendFormat("SUM({0}.{1}) As {1} ", "OtrosPagosNomina_INV", "SubsidioCausado")
                SBQuery.AppendLine("INTO #SUB ")
                SBQuery.AppendFormat("FROM {0} ", "OtrosPagosNomina_INV")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ComplementoNomina_INV", "NUM_DOC", "OtrosPagosNomina_INV", "IdComplementoNomina")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
                SBQuery.AppendFormat("WHERE ")
                SBQuery.AppendFormat("YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
                SBQuery.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFCSql)
                SBQuery.AppendFormat("AND {0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
                SBQuery.AppendFormat("AND {0}.{1} = '002'", "OtrosPagosNomina_INV", "TipoOtroPago")
                SBQuery.AppendLine("GROUP BY ")
                SBQuery.AppendFormat("MONTH({0}.{1})", "ComplementoNomina_INV", "FechaPago")
                If WithTrab Then SBQuery.AppendFormat(",{0}.{1} ", "ComplementoNomina_INV", "NumEmpleado")

                ' The month-name table is resolved at run time through Maestra; the join and
                ' select below rely on its HeaderTableName having NumeroMes and NombreMes columns.
                Dim Bookinfo As CLS_BookInfo = Maestra.GetBook("Meses")
                SBQuery.AppendFormat("SELECT {0}.NombreMes AS MES ", Bookinfo.HeaderTableName)
                If WithTrab Then SBQuery.AppendLine(", #PERC.NumEmpleado ")
                ' ISNULL turns values missing through the LEFT JOINs, and any NULL sums in #PERC,
                ' into 0 in the output.
                SBQuery.AppendLine(", ISNULL(#PERC.PERC,0) AS PERC, ISNULL(#PERC.EXEN,0) AS EXEN, ISNULL(#PERC.PGR1,0) AS PGR1,")
                ' The output column CRED is the other-payment SubsidioCausado, not #IMP.CRED;
                ' #IMP.CRED goes out as [51].
                SBQuery.AppendLine(" ISNULL(#SUB.SubsidioCausado,0) AS CRED, ")
                SBQuery.AppendLine("ISNULL(#IMP.CRED,0) [51],")
                SBQuery.AppendLine("ISNULL(#SUB.IMPORTE,0)[51A],")
                ' Multiplication binds before addition, so only the #SUB.Importe term is negated.
                ' For example, subsidy 10, [51] 30 and [51A] 5 give IMP1 = 10 + 30 - 5 = 35.
                SBQuery.AppendLine("ISNULL(#SUB.SubsidioCausado,0)+ ISNULL(#IMP.CRED,0) + ISNULL(#SUB.IMPORTE,0) * -1  AS IMP1 ")
                ' #PERC drives the result, so a month (or month and employee) that has deductions
                ' or other payments but no perception line produces no row.
                SBQuery.AppendLine("FROM #PERC ")
                SBQuery.AppendLine("LEFT JOIN #IMP ON  #PERC.MES = #IMP.MES ")
                If WithTrab Then SBQuery.AppendLine("AND #PERC.NumEmpleado = #IMP.NumEmpleado ")
                SBQuery.AppendLine("LEFT JOIN #SUB ON  #SUB.MES =  #PERC.MES ")
                If WithTrab Then SBQuery.AppendLine("AND #PERC.NumEmpleado = #SUB.NumEmpleado ")

                ' The month table is matched on month number; if it lacks that number, MES comes
                ' out NULL but the row is kept.
                SBQuery.AppendFormat("LEFT JOIN {0} on {0}.NumeroMes = #PERC.MES ", Bookinfo.HeaderTableName)

                ' The temp tables are removed at the end of the command, so a later call on the
                ' same session can create them again with SELECT INTO, which fails if the table
                ' already exists.
                SBQuery.AppendLine("DROP TABLE #PERC ")
                SBQuery.AppendLine("DROP TABLE #IMP ")
                SBQuery.AppendLine("DROP TABLE #SUB ")

                Return SqlHelper.ExecuteDatatable(SBQuery.ToString(), CONFIG.SystemConnectionString)

            Catch ex As Exception
                ' The message is rethrown with no prefix, and the original exception type and
                ' stack are dropped.
                Throw New Exception(ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Produces the same staging and output as ImpuestosReciboANTERIOR, with one added step:
        ''' before #SUB is built, PERC in #PERC is lowered by deduction lines whose Clave is one of
        ''' 02A to 02H. EXEN and PGR1 are not touched, so for affected months PERC no longer equals
        ''' EXEN + PGR1. This function also declares no return type.
        ''' </summary>
        Public Function ImpuestosRecibo(ByVal RFC As String, ByVal Anio As Integer, ByVal WithTrab As Boolean)
            Try
                Dim RFCSql As String = Replace(RFC, "'", "''")
                Dim SBQuery As New StringBuilder()
                SBQuery.AppendLine("SELECT ")
                SBQuery.AppendFormat("MONTH({0}.{1}) AS MES,", "ComplementoNomina_INV", "FechaPago")
                If WithTrab Then SBQuery.AppendFormat("{0}.{1},", "ComplementoNomina_INV", "NumEmpleado")

                SBQuery.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS PERC,", "PercepcionesNomina_INV", "ImporteExento", "ImporteGravado")
                SBQuery.AppendFormat("SUM({0}.{1}) AS EXEN,", "PercepcionesNomina_INV", "ImporteExento")
                SBQuery.AppendFormat("SUM({0}.{1}) AS PGR1 ", "PercepcionesNomina_INV", "ImporteGravado")
                SBQuery.AppendLine("INTO #PERC ")

                SBQuery.AppendFormat("FROM {0} ", "PercepcionesNomina_INV")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ComplementoNomina_INV", "NUM_DOC", "PercepcionesNomina_INV", "IdComplementoNomina")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
                SBQuery.AppendFormat("WHERE ")
                SBQuery.AppendFormat("YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
                SBQuery.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFCSql)
                SBQuery.AppendFormat("AND {0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
                SBQuery.AppendLine("GROUP BY ")
                SBQuery.AppendFormat("MONTH({0}.{1})", "ComplementoNomina_INV", "FechaPago")
                If WithTrab Then SBQuery.AppendFormat(",{0}.{1} ", "ComplementoNomina_INV", "NumEmpleado")
                '*************************************************************************************************

                SBQuery.AppendLine("SELECT ")
                SBQuery.AppendFormat("MONTH({0}.{1}) AS MES,", "ComplementoNomina_INV", "FechaPago")
                If WithTrab Then SBQuery.AppendFormat("{0}.{1},", "ComplementoNomina_INV", "NumEmpleado")

                SBQuery.AppendFormat("SUM({0}.{1}) AS CRED ", "DeduccionesNomina_INV", "Importe")
                SBQuery.AppendLine("INTO #IMP ")

                SBQuery.AppendFormat("FROM {0} ", "DeduccionesNomina_INV")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ComplementoNomina_INV", "NUM_DOC", "DeduccionesNomina_INV", "IdComplementoNomina")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
                SBQuery.AppendFormat("WHERE ")
                SBQuery.AppendFormat("YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
                SBQuery.AppendFormat("And {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFCSql)
                SBQuery.AppendFormat("AND {0}.{1} = '002'", "DeduccionesNomina_INV", "TipoDeduccion")
                SBQuery.AppendFormat("AND {0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
                SBQuery.AppendLine("GROUP BY ")
                SBQuery.AppendFormat("MONTH({0}.{1})", "ComplementoNomina_INV", "FechaPago")
                If WithTrab Then SBQuery.AppendFormat(",{0}.{1} ", "ComplementoNomina_INV", "NumEmpleado")
                '****************************************************************************************************
                'nueva versión
                SBQuery.AppendLine("SELECT ")
                SBQuery.AppendFormat("MONTH({0}.{1}) AS MES,", "ComplementoNomina_INV", "FechaPago")
                If WithTrab Then SBQuery.AppendFormat("{0}.{1},", "ComplementoNomina_INV", "NumEmpleado")

                ' #TMPREST sums those deductions per month, or per month and employee when
                ' WithTrab is True; it matches on the payroll Clave, not on TipoDeduccion as #IMP
                ' does.
                SBQuery.AppendFormat("SUM({0}.{1}) AS RESTAR ", "DeduccionesNomina_INV", "Importe")
                SBQuery.AppendLine("INTO #TMPREST ")

                SBQuery.AppendFormat("FROM {0} ", "DeduccionesNomina_INV")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ComplementoNomina_INV", "NUM_DOC", "DeduccionesNomina_INV", "IdComplementoNomina")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
                SBQuery.AppendFormat("WHERE ")
                SBQuery.AppendFormat("YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
                SBQuery.AppendFormat("And {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFCSql)
                SBQuery.AppendFormat("AND {0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
                ' The clave list is fixed in the text, so a new code must be added here before it
                ' is subtracted.
                SBQuery.AppendFormat("AND {0}.{1} IN ('02A','02B','02C','02D','02E','02F','02G','02H') ", "DeduccionesNomina_INV", "Clave")

                SBQuery.AppendLine("GROUP BY ")
                SBQuery.AppendFormat("MONTH({0}.{1})", "ComplementoNomina_INV", "FechaPago")
                If WithTrab Then SBQuery.AppendFormat(",{0}.{1} ", "ComplementoNomina_INV", "NumEmpleado")

                ' The INNER JOIN means only months with at least one listed deduction get a row in
                ' #TMPUPDATE. For example, PERC 550 and RESTAR 50 give 500.
                SBQuery.AppendFormat("SELECT P.MES, ")
                If WithTrab Then SBQuery.AppendFormat("R.{0}, ", "NumEmpleado")
                SBQuery.AppendFormat("SUM(P.PERC-R.RESTAR) AS PERC INTO #TMPUPDATE FROM #PERC P ")
                SBQuery.AppendFormat("INNER JOIN #TMPREST  R ")
                SBQuery.AppendFormat("ON R.MES=P.MES ")
                If WithTrab Then SBQuery.AppendFormat("AND R.{0}=P.{0} ", "NumEmpleado")
                ' Each side already has one row per month (per employee when WithTrab is True), so
                ' the SUM adds a single difference; when WithTrab is True, the GROUP BY must also
                ' include NumEmpleado or the SELECT will not compile.
                SBQuery.AppendFormat("GROUP BY P.MES ")
                If WithTrab Then SBQuery.AppendFormat(",R.{0} ", "NumEmpleado")

                ' Only rows found in #TMPUPDATE are overwritten, and months without listed
                ' deductions keep their original PERC. In the example above, PERC becomes 500
                ' while EXEN stays 100 and PGR1 stays 450.
                SBQuery.AppendFormat("UPDATE  P SET ")
                SBQuery.AppendFormat("P.PERC= R.PERC ")
                SBQuery.AppendFormat("FROM #PERC P ")
                SBQuery.AppendFormat("INNER JOIN #TMPUPDATE R ")
                SBQuery.AppendFormat("ON R.MES=P.MES ")
                If WithTrab Then SBQuery.AppendFormat("AND R.{0}=P.{0} ", "NumEmpleado")
                '****************************************************************************************************
                SBQuery.AppendLine("SELECT ")
                SBQuery.AppendFormat("MONTH({0}.{1}) AS MES,", "ComplementoNomina_INV", "FechaPago")
                If WithTrab Then SBQuery.AppendFormat("{0}.{1},", "ComplementoNomina_INV", "NumEmpleado")

                SBQuery.AppendFormat("SUM({0}.{1}) As {1}, ", "OtrosPagosNomina_INV", "Importe")
                SBQuery.AppendFormat("SUM({0}.{1}) As {1} ", "OtrosPagosNomina_INV", "SubsidioCausado")
                ' #SUB does not depend on the update; the order that matters is that #PERC is
                ' updated before the final SELECT reads it.
                SBQuery.AppendLine("INTO #SUB ")
                SBQuery.AppendFormat("FROM {0} ", "OtrosPagosNomina_INV")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ComplementoNomina_INV", "NUM_DOC", "OtrosPagosNomina_INV", "IdComplementoNomina")
                SBQuery.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "ReciboNomina_INV", "Num_Doc", "ComplementoNomina_INV", "IdReciboNomina")
                SBQuery.AppendFormat("WHERE ")
                SBQuery.AppendFormat("YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
                SBQuery.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFCSql)
                SBQuery.AppendFormat("AND {0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
                SBQuery.AppendFormat("AND {0}.{1} = '002'", "OtrosPagosNomina_INV", "TipoOtroPago")
                SBQuery.AppendLine("GROUP BY ")
                SBQuery.AppendFormat("MONTH({0}.{1})", "ComplementoNomina_INV", "FechaPago")
                If WithTrab Then SBQuery.AppendFormat(",{0}.{1} ", "ComplementoNomina_INV", "NumEmpleado")

                ' Uses the same month lookup and final SELECT as ImpuestosReciboANTERIOR, so the
                ' output PERC here is the reduced value.
                Dim Bookinfo As CLS_BookInfo = Maestra.GetBook("Meses")
                SBQuery.AppendFormat("SELECT {0}.NombreMes AS MES ", Bookinfo.HeaderTableName)
                If WithTrab Then SBQuery.AppendLine(", #PERC.NumEmpleado ")
                SBQuery.AppendLine(", ISNULL(#PERC.PERC,0) AS PERC, ISNULL(#PERC.EXEN,0) AS EXEN, ISNULL(#PERC.PGR1,0) AS PGR1,")
                SBQuery.AppendLine(" ISNULL(#SUB.SubsidioCausado,0) AS CRED, ")
                SBQuery.AppendLine("ISNULL(#IMP.CRED,0) [51],")
                SBQuery.AppendLine("ISNULL(#SUB.IMPORTE,0)[51A],")
                SBQuery.AppendLine("ISNULL(#SUB.SubsidioCausado,0)+ ISNULL(#IMP.CRED,0) + ISNULL(#SUB.IMPORTE,0) * -1  AS IMP1 ")
                SBQuery.AppendLine("FROM #PERC ")
                SBQuery.AppendLine("LEFT JOIN #IMP ON  #PERC.MES = #IMP.MES ")
                If WithTrab Then SBQuery.AppendLine("AND #PERC.NumEmpleado = #IMP.NumEmpleado ")
                SBQuery.AppendLine("LEFT JOIN #SUB ON  #SUB.MES =  #PERC.MES ")
                If WithTrab Then SBQuery.AppendLine("AND #PERC.NumEmpleado = #SUB.NumEmpleado ")

                SBQuery.AppendFormat("LEFT JOIN {0} on {0}.NumeroMes = #PERC.MES ", Bookinfo.HeaderTableName)

                ' All five temp tables are dropped, including #TMPUPDATE and #TMPREST, so a repeat
                ' call on the same session can recreate them.
                SBQuery.AppendLine("DROP TABLE #PERC ")
                SBQuery.AppendLine("DROP TABLE #IMP ")
                SBQuery.AppendLine("DROP TABLE #SUB ")
                SBQuery.AppendLine("DROP TABLE #TMPUPDATE ")
                SBQuery.AppendLine("DROP TABLE #TMPREST")

                ' Sent as a single command text, so the temp tables, the UPDATE and the final
                ' SELECT all run in one call.
                Return SqlHelper.ExecuteDatatable(SBQuery.ToString(), CONFIG.SystemConnectionString)

            Catch ex As Exception
                ' Same message-only rethrow as ImpuestosReciboANTERIOR.
                Throw New Exception(ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Builds no SQL text. RFC and the two dates are placed in a Hashtable keyed by parameter
        ''' name, and this method does no quote doubling.
        ''' </summary>
        Public Function CatalogoSatORNomina(ByVal RFC As String, FechaInicio As Date, FechaFin As Date, SelectItem As Integer) As DataTable
            Try

                Dim Params As New Hashtable

                Params.Add("@RFC", RFC)
                Params.Add("@FECHA_I", FechaInicio)
                Params.Add("@FECHA_F", FechaFin)

                ' A SelectItem of 0 picks usp_RPT_NOMIEXCELRECIBO; any other value, such as 1 or
                ' -1, picks usp_RPT_NOMIEXCELRECIBOSAT.
                If SelectItem = 0 Then
                    Return SqlHelper.GetTableFromStoredProcedure("usp_RPT_NOMIEXCELRECIBO", Params, CONFIG.SystemConnectionString, 900)
                Else
                    Return SqlHelper.GetTableFromStoredProcedure("usp_RPT_NOMIEXCELRECIBOSAT", Params, CONFIG.SystemConnectionString, 900)
                End If
            Catch ex As Exception

                ' Only the message is rethrown, with no prefix naming this method.
                Throw New Exception(ex.Message)
            End Try
        End Function

    End Class
End Namespace
