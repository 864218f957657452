' Builds T-SQL batches for a payroll viewer and runs them against CONFIG.SystemConnectionString.
' The results compare SAT detail rows with payroll detail rows and summarize the perceptions,
' deductions and other payments of non-cancelled payroll receipts by issuer RFC, year and month.
' Each query is assembled in a StringBuilder: table and column names come from enum ToString
' values or literals, and the RFC text passes through SqlText before it is placed inside quotes.
' Several queries read comma-separated type lists from ReglasConceptosVisor rows with Clave 51 and
' 5 and split them on the server to filter types. DeleteFrom hides rows by negating NUM_DOC, and
' GetData keeps only NUM_DOC > 0, so that sign is state the two share. Two methods register Excel
' report definitions whose SQL text comes from embedded resources.
Imports ConsoftCore
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace DataLayer
''' <summary>
''' Holds no state besides the two table-name constants. Each method builds its own batch, runs it
''' once and returns the result, so the methods can be called in any order. Only DeleteFrom changes
''' visor rows, and the two report methods may save report definitions.
''' </summary>
Public Class CLS_VisorSatNomina_DAL
    ''' <summary>
    ''' Name of the SAT-side detail table. GetIdBitacora, GetData and DeleteFrom use it as both the
    ''' FROM target and the column prefix, so changing this value retargets all three.
    ''' </summary>
    Public Const BooKName As String = "DetalleVisorSATNomina"
    ''' <summary>
    ''' Name of the payroll-side detail table, which drives GetData as the left table of its join.
    ''' </summary>
    Public Const BooKNameNomina As String = "DetalleVisorNomina"
