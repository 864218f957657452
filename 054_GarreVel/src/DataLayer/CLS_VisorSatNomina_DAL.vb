' Builds T-SQL batches as text and runs them on CONFIG.SystemConnectionString for one emitter RFC
' and year. It compares DetalleVisorNomina with DetalleVisorSATNomina, and it totals perceptions,
' deductions and other payments from the receipt tables. Receipt queries join ReciboNomina_INV to
' ComplementoNomina_INV and, where needed, a detail table; they keep Cancelado = 0 and filter on
' the year of FechaPago, and the v2 variants stage that filter in #RECIBO and #COMPLEMENTO.
' Concept lists come from ReglasConceptosVisor, read into variables inside the same batch.
' DeleteFrom negates NUM_DOC and GetData reads only positive NUM_DOC, so both rely on that sign
' convention. Two methods register report definitions.
Imports System.Data.SqlClient
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
''' <summary>
''' Keeps no instance fields; each call builds its batch in a fresh StringBuilder and runs it on its
''' own.
''' </summary>
Public Class CLS_VisorSatNomina_DAL
    ''' <summary>
    ''' Comparison-side table: GetIdBitacora reads it, DeleteFrom negates its NUM_DOC and GetData
    ''' left-joins it, so renaming it changes all three queries.
    ''' </summary>
    Public Const BooKName As String = "DetalleVisorSATNomina"
    ''' <summary>
    ''' Driving table of GetData: every returned row comes from it, with the BooKName columns
    ''' attached only when a match exists.
    ''' </summary>
    Public Const BooKNameNomina As String = "DetalleVisorNomina"

    ''' <summary>
    ''' Returns a one-row, one-column table named Bitacora holding the highest Bitacora value in
    ''' BooKName; isnull turns the NULL that MAX gives on an empty table into 0, so a successful
    ''' call yields a number.
    ''' </summary>
    Public Function GetIdBitacora() As DataTable
        Try
            Dim Query As New StringBuilder
            Query.AppendLine("select ")
            Query.AppendFormat("isnull(max({0}),0) as {0} ", "Bitacora")
            Query.AppendFormat("FROM {0}", BooKName)

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            ' The error message is prefixed with GetIdBitacora: so the source can be identified.
            Throw New Exception(String.Format("GetIdBitacora:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per distinct nomina line of the RFC and Periodo, with three columns per
    ''' measure (Total and each month Enero to Diciembre): the BooKName value as name_SAT, the
    ''' absolute nomina value under the plain name, and their difference as name_DIF.
    ''' </summary>
    Public Function GetData(ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            ' Single quotes are doubled so the RFC can sit inside the quoted literal of the WHERE
            ' clause; for example O'A becomes O''A. Every method below that takes an RFC does the
            ' same.
            RFC = Replace(RFC, "'", "''")

            Dim Query As New StringBuilder
            ' DISTINCT collapses identical rows, which can appear when several BooKName rows match
            ' one nomina row with the same values.
            Query.AppendLine("SELECT distinct ")
            Query.AppendFormat("{0}.{1},", BooKNameNomina, "NUM_DOC")
            Query.AppendFormat("{0}.{1},", BooKNameNomina, "Clave")
            Query.AppendFormat("{0}.{1},", BooKNameNomina, "Dependencia")
            Query.AppendFormat("{0}.{1},", BooKNameNomina, "Concepto")
            ' Both sides are cast to DECIMAL(18,2) so the _SAT, plain and _DIF columns share one
            ' scale.
            Query.AppendFormat("CAST({0}.{1} AS DECIMAL(18,2)) AS {1}_SAT,", BooKName, "Total")
            ' ABS makes the nomina amount positive before comparison, so a stored -1000.25 is
            ' compared as 1000.25.
            Query.AppendFormat("CAST(ABS({0}.{1}) AS DECIMAL(18,2)) AS {1},", BooKNameNomina, "Total")
            ' _DIF is the SAT value minus the absolute nomina value: 1200.50 and -1000.25 give
            ' 1200.50 - 1000.25 = 200.25. With no matching BooKName row the SAT side is NULL, so
            ' _SAT and _DIF are NULL rather than a negative number.
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF,", BooKName, BooKNameNomina, "Total")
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
            ' The last column has no trailing comma because FROM follows directly.
            Query.AppendFormat("CAST({0}.{2} AS DECIMAL(18,2)) - CAST(ABS({1}.{2}) AS DECIMAL(18,2)) AS {2}_DIF ", BooKName, BooKNameNomina, "Diciembre")
            Query.AppendFormat("FROM {0} ", BooKNameNomina)
            ' A match needs equal Clave, RFC and Periodo. Because the NUM_DOC > 0 test on BooKName
            ' sits in the ON clause and not in WHERE, rows negated by DeleteFrom only stop
            ' matching: the nomina row is still returned, with NULL SAT columns.
            Query.AppendFormat("LEFT JOIN {0} ON {0}.{1} = {2}.{1} AND {0}.{3} = {2}.{3}  AND {0}.{4} = {2}.{4} AND {0}.NUM_DOC > 0 ", BooKName, "Clave", BooKNameNomina, "RFC", "Periodo")
            Query.AppendLine("WHERE ")
            ' Only nomina rows with a positive NUM_DOC are read, the same convention DeleteFrom
            ' applies to BooKName.
            Query.AppendFormat("{0}.NUM_DOC > 0 ", BooKNameNomina)
            Query.AppendFormat("and {0}.{1} = '{2}' ", BooKNameNomina, "RFC", RFC)
            ' Periodo is an Integer and is written unquoted; the RFC is the only quoted literal.
            Query.AppendFormat("AND {0}.{1} = {2} ", BooKNameNomina, "Periodo", Periodo)

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString, 99999)

        Catch ex As Exception
            Throw New Exception(String.Format("{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Lists each employee once per month in which the RFC paid them during year Periodo, counting
    ''' only non-cancelled receipts. An employee paid twice in March yields the single row
    ''' (NumEmpleado, 3), so counting rows per month gives the number of distinct employees paid
    ''' that month.
    ''' </summary>
    Public Function GetNumTrab(ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            RFC = Replace(RFC, "'", "''")
            Dim Query As New StringBuilder

            Query.AppendLine("SELECT ")
            Query.AppendFormat("COMPLEMENTO.{0}, ", "NumEmpleado")

            ' The month number replaces the date under the same column name FechaPago, so
            ' consumers see 1 to 12 here, not a date.
            Query.AppendFormat("Month(COMPLEMENTO.{0}) as {0} ", "FechaPago")

            Query.AppendFormat("FROM {0} AS RECIBONOMINA ", "ReciboNomina_INV")
            ' Receipt and complement are linked by ComplementoNomina_INV.IdReciboNomina =
            ' ReciboNomina_INV.Num_Doc, the same key pair every receipt query in this class uses.
            Query.AppendFormat("INNER JOIN {0} AS COMPLEMENTO ON COMPLEMENTO.{1} = RECIBONOMINA.{2} ", "ComplementoNomina_INV", "IdReciboNomina", "Num_Doc")

            Query.AppendLine("WHERE ")
            Query.AppendFormat("YEAR(COMPLEMENTO.{0}) = {1} ", "FechaPago", Periodo)
            Query.AppendFormat("AND RECIBONOMINA.{0} = '{1}' ", "EmisorRFC", RFC)
            Query.AppendFormat("AND RECIBONOMINA.{0} = 0 ", "Cancelado")

            Query.AppendFormat("GROUP BY COMPLEMENTO.{0}, Month(COMPLEMENTO.{1})", "NumEmpleado", "FechaPago")

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception

            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums ImporteExento and ImporteGravado of perceptions whose TipoPercepcion is listed in the
    ''' Clave 51 rule, for non-cancelled receipts of the RFC in year Periodo. The GROUP BY also
    ''' lists TipoPercepcion and both amount columns, so one month and TipoRegimen can produce
    ''' several rows, and a caller needing one total per month must add them up.
    ''' </summary>
    Public Function GetPercepciones(ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            RFC = Replace(RFC, "'", "''")
            Dim Query As New StringBuilder

            Query.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
            ' @CONDICION is filled in the same batch before the SELECT that uses it. If no row has
            ' CLAVE 51 the variable stays NULL; if several do, T-SQL keeps the value from one of
            ' them.
            Query.AppendFormat("SELECT @CONDICION = CONDICION FROM {0} WHERE CLAVE = 51 ", "ReglasConceptosVisor")

            Query.AppendLine("SELECT ")
            Query.AppendFormat("MONTH(COMPLEMENTO.{0}) AS {0},", "FechaPago")
            Query.AppendFormat("COMPLEMENTO.{0},", "TipoRegimen")
            Query.AppendFormat("SUM(PERCEPCION.{0}) AS {0},", "ImporteExento")
            Query.AppendFormat("SUM(PERCEPCION.{0}) AS {0} ", "ImporteGravado")

            Query.AppendFormat("FROM {0} AS RECIBO ", "ReciboNomina_INV")
            Query.AppendFormat("INNER JOIN {0} AS COMPLEMENTO ON COMPLEMENTO.{1} = RECIBO.{2} ", "ComplementoNomina_INV", "IdReciboNomina", "Num_Doc")
            Query.AppendFormat("INNER JOIN {0} AS PERCEPCION ON PERCEPCION.{1} = COMPLEMENTO.{2} ", "PercepcionesNomina_INV", "IdComplementoNomina", "NUM_DOC")

            Query.AppendLine("WHERE ")
            Query.AppendFormat("RECIBO.{0} = 0 ", "Cancelado")
            Query.AppendFormat("AND RECIBO.{0} = '{1}' ", "EmisorRFC", RFC)
            Query.AppendFormat("AND YEAR(COMPLEMENTO.{0}) = {1} ", "FechaPago", Periodo)
            ' The rule text is passed with ',' to DBO.UTILFN_SPLIT, and a perception is kept only
            ' when its TipoPercepcion is among the returned VALUE entries.
            Query.AppendFormat("AND PERCEPCION.{0} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", "TipoPercepcion")

            Query.AppendLine("GROUP BY ")
            Query.AppendFormat("MONTH(COMPLEMENTO.FECHAPAGO),PERCEPCION.IMPORTEEXENTO,PERCEPCION.IMPORTEGRAVADO,PERCEPCION.TIPOPERCEPCION, COMPLEMENTO.TIPOREGIMEN" _
                              )


            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Gives the same totals as GetPercepciones in stages. #RECIBO holds the non-cancelled receipt
    ''' numbers of the RFC, #COMPLEMENTO holds the complements of those receipts paid in year
    ''' Periodo, and the final SELECT sums per month, TipoPercepcion and TipoRegimen.
    ''' </summary>
    Public Function GetPercepcionesv2(ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            RFC = Replace(RFC, "'", "''")
            Dim Query As New StringBuilder

            Query.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
            ' SELECT INTO returns no result set, so after the staging steps the final SELECT is
            ' the only statement that yields rows.
            Query.AppendLine(String.Format("SELECT NUM_DOC INTO #RECIBO FROM {0} WHERE EmisorRFC = '{1}' AND Cancelado = 0 ", "ReciboNomina_INV", RFC))
            ' Keeps NUM_DOC, FechaPago and TipoRegimen, the only complement columns the final
            ' query reads.
            Query.AppendLine(String.Format("SELECT C.NUM_DOC, FechaPago, TipoRegimen INTO #COMPLEMENTO FROM {0} C 
                                JOIN #RECIBO R ON R.NUM_DOC = C.IdReciboNomina
                                WHERE DATEPART(YEAR,C.FECHAPAGO) = {1}  ", "ComplementoNomina_INV", Periodo))

            ' The rule is read after staging but before the query that splits it; placing it after
            ' that query would leave @CONDICION NULL where it is used.
            Query.AppendLine(String.Format("SELECT @CONDICION = CONDICION 
                                FROM {0} WHERE CLAVE = 51  ", "ReglasConceptosVisor"))

            ' TipoPercepcion is grouped on but not selected, so one month and regime can return
            ' several similar-looking rows, one per perception type.
            Query.AppendLine(String.Format("SELECT 
                                DATEPART(MONTH,COMPLEMENTO.FechaPago) AS FechaPago,
                                COMPLEMENTO.TipoRegimen,
                                SUM(PERCEPCION.ImporteExento) AS ImporteExento,
                                SUM(PERCEPCION.ImporteGravado) AS ImporteGravado 
                                FROM #COMPLEMENTO COMPLEMENTO
                                INNER JOIN {0} AS PERCEPCION ON PERCEPCION.IdComplementoNomina = COMPLEMENTO.NUM_DOC 
                                WHERE PERCEPCION.TipoPercepcion IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) 
                                GROUP BY 
                                DATEPART(MONTH,COMPLEMENTO.FechaPago),PERCEPCION.TIPOPERCEPCION, COMPLEMENTO.TIPOREGIMEN", "PercepcionesNomina_INV"))
            ' The temporary tables are dropped at the end of the batch so their names are free
            ' again for later batches on the same session.
            Query.AppendLine("DROP TABLE #RECIBO
                                DROP TABLE #COMPLEMENTO")

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Any error is rethrown with the method name in front. Callers must also handle an empty
    ''' table when no rule has the given Clave.
    ''' </summary>
    Public Function GetCondicion(ByVal Clave As Integer) As DataTable
        Try
            Dim Query As New StringBuilder
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0} ", "Condicion")
            Query.AppendFormat("FROM {0} ", "ReglasConceptosVisor")

            Query.AppendLine("WHERE ")
            ' Clave is an Integer and is written unquoted into the WHERE clause.
            Query.AppendFormat("{0} = {1}", "Clave", Clave)

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("GetCondicion:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Returns deduction totals with TipoDeduccion per payment month and TipoRegimen for
    ''' non-cancelled receipts of the RFC in year Periodo. Unlike the perception queries, no rule
    ''' list restricts the deduction types.
    ''' </summary>
    Public Function GetDeduccion(ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            RFC = Replace(RFC, "'", "''")

            Dim Query As New StringBuilder

            Query.AppendLine("SELECT ")
            Query.AppendFormat("MONTH(COMPLEMENTO.{0}) AS {0},", "FechaPago")
            Query.AppendFormat("COMPLEMENTO.{0},", "TipoRegimen")
            Query.AppendFormat("DEDUCCION.{0}, ", "TipoDeduccion")
            Query.AppendFormat("SUM(DEDUCCION.{0}) AS {0} ", "Importe")

            Query.AppendFormat("FROM {0} AS RECIBO ", "ReciboNomina_INV")
            Query.AppendFormat("INNER JOIN {0} AS COMPLEMENTO ON COMPLEMENTO.{1} = RECIBO.{2} ", "ComplementoNomina_INV", "IdReciboNomina", "Num_Doc")
            Query.AppendFormat("INNER JOIN {0} AS DEDUCCION ON DEDUCCION.{1} = COMPLEMENTO.{2} ", "DeduccionesNomina_INV", "IdComplementoNomina", "NUM_DOC")

            Query.AppendLine("WHERE ")
            Query.AppendFormat("RECIBO.{0} = 0 ", "Cancelado")
            Query.AppendFormat("AND RECIBO.{0} = '{1}' ", "EmisorRFC", RFC)
            Query.AppendFormat("AND YEAR(COMPLEMENTO.{0}) = {1} ", "FechaPago", Periodo)

            Query.AppendLine("GROUP BY ")
            ' Importe is also a grouping column, so each distinct amount within a month, type and
            ' regime forms its own row, and its SUM adds only the equal amounts. For example,
            ' deductions of 100.00, 100.00 and 50.00 give rows of 200.00 and 50.00.
            Query.AppendFormat(" MONTH(COMPLEMENTO.FECHAPAGO),DEDUCCION.IMPORTE , DEDUCCION.TIPODEDUCCION,COMPLEMENTO.TIPOREGIMEN" _
                              )

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Staged deduction totals: receipts go to #RECIBO, their complements of year Periodo go to
    ''' #COMPLEMENTO with FECHAPAGO already reduced to a month number, and the final query sums
    ''' Importe per month, TipoRegimen, TipoDeduccion and Clave.
    ''' </summary>
    Public Function GetDeduccionV2(ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            RFC = Replace(RFC, "'", "''")
            Dim Sql As New StringBuilder
            Sql.AppendLine(String.Format("SELECT NUM_DOC INTO #RECIBO 
                                FROM ReciboNomina_INV WHERE EmisorRFC = '{0}' AND Cancelado = 0 ", RFC))
            ' DATEPART(MONTH) is applied here, so the FechaPago column read by the final SELECT
            ' already holds 1 to 12.
            Sql.AppendLine(String.Format("SELECT C.NUM_DOC, DATEPART(MONTH,C.FECHAPAGO) [FECHAPAGO], TipoRegimen INTO #COMPLEMENTO FROM ComplementoNomina_INV C 
                                JOIN #RECIBO R ON R.NUM_DOC = C.IdReciboNomina
                                WHERE DATEPART(YEAR,C.FECHAPAGO) = {0} ", Periodo))


            ' Unlike GetDeduccion, Clave is returned and grouped, giving one row per deduction
            ' concept: deductions of 100.00 and 50.00 with the same type and Clave in one month
            ' sum to 150.00.
            Sql.AppendLine("SELECT C.FechaPago,C.TipoRegimen,  D.Clave,D.TipoDeduccion, sum(D.Importe) [Importe]  FROM DeduccionesNomina_INV D
                                JOIN #COMPLEMENTO C ON C.NUM_DOC = D.IdComplementoNomina
								group by FechaPago, c.TipoRegimen,d.TipoDeduccion,d.Clave")

            Sql.AppendLine("DROP TABLE #RECIBO
                                DROP TABLE #COMPLEMENTO")

            Return SqlHelper.ExecuteDatatable(Sql.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Sums Importe of other payments with TipoOtroPago '005' per payment month and TipoRegimen for
    ''' the RFC's non-cancelled receipts of year Periodo.
    ''' </summary>
    Public Function GetOtrosPagos(ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            RFC = Replace(RFC, "'", "''")
            Dim Query As New StringBuilder

            Query.AppendLine("SELECT ")
            Query.AppendFormat("MONTH(COMPLEMENTO.{0}) AS {0},", "FechaPago")
            Query.AppendFormat("COMPLEMENTO.{0},", "TipoRegimen")
            Query.AppendFormat("SUM(OTROSPAGOS.{0}) AS {0} ", "Importe")

            Query.AppendFormat("FROM {0} AS RECIBO ", "ReciboNomina_INV")
            Query.AppendFormat("INNER JOIN {0} AS COMPLEMENTO ON COMPLEMENTO.{1} = RECIBO.{2} ", "ComplementoNomina_INV", "IdReciboNomina", "Num_Doc")
            Query.AppendFormat("INNER JOIN {0} AS OTROSPAGOS ON OTROSPAGOS.{1} = COMPLEMENTO.{2} ", "OtrosPagosNomina_INV", "IdComplementoNomina", "NUM_DOC")

            Query.AppendLine("WHERE ")
            Query.AppendFormat("RECIBO.{0} = 0 ", "Cancelado")
            Query.AppendFormat("AND RECIBO.{0} = '{1}' ", "EmisorRFC", RFC)
            Query.AppendFormat("AND YEAR(COMPLEMENTO.{0}) = {1} ", "FechaPago", Periodo)
            ' The code '005' is fixed in the query text and is not read from ReglasConceptosVisor.
            Query.AppendFormat("AND OTROSPAGOS.{0} = ({1}) ", "TipoOtroPago", "'005'")


            Query.AppendLine("GROUP BY ")
            ' The grouping also includes IMPORTE, SUBSIDIOCAUSADO and TIPOOTROPAGO, so rows are
            ' split by those values as well as by month and regime.
            Query.AppendFormat("MONTH(COMPLEMENTO.FECHAPAGO),OTROSPAGOS.IMPORTE,OTROSPAGOS.SUBSIDIOCAUSADO , OTROSPAGOS.TIPOOTROPAGO,COMPLEMENTO.TIPOREGIMEN ")


            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Marks the rows of an RFC and Periodo as removed by negating NUM_DOC in BooKName and in
    ''' ConceptosVisorSat, both in one batch; no row is deleted.
    ''' </summary>
    Public Function DeleteFrom(ByVal RFC As String, ByVal Periodo As Integer) As DataTable
        Try
            RFC = Replace(RFC, "'", "''")
            Dim Query As New StringBuilder

            Query.AppendFormat("UPDATE {0} ", BooKName)
            ' Negating keeps the number recoverable: NUM_DOC 17 becomes -17, and GetData, which
            ' joins only positive NUM_DOC, then ignores that row.
            Query.AppendLine("SET NUM_DOC = -NUM_DOC ")
            Query.AppendLine("WHERE ")
            ' The positive-only guard makes the call repeatable: a second call skips -17 instead
            ' of turning it back into 17.
            Query.AppendLine("NUM_DOC > 0 ")
            Query.AppendFormat("AND {0}.{1} = '{2}' ", BooKName, "RFC", RFC)
            Query.AppendFormat("AND {0}.{1} = {2} ", BooKName, "Periodo", Periodo)

            ' The second UPDATE uses unqualified columns because it touches only
            ' ConceptosVisorSat.
            Query.AppendFormat("UPDATE {0} ", "ConceptosVisorSat")
            Query.AppendLine("SET NUM_DOC = -NUM_DOC ")
            Query.AppendLine("WHERE ")
            Query.AppendLine("NUM_DOC > 0 ")
            Query.AppendFormat("AND {0} = '{1}' ", "RFC", RFC)
            Query.AppendFormat("AND {0} = {1} ", "Periodo", Periodo)

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)

        Catch ex As Exception
            Throw New Exception(String.Format("GetIdBitacora:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Returns Concepto, Padre and Clave of every rule row in ReglasConceptosVisor, with no filter
    ''' or ordering.
    ''' </summary>
    Public Function GetConceptosCat() As DataTable
        Try
            Dim Query As New StringBuilder
            Query.Append("SELECT ")
            Query.AppendFormat("{0},", "Concepto")
            Query.AppendFormat("{0},", "Padre")
            Query.AppendFormat("{0} ", "Clave")
            Query.AppendFormat("FROM {0} ", "ReglasConceptosVisor")
            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' For one month of one year, returns perception rows (Tipo 'P') and deduction rows (Tipo 'D')
    ''' per type code, each with the DESCRIPCION from dbPERCDEDUSAT. The function has no As clause,
    ''' so callers receive the result as Object.
    ''' </summary>
    Public Function DetalleMes(ByVal RFC As String, ByVal Anio As Integer, ByVal Mes As Integer)
        Try
            RFC = Replace(RFC, "'", "''")
            Dim Query As New StringBuilder
            ' Both lists are declared NVARCHAR(250), so a rule text longer than 250 characters is
            ' cut to its first 250 when assigned.
            Query.AppendLine("DECLARE @CONDICION NVARCHAR(250) ")
            Query.AppendLine("DECLARE @AJUSTE NVARCHAR(250) ")
            ' The Clave 51 text restricts TipoPercepcion and the Clave 5 text restricts
            ' TipoDeduccion; both are applied below through DBO.UTILFN_SPLIT.
            Query.AppendLine("SELECT @CONDICION = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 51 ")
            Query.AppendLine("SELECT @AJUSTE = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 5 ")
            ' #TMP holds both halves of the UNION ALL; its first column keeps the name
            ' TipoPercepcion even for deduction rows.
            Query.AppendLine("CREATE TABLE #TMP(TipoPercepcion NVARCHAR(5), ImporteExento DECIMAL(18,2), ImporteGravado DECIMAL(18,2), IMPORTE DECIMAL(18,2), Tipo NVARCHAR(1)) ")

            Query.AppendLine("INSERT INTO #TMP ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "TipoPercepcion")
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteExento")
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteGravado")
            ' IMPORTE is the sum of both amounts: ImporteExento 300.00 and ImporteGravado 700.00
            ' give IMPORTE 1000.00.
            Query.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS IMPORTE ", "PercepcionesNomina_INV", "ImporteGravado", "ImporteExento")
            ' The constant 'P' fills Tipo, which the final join matches against
            ' dbPERCDEDUSAT.TIPO.
            Query.AppendLine(",'P'")

            Query.AppendFormat("FROM {0} ", "ReciboNomina_INV")
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "ComplementoNomina_INV", "ReciboNomina_INV", "IdReciboNomina", "Num_Doc")
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "PercepcionesNomina_INV", "ComplementoNomina_INV", "IdComplementoNomina", "NUM_DOC")

            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            Query.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFC)
            Query.AppendFormat("AND YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            Query.AppendFormat("AND MONTH({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Mes)
            Query.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", "PercepcionesNomina_INV", "TipoPercepcion")

            Query.AppendFormat("GROUP BY {0}.{1} ", "PercepcionesNomina_INV", "TipoPercepcion")

            ' UNION ALL keeps every row of both halves without removing duplicates; each half must
            ' list its columns in #TMP's order.
            Query.AppendLine("UNION ALL ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "TipoDeduccion")
            ' ImporteExento and ImporteGravado are 0 for deduction rows.
            Query.AppendLine("0,0, ")
            ' Deductions are stored negated: 100.00 and 50.00 in the month become IMPORTE -150.00,
            ' so summing IMPORTE over all rows gives perceptions minus deductions.
            Query.AppendFormat("SUM({0}.{1})*-1 ", "DeduccionesNomina_INV", "Importe")
            Query.AppendLine(",'D'")
            Query.AppendFormat("FROM {0} ", "ReciboNomina_INV")
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "ComplementoNomina_INV", "ReciboNomina_INV", "IdReciboNomina", "Num_Doc")
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "DeduccionesNomina_INV", "ComplementoNomina_INV", "IdComplementoNomina", "NUM_DOC")

            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            Query.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFC)
            Query.AppendFormat("AND YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            Query.AppendFormat("AND MONTH({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Mes)
            ' Deductions are kept only when TipoDeduccion appears in the Clave 5 list.
            Query.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@AJUSTE,',')) ", "DeduccionesNomina_INV", "TipoDeduccion")

            Query.AppendFormat("GROUP BY {0}.{1} ", "DeduccionesNomina_INV", "TipoDeduccion")

            ' The INNER JOIN drops any #TMP row whose type code and Tipo have no entry in
            ' dbPERCDEDUSAT.
            Query.AppendLine("SELECT #TMP.*,dbPERCDEDUSAT.DESCRIPCION  FROM #TMP ")
            ' COLLATE DATABASE_DEFAULT is needed because #TMP lives in tempdb and takes that
            ' database's collation, which can differ from dbPERCDEDUSAT's; without it the string
            ' comparison can fail with a collation conflict.
            Query.AppendLine("INNER JOIN dbPERCDEDUSAT ON dbPERCDEDUSAT.CLAVE = #TMP.TipoPercepcion COLLATE DATABASE_DEFAULT AND dbPERCDEDUSAT.TIPO = #TMP.TIPO COLLATE DATABASE_DEFAULT")

            ' #TMP is dropped after the final SELECT so the name is free for the next batch on the
            ' same connection.
            Query.AppendLine(" DROP TABLE #TMP ")

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString, 999)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Whole-year overload: returns the same perception and deduction totals grouped per type and
    ''' month and carrying IdMes, so a type paid in January and in March gives two rows.
    ''' </summary>
    Public Function DetalleMes(ByVal RFC As String, ByVal Anio As Integer)
        Try
            RFC = Replace(RFC, "'", "''")
            Dim Query As New StringBuilder
            Query.AppendLine("DECLARE @CONDICION NVARCHAR(250) ")
            Query.AppendLine("DECLARE @AJUSTE NVARCHAR(250) ")
            Query.AppendLine("SELECT @CONDICION = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 51 ")
            Query.AppendLine("SELECT @AJUSTE = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 5 ")
            ' Here the type column is named ClaveSat and IdMes is added; the final join below
            ' matches on ClaveSat.
            Query.AppendLine("CREATE TABLE #TMP(ClaveSat NVARCHAR(5), ImporteExento DECIMAL(18,2), ImporteGravado DECIMAL(18,2), IMPORTE DECIMAL(18,2), Tipo NVARCHAR(1), IdMes INT) ")

            Query.AppendLine("INSERT INTO #TMP ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "TipoPercepcion")
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteExento")
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteGravado")
            Query.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS IMPORTE ", "PercepcionesNomina_INV", "ImporteGravado", "ImporteExento")
            Query.AppendLine(",'P'")
            ' IdMes is MONTH(FechaPago), from 1 to 12.
            Query.AppendFormat(",MONTH({0}.{1}) AS IdMes ", "ComplementoNomina_INV", "FechaPago")
            Query.AppendFormat("FROM {0} ", "ReciboNomina_INV")
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "ComplementoNomina_INV", "ReciboNomina_INV", "IdReciboNomina", "Num_Doc")
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "PercepcionesNomina_INV", "ComplementoNomina_INV", "IdComplementoNomina", "NUM_DOC")

            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            Query.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFC)
            Query.AppendFormat("AND YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            Query.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", "PercepcionesNomina_INV", "TipoPercepcion")

            ' Grouping by type and month yields one row per perception type per month.
            Query.AppendFormat("GROUP BY {0}.{1},MONTH({2}.{3}) ", "PercepcionesNomina_INV", "TipoPercepcion", "ComplementoNomina_INV", "FechaPago")

            Query.AppendLine("UNION ALL ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "TipoDeduccion")
            Query.AppendLine("0,0, ")
            Query.AppendFormat("SUM({0}.{1})*-1 ", "DeduccionesNomina_INV", "Importe")
            Query.AppendLine(",'D'")
            Query.AppendFormat(",MONTH({0}.{1}) AS IdMes ", "ComplementoNomina_INV", "FechaPago")
            Query.AppendFormat("FROM {0} ", "ReciboNomina_INV")
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "ComplementoNomina_INV", "ReciboNomina_INV", "IdReciboNomina", "Num_Doc")
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "DeduccionesNomina_INV", "ComplementoNomina_INV", "IdComplementoNomina", "NUM_DOC")

            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            Query.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFC)
            Query.AppendFormat("AND YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            Query.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@AJUSTE,',')) ", "DeduccionesNomina_INV", "TipoDeduccion")

            Query.AppendFormat("GROUP BY {0}.{1},MONTH({2}.{3}) ", "DeduccionesNomina_INV", "TipoDeduccion", "ComplementoNomina_INV", "FechaPago")

            Query.AppendLine("SELECT #TMP.*,dbPERCDEDUSAT.DESCRIPCION  FROM #TMP ")
            Query.AppendLine("INNER JOIN dbPERCDEDUSAT ON dbPERCDEDUSAT.CLAVE = #TMP.ClaveSat COLLATE DATABASE_DEFAULT AND dbPERCDEDUSAT.TIPO = #TMP.TIPO COLLATE DATABASE_DEFAULT")

            Query.AppendLine(" DROP TABLE #TMP ")

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString, 999)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Per-concept detail for a year. It works like the year overload of DetalleMes, but it also
    ''' keeps each line's Clave and Concepto, and it returns #TMP without the dbPERCDEDUSAT join, so
    ''' no row is dropped for a missing catalogue entry.
    ''' </summary>
    Public Function DetalleNominaMes(ByVal RFC As String, ByVal Anio As Integer)
        Try
            RFC = Replace(RFC, "'", "''")
            Dim Query As New StringBuilder
            ' Declared NVARCHAR(MAX), unlike DetalleMes, so rule texts are not shortened.
            Query.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
            Query.AppendLine("DECLARE @AJUSTE NVARCHAR(MAX) ")
            Query.AppendLine("SELECT @CONDICION = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 51 ")
            Query.AppendLine("SELECT @AJUSTE = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 5 ")
            Query.AppendLine("CREATE TABLE #TMP(ClaveSat NVARCHAR(5),TipoNomina NVARCHAR(15),Concepto NVARCHAR(100), ImporteExento DECIMAL(18,2), ImporteGravado DECIMAL(18,2), IMPORTE DECIMAL(18,2), Tipo NVARCHAR(1), IdMes INT) ")

            Query.AppendLine("INSERT INTO #TMP ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "TipoPercepcion")
            ' By position in the INSERT, Clave lands in the TipoNomina column of #TMP and Concepto
            ' in Concepto.
            Query.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "Clave")
            Query.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "Concepto")
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteExento")
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteGravado")
            Query.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS IMPORTE ", "PercepcionesNomina_INV", "ImporteGravado", "ImporteExento")
            Query.AppendLine(",'P'")
            Query.AppendFormat(",MONTH({0}.{1}) AS IdMes ", "ComplementoNomina_INV", "FechaPago")
            Query.AppendFormat("FROM {0} ", "ReciboNomina_INV")
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "ComplementoNomina_INV", "ReciboNomina_INV", "IdReciboNomina", "Num_Doc")
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "PercepcionesNomina_INV", "ComplementoNomina_INV", "IdComplementoNomina", "NUM_DOC")

            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            Query.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFC)
            Query.AppendFormat("AND YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            Query.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", "PercepcionesNomina_INV", "TipoPercepcion")

            ' Clave and Concepto are part of the grouping, so two concepts sharing a type code in
            ' one month stay as separate rows.
            Query.AppendFormat("GROUP BY {0}.{1},MONTH({2}.{3}),{0}.{4},{0}.{5} ", "PercepcionesNomina_INV", "TipoPercepcion", "ComplementoNomina_INV", "FechaPago", "Clave", "Concepto")

            Query.AppendLine("UNION ALL ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "TipoDeduccion")
            Query.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "Clave")
            Query.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "Concepto")
            Query.AppendLine("0,0, ")
            Query.AppendFormat("SUM({0}.{1})*-1 ", "DeduccionesNomina_INV", "Importe")
            Query.AppendLine(",'D'")
            Query.AppendFormat(",MONTH({0}.{1}) AS IdMes ", "ComplementoNomina_INV", "FechaPago")
            Query.AppendFormat("FROM {0} ", "ReciboNomina_INV")
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "ComplementoNomina_INV", "ReciboNomina_INV", "IdReciboNomina", "Num_Doc")
            Query.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} ", "DeduccionesNomina_INV", "ComplementoNomina_INV", "IdComplementoNomina", "NUM_DOC")

            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} = 0 ", "ReciboNomina_INV", "Cancelado")
            Query.AppendFormat("AND {0}.{1} = '{2}' ", "ReciboNomina_INV", "EmisorRFC", RFC)
            Query.AppendFormat("AND YEAR({0}.{1}) = {2} ", "ComplementoNomina_INV", "FechaPago", Anio)
            Query.AppendFormat("AND {0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@AJUSTE,',')) ", "DeduccionesNomina_INV", "TipoDeduccion")

            Query.AppendFormat("GROUP BY {0}.{1},MONTH({2}.{3}),{0}.{4},{0}.{5} ", "DeduccionesNomina_INV", "TipoDeduccion", "ComplementoNomina_INV", "FechaPago", "Clave", "Concepto")

            ' No ORDER BY is given, so rows come back in no guaranteed order.
            Query.AppendLine("SELECT * FROM #TMP ")

            Query.AppendLine(" DROP TABLE #TMP ")

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString, 999)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Staged variant of DetalleNominaMes that also restricts the rule rows to Periodo = Anio, so
    ''' each year can carry its own concept lists.
    ''' </summary>
    Public Function DetalleNominaMesv2(ByVal RFC As String, ByVal Anio As Integer)
        Try
            RFC = Replace(RFC, "'", "''")
            Dim Query As New StringBuilder
            Query.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
            Query.AppendLine("DECLARE @AJUSTE NVARCHAR(MAX) ")
            ' #RECIBO and #COMPLEMENTO are filled before the rules are read; #COMPLEMENTO already
            ' holds the month as IdMes, so later queries need no date function.
            Query.AppendLine(String.Format("SELECT NUM_DOC INTO #RECIBO FROM {0} WHERE EmisorRFC = '{1}'  AND Cancelado = 0", "ReciboNomina_INV", RFC))
            Query.AppendLine(String.Format("SELECT DATEPART(MONTH,C.FECHAPAGO) [IdMes],C.NUM_DOC INTO #COMPLEMENTO  FROM {0} C
                                JOIN #RECIBO R ON R.NUM_DOC = C.IdReciboNomina
                                WHERE DATEPART(YEAR,C.FECHAPAGO) = {1}", "ComplementoNomina_INV", Anio))
            ' Only the rule row whose Periodo equals Anio is read; if that year has none,
            ' @CONDICION stays NULL.
            Query.AppendLine(String.Format("SELECT @CONDICION = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 51 AND Periodo = {0} ", Anio))
            Query.AppendLine(String.Format("SELECT @AJUSTE = condicion FROM REGLASCONCEPTOSVISOR WHERE CLAVE = 5 AND Periodo = {0} ", Anio))
            Query.AppendLine("CREATE TABLE #TMP(ClaveSat NVARCHAR(5),TipoNomina NVARCHAR(15),Concepto NVARCHAR(100), ImporteExento DECIMAL(18,2), ImporteGravado DECIMAL(18,2), IMPORTE DECIMAL(18,2), Tipo NVARCHAR(1), IdMes INT) ")

            Query.AppendLine("INSERT INTO #TMP ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "TipoPercepcion")
            Query.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "Clave")
            Query.AppendFormat("{0}.{1}, ", "PercepcionesNomina_INV", "Concepto")
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteExento")
            Query.AppendFormat("SUM({0}.{1}) AS {1}, ", "PercepcionesNomina_INV", "ImporteGravado")
            Query.AppendFormat("SUM({0}.{1})+SUM({0}.{2}) AS IMPORTE ", "PercepcionesNomina_INV", "ImporteGravado", "ImporteExento")
            Query.AppendLine(",'P'")
            ' IdMes comes straight from #COMPLEMENTO.
            Query.AppendLine(",C.IdMes ")

            ' Reading from #COMPLEMENTO already applies the receipt, RFC, cancellation and year
            ' filters, so only the rule filter remains in WHERE.
            Query.AppendFormat("FROM #COMPLEMENTO C ", "ReciboNomina_INV")
            Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = C.{2} ", "PercepcionesNomina_INV", "IdComplementoNomina", "NUM_DOC")

            Query.AppendFormat("WHERE ")
            Query.AppendFormat("{0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) ", "PercepcionesNomina_INV", "TipoPercepcion")

            ' Grouped by type, IdMes, Clave and Concepto, matching the grouping of
            ' DetalleNominaMes.
            Query.AppendFormat("GROUP BY {0}.{1},C.IDMES,{0}.{4},{0}.{5} ", "PercepcionesNomina_INV", "TipoPercepcion", "ComplementoNomina_INV", "FechaPago", "Clave", "Concepto")

            Query.AppendLine("UNION ALL ")
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "TipoDeduccion")
            Query.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "Clave")
            Query.AppendFormat("{0}.{1}, ", "DeduccionesNomina_INV", "Concepto")
            Query.AppendLine("0,0, ")
            Query.AppendFormat("SUM({0}.{1})*-1 ", "DeduccionesNomina_INV", "Importe")
            Query.AppendLine(",'D'")
            Query.AppendFormat(",C.IdMes ", "ComplementoNomina_INV", "FechaPago")
            Query.AppendFormat("FROM #COMPLEMENTO C ", "ReciboNomina_INV")
            Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = C.{2} ", "DeduccionesNomina_INV", "IdComplementoNomina", "NUM_DOC")

            Query.AppendFormat("WHERE ")
            ' Deductions are kept only when TipoDeduccion appears in the Clave 5 list for the same
            ' year.
            Query.AppendFormat("{0}.{1} IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@AJUSTE,',')) ", "DeduccionesNomina_INV", "TipoDeduccion")

            Query.AppendFormat("GROUP BY {0}.{1},C.IDMES,{0}.{4},{0}.{5} ", "DeduccionesNomina_INV", "TipoDeduccion", "ComplementoNomina_INV", "FechaPago", "Clave", "Concepto")

            Query.AppendLine("SELECT * FROM #TMP ")

            Query.AppendLine(" DROP TABLE #TMP ")

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString, 999)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Sub CreateProcedureDetalleVisor()
        Try
            Dim Sql As String = My.Resources.DETALLE_VISOR
            Dim Res As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
            Dim Entity As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = Res.GetReport("REPDETALLEVISOR")
            Dim QuestionList As New List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo)
            ' A missing report is replaced by a new CLS_ReportInfo; this method leaves its
            ' ActualizarPorChk as constructed, and the save below depends on that flag.
            If Entity Is Nothing Then Entity = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo

            ' Name, description, type and SQL are set on both existing and new entities, so any
            ' save writes the current resource SQL.
            Entity.Name = "REPDETALLEVISOR"
            Entity.Description = "Reporte detalle visor"
            Entity.ReportType = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.Report
            Entity.SQLStatement = Sql

            Dim NewQuestion As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo

            ' Each question is a new object added to QuestionList, and FilterName carries the
            ' parameter name with its @ prefix.
            NewQuestion = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            NewQuestion.FilterName = "@RFC"
            NewQuestion.FilterPrompt = "RFC"
            NewQuestion.FieldType = "TEXTO"
            NewQuestion.CompareOperator = "="
            NewQuestion.Obligatorio = True
            QuestionList.Add(NewQuestion)

            NewQuestion = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            NewQuestion.FilterName = "@ANIO"
            NewQuestion.FilterPrompt = "Año proceso"
            NewQuestion.FieldType = "NUMERO"
            NewQuestion.CompareOperator = "="
            NewQuestion.Obligatorio = True
            QuestionList.Add(NewQuestion)

            NewQuestion = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
            NewQuestion.FilterName = "@CLAVE"
            NewQuestion.FilterPrompt = "clave concepto"
            NewQuestion.FieldType = "NUMERO"
            NewQuestion.CompareOperator = "="
            NewQuestion.Obligatorio = True
            QuestionList.Add(NewQuestion)

            ' The report and its questions are written only when ActualizarPorChk is true;
            ' otherwise the changes above stay in memory.
            If Entity.ActualizarPorChk Then Res.Save(Entity, QuestionList)

            If Entity.Id > 0 Then
                Dim IdImp = Entity.Id
            End If

        Catch ex As Exception
            ' Errors are rethrown with the prefix Create Import:.
            Throw New Exception(String.Format("Create Import:{0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same pattern for REPDETALLEXCONCEPTONOMINAVISOR, with the DETALLENOMINA_VISOR
    ''' resource as its SQL. It returns a number instead of nothing and has no Try block, so errors
    ''' reach the caller unchanged.
    ''' </summary>
    Public Function CreateProcedureDetalleXconceptoNomVisor() As Integer
        Dim RowsAfecteds As Integer = 0
        Dim Maestra As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
        Dim Sql As String = My.Resources.DETALLENOMINA_VISOR
        Dim Res As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL

        Dim NameReport = "REPDETALLEXCONCEPTONOMINAVISOR"

        Dim Entity As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = Res.GetReport(NameReport)
        Dim QuestionList As New List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo)

        ' An entity with Id <= 0 is treated like a missing one, and a new entity is flagged
        ' ActualizarPorChk = True so it is saved below.
        If Entity Is Nothing OrElse Entity.Id <= 0 Then
            Entity = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            Entity.ActualizarPorChk = True
        End If

        Entity.Name = NameReport
        Entity.Description = "Reporte detalle por concepto nomina visor"
        Entity.ReportType = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.Report
        Entity.SQLStatement = Sql

        Dim NewQuestion As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo

        NewQuestion = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
        NewQuestion.FilterName = "@RFC"
        NewQuestion.FilterPrompt = "RFC"
        NewQuestion.FieldType = "TEXTO"
        NewQuestion.CompareOperator = "="
        NewQuestion.Obligatorio = True
        QuestionList.Add(NewQuestion)

        NewQuestion = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
        NewQuestion.FilterName = "@ANIO"
        NewQuestion.FilterPrompt = "Año proceso"
        NewQuestion.FieldType = "NUMERO"
        NewQuestion.CompareOperator = "="
        NewQuestion.Obligatorio = True
        QuestionList.Add(NewQuestion)

        NewQuestion = New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportQuestionInfo
        NewQuestion.FilterName = "@CLAVE"
        NewQuestion.FilterPrompt = "clave concepto"
        NewQuestion.FieldType = "NUMERO"
        NewQuestion.CompareOperator = "="
        NewQuestion.Obligatorio = True
        QuestionList.Add(NewQuestion)

        ' Save's return value becomes the result only when the entity is saved.
        If Entity.ActualizarPorChk Then RowsAfecteds = Res.Save(Entity, QuestionList)

        ' A positive Id replaces Save's result: an existing report with Id 42 returns 42 whatever
        ' Save returned, and with no save and no positive Id the result stays 0.
        If Entity.Id > 0 Then
            RowsAfecteds = Entity.Id
        End If

        Return RowsAfecteds
    End Function
    ''' <summary>
    ''' Returns, typed as Object, a DataSet with three tables in SELECT order: the perception totals
    ''' computed as in GetPercepcionesv2, deduction totals per month, regime, type, Clave and
    ''' Concepto, and the '005' other payments as in GetOtrosPagos. Reordering the SELECTs reorders
    ''' the tables.
    ''' </summary>
    Public Function GetConceptos(ByVal RFC As String, ByVal Periodo As Integer)
        RFC = Replace(RFC, "'", "''")
        Dim Sql As New StringBuilder
        Sql.AppendLine("DECLARE @CONDICION NVARCHAR(MAX) ")
        ' Staging matches GetPercepcionesv2; #COMPLEMENTO keeps the full FechaPago, so each later
        ' SELECT extracts the month itself.
        Sql.AppendLine(String.Format("SELECT NUM_DOC INTO #RECIBO FROM {0} WHERE EmisorRFC = '{1}' AND Cancelado = 0 ", "ReciboNomina_INV", RFC))
        Sql.AppendLine(String.Format("SELECT C.NUM_DOC, FechaPago, TipoRegimen INTO #COMPLEMENTO FROM {0} C 
                                JOIN #RECIBO R ON R.NUM_DOC = C.IdReciboNomina
                                WHERE DATEPART(YEAR,C.FECHAPAGO) = {1}  ", "ComplementoNomina_INV", Periodo))

        Sql.AppendLine(String.Format("SELECT @CONDICION = CONDICION 
                                FROM {0} WHERE CLAVE = 51  ", "ReglasConceptosVisor"))

        ' First result set: perceptions filtered by the Clave 51 rule and grouped per month,
        ' TipoPercepcion and TipoRegimen.
        Sql.AppendLine(String.Format("SELECT 
                                DATEPART(MONTH,COMPLEMENTO.FechaPago) AS FechaPago,
                                COMPLEMENTO.TipoRegimen,
                                SUM(PERCEPCION.ImporteExento) AS ImporteExento,
                                SUM(PERCEPCION.ImporteGravado) AS ImporteGravado 
                                FROM #COMPLEMENTO COMPLEMENTO
                                INNER JOIN {0} AS PERCEPCION ON PERCEPCION.IdComplementoNomina = COMPLEMENTO.NUM_DOC 
                                WHERE PERCEPCION.TipoPercepcion IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(@CONDICION,',')) 
                                GROUP BY 
                                DATEPART(MONTH,COMPLEMENTO.FechaPago),PERCEPCION.TIPOPERCEPCION, COMPLEMENTO.TIPOREGIMEN", "PercepcionesNomina_INV"))

        'Deducciones 
        Sql.AppendLine("SELECT DATEPART(MONTH,C.FechaPago) [FechaPago],C.TipoRegimen,  D.Clave,D.TipoDeduccion, sum(D.Importe) [Importe],D.Concepto  FROM DeduccionesNomina_INV D
                            JOIN #COMPLEMENTO C ON C.NUM_DOC = D.IdComplementoNomina
                            group by DATEPART(MONTH,FechaPago), c.TipoRegimen,d.TipoDeduccion,d.Clave,D.Concepto")

        ' Third result set, after the deduction SELECT: Importe of other payments with
        ' TipoOtroPago '005', taken from the same staged complements.
        Sql.AppendLine("SELECT 
                            MONTH(C.FechaPago) AS FechaPago,
                            C.TipoRegimen,
                            SUM(OTROSPAGOS.Importe) AS Importe 
                            FROM #COMPLEMENTO C
                            INNER JOIN OtrosPagosNomina_INV AS OTROSPAGOS ON OTROSPAGOS.IdComplementoNomina = C.NUM_DOC 
                            WHERE 
		                            OTROSPAGOS.TipoOtroPago = ('005') 
                            GROUP BY DATEPART(MONTH,C.FECHAPAGO),OTROSPAGOS.IMPORTE,OTROSPAGOS.SUBSIDIOCAUSADO,OTROSPAGOS.TIPOOTROPAGO,C.TIPOREGIMEN")

        ' The DROPs return no rows, so they add no table to the DataSet.
        Sql.AppendLine("DROP TABLE #RECIBO
                            DROP TABLE #COMPLEMENTO")
        ' DataSetResponse keeps every result set of the batch, one DataTable each.
        Return DataSetResponse(Sql.ToString, CONFIG.SystemConnectionString)
    End Function
    ''' <summary>
    ''' Runs Query on a new connection and returns all its result sets as tables named Table,
    ''' Table1, Table2 and so on, in order.
    ''' </summary>
    Public Shared Function DataSetResponse(ByVal Query As String, ByVal ConnectionString As String) As DataSet
        Try
            Dim Ds As New DataSet

            ' The Using blocks dispose the adapter and the connection even when Fill throws.
            Using Cnn As New SqlConnection With {.ConnectionString = ConnectionString}
                Using Da As New SqlDataAdapter(Query, Cnn)
                    ' Fill opens the closed connection itself and closes it when done, so no
                    ' explicit Open is needed.
                    Da.Fill(Ds)
                End Using
            End Using
            Return Ds
        Catch ex As Exception
            ' Errors are rethrown with the prefix DataTableRecord:.
            Throw New Exception(String.Format("DataTableRecord: {0}", ex.Message))
        End Try
    End Function
End Class
End Namespace