#Region "Consultas"

    ''' <summary>
    ''' Doubles each single quote so the value can sit between the quotes that the callers write
    ''' around it, and turns Nothing into an empty string instead of raising. Example: O'NEIL
    ''' becomes O''NEIL, which SQL reads back as O'NEIL. It adds no surrounding quotes, so it only
    ''' fits values placed inside string literals, not numbers or identifiers.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        Return If(value, String.Empty).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns one row with one column holding the largest Bitacora value in BooKName. isnull turns
    ''' the NULL that MAX gives for an empty table into 0, so an empty table yields 0 and values 3
    ''' and 7 yield 7. There is no NUM_DOC filter, so rows hidden by DeleteFrom still count.
    ''' </summary>
    Public Function GetIdBitacora() As DataTable
        Try
            Dim Query As New Text.StringBuilder
            Query.AppendLine("select ")
            ' The field name is written both inside MAX and as the alias, so the result column
            ' keeps the field's own name.
            Query.AppendFormat("isnull(max({0}),0) as {0} ", HeaderFields.Bitacora.ToString)
            Query.AppendFormat("FROM {0}", BooKName)


            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            ' Wraps the error with the method name as a prefix. Only the message text is carried
            ' over, not the original exception object.
            Throw New Exception(String.Format("GetIdBitacora:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Compares the payroll detail of one RFC and Periodo with the SAT detail. Each result row
    ''' carries NUM_DOC, Clave, Dependencia and Concepto, plus three columns for Total and for each
    ''' month: the SAT amount (name_SAT), the absolute payroll amount (name) and their difference
    ''' (name_DIF).
    ''' </summary>
    Public Function GetData(ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            Dim Query As New Text.StringBuilder
            ' DISTINCT removes only rows that are identical in every selected column. A payroll
            ' row that matches several SAT rows with different amounts still comes back once per
            ' match.
            Query.AppendLine("SELECT distinct ")
            Query.AppendFormat("{0}.{1},", BooKNameNomina, "NUM_DOC")
            Query.AppendFormat("{0}.{1},", BooKNameNomina, "Clave")
            Query.AppendFormat("{0}.{1},", BooKNameNomina, "Dependencia")
            Query.AppendFormat("{0}.{1},", BooKNameNomina, "Concepto")
            ' Each triple follows the same pattern: the SAT value as is, the payroll value through
            ' ABS, and the difference of those same two casts. Example: SAT 1500.00 with payroll
            ' -1200.50 gives Total 1200.50 and Total_DIF 299.50. A payroll value of +1200.50 gives
            ' the same result because of ABS.
            Query.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Total")
            Query.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Total")
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Total")
            ' Each month repeats the Total pattern. The trailing comma of each fragment separates
            ' it from the next, so adding or removing a month must leave the Diciembre fragment as
            ' the one without a comma.
            Query.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Enero")
            Query.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Enero")
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Enero")
            Query.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Febrero")
            Query.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Febrero")
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Febrero")
            Query.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Marzo")
            Query.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Marzo")
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Marzo")
            Query.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Abril")
            Query.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Abril")
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Abril")
            Query.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Mayo")
            Query.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Mayo")
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Mayo")
            Query.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Junio")
            Query.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Junio")
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Junio")
            Query.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Julio")
            Query.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Julio")
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Julio")
            Query.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Agosto")
            Query.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Agosto")
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Agosto")
            Query.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Septiembre")
            Query.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Septiembre")
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Septiembre")
            Query.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Octubre")
            Query.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Octubre")
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Octubre")
            Query.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Noviembre")
            Query.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Noviembre")
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Noviembre")
            Query.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Diciembre")
            Query.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Diciembre")
            ' The last select item ends with a space instead of a comma so that the FROM clause
            ' after it is valid.
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF ", BooKName, BooKNameNomina, "Diciembre")
            Query.AppendFormat("FROM {0} ", BooKNameNomina)
            ' LEFT JOIN keeps every payroll row even when no SAT row matches on Clave, RFC and
            ' Periodo; the _SAT columns are then NULL, and so are the _DIF columns, because
            ' subtracting from NULL yields NULL. The SAT NUM_DOC > 0 test sits in ON rather than
            ' WHERE, so SAT rows hidden by DeleteFrom just fail to match and do not remove the
            ' payroll row.
            Query.AppendFormat("LEFT JOIN {0} ON {0}.{1} = {2}.{1} AND {0}.{3} = {2}.{3}  AND {0}.{4} = {2}.{4} AND {0}.NUM_DOC > 0 ", BooKName, "Clave", BooKNameNomina, "RFC", "Periodo")
            Query.AppendLine("WHERE ")
            ' Only payroll rows with a positive NUM_DOC are read, which follows the negation
            ' convention that DeleteFrom applies to hidden rows.
            Query.AppendFormat("{0}.NUM_DOC > 0 ", BooKNameNomina)
            ' The RFC goes inside quotes after SqlText. Periodo on the next line is an Integer, so
            ' it is written unquoted as a plain number.
            Query.AppendFormat("and {0}.{1} = '{2}' ", BooKNameNomina, "RFC", SqlText(RFC))
            Query.AppendFormat("AND {0}.{1} = {2} ", BooKNameNomina, "Periodo", Periodo)
            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString, 99999)

        Catch ex As Exception
            ' Rethrows a new exception that carries only the original message text, with no
            ' method-name prefix.
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' Lists each employee number paid in each month of the year, from the RFC's non-cancelled
    ''' receipts. Grouping on both columns gives at most one row per employee per month, so counting
    ''' rows per month counts distinct employees. Example: employee 101 paid twice in March and once
    ''' in April yields (101, 3) and (101, 4).
    ''' </summary>
    Public Function GetNumTrab(ByVal RFC As String, Periodo As Integer) As DataTable
        Try
            Dim Query As New Text.StringBuilder
            Query.AppendLine("SELECT ")
            Query.AppendFormat("COMPLEMENTO.{0}, ", ComplementoNomina.NumEmpleado.ToString)
            ' The month number comes back under the FechaPago column name, so readers find a value
            ' from 1 to 12 there, not a date.
            Query.AppendFormat("Month(COMPLEMENTO.{0}) as {0} ", ComplementoNomina.FechaPago.ToString)
            Query.AppendFormat("FROM {0} AS RECIBONOMINA ", TablesDatabase.ReciboNomina_INV.ToString)
            ' Receipts join their complements on ComplementoNomina.IdReciboNomina =
            ' ReciboNomina.Num_Doc. The summaries below extend this chain to perception, deduction
            ' or other-payment rows through IdComplementoNomina = ComplementoNomina.Num_Doc.
            Query.AppendFormat("INNER JOIN {0} AS COMPLEMENTO ON COMPLEMENTO.{1} = RECIBONOMINA.{2} ",
            TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.IdReciboNomina.ToString, ReciboNomina.Num_Doc.ToString)
            Query.AppendLine("WHERE ")
            ' YEAR() is taken from the complement's FechaPago, so the year that counts is the
            ' payment date's year, not anything on the receipt.
            Query.AppendFormat("YEAR(COMPLEMENTO.{0}) = {1} ", ComplementoNomina.FechaPago.ToString, Periodo)
            Query.AppendFormat("AND RECIBONOMINA.{0} = '{1}' ", ReciboNomina.EmisorRFC.ToString, SqlText(RFC))
            ' Cancelado = 0 keeps only receipts not marked as cancelled; the receipt-based queries
            ' in this class repeat this filter.
            Query.AppendFormat("AND RECIBONOMINA.{0} = 0 ", ReciboNomina.Cancelado.ToString)
            Query.AppendFormat("GROUP BY COMPLEMENTO.{0}, Month(COMPLEMENTO.{1})", ComplementoNomina.NumEmpleado.ToString, ComplementoNomina.FechaPago.ToString)
            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the exempt and taxed perception amounts per payment month and regime type for the RFC
    ''' and year. Only perception types listed in the ReglasConceptosVisor row with Clave 51 are
    ''' included.
    ''' </summary>
    Public Function GetPercepciones(ByVal RFC As String, Periodo As Integer) As DataTable
        Try
            Dim Query As New Text.StringBuilder
            ' The rule text is loaded into a variable before the main SELECT. If several rule rows
            ' have Clave 51, the assignment keeps one of them with no guaranteed order; if none
            ' exists, the variable stays NULL.
            Query.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
            Query.AppendFormat("SELECT @CONDICION = CONDICION FROM {0} WHERE CLAVE = 51 ", TablesDatabase.ReglasConceptosVisor.ToString)
            Query.AppendLine("SELECT ")
            Query.AppendFormat("MONTH(COMPLEMENTO.{0}) AS {0},", ComplementoNomina.FechaPago.ToString)
            Query.AppendFormat("COMPLEMENTO.{0},", ComplementoNomina.TipoRegimen.ToString)
            Query.AppendFormat("SUM(PERCEPCION.{0}) AS {0},", PercepcionesNomina.ImporteExento.ToString)
            Query.AppendFormat("SUM(PERCEPCION.{0}) AS {0} ", PercepcionesNomina.ImporteGravado.ToString)
            Query.AppendFormat("FROM {0} AS RECIBO ", TablesDatabase.ReciboNomina_INV.ToString)
            Query.AppendFormat("INNER JOIN {0} AS COMPLEMENTO ON COMPLEMENTO.{1} = RECIBO.{2} ",
                               TablesDatabase.ComplementoNomina_INV.ToString,
                               ComplementoNomina.IdReciboNomina.ToString,
                               ReciboNomina.Num_Doc.ToString)
            Query.AppendFormat("INNER JOIN {0} AS PERCEPCION ON PERCEPCION.{1} = COMPLEMENTO.{2} ",
                               TablesDatabase.PercepcionesNomina_INV.ToString,
                               PercepcionesNomina.IdComplementoNomina.ToString,
                               ComplementoNomina.Num_Doc.ToString)
            Query.AppendLine("WHERE ")
            Query.AppendFormat("RECIBO.{0} = 0 ", ReciboNomina.Cancelado.ToString)
            Query.AppendFormat("AND RECIBO.{0} = '{1}' ", ReciboNomina.EmisorRFC.ToString, SqlText(RFC))
            Query.AppendFormat("AND YEAR(COMPLEMENTO.{0}) = {1} ", ComplementoNomina.FechaPago.ToString, Periodo)
            ' UTILFN_SPLIT receives the rule text and a comma, and its VALUE column supplies the
            ' allowed codes. The rule text therefore has to be a comma-separated list written in
            ' the same form as TipoPercepcion.
            Query.AppendFormat("AND PERCEPCION.{0} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", PercepcionesNomina.TipoPercepcion.ToString)
            Query.AppendLine("GROUP BY ")
            ' GROUP BY also lists the two amount columns and TipoPercepcion, which are not
            ' selected, so SUM only adds rows that share the same amounts and type. Example: two
            ' rows of 100 exempt and 0 taxed with the same month, regime and type give one row of
            ' 200, while a third row of 50 stays separate. A caller may therefore get several rows
            ' per month and regime and must add them up.
            Query.AppendFormat("MONTH(COMPLEMENTO.FECHAPAGO),PERCEPCION.IMPORTEEXENTO,PERCEPCION.IMPORTEGRAVADO,PERCEPCION.TIPOPERCEPCION, COMPLEMENTO.TIPOREGIMEN")

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            ' Throw ex rethrows the same exception object, and in .NET this resets its stack trace
            ' to this line.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Produces the same totals as GetPercepciones, but staged through temporary tables. #RECIBO
    ''' holds the RFC's non-cancelled receipt numbers and #COMPLEMENTO the complements paid in the
    ''' year, and the final SELECT joins perceptions only to those.
    ''' </summary>
    Public Function GetPercepcionesv2(ByVal RFC As String, Periodo As Integer) As DataTable
        Try
            Dim Query As New Text.StringBuilder
            Query.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
            ' SELECT INTO creates #RECIBO from its own result. The whole text runs as one batch,
            ' so the temporary tables are visible to the later statements until the DROPs at the
            ' end.
            Query.AppendLine($"SELECT NUM_DOC INTO #RECIBO FROM {TablesDatabase.ReciboNomina_INV.ToString} WHERE EmisorRFC = '{SqlText(RFC)}' AND Cancelado = 0 ")
            Query.AppendLine($"SELECT C.NUM_DOC, FechaPago, TipoRegimen INTO #COMPLEMENTO FROM {TablesDatabase.ComplementoNomina_INV.ToString} C 
                                JOIN #RECIBO R ON R.NUM_DOC = C.IdReciboNomina
                                WHERE DATEPART(YEAR,C.FECHAPAGO) = {Periodo}  ")
            Query.AppendLine($"SELECT @CONDICION = CONDICION 
                                FROM {TablesDatabase.ReglasConceptosVisor.ToString} WHERE CLAVE = 51  ")
            ' Unlike GetPercepciones, this groups only by month, perception type and regime, so
            ' rows with different amounts are summed together. TipoPercepcion is grouped but not
            ' selected, so one month and regime can still return one row per type.
            Query.AppendLine($"SELECT 
                                DATEPART(MONTH,COMPLEMENTO.FechaPago) AS FechaPago,
                                COMPLEMENTO.TipoRegimen,
                                SUM(PERCEPCION.ImporteExento) AS ImporteExento,
                                SUM(PERCEPCION.ImporteGravado) AS ImporteGravado 
                                FROM #COMPLEMENTO COMPLEMENTO
                                INNER JOIN {TablesDatabase.PercepcionesNomina_INV.ToString} AS PERCEPCION ON PERCEPCION.IdComplementoNomina = COMPLEMENTO.NUM_DOC 
                                WHERE PERCEPCION.TipoPercepcion IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) 
                                GROUP BY 
                                DATEPART(MONTH,COMPLEMENTO.FechaPago),PERCEPCION.TIPOPERCEPCION, COMPLEMENTO.TIPOREGIMEN")
            ' The DROPs come after the final SELECT, so its result set is already produced. If an
            ' earlier statement fails they do not run, and the temporary tables disappear when the
            ' session ends.
            Query.AppendLine($"DROP TABLE #RECIBO
                                DROP TABLE #COMPLEMENTO")
            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Reads the Condicion text of the rule rows with the given Clave and returns an empty table
    ''' when none match. Clave is an Integer, so it is formatted into the SQL without quotes.
    ''' </summary>
    Public Function GetCondicion(ByVal Clave As Integer) As DataTable
        Try
            Dim Query As New Text.StringBuilder
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0} ", ReglasConceptosVisor.Condicion.ToString)
            Query.AppendFormat("FROM {0} ", TablesDatabase.ReglasConceptosVisor.ToString)
            Query.AppendLine("WHERE ")
            Query.AppendFormat("{0} = {1}", ReglasConceptosVisor.Clave.ToString, Clave)
            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("GetCondicion:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Sums deduction amounts per payment month, regime type and deduction type for the RFC and
    ''' year. Unlike the perception queries, no rule list limits the deduction types.
    ''' </summary>
    Public Function GetDeduccion(ByVal RFC As String, Periodo As Integer) As DataTable
        Try
            Dim Query As New Text.StringBuilder

            Query.AppendLine("SELECT ")
            Query.AppendFormat("MONTH(COMPLEMENTO.{0}) AS {0},", ComplementoNomina.FechaPago.ToString)
            Query.AppendFormat("COMPLEMENTO.{0},", ComplementoNomina.TipoRegimen.ToString)
            Query.AppendFormat("DEDUCCION.{0}, ", DeduccionesNomina.TipoDeduccion.ToString)
            Query.AppendFormat("SUM(DEDUCCION.{0}) AS {0} ", DeduccionesNomina.Importe.ToString)
            Query.AppendFormat("FROM {0} AS RECIBO ", TablesDatabase.ReciboNomina_INV.ToString)
            Query.AppendFormat("INNER JOIN {0} AS COMPLEMENTO ON COMPLEMENTO.{1} = RECIBO.{2} ",
                               TablesDatabase.ComplementoNomina_INV.ToString,
                               ComplementoNomina.IdReciboNomina.ToString,
                               ReciboNomina.Num_Doc.ToString)
            Query.AppendFormat("INNER JOIN {0} AS DEDUCCION ON DEDUCCION.{1} = COMPLEMENTO.{2} ",
                               TablesDatabase.DeduccionesNomina_INV.ToString,
                               DeduccionesNomina.IdComplementoNomina.ToString,
                               ComplementoNomina.Num_Doc.ToString)
            Query.AppendLine("WHERE ")
            Query.AppendFormat("RECIBO.{0} = 0 ", ReciboNomina.Cancelado.ToString)
            Query.AppendFormat("AND RECIBO.{0} = '{1}' ", ReciboNomina.EmisorRFC.ToString, SqlText(RFC))
            Query.AppendFormat("AND YEAR(COMPLEMENTO.{0}) = {1} ", ComplementoNomina.FechaPago.ToString, Periodo)
            Query.AppendLine("GROUP BY ")
            ' Importe is also in GROUP BY, so only deductions with equal amounts are summed into
            ' one row. Example: two 50.00 deductions of one type in one month and regime give
            ' 100.00, while a 30.00 one stays a separate row.
            Query.AppendFormat(" MONTH(COMPLEMENTO.FECHAPAGO),DEDUCCION.IMPORTE , DEDUCCION.TIPODEDUCCION,COMPLEMENTO.TIPOREGIMEN")
            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Builds deduction totals through #RECIBO and #COMPLEMENTO. Table names are written literally
    ''' here rather than taken from TablesDatabase, so renaming a table also needs a change in this
    ''' text.
    ''' </summary>
    Public Function GetDeduccionV2(ByVal RFC As String, Periodo As Integer) As DataTable
        Try
            Dim Query As New Text.StringBuilder
            ' This receipt list is filtered by RFC and excludes cancelled receipts.
            Query.AppendLine($"SELECT NUM_DOC INTO #RECIBO 
                                FROM ReciboNomina_INV WHERE EmisorRFC = '{SqlText(RFC)}' AND Cancelado = 0 ")
            ' The month is computed while #COMPLEMENTO is filled and stored under the column name
            ' FECHAPAGO, so the final query groups on that month number directly.
            Query.AppendLine($"SELECT C.NUM_DOC, DATEPART(MONTH,C.FECHAPAGO) [FECHAPAGO], TipoRegimen INTO #COMPLEMENTO FROM ComplementoNomina_INV C 
                                JOIN #RECIBO R ON R.NUM_DOC = C.IdReciboNomina
                                WHERE DATEPART(YEAR,C.FECHAPAGO) = {Periodo} ")
            ' Groups by month, regime, deduction type and Clave, and returns Clave too. Deductions
            ' with different amounts but the same keys are summed together.
            Query.AppendLine("SELECT C.FechaPago,C.TipoRegimen,  D.Clave,D.TipoDeduccion, sum(D.Importe) [Importe]  FROM DeduccionesNomina_INV D
                                JOIN #COMPLEMENTO C ON C.NUM_DOC = D.IdComplementoNomina
								group by FechaPago, c.TipoRegimen,d.TipoDeduccion,d.Clave")
            Query.AppendLine($"DROP TABLE #RECIBO
                                DROP TABLE #COMPLEMENTO")
            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Sums the amounts of other payments of type '005' per payment month and regime for the RFC
    ''' and year.
    ''' </summary>
    Public Function GetOtrosPagos(ByVal RFC As String, Periodo As Integer) As DataTable
        Try
            Dim Query As New Text.StringBuilder

            Query.AppendLine("SELECT ")
            Query.AppendFormat("MONTH(COMPLEMENTO.{0}) AS {0},", ComplementoNomina.FechaPago.ToString)
            Query.AppendFormat("COMPLEMENTO.{0},", ComplementoNomina.TipoRegimen.ToString)
            Query.AppendFormat("SUM(OTROSPAGOS.{0}) AS {0} ", OtrosPagosNomina.Importe.ToString)
            Query.AppendFormat("FROM {0} AS RECIBO ", TablesDatabase.ReciboNomina_INV.ToString)
            Query.AppendFormat("INNER JOIN {0} AS COMPLEMENTO ON COMPLEMENTO.{1} = RECIBO.{2} ",
                               TablesDatabase.ComplementoNomina_INV.ToString,
                               ComplementoNomina.IdReciboNomina.ToString,
                               ReciboNomina.Num_Doc.ToString)
            Query.AppendFormat("INNER JOIN {0} AS OTROSPAGOS ON OTROSPAGOS.{1} = COMPLEMENTO.{2} ",
                               TablesDatabase.OtrosPagosNomina_INV.ToString,
                               OtrosPagosNomina.IdComplementoNomina.ToString,
                               ComplementoNomina.Num_Doc.ToString)
            Query.AppendLine("WHERE ")
            Query.AppendFormat("RECIBO.{0} = 0 ", ReciboNomina.Cancelado.ToString)
            Query.AppendFormat("AND RECIBO.{0} = '{1}' ", ReciboNomina.EmisorRFC.ToString, SqlText(RFC))
            Query.AppendFormat("AND YEAR(COMPLEMENTO.{0}) = {1} ", ComplementoNomina.FechaPago.ToString, Periodo)
            ' '005' is written as a quoted string literal, so the comparison against TipoOtroPago
            ' is done as text and keeps the leading zeros.
            Query.AppendFormat("AND OTROSPAGOS.{0} = ({1}) ", OtrosPagosNomina.TipoOtroPago.ToString, "'005'")
            Query.AppendLine("GROUP BY ")
            ' Importe, SubsidioCausado and TipoOtroPago are also grouped, so only rows that agree
            ' on all of them are summed. The result may therefore hold several rows per month and
            ' regime for the caller to add up.
            Query.AppendFormat("MONTH(COMPLEMENTO.FECHAPAGO),OTROSPAGOS.IMPORTE,OTROSPAGOS.SUBSIDIOCAUSADO , OTROSPAGOS.TIPOOTROPAGO,COMPLEMENTO.TIPOREGIMEN ")

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Hides the BooKName and ConceptosVisorSat rows of one RFC and Periodo by turning NUM_DOC
    ''' negative instead of deleting them. The NUM_DOC &gt; 0 test makes a repeated call harmless:
    ''' NUM_DOC 17 becomes -17 on the first call and is skipped afterwards, so the sign is never
    ''' flipped back. The two UPDATEs run as one batch, and nothing here wraps them in an explicit
    ''' transaction.
    ''' </summary>
    Public Function DeleteFrom(ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            Dim Query As New Text.StringBuilder

            ' The second UPDATE starts right after the trailing space of the first one's Periodo
            ' filter; that whitespace is what separates the two statements in the batch.
            Query.AppendFormat("UPDATE {0} ", BooKName)
            Query.AppendLine("SET NUM_DOC = -NUM_DOC ")
            Query.AppendLine("WHERE ")
            Query.AppendLine("NUM_DOC > 0 ")
            Query.AppendFormat("AND {0}.{1} = '{2}' ", BooKName, "RFC", SqlText(RFC))
            Query.AppendFormat("AND {0}.{1} = {2} ", BooKName, "Periodo", Periodo)

            Query.AppendFormat("UPDATE {0} ", TablesDatabase.ConceptosVisorSat.ToString)
            Query.AppendLine("SET NUM_DOC = -NUM_DOC ")
            Query.AppendLine("WHERE ")
            Query.AppendLine("NUM_DOC > 0 ")
            Query.AppendFormat("AND {0} = '{1}' ", ConceptosVisorSat.RFC.ToString, SqlText(RFC))
            Query.AppendFormat("AND {0} = {1} ", ConceptosVisorSat.Periodo.ToString, Periodo)
            ' The batch contains only UPDATE statements; the call is made for its effect on the
            ' two tables.
            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("GetIdBitacora:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Reads the whole rule catalog (Concepto, Padre, Clave) with no filter. There is no ORDER BY,
    ''' so row order is whatever the server returns.
    ''' </summary>
    Public Function GetConceptosCat() As DataTable
        Try
            Dim Query As New Text.StringBuilder
            Query.Append("SELECT ")
            Query.AppendFormat("{0},", ReglasConceptosVisor.Concepto.ToString)
            Query.AppendFormat("{0},", ReglasConceptosVisor.Padre.ToString)
            Query.AppendFormat("{0} ", ReglasConceptosVisor.Clave.ToString)
            Query.AppendFormat("FROM {0} ", TablesDatabase.ReglasConceptosVisor.ToString)
            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Monthly detail for one RFC, year and month. Perceptions whose type is in the Clave 51 list
    ''' and deductions whose type is in the Clave 5 list are stacked into #TMP, then labeled with
    ''' the matching description from dbPERCDEDUSAT. No As clause is given, so the declared return
    ''' type is Object and callers must cast it.
    ''' </summary>
    Public Function DetalleMes(ByVal RFC As String, Anio As Integer, Mes As Integer)
        Try
            Dim Query As New Text.StringBuilder
            ' The two variables hold at most 250 characters, and a longer rule list is cut to that
            ' length when assigned.
            Query.AppendLine("DECLARE @CONDICION NVARCHAR(250) ")
            Query.AppendLine("DECLARE @AJUSTE NVARCHAR(250) ")
            Query.AppendLine("SELECT @CONDICION = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 51 ")
            Query.AppendLine("SELECT @AJUSTE = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 5 ")
            ' The INSERT ... SELECT below fills #TMP by position, so both branches of the UNION
            ' ALL must supply values in this order: type code, exempt, taxed, total, then 'P' or
            ' 'D'.
            Query.AppendLine("CREATE TABLE #TMP(TipoPercepcion NVARCHAR(5), ImporteExento DECIMAL(18,2), ImporteGravado DECIMAL(18,2), IMPORTE DECIMAL(18,2), Tipo NVARCHAR(1)) ")
            Query.AppendLine("INSERT INTO #TMP ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.TipoPercepcion.ToString)
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.ImporteExento.ToString)
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.ImporteGravado.ToString)
            ' IMPORTE is taxed plus exempt. Example: exempt 300.00 and taxed 700.00 for one type
            ' give IMPORTE 1000.00.
            Query.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS IMPORTE ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.ImporteGravado.ToString, PercepcionesNomina.ImporteExento.ToString)
            Query.AppendLine(",'P'")
            Query.AppendFormat("FROM {0} ", TablesDatabase.ReciboNomina_INV.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", TablesDatabase.ComplementoNomina_INV.ToString, TablesDatabase.ReciboNomina_INV.ToString, ComplementoNomina.IdReciboNomina.ToString, ReciboNomina.Num_Doc.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", TablesDatabase.PercepcionesNomina_INV.ToString, TablesDatabase.ComplementoNomina_INV.ToString, PercepcionesNomina.IdComplementoNomina.ToString, ComplementoNomina.Num_Doc.ToString)
            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} = 0 ", TablesDatabase.ReciboNomina_INV.ToString, ReciboNomina.Cancelado.ToString)
            Query.AppendFormat("AND {0}.{1} = '{2}' ", TablesDatabase.ReciboNomina_INV.ToString, ReciboNomina.EmisorRFC.ToString, SqlText(RFC))
            ' Year and month both come from the complement's payment date, so payments on the last
            ' day of one month and the first day of the next fall into different calls.
            Query.AppendFormat("AND YEAR({0}.{1}) = {2} ", TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString, Anio)
            Query.AppendFormat("AND MONTH({0}.{1}) = {2} ", TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString, Mes)
            Query.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.TipoPercepcion.ToString)
            Query.AppendFormat("GROUP BY {0}.{1} ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.TipoPercepcion.ToString)
            Query.AppendLine("UNION ALL ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.TipoDeduccion.ToString)
            ' Deductions have no exempt or taxed split, so both are written as 0, and the sum is
            ' multiplied by -1 so that deductions show as negative. Example: deductions totaling
            ' 250.00 give IMPORTE -250.00 with Tipo 'D'.
            Query.AppendLine("0,0, ")
            Query.AppendFormat("SUM({0}.{1})*-1 ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.Importe.ToString)
            Query.AppendLine(",'D'")
            Query.AppendFormat("FROM {0} ", TablesDatabase.ReciboNomina_INV.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", TablesDatabase.ComplementoNomina_INV.ToString, TablesDatabase.ReciboNomina_INV.ToString, ComplementoNomina.IdReciboNomina.ToString, ReciboNomina.Num_Doc.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", TablesDatabase.DeduccionesNomina_INV.ToString, TablesDatabase.ComplementoNomina_INV.ToString, DeduccionesNomina.IdComplementoNomina.ToString, ComplementoNomina.Num_Doc.ToString)
            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} = 0 ", TablesDatabase.ReciboNomina_INV.ToString, ReciboNomina.Cancelado.ToString)
            Query.AppendFormat("AND {0}.{1} = '{2}' ", TablesDatabase.ReciboNomina_INV.ToString, ReciboNomina.EmisorRFC.ToString, SqlText(RFC))
            Query.AppendFormat("AND YEAR({0}.{1}) = {2} ", TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString, Anio)
            Query.AppendFormat("AND MONTH({0}.{1}) = {2} ", TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString, Mes)
            ' The deduction branch filters with the Clave 5 list in @AJUSTE, while perceptions use
            ' @CONDICION; the two lists are independent of each other.
            Query.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@AJUSTE,',')) ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.TipoDeduccion.ToString)
            Query.AppendFormat("GROUP BY {0}.{1} ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.TipoDeduccion.ToString)
            ' The INNER JOIN to dbPERCDEDUSAT matches on both the code and the 'P' or 'D' type, so
            ' a perception and a deduction with the same code text each get their own description.
            ' Rows with no catalog entry are dropped from the result.
            Query.AppendLine("SELECT #TMP.*,dbPERCDEDUSAT.DESCRIPCION  FROM #TMP ")
            ' COLLATE DATABASE_DEFAULT is applied because #TMP lives in tempdb, whose text columns
            ' take tempdb's collation. That collation can differ from the current database and
            ' would make the comparison fail.
            Query.AppendLine("INNER JOIN dbPERCDEDUSAT ON dbPERCDEDUSAT.CLAVE = #TMP.TipoPercepcion COLLATE DATABASE_DEFAULT AND dbPERCDEDUSAT.TIPO = #TMP.TIPO COLLATE DATABASE_DEFAULT")
            Query.AppendLine(" DROP TABLE #TMP ")

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString, 999)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Whole-year version of DetalleMes. It builds #TMP the same way but has no month filter, keeps
    ''' the payment month in IdMes and groups by it, so each type yields up to twelve rows. The
    ''' first column is named ClaveSat here, and the catalog join uses that name.
    ''' </summary>
    Public Function DetalleMes(ByVal RFC As String, Anio As Integer)
        Try
            Dim Query As New Text.StringBuilder
            Query.AppendLine("DECLARE @CONDICION NVARCHAR(250) ")
            Query.AppendLine("DECLARE @AJUSTE NVARCHAR(250) ")
            Query.AppendLine("SELECT @CONDICION = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 51 ")
            Query.AppendLine("SELECT @AJUSTE = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 5 ")
            Query.AppendLine("CREATE TABLE #TMP(ClaveSat NVARCHAR(5), ImporteExento DECIMAL(18,2), ImporteGravado DECIMAL(18,2), IMPORTE DECIMAL(18,2), Tipo NVARCHAR(1), IdMes INT) ")
            Query.AppendLine("INSERT INTO #TMP ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.TipoPercepcion.ToString)
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.ImporteExento.ToString)
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.ImporteGravado.ToString)
            Query.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS IMPORTE ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.ImporteGravado.ToString, PercepcionesNomina.ImporteExento.ToString)
            Query.AppendLine(",'P'")
            ' IdMes follows the 'P' marker because it is the last column of #TMP; the deduction
            ' branch repeats it in the same position.
            Query.AppendFormat(",MONTH({0}.{1}) AS IdMes ", TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString)
            Query.AppendFormat("FROM {0} ", TablesDatabase.ReciboNomina_INV.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", TablesDatabase.ComplementoNomina_INV.ToString, TablesDatabase.ReciboNomina_INV.ToString, ComplementoNomina.IdReciboNomina.ToString, ReciboNomina.Num_Doc.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", TablesDatabase.PercepcionesNomina_INV.ToString, TablesDatabase.ComplementoNomina_INV.ToString, PercepcionesNomina.IdComplementoNomina.ToString, ComplementoNomina.Num_Doc.ToString)
            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} = 0 ", TablesDatabase.ReciboNomina_INV.ToString, ReciboNomina.Cancelado.ToString)
            Query.AppendFormat("AND {0}.{1} = '{2}' ", TablesDatabase.ReciboNomina_INV.ToString, ReciboNomina.EmisorRFC.ToString, SqlText(RFC))
            Query.AppendFormat("AND YEAR({0}.{1}) = {2} ", TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString, Anio)
            Query.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.TipoPercepcion.ToString)
            ' Grouping by type and payment month gives one total per type per month. Example: a
            ' type paid in January and March produces rows with IdMes 1 and 3.
            Query.AppendFormat("GROUP BY {0}.{1},MONTH({2}.{3}) ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.TipoPercepcion.ToString, TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString)
            Query.AppendLine("UNION ALL ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.TipoDeduccion.ToString)
            Query.AppendLine("0,0, ")
            Query.AppendFormat("SUM({0}.{1})*-1 ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.Importe.ToString)
            Query.AppendLine(",'D'")
            Query.AppendFormat(",MONTH({0}.{1}) AS IdMes ", TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString)
            Query.AppendFormat("FROM {0} ", TablesDatabase.ReciboNomina_INV.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", TablesDatabase.ComplementoNomina_INV.ToString, TablesDatabase.ReciboNomina_INV.ToString, ComplementoNomina.IdReciboNomina.ToString, ReciboNomina.Num_Doc.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", TablesDatabase.DeduccionesNomina_INV.ToString, TablesDatabase.ComplementoNomina_INV.ToString, DeduccionesNomina.IdComplementoNomina.ToString, ComplementoNomina.Num_Doc.ToString)
            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} = 0 ", TablesDatabase.ReciboNomina_INV.ToString, ReciboNomina.Cancelado.ToString)
            Query.AppendFormat("AND {0}.{1} = '{2}' ", TablesDatabase.ReciboNomina_INV.ToString, ReciboNomina.EmisorRFC.ToString, SqlText(RFC))
            Query.AppendFormat("AND YEAR({0}.{1}) = {2} ", TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString, Anio)
            Query.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@AJUSTE,',')) ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.TipoDeduccion.ToString)
            Query.AppendFormat("GROUP BY {0}.{1},MONTH({2}.{3}) ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.TipoDeduccion.ToString, TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString)
            Query.AppendLine("SELECT #TMP.*,dbPERCDEDUSAT.DESCRIPCION  FROM #TMP ")
            Query.AppendLine("INNER JOIN dbPERCDEDUSAT ON dbPERCDEDUSAT.CLAVE = #TMP.ClaveSat COLLATE DATABASE_DEFAULT AND dbPERCDEDUSAT.TIPO = #TMP.TIPO COLLATE DATABASE_DEFAULT")
            Query.AppendLine(" DROP TABLE #TMP ")

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString, 999)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Yearly detail per SAT type, payroll Clave and Concepto. It does not join the description
    ''' catalog, so rows whose code has no catalog entry are kept. The variables are NVARCHAR(MAX),
    ''' so long rule lists keep their full length here.
    ''' </summary>
    Public Function DetalleNominaMes(ByVal RFC As String, Anio As Integer)
        Try
            Dim Query As New Text.StringBuilder
            Query.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
            Query.AppendLine("DECLARE @AJUSTE NVARCHAR(MAX) ")
            Query.AppendLine("SELECT @CONDICION = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 51 ")
            Query.AppendLine("SELECT @AJUSTE = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 5 ")
            ' The INSERT has no column list, so the perception or deduction Clave lands in the
            ' TipoNomina column by position. Under default connection settings, a Concepto longer
            ' than 100 characters makes SQL Server reject the insert with a truncation error.
            Query.AppendLine("CREATE TABLE #TMP(ClaveSat NVARCHAR(5),TipoNomina NVARCHAR(15),Concepto NVARCHAR(100), ImporteExento DECIMAL(18,2), ImporteGravado DECIMAL(18,2), IMPORTE DECIMAL(18,2), Tipo NVARCHAR(1), IdMes INT) ")
            Query.AppendLine("INSERT INTO #TMP ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.TipoPercepcion.ToString)
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.Clave.ToString)
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.Concepto.ToString)
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.ImporteExento.ToString)
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.ImporteGravado.ToString)
            Query.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS IMPORTE ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.ImporteGravado.ToString, PercepcionesNomina.ImporteExento.ToString)
            Query.AppendLine(",'P'")
            Query.AppendFormat(",MONTH({0}.{1}) AS IdMes ", TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString)
            Query.AppendFormat("FROM {0} ", TablesDatabase.ReciboNomina_INV.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", TablesDatabase.ComplementoNomina_INV.ToString, TablesDatabase.ReciboNomina_INV.ToString, ComplementoNomina.IdReciboNomina.ToString, ReciboNomina.Num_Doc.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", TablesDatabase.PercepcionesNomina_INV.ToString, TablesDatabase.ComplementoNomina_INV.ToString, PercepcionesNomina.IdComplementoNomina.ToString, ComplementoNomina.Num_Doc.ToString)
            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} = 0 ", TablesDatabase.ReciboNomina_INV.ToString, ReciboNomina.Cancelado.ToString)
            Query.AppendFormat("AND {0}.{1} = '{2}' ", TablesDatabase.ReciboNomina_INV.ToString, ReciboNomina.EmisorRFC.ToString, SqlText(RFC))
            Query.AppendFormat("AND YEAR({0}.{1}) = {2} ", TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString, Anio)
            Query.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.TipoPercepcion.ToString)
            ' Grouping by type, month, Clave and Concepto means a type appears once per month for
            ' each distinct pair of payroll Clave and Concepto.
            Query.AppendFormat("GROUP BY {0}.{1},MONTH({2}.{3}),{0}.{4},{0}.{5} ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.TipoPercepcion.ToString, TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString, PercepcionesNomina.Clave.ToString, PercepcionesNomina.Concepto.ToString)
            Query.AppendLine("UNION ALL ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.TipoDeduccion.ToString)
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.Clave.ToString)
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.Concepto.ToString)
            Query.AppendLine("0,0, ")
            Query.AppendFormat("SUM({0}.{1})*-1 ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.Importe.ToString)
            Query.AppendLine(",'D'")
            Query.AppendFormat(",MONTH({0}.{1}) AS IdMes ", TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString)
            Query.AppendFormat("FROM {0} ", TablesDatabase.ReciboNomina_INV.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", TablesDatabase.ComplementoNomina_INV.ToString, TablesDatabase.ReciboNomina_INV.ToString, ComplementoNomina.IdReciboNomina.ToString, ReciboNomina.Num_Doc.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", TablesDatabase.DeduccionesNomina_INV.ToString, TablesDatabase.ComplementoNomina_INV.ToString, DeduccionesNomina.IdComplementoNomina.ToString, ComplementoNomina.Num_Doc.ToString)
            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} = 0 ", TablesDatabase.ReciboNomina_INV.ToString, ReciboNomina.Cancelado.ToString)
            Query.AppendFormat("AND {0}.{1} = '{2}' ", TablesDatabase.ReciboNomina_INV.ToString, ReciboNomina.EmisorRFC.ToString, SqlText(RFC))
            Query.AppendFormat("AND YEAR({0}.{1}) = {2} ", TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString, Anio)
            Query.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@AJUSTE,',')) ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.TipoDeduccion.ToString)
            Query.AppendFormat("GROUP BY {0}.{1},MONTH({2}.{3}),{0}.{4},{0}.{5} ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.TipoDeduccion.ToString, TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString, DeduccionesNomina.Clave.ToString, DeduccionesNomina.Concepto.ToString)
            ' Returns #TMP as is, so the result columns follow the CREATE TABLE order above.
            Query.AppendLine("SELECT * FROM #TMP ")
            Query.AppendLine(" DROP TABLE #TMP ")

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString, 999)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the same shape as DetalleNominaMes, but receipts and complements are first narrowed
    ''' into #RECIBO and #COMPLEMENTO. The two rule lists are read only from rows whose Periodo
    ''' equals the requested year; if no rule row exists for that year, the variables stay NULL.
    ''' </summary>
    Public Function DetalleNominaMesv2(ByVal RFC As String, Anio As Integer)
        Try
            Dim Query As New Text.StringBuilder
            Query.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
            Query.AppendLine("DECLARE @AJUSTE NVARCHAR(MAX) ")
            Query.AppendLine($"SELECT NUM_DOC INTO #RECIBO FROM {TablesDatabase.ReciboNomina_INV.ToString} WHERE EmisorRFC = '{SqlText(RFC)}'  AND Cancelado = 0")
            ' #COMPLEMENTO stores the payment month as IdMes, so both UNION branches read the
            ' month from there instead of recomputing it from FechaPago.
            Query.AppendLine($"SELECT DATEPART(MONTH,C.FECHAPAGO) [IdMes],C.NUM_DOC INTO #COMPLEMENTO  FROM {TablesDatabase.ComplementoNomina_INV.ToString} C
                                JOIN #RECIBO R ON R.NUM_DOC = C.IdReciboNomina
                                WHERE DATEPART(YEAR,C.FECHAPAGO) = {Anio}")
            Query.AppendLine($"SELECT @CONDICION = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 51 AND Periodo = {Anio} ")
            Query.AppendLine($"SELECT @AJUSTE = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 5 AND Periodo = {Anio} ")

            Query.AppendLine("CREATE TABLE #TMP(ClaveSat NVARCHAR(5),TipoNomina NVARCHAR(15),Concepto NVARCHAR(100), ImporteExento DECIMAL(18,2), ImporteGravado DECIMAL(18,2), IMPORTE DECIMAL(18,2), Tipo NVARCHAR(1), IdMes INT) ")
            Query.AppendLine("INSERT INTO #TMP ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.TipoPercepcion.ToString)
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.Clave.ToString)
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.Concepto.ToString)
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.ImporteExento.ToString)
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.ImporteGravado.ToString)
            Query.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS IMPORTE ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.ImporteGravado.ToString, PercepcionesNomina.ImporteExento.ToString)
            Query.AppendLine(",'P'")
            Query.AppendLine(",C.IdMes ")
            ' Perceptions are joined only to the prefiltered complements; the RFC, cancellation
            ' and year conditions were applied when the temporary tables were built.
            Query.AppendFormat("FROM #COMPLEMENTO C ", TablesDatabase.ReciboNomina_INV.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = C.{2} ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.IdComplementoNomina.ToString, ComplementoNomina.Num_Doc.ToString)
            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.TipoPercepcion.ToString)
            Query.AppendFormat("GROUP BY {0}.{1},C.IDMES,{0}.{4},{0}.{5} ", TablesDatabase.PercepcionesNomina_INV.ToString, PercepcionesNomina.TipoPercepcion.ToString, TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString, PercepcionesNomina.Clave.ToString, PercepcionesNomina.Concepto.ToString)
            Query.AppendLine("UNION ALL ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.TipoDeduccion.ToString)
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.Clave.ToString)
            Query.AppendFormat("{0}.{1}, ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.Concepto.ToString)
            Query.AppendLine("0,0, ")
            Query.AppendFormat("SUM({0}.{1})*-1 ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.Importe.ToString)
            Query.AppendLine(",'D'")
            Query.AppendFormat(",C.IdMes ", TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString)
            Query.AppendFormat("FROM #COMPLEMENTO C ", TablesDatabase.ReciboNomina_INV.ToString)
            ' The deduction branch joins the same #COMPLEMENTO rows, so both branches cover the
            ' same set of receipts.
            Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = C.{2} ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.IdComplementoNomina.ToString, ComplementoNomina.Num_Doc.ToString)
            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@AJUSTE,',')) ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.TipoDeduccion.ToString)
            Query.AppendFormat("GROUP BY {0}.{1},C.IDMES,{0}.{4},{0}.{5} ", TablesDatabase.DeduccionesNomina_INV.ToString, DeduccionesNomina.TipoDeduccion.ToString, TablesDatabase.ComplementoNomina_INV.ToString, ComplementoNomina.FechaPago.ToString, DeduccionesNomina.Clave.ToString, DeduccionesNomina.Concepto.ToString)
            Query.AppendLine("SELECT * FROM #TMP ")
            Query.AppendLine(" DROP TABLE #TMP ")

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString, 999)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Registers or refreshes the REPDETALLEVISOR Excel report. It loads the report by name or
    ''' creates a new definition, then sets name, description, type and the SQL text from the
    ''' DETALLE_VISOR resource, and attaches three mandatory prompts. Save runs only when
    ''' ActualizarPorChk is set: always for a new definition, and according to the stored flag for
    ''' an existing one.
    ''' </summary>
    Public Sub CreateProcedureDetalleVisor()
        Try
            ' Busco el reporte
            Dim Procedure As String = My.Resources.DETALLE_VISOR
            Dim lObjBal As New CLS_ReportBAL
            Dim lObjRemuneracion As CLS_ReportInfo = lObjBal.GetReport("REPDETALLEVISOR")
            ' A Nothing result means no report with this name exists yet. The new object is
            ' flagged so that it is saved below.
            If lObjRemuneracion Is Nothing Then
                lObjRemuneracion = New CLS_ReportInfo
                lObjRemuneracion.ActualizarPorChk = True

            End If
            lObjRemuneracion.Name = "REPDETALLEVISOR"
            lObjRemuneracion.Description = "Reporte detalle visor"
            lObjRemuneracion.ReportType = CLS_ReportInfo.eReportType.Excel
            lObjRemuneracion.SQLStatement = Procedure

            ' The prompts use the filter names @RFC, @ANIO and @CLAVE, one TEXTO field and two
            ' NUMERO fields, and all three are marked Obligatorio.
            Dim lstQuestions As New List(Of CLS_ReportQuestionInfo)
            ' RFC
            Dim lObjQuestion As New CLS_ReportQuestionInfo

            With lObjQuestion
                .FilterName = "@RFC"
                .FilterPrompt = "RFC"
                .FieldType = "TEXTO"
                .CompareOperator = "="
                .Obligatorio = True
            End With
            lstQuestions.Add(lObjQuestion)


            Dim lObjQuestion1 As New CLS_ReportQuestionInfo
            With lObjQuestion1
                .FilterName = "@ANIO"
                .FilterPrompt = "Año proceso"
                .FieldType = "NUMERO"
                .CompareOperator = "="
                .Obligatorio = True
            End With
            lstQuestions.Add(lObjQuestion1)

            Dim lObjQuestion2 As New CLS_ReportQuestionInfo
            With lObjQuestion2
                .FilterName = "@CLAVE"
                .FilterPrompt = "clave concepto"
                .FieldType = "NUMERO"
                .CompareOperator = "="
                .Obligatorio = True
            End With
            lstQuestions.Add(lObjQuestion2)

            Dim idReporte As Integer = 0

            ' The report and its questions go to Save together, so an existing report whose flag
            ' is off keeps its stored SQL and prompts unchanged.
            If lObjRemuneracion.ActualizarPorChk Then
                idReporte = lObjBal.Save(lObjRemuneracion, lstQuestions)
            End If

            If lObjRemuneracion.Id > 0 Then
                idReporte = lObjRemuneracion.Id
            End If
        Catch ex As Exception
            ' Any error, including one from GetReport or Save, is rethrown with the prefix "Create
            ' Import:" and only the original message.
            Throw New Exception(String.Format("Create Import:{0}", ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Does the same registration for REPDETALLEXCONCEPTONOMINAVISOR, with SQL from the
    ''' DETALLENOMINA_VISOR resource and the same three prompts. It also returns an id, and treats a
    ''' loaded report with Id 0 or less as missing. Exceptions are not caught, so errors from
    ''' GetReport or Save reach the caller unchanged.
    ''' </summary>
    Public Function CreateProcedureDetalleXconceptoNomVisor() As Integer
        Dim xresult As Integer = 0
        Dim blmaestra As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA

        Dim Procedure1 As String = My.Resources.DETALLENOMINA_VISOR
        Dim xboBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
        Dim reporte As String = "REPDETALLEXCONCEPTONOMINAVISOR"
        Dim xboBOReport As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = xboBAL.GetReport(reporte)
        ' OrElse skips reading Id when the lookup returned Nothing. A report with a non-positive
        ' Id is replaced by a fresh object flagged for saving.
        If xboBOReport Is Nothing OrElse xboBOReport.Id <= 0 Then
            xboBOReport = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            xboBOReport.ActualizarPorChk = True
        End If
        xboBOReport.Name = reporte
        xboBOReport.Description = "Reporte detalle por concepto nomina visor"
        xboBOReport.ReportType = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.Excel
        xboBOReport.SQLStatement = Procedure1

        Dim BOQuestions As New List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo)
        Dim BOQuestion As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo With
            {
                .FilterName = "@RFC",
                .FilterPrompt = "RFC",
                .FieldType = "TEXTO",
                .CompareOperator = "=",
                .Obligatorio = True
            }
        BOQuestions.Add(BOQuestion)

        BOQuestion = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo With
            {
                .FilterName = "@ANIO",
                .FilterPrompt = "Año proceso",
                .FieldType = "NUMERO",
                .CompareOperator = "=",
                .Obligatorio = True
            }
        BOQuestions.Add(BOQuestion)


        BOQuestion = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo With
            {
                .FilterName = "@CLAVE",
                .FilterPrompt = "clave concepto",
                .FieldType = "NUMERO",
                .CompareOperator = "=",
                .Obligatorio = True
            }
        BOQuestions.Add(BOQuestion)

        ' xresult starts at 0 and takes the value returned by Save only when the report is
        ' flagged.
        If xboBOReport.ActualizarPorChk Then
            xresult = xboBAL.Save(xboBOReport, BOQuestions)
        End If

        ' A positive Id on the object takes precedence over Save's value. Example: an existing
        ' report with Id 12 returns 12 whatever Save returned. A new object whose Id is still not
        ' positive after Save returns Save's value, and an unflagged report with a non-positive Id
        ' returns 0.
        If xboBOReport.Id > 0 Then
            xresult = xboBOReport.Id
        End If

        Return xresult

    End Function

    ''' <summary>
    ''' Runs one batch that yields three result sets for the RFC and year, in this order. First,
    ''' perception totals per month and regime, limited to types in the Clave 51 list. Second,
    ''' deduction totals per month, regime, type, Clave and Concepto. Third, totals of other
    ''' payments of type '005'. No As clause is given, so the declared return type is Object
    ''' although a DataSet comes back.
    ''' </summary>
    Public Function GetConceptos(ByVal RFC As String, Periodo As Integer)
        Dim Query As New Text.StringBuilder
        ' DECLARE, SELECT INTO and variable assignment produce no result sets, so only the three
        ' plain SELECTs below become tables. Adding another plain SELECT would shift the position
        ' of every table after it.
        Query.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
        Query.AppendLine($"SELECT NUM_DOC INTO #RECIBO FROM {TablesDatabase.ReciboNomina_INV.ToString} WHERE EmisorRFC = '{SqlText(RFC)}' AND Cancelado = 0 ")
        Query.AppendLine($"SELECT C.NUM_DOC, FechaPago, TipoRegimen INTO #COMPLEMENTO FROM {TablesDatabase.ComplementoNomina_INV.ToString} C 
                                JOIN #RECIBO R ON R.NUM_DOC = C.IdReciboNomina
                                WHERE DATEPART(YEAR,C.FECHAPAGO) = {Periodo}  ")
        Query.AppendLine($"SELECT @CONDICION = CONDICION 
                                FROM {TablesDatabase.ReglasConceptosVisor.ToString} WHERE CLAVE = 51  ")
        Query.AppendLine($"SELECT 
                                DATEPART(MONTH,COMPLEMENTO.FechaPago) AS FechaPago,
                                COMPLEMENTO.TipoRegimen,
                                SUM(PERCEPCION.ImporteExento) AS ImporteExento,
                                SUM(PERCEPCION.ImporteGravado) AS ImporteGravado 
                                FROM #COMPLEMENTO COMPLEMENTO
                                INNER JOIN {TablesDatabase.PercepcionesNomina_INV.ToString} AS PERCEPCION ON PERCEPCION.IdComplementoNomina = COMPLEMENTO.NUM_DOC 
                                WHERE PERCEPCION.TipoPercepcion IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) 
                                GROUP BY 
                                DATEPART(MONTH,COMPLEMENTO.FechaPago),PERCEPCION.TIPOPERCEPCION, COMPLEMENTO.TIPOREGIMEN")

        ' Deductions are not limited by any rule list here, unlike the perceptions above.
        Query.AppendLine("SELECT DATEPART(MONTH,C.FechaPago) [FechaPago],C.TipoRegimen,  D.Clave,D.TipoDeduccion, sum(D.Importe) [Importe],D.Concepto  FROM DeduccionesNomina_INV D
                            JOIN #COMPLEMENTO C ON C.NUM_DOC = D.IdComplementoNomina
                            group by DATEPART(MONTH,FechaPago), c.TipoRegimen,d.TipoDeduccion,d.Clave,D.Concepto")

        ' GROUP BY also includes Importe, SubsidioCausado and TipoOtroPago, so only rows equal on
        ' those are summed and one month may return several rows.
        Query.AppendLine("SELECT 
                            MONTH(C.FechaPago) AS FechaPago,
                            C.TipoRegimen,
                            SUM(OTROSPAGOS.Importe) AS Importe 
                            FROM #COMPLEMENTO C
                            INNER JOIN OtrosPagosNomina_INV AS OTROSPAGOS ON OTROSPAGOS.IdComplementoNomina = C.NUM_DOC 
                            WHERE 
		                            OTROSPAGOS.TipoOtroPago = ('005') 
                            GROUP BY DATEPART(MONTH,C.FECHAPAGO),OTROSPAGOS.IMPORTE,OTROSPAGOS.SUBSIDIOCAUSADO,OTROSPAGOS.TIPOOTROPAGO,C.TIPOREGIMEN")

        Query.AppendLine($"DROP TABLE #RECIBO
                            DROP TABLE #COMPLEMENTO")
        ' DataSetResponse fills a DataSet, so all three result sets are kept, and Fill names the
        ' tables Table, Table1 and Table2 in batch order.
        Return DataSetResponse(Query.ToString, CONFIG.SystemConnectionString)
    End Function

    ''' <summary>
    ''' Fills a new DataSet from the query text on a fresh connection. SqlDataAdapter.Fill opens the
    ''' connection when it is closed and closes it again afterwards, and each result set of the
    ''' batch becomes one DataTable. Errors are rethrown as a new exception whose message starts
    ''' with "DataTableRecord: ".
    ''' </summary>
    Public Shared Function DataSetResponse(ByVal Query As String, ByVal ConnectionString As String) As DataSet

        Dim toReturn As DataSet
        Try
            Dim sqlConection As SqlClient.SqlConnection = Nothing

            sqlConection = New SqlClient.SqlConnection With
            {
                .ConnectionString = ConnectionString
            }

            Dim xDtsResultado As New DataSet
            ' Using disposes the adapter as soon as Fill returns or throws.
            Using daItems As New SqlClient.SqlDataAdapter(Query, sqlConection)
                daItems.Fill(xDtsResultado)
            End Using

            toReturn = xDtsResultado

        Catch ex As Exception
            Throw New Exception(String.Format("DataTableRecord: {0}", ex.Message))
        End Try

        Return toReturn
    End Function

#End Region


End Class
End Namespace
