' Reads and writes payroll receipt rows in the eRecibos table and in related header tables,
' building each SQL statement as text and running it through PROCNASA's SqlHelper. The constructor
' takes the global system connection string and uses it to resolve the header table of the
' eRecibos book. The entity methods depend on that table name and fail or do nothing when it is
' empty, while the reporting and status methods name eRecibos directly. Rows become CLS_ReciboInfo
' objects through GetEntityObjects(Row) and are written back through Insert and Update as
' CLS_FieldValues lists. A positive Num_doc marks a live row: Delete negates it, and the entity
' reads, the cancel, Guardata and email updates, and the receipt listings all filter on num_doc >
' 0.
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak

Namespace DataLayer

    ''' <summary>
    ''' The only per-instance state is the connection string and the resolved header table name, so
    ''' an instance costs one lookup to build and can be created for each call. Status flags written
    ''' by the update methods (Procesado, ErrorMessage, IsCanceled, IsInGuardata) are the same ones
    ''' the tax summaries and listings filter on, so changing a flag's meaning affects both sides.
    ''' </summary>
    Public Class CLS_ReciboDAL
#Region "Declaraciones"
        ''' <summary>
        ''' Book name passed to the header-table lookup in the constructor. DepurateTable's folio
        ''' update targets the dbconf_bloq row whose des_bloq is the same text, but it writes that
        ''' text as a literal instead of using this constant.
        ''' </summary>
        Public Const BookName As String = "eRecibos"
        ''' <summary>
        ''' Physical header table of the eRecibos book, set once in the constructor. It stays empty
        ''' when the system connection string is blank or the lookup returns nothing.
        ''' GetEntityObjects, Insert, Update(info) and Delete test it first; ClaveNominaExists puts
        ''' it into its SQL without testing it.
        ''' </summary>
        Private HeaderTableName As String = String.Empty
        ''' <summary>
        ''' Backing field for ConnectionString. Some methods read this field and others read the
        ''' property; both give the same value.
        ''' </summary>
        Private m_ConnectionString As String
#End Region

#Region "Constructores"
        ''' <summary>
        ''' Copies the global system connection string into ConnectionString and resolves
        ''' HeaderTableName only when that string is not blank. Otherwise the instance keeps a
        ''' Nothing connection string and an empty table name. Assigning ConnectionString later does
        ''' not repeat the lookup, so the entity methods still see an empty table name in that case.
        ''' </summary>
        Public Sub New()
            If Not String.IsNullOrWhiteSpace(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                Me.ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

                ' On a new instance the field initializer has just set HeaderTableName to
                ' String.Empty, so this lookup runs on every construction that has a usable
                ' connection string.
                If String.IsNullOrWhiteSpace(HeaderTableName) Then
                    ' The lookup helper gets the connection string that was just assigned, so the
                    ' header table name comes from the same database that the entity queries use.
                    Dim Facturak As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {
                        .ConnectionString = m_ConnectionString
                    }
                    HeaderTableName = Facturak.GetHeaderTableName(BookName)
                End If
            End If
        End Sub
#End Region

#Region "Propiedades"
        ''' <summary>
        ''' Read by the entity, status and listing methods. GetImpuestos, GetImpuestos2 and GetAnios
        ''' read the global system connection string instead. GetComprobantesFromCFDI uses the
        ''' separate CFD connection, and GetRecibosCancelados uses its own argument.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return m_ConnectionString
            End Get
            Set(value As String)
                m_ConnectionString = value
            End Set
        End Property
#End Region

#Region "Metodos"
        ''' <summary>
        ''' Builds one multi-statement batch. For each employee and month of the given year it
        ''' returns TOTALPERCEPCIONES, TOTALGRAVADO, TOTALEXENTO, TOTALIMPUESTO, the two subsidy
        ''' totals and the derived TOTALIMPUESTOCALCULADO. The batch copies the qualifying rows into
        ''' #TMP_ERECIBOS, aggregates them into #TMP_VISTA, selects the result ordered by employee
        ''' and month, and drops both temporary tables.
        ''' </summary>
        Public Function GetImpuestos(ByVal Periodo As Integer) As DataTable
            Try
                Dim SqlScms As New Text.StringBuilder
                ' The temporary table name also fills the table slot of every correlated subquery
                ' below, so changing it here changes every reference at once.
                Const TableName As String = "#TMP_ERECIBOS"

                ' SELECT INTO creates the temporary table from the matching eRecibos rows. Every
                ' later statement then works on this one snapshot of the year instead of reading
                ' eRecibos again.
                SqlScms.AppendLine("Select * INTO " & TableName & " FROM ERECIBOS ")
                ' Periodo is an Integer and goes into the text as a plain number. A year with no
                ' qualifying rows gives an empty result, not an error.
                SqlScms.AppendFormat("WHERE YEAR(FechaPago) = {0} ", Periodo)
                SqlScms.AppendFormat("AND {0} = 'OK' ", "ErrorMessage")
                SqlScms.AppendFormat("AND {0} = 1 ", "Procesado")
                ' ISNULL treats a missing IsCanceled as 0, so rows never marked either way count
                ' as active. Only rows with ErrorMessage 'OK' and Procesado 1, as written by
                ' Update(ComprobanteId, ...), get past these filters.
                SqlScms.AppendFormat("AND ISNULL({0},0) = 0 ", "IsCanceled")

                ' The outer SELECT is grouped by month and employee. Each total is a correlated
                ' subquery that sums the T1 rows of the same employee and month, not the group's
                ' own rows. ISNULL turns an empty subquery into 0.
                SqlScms.AppendLine("SELECT ")
                ' MES is the month number, 1 to 12, taken from FechaPago. Because the snapshot
                ' holds a single year, month and employee are enough to identify a period.
                SqlScms.AppendFormat("MONTH({0}) AS MES, ", "FechaPago")
                SqlScms.AppendFormat("{0},", "NumEmpleado")
                ' In this format, {0} and {1} are the amount columns, {2} the employee key, {3}
                ' the date, {4} TipoMovimiento and {6} the temporary table. The unqualified
                ' TipoMovimiento resolves to T1, so only rows with 'P' are summed. Example:
                ' gravado 800 plus exento 200 on one employee's March 'P' rows gives 1000. If
                ' either SUM is NULL, the addition is NULL and ISNULL returns 0 even when the
                ' other sum has values.
                SqlScms.AppendFormat("ISNULL((SELECT SUM({0})+SUM({1}) FROM {6} AS T1 WHERE T1.{2} = {6}.{2} AND MONTH(T1.{3}) = MONTH({6}.{3}) AND {4} = 'P' ),0) AS [TOTALPERCEPCIONES],",
                                     "ImporteGravado",
                                     "ImporteExento",
                                     "NumEmpleado",
                                     "FechaPago",
                                     "TipoMovimiento",
                                     "TipoPercepcion_Deduccion",
                                     TableName)
                ' Same correlation, summing only ImporteGravado. The table moves to slot {5}
                ' because this argument list is one entry shorter.
                SqlScms.AppendFormat("ISNULL((SELECT SUM({0}) FROM {5} AS T1 WHERE T1.{1} = {5}.{1} AND MONTH(T1.{2}) = MONTH({5}.{2}) AND {3} = 'P' ),0) AS [TOTALGRAVADO],",
                                     "ImporteGravado",
                                     "NumEmpleado",
                                     "FechaPago",
                                     "TipoMovimiento",
                                     "TipoPercepcion_Deduccion",
                                     TableName)
                ' Here the table is slot {4}, since this argument list is shorter again. Keep the
                ' slot numbers in step with the argument list when columns are added.
                SqlScms.AppendFormat("ISNULL((SELECT SUM({0}) FROM {4} AS T1 WHERE T1.{1} = {4}.{1} AND MONTH(T1.{2}) = MONTH({4}.{2}) AND {3} = 'P' ),0) AS [TOTALEXENTO],",
                                       "ImporteExento",
                                       "NumEmpleado",
                                       "FechaPago",
                                       "TipoMovimiento",
                                       TableName)
                ' Sums both amount columns over rows with TipoMovimiento 'D' and
                ' TipoPercepcion_Deduccion '002' for the same employee and month.
                SqlScms.AppendFormat("ISNULL((SELECT SUM({0})+SUM({1}) FROM {6} AS T1 WHERE T1.{2} = {6}.{2} AND MONTH(T1.{3}) = MONTH({6}.{3}) AND {4} = 'D' AND {5} = '002' ),0) AS [TOTALIMPUESTO],",
                                    "ImporteGravado",
                                    "ImporteExento",
                                    "NumEmpleado",
                                    "FechaPago",
                                    "TipoMovimiento",
                                    "TipoPercepcion_Deduccion",
                                    TableName)
                ' Sums OtroPagoSubsidioCausado over rows with TipoMovimiento 'O' and TipoOtroPago
                ' '002'. TipoOtroPago is in slot {5} and the table in slot {6}.
                SqlScms.AppendFormat("ISNULL((SELECT SUM({0}) FROM {6} AS T1 WHERE T1.{1} = {6}.{1} AND MONTH(T1.{2}) = MONTH({6}.{2}) AND {3} = 'O' AND {5} = '002' ),0) AS [TOTALSUBSIDIOCALCULADO],",
                                    "OtroPagoSubsidioCausado",
                                    "NumEmpleado",
                                    "FechaPago",
                                    "TipoMovimiento",
                                    "TipoMovimiento",
                                    "TipoOtroPago",
                                    TableName)
                ' Same filter as the previous column, but it sums OtroPagoImporte. This last
                ' column has no trailing comma because the INTO clause comes next.
                SqlScms.AppendFormat("ISNULL((SELECT SUM({0}) FROM {6} AS T1 WHERE T1.{1} = {6}.{1} AND MONTH(T1.{2}) = MONTH({6}.{2}) AND {3} = 'O' AND {5} = '002' ),0) AS [TOTALSUBSIDIOPAGADO]",
                                    "OtroPagoImporte",
                                    "NumEmpleado",
                                    "FechaPago",
                                    "TipoMovimiento",
                                    "TipoMovimiento",
                                    "TipoOtroPago",
                                    TableName)
                ' The grouped results go into #TMP_VISTA so that the final SELECT can derive a
                ' column from values that are already aggregated.
                SqlScms.AppendLine("INTO #TMP_VISTA ")
                SqlScms.AppendLine("FROM " & TableName & " ")
                ' One row per month number and employee. The month alone is enough as the date key
                ' because every snapshot row belongs to the year Periodo.
                SqlScms.AppendFormat("GROUP BY MONTH({0}),{1} ", "FechaPago", "NumEmpleado")
                ' TOTALIMPUESTOCALCULADO is TOTALIMPUESTO plus TOTALSUBSIDIOCALCULADO minus
                ' TOTALSUBSIDIOPAGADO. Example: 1500 + 300 - 250 gives 1550.
                SqlScms.AppendLine("SELECT #TMP_VISTA.*, ([TOTALIMPUESTO]+[TOTALSUBSIDIOCALCULADO]-[TOTALSUBSIDIOPAGADO]) AS [TOTALIMPUESTOCALCULADO]  FROM #TMP_VISTA ")
                ' Only the final SELECT is sorted; #TMP_VISTA itself has no defined order.
                SqlScms.AppendLine("ORDER BY NUMEMPLEADO, MES ")
                ' The temporary tables are dropped at the end of the batch. If an earlier
                ' statement fails, they stay until the session that created them ends.
                SqlScms.AppendLine("DROP TABLE #TMP_VISTA ")
                SqlScms.AppendLine("DROP TABLE " & TableName)
                ' The whole batch runs as one command on the global system connection, not on
                ' ConnectionString.
                Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlScms.ToString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 999)
            Catch ex As Exception
                ' Any failure is rethrown as a plain Exception that carries only the original
                ' message; the original exception type is not kept. Most methods below wrap errors
                ' the same way.
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Variant of GetImpuestos. Its perception columns count TipoMovimiento P, H, S and J, and
        ''' through #TMP_D it subtracts the listed deduction Claves from TOTALPERCEPCIONES and
        ''' TOTALGRAVADO. It returns the six totals without TOTALIMPUESTOCALCULADO, ordered by
        ''' employee and month, and drops its three temporary tables.
        ''' </summary>
        Public Function GetImpuestos2(ByVal Periodo As Integer) As DataTable
            Try
                Dim SqlScms As New Text.StringBuilder
                Const TableName As String = "#TMP_ERECIBOS"
                ' #TMP_D is built from #TMP_ERECIBOS, so it has to be created after the snapshot
                ' and before the final join. It is dropped last in the batch.
                Const TableNameD As String = "#TMP_D"

                ' Same snapshot filter as GetImpuestos, so both methods aggregate the same receipt
                ' rows for a given year.
                SqlScms.AppendLine("Select * INTO " & TableName & " FROM ERECIBOS ")
                SqlScms.AppendFormat("WHERE YEAR(FechaPago) = {0} ", Periodo)
                SqlScms.AppendFormat("AND {0} = 'OK' ", "ErrorMessage")
                SqlScms.AppendFormat("AND {0} = 1 ", "Procesado")
                SqlScms.AppendFormat("AND ISNULL({0},0) = 0 ", "IsCanceled")

                ' #TMP_D holds one row per employee and month, with the sum over all listed Claves
                ' negated. Example: deductions of 120 and 80 give IMPORTE -200, so adding
                ' IMPORTE later subtracts.
                SqlScms.AppendFormat("SELECT {0},MONTH({1}) AS MES,(SUM({3})+SUM({4}))*-1 AS IMPORTE INTO {5} FROM {6} WHERE {7}='D' AND {2} IN('02A','02B','02C','02D','02E','02F','02G','02H') GROUP BY {0},MONTH({1}) ",
                                     "NumEmpleado",
                                     "FechaPago",
                                     "Clave",
                                     "ImporteExento",
                                     "ImporteGravado",
                                     TableNameD,
                                     TableName,
                                     "TipoMovimiento")
                ' From here on the aggregate matches GetImpuestos, except for the TipoMovimiento
                ' lists in the first three total columns.
                SqlScms.AppendLine("SELECT ")
                SqlScms.AppendFormat("MONTH({0}) AS MES, ", "FechaPago")
                SqlScms.AppendFormat("{0},", "NumEmpleado")
                ' IN('P','H','S','J') counts four movement types as perceptions. The unqualified
                ' column again resolves to the T1 row.
                SqlScms.AppendFormat("ISNULL((SELECT SUM({0})+SUM({1}) FROM {6} AS T1 WHERE T1.{2} = {6}.{2} AND MONTH(T1.{3}) = MONTH({6}.{3}) AND {4} IN( 'P','H','S','J') ),0) AS [TOTALPERCEPCIONES],",
                                     "ImporteGravado",
                                     "ImporteExento",
                                     "NumEmpleado",
                                     "FechaPago",
                                     "TipoMovimiento",
                                     "TipoPercepcion_Deduccion",
                                     TableName)
                SqlScms.AppendFormat("ISNULL((SELECT SUM({0}) FROM {5} AS T1 WHERE T1.{1} = {5}.{1} AND MONTH(T1.{2}) = MONTH({5}.{2}) AND {3} IN('P','H','S','J')),0) AS [TOTALGRAVADO],",
                                     "ImporteGravado",
                                     "NumEmpleado",
                                     "FechaPago",
                                     "TipoMovimiento",
                                     "TipoPercepcion_Deduccion",
                                     TableName)
                ' TOTALEXENTO uses the same four types, but the final SELECT does not adjust it
                ' with #TMP_D; only perceptions and gravado are adjusted.
                SqlScms.AppendFormat("ISNULL((SELECT SUM({0}) FROM {4} AS T1 WHERE T1.{1} = {4}.{1} AND MONTH(T1.{2}) = MONTH({4}.{2}) AND {3} IN('P','H','S','J')),0) AS [TOTALEXENTO],",
                                         "ImporteExento",
                                         "NumEmpleado",
                                         "FechaPago",
                                         "TipoMovimiento",
                                         TableName)
                ' TOTALIMPUESTO and the two subsidy columns keep exactly the filters they have in
                ' GetImpuestos.
                SqlScms.AppendFormat("ISNULL((SELECT SUM({0})+SUM({1}) FROM {6} AS T1 WHERE T1.{2} = {6}.{2} AND MONTH(T1.{3}) = MONTH({6}.{3}) AND {4} = 'D' AND {5} = '002' ),0) AS [TOTALIMPUESTO],",
                                      "ImporteGravado",
                                      "ImporteExento",
                                      "NumEmpleado",
                                      "FechaPago",
                                      "TipoMovimiento",
                                      "TipoPercepcion_Deduccion",
                                      TableName)
                SqlScms.AppendFormat("ISNULL((SELECT SUM({0}) FROM {6} AS T1 WHERE T1.{1} = {6}.{1} AND MONTH(T1.{2}) = MONTH({6}.{2}) AND {3} = 'O' AND {5} = '002' ),0) AS [TOTALSUBSIDIOCALCULADO],",
                                     "OtroPagoSubsidioCausado",
                                     "NumEmpleado",
                                     "FechaPago",
                                     "TipoMovimiento",
                                     "TipoMovimiento",
                                     "TipoOtroPago",
                                     TableName)
                SqlScms.AppendFormat("ISNULL((SELECT SUM({0}) FROM {6} AS T1 WHERE T1.{1} = {6}.{1} AND MONTH(T1.{2}) = MONTH({6}.{2}) AND {3} = 'O' AND {5} = '002' ),0) AS [TOTALSUBSIDIOPAGADO]",
                                    "OtroPagoImporte",
                                    "NumEmpleado",
                                    "FechaPago",
                                    "TipoMovimiento",
                                    "TipoMovimiento",
                                    "TipoOtroPago",
                                    TableName)
                SqlScms.AppendLine("INTO #TMP_VISTA ")
                SqlScms.AppendLine("FROM " & TableName & " ")
                SqlScms.AppendFormat("GROUP BY MONTH({0}),{1} ", "FechaPago", "NumEmpleado")
                ' ISNULL(#TMP_D.IMPORTE,0) leaves employee-months without matching deductions
                ' unchanged. Example: TOTALPERCEPCIONES 5000 and TOTALGRAVADO 4200 with IMPORTE
                ' -200 come out as 4800 and 4000, while TOTALEXENTO passes through as is.
                SqlScms.AppendLine("SELECT #TMP_VISTA.MES, #TMP_VISTA.NumEmpleado,(#TMP_VISTA.TOTALPERCEPCIONES +ISNULL(#TMP_D.IMPORTE,0)) AS TOTALPERCEPCIONES, (#TMP_VISTA.TOTALGRAVADO+ISNULL(#TMP_D.IMPORTE,0))AS TOTALGRAVADO, #TMP_VISTA.TOTALEXENTO, #TMP_VISTA.TOTALIMPUESTO, #TMP_VISTA.TOTALSUBSIDIOCALCULADO, #TMP_VISTA.TOTALSUBSIDIOPAGADO  FROM #TMP_VISTA  ")
                ' The LEFT JOIN on employee and month keeps every #TMP_VISTA row. #TMP_D has at
                ' most one row per pair because it was grouped by the same keys, so the join adds
                ' no duplicate rows.
                SqlScms.AppendLine("LEFT JOIN " & TableNameD & " ON " & TableNameD & ".NUMEMPLEADO = #TMP_VISTA.NUMEMPLEADO AND #TMP_VISTA.MES = " & TableNameD & ".MES ")
                SqlScms.AppendLine("ORDER BY #TMP_VISTA.NUMEMPLEADO, #TMP_VISTA.MES ")
                SqlScms.AppendLine("DROP TABLE #TMP_VISTA ")
                SqlScms.AppendLine("DROP TABLE " & TableName & " ")
                ' All three temporary tables created in the batch are removed before it returns,
                ' provided no earlier statement failed.
                SqlScms.AppendLine("DROP TABLE " & TableNameD & " ")
                Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlScms.ToString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 999)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Lists each distinct payment year in eRecibos, newest first, as the single column Anio.
        ''' Unlike GetImpuestos it does not filter, so unprocessed, failed, cancelled and
        ''' negative-num_doc rows also contribute years.
        ''' </summary>
        Public Function GetAnios() As DataTable
            Try
                Dim SqlScms As New Text.StringBuilder
                SqlScms.AppendLine("SELECT ")
                SqlScms.AppendFormat("Year({0}) as Anio ", "FechaPago")
                SqlScms.AppendFormat("From erecibos ")
                SqlScms.AppendFormat("Group By Year({0}) ", "FechaPago")
                SqlScms.AppendFormat("Order By Year({0}) desc", "FechaPago")
                Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlScms.ToString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Loads every comprobante linked to processed, uncancelled receipts paid within the range,
        ''' then builds and stores a QR code for each one through CLS_QRCodeBAL. Returns False when
        ''' none is found and True when the loop finishes. An exception from any item stops the loop
        ''' and propagates; items handled before it are not undone here.
        ''' </summary>
        Public Function CreateQrCodesxDates(FechaInicial As Date, FechaFinal As Date) As Boolean
            ' The dates are formatted as yyyyMMdd HH:mm:ss with the invariant culture and are
            ' placed into the SQL between quotes, which the server reads the same way under any
            ' date settings.
            Dim ListCompInfo As List(Of CLS_ComprobanteInfo) = Me.GetComprobantesInfoList(FechaInicial.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), FechaFinal.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
            ' GetComprobantesInfoList returns Nothing rather than an empty list when no rows
            ' match, so both checks lead to False.
            If ListCompInfo IsNot Nothing AndAlso ListCompInfo.Count > 0 Then
                For Each compInfo As CLS_ComprobanteInfo In ListCompInfo
                    ' A new business object is created for each comprobante, so no state carries
                    ' over between iterations.
                    Dim objQRCodeBAL As New CLS_QRCodeBAL
                    objQRCodeBAL.BuildAndInsertQRCode(compInfo)
                Next
                ' True means at least one comprobante was found and every BuildAndInsertQRCode
                ' call returned without throwing. It says nothing about what each call produced.
                Return True
            Else
                Return False
            End If
        End Function


        ''' <summary>
        ''' Takes dates already formatted as text and places them in quotes inside a BETWEEN, which
        ''' includes both ends. A final value at midnight therefore leaves out later times on that
        ''' day. Grouping by comprobanteid and comprobantebookid gives one entry per comprobante
        ''' even when several receipt lines point to it.
        ''' </summary>
        Private Function GetComprobantesInfoList(ByVal FechaInicial As String, ByVal FechaFinal As String) As List(Of CLS_ComprobanteInfo)
            Try
                Dim SqlScms As String
                SqlScms = "select comprobanteid, comprobantebookid from erecibos where num_doc >0 and procesado = 1 and (iscanceled is  null or iscanceled = 0) and fechapago between '" & FechaInicial & "' and '" & FechaFinal & "' group by comprobanteid, comprobantebookid"

                ' Runs on the instance ConnectionString, which is Nothing when the constructor
                ' found no system connection string.
                Dim Dt As DataTable = SqlHelper.ExecuteDatatable(SqlScms, Me.ConnectionString)
                If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                    Dim List As New List(Of CLS_ComprobanteInfo)
                    For Each Row As DataRow In Dt.Rows
                        ' Each row is expanded into a full comprobante by
                        ' CLS_ComprobanteBAL.GetComprobante, starting from an object that has only
                        ' Id and ComprobanteBookId set. CInt throws on a null id, and that error
                        ' is rethrown below.
                        Dim ComprobanteBAL As New CLS_ComprobanteBAL
                        List.Add(ComprobanteBAL.GetComprobante(New CLS_ComprobanteInfo With {.Id = CInt(Row("comprobanteid")), .ComprobanteBookId = CInt(Row("comprobantebookid"))}))
                    Next
                    Return List
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            ' Reached when the query returned no rows or Nothing.
            Return Nothing
        End Function

        ''' <summary>
        ''' Collects the distinct trimmed values of the RFC column in the order first seen. Returns
        ''' an empty array for Nothing or an empty table. A null RFC becomes an empty string, which
        ''' is kept once. The table must have an RFC column or the indexer throws.
        ''' </summary>
        Public Function GetRFCs(dt As DataTable) As String()
            Dim ArrayRFC As New List(Of String)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                For Each Row As DataRow In dt.Rows
                    ' The trimmed text is both the duplicate test and the stored value, so ' X'
                    ' and 'X' count as one. The comparison is case-sensitive, so 'abc' and 'ABC'
                    ' are both kept.
                    If Not ArrayRFC.Contains(Row("RFC").ToString.Trim) Then
                        ArrayRFC.Add(Row("RFC").ToString.Trim)
                    End If
                Next
            End If
            ' ToArray hands the caller a separate array, detached from the list built here.
            Return ArrayRFC.ToArray
        End Function

        ''' <summary>
        ''' Removes eRecibos rows that have no comprobante and were never processed. It then resets
        ''' the eRecibos folio counter to one above the highest remaining num_doc and corrects the
        ''' bitacora record of each affected batch. Returns True when such rows existed and were
        ''' handled, and False when none matched. Only the delete runs inside the transaction; the
        ''' folio and bitacora updates run afterwards as separate calls.
        ''' </summary>
        Public Function DepurateTable() As Boolean
            Using Scmd As New CLS_SqlCommandWithTransaction(ConnectionString)
                Try
                    Dim Binfo As New CLS_BitacoraInfo
                    Dim BDal As New CLS_BitacoraDAL
                    ' Rows are read before deleting so that their IdBitacora values and per-batch
                    ' counts are still known for the bitacora corrections. This read goes through
                    ' SqlHelper, outside the transaction, and uses the same three conditions as
                    ' the delete.
                    Dim SqlScms As String = "select * from erecibos " & _
                                            " where (comprobanteid is null or comprobanteid = 0) " & _
                                            "and (comprobantebookid is null or comprobantebookid = 0) " & _
                                            "and (procesado is null or procesado = 0)"
                    Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlScms, Me.ConnectionString)
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        Dim SqlDeleted As String = "delete from erecibos " & _
                                            " where (comprobanteid is null or comprobanteid = 0) " & _
                                            "and (comprobantebookid is null or comprobantebookid = 0) " & _
                                            "and (procesado is null or procesado = 0)"
                        ' The delete and the commit are the only statements on the transactional
                        ' command. The command is disposed right after, and the following updates
                        ' go through SqlHelper directly.
                        Scmd.ExecuteNonQuery(SqlDeleted)
                        Scmd.CommitTransaction()
                        Scmd.Dispose()

                        'Actualiza el valor de los folios en la matriz tax.
                        Dim ultimo As Object = " select  max (num_doc) as ultimo from erecibos"
                        ' MAX over an empty table gives NULL, which becomes 0 here. IIf evaluates
                        ' both of its branches, so the scalar query runs twice in every case.
                        ' Example: a remaining maximum of 150 gives 150, and an emptied table
                        ' gives 0.
                        ultimo = IIf(IsDBNull(PROCNASA.DataAccess.SqlHelper.ExecuteScalar(ultimo, Me.ConnectionString)), 0, PROCNASA.DataAccess.SqlHelper.ExecuteScalar(ultimo, Me.ConnectionString))

                        Dim sql As String
                        ' Writes ultimo + 1 as the next folio. + binds tighter than &, so the sum
                        ' is computed before the text is joined. Example: ultimo 150 stores '151',
                        ' and an empty table stores '1'.
                        sql = String.Format("Update dbconf_bloq set fol_act = '" & ultimo + 1 & "' where des_bloq = 'eRecibos'")
                        SqlHelper.ExecuteNonQuery(sql, Me.ConnectionString)

                        ' ToTable(True, "IdBitacora") keeps one row per distinct IdBitacora, so
                        ' each batch record is loaded and updated once.
                        Dim Row() As DataRow = dt.DefaultView.ToTable(True, "IdBitacora").Select
                        For Each Register As DataRow In Row
                            ' The column is read as "Idbitacora"; DataRow column lookup falls back
                            ' to a case-insensitive match, so this finds IdBitacora.
                            Dim IdBitacora As Integer = CInt(Register.Item("Idbitacora"))
                            ' Loads the stored bitacora record so its counters are corrected from
                            ' their current values.
                            Binfo = BDal.GetentityObject(IdBitacora)
                            Dim ArrayRFC As String() = GetRFCs(dt)
                            Dim PagosParciales() As DataRow = dt.Select("Idbitacora = '" & IdBitacora & "'")
                            With Binfo
                                ' NumRecibos is set to the generated count when that count is
                                ' positive and to 0 otherwise. The equality test below then holds
                                ' whenever NumRecinosGenerados is 0 or more (5 gives 5 = 5, and 0
                                ' gives 0 = 0). Only a negative count leaves Completo and HasError
                                ' unchanged.
                                If .NumRecinosGenerados > 0 Then
                                    .NumRecibos = .NumRecinosGenerados
                                Else
                                    .NumRecibos = 0
                                End If
                                ' Subtracts the number of deleted rows that belonged to this
                                ' batch. Example: three matching rows reduce NumRegistros from 10
                                ' to 7.
                                .NumRegistros -= PagosParciales.Length
                                If .NumRecibos = .NumRecinosGenerados Then
                                    .Completo = True
                                    .HasError = False
                                End If
                            End With
                            ' Each batch record is written back on its own call. A failure here
                            ' propagates after the delete has already been committed.
                            BDal.Update(Binfo)
                        Next
                        Return True
                    End If
                Catch ex As Exception
                    ' Any exception in the block goes through RollBackTransaction on the
                    ' transactional command and is then rethrown with its message only.
                    Scmd.RollBackTransaction()
                    Scmd.Dispose()
                    Throw New Exception(ex.Message)
                End Try
            End Using
            ' Reached when the read found no rows to purge or returned Nothing.
            Return False
        End Function


        ''' <summary>
        ''' Maps every live row (Num_doc &gt; 0) of the header table into CLS_ReciboInfo through the
        ''' DataRow overload. Returns Nothing rather than an empty list when nothing matches. The
        ''' exception below is raised when HeaderTableName is empty, which happens when the
        ''' constructor found no connection string or the lookup returned nothing.
        ''' </summary>
        Public Function GetEntityObjects() As List(Of CLS_ReciboInfo)
            Try
                If Not String.IsNullOrWhiteSpace(HeaderTableName) Then
                    Dim List As New List(Of CLS_ReciboInfo)
                    Dim SqlScms As String = String.Format("select * from {0} where Num_doc > 0", HeaderTableName)
                    Dim Dt As DataTable = SqlHelper.ExecuteDatatable(SqlScms, m_ConnectionString)
                    If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                        For Each Row As DataRow In Dt.Rows
                            ' Binds to the DataRow overload because the argument is typed DataRow.
                            List.Add(Me.GetEntityObjects(Row))
                        Next
                        ' The list is returned only when rows were found; otherwise execution
                        ' reaches the Return Nothing below.
                        Return List
                    End If
                Else
                    ' Raised inside the Try, so it is caught and rethrown with the same text.
                    Throw New Exception("No recibi el string de conexion.")
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function


        ''' <summary>
        ''' Copies each column into the matching property only when its value is neither DBNull nor
        ''' blank as text, so empty strings and whitespace leave the property at its default. The
        ''' row must contain every named column, including the extra numeric, observation and
        ''' espirit_ columns; a missing one makes the DataRow indexer throw, and that error is
        ''' rethrown with its message.
        ''' </summary>
        Public Function GetEntityObjects(ByVal Row As DataRow) As CLS_ReciboInfo
            Try
                Dim Z_info As New CLS_ReciboInfo
                With Z_info
                    ' IsDBNull is tested first, so the CStr inside IsValid2Continue never receives
                    ' a null. Each conversion after the Then runs only on a value with visible
                    ' text.
                    If Not IsDBNull(Row("Antiguedad")) AndAlso IsValid2Continue("Antiguedad", Row) Then .Antiguedad = CInt(Row("Antiguedad"))
                    If Not IsDBNull(Row("Banco")) AndAlso IsValid2Continue("Banco", Row) Then .Banco = CStr(Row("Banco"))
                    If Not IsDBNull(Row("Calle")) AndAlso IsValid2Continue("Calle", Row) Then .Calle = CStr(Row("Calle"))
                    If Not IsDBNull(Row("CLABE")) AndAlso IsValid2Continue("CLABE", Row) Then .CLABE = CStr(Row("CLABE"))
                    If Not IsDBNull(Row("Clave")) AndAlso IsValid2Continue("Clave", Row) Then .Clave = CStr(Row("Clave"))
                    If Not IsDBNull(Row("CodigoPostal")) AndAlso IsValid2Continue("CodigoPostal", Row) Then .CodigoPostal = CStr(Row("CodigoPostal"))
                    If Not IsDBNull(Row("Colonia")) AndAlso IsValid2Continue("Colonia", Row) Then .Colonia = CStr(Row("Colonia"))
                    If Not IsDBNull(Row("Concepto")) AndAlso IsValid2Continue("Concepto", Row) Then .Concepto = CStr(Row("Concepto"))
                    If Not IsDBNull(Row("CURP")) AndAlso IsValid2Continue("CURP", Row) Then .CURP = CStr(Row("CURP"))
                    If Not IsDBNull(Row("Departamento")) AndAlso IsValid2Continue("Departamento", Row) Then .Departamento = CStr(Row("Departamento"))
                    If Not IsDBNull(Row("DescuentoIncapacidad")) AndAlso IsValid2Continue("DescuentoIncapacidad", Row) Then .DescuentoIncapacidad = CDec(Row("DescuentoIncapacidad"))
                    If Not IsDBNull(Row("DiasHorasExtra")) AndAlso IsValid2Continue("DiasHorasExtra", Row) Then .DiasHorasExtra = CInt(Row("DiasHorasExtra"))
                    If Not IsDBNull(Row("DiasIncapacidad")) AndAlso IsValid2Continue("DiasIncapacidad", Row) Then .DiasIncapacidad = CDec(Row("DiasIncapacidad"))
                    If Not IsDBNull(Row("Email")) AndAlso IsValid2Continue("Email", Row) Then .Email = CStr(Row("Email"))
                    If Not IsDBNull(Row("Estado")) AndAlso IsValid2Continue("Estado", Row) Then .Estado = CStr(Row("Estado"))
                    If Not IsDBNull(Row("FechaFinalPago")) AndAlso IsValid2Continue("FechaFinalPago", Row) Then .FechaFinalPago = CDate(Row("FechaFinalPago"))
                    If Not IsDBNull(Row("FechaInicialPago")) AndAlso IsValid2Continue("FechaInicialPago", Row) Then .FechaInicialPago = CDate(Row("FechaInicialPago"))
                    If Not IsDBNull(Row("FechaInicioRelLaboral")) AndAlso IsValid2Continue("FechaInicioRelLaboral", Row) Then .FechaInicioRelLaboral = CDate(Row("FechaInicioRelLaboral"))
                    If Not IsDBNull(Row("FechaPago")) AndAlso IsValid2Continue("FechaPago", Row) Then .FechaPago = CDate(Row("FechaPago"))
                    If Not IsDBNull(Row("HorasExtra")) AndAlso IsValid2Continue("HorasExtra", Row) Then .HorasExtra = CInt(Row("HorasExtra"))
                    If Not IsDBNull(Row("ImporteExento")) AndAlso IsValid2Continue("ImporteExento", Row) Then .ImporteExento = CDec(Row("ImporteExento"))
                    If Not IsDBNull(Row("ImporteGravado")) AndAlso IsValid2Continue("ImporteGravado", Row) Then .ImporteGravado = CDec(Row("ImporteGravado"))
                    If Not IsDBNull(Row("ImportePagadoHorasExtra")) AndAlso IsValid2Continue("ImportePagadoHorasExtra", Row) Then .ImportePagadoHorasExtra = CDec(Row("ImportePagadoHorasExtra"))
                    ' CInt rounds to the nearest whole number, sending halves to the even one:
                    ' 16.5 becomes 16 and 17.5 becomes 18. TipodeCambio below goes through the
                    ' same rule.
                    If Not IsDBNull(Row("IVAImporte")) AndAlso IsValid2Continue("IVAImporte", Row) Then .IVAImporte = CInt(Row("IVAImporte"))
                    If Not IsDBNull(Row("Localidad")) AndAlso IsValid2Continue("Localidad", Row) Then .Localidad = CStr(Row("Localidad"))
                    If Not IsDBNull(Row("Moneda")) AndAlso IsValid2Continue("Moneda", Row) Then .Moneda = CStr(Row("Moneda"))
                    If Not IsDBNull(Row("Municipio")) AndAlso IsValid2Continue("Municipio", Row) Then .Municipio = CStr(Row("Municipio"))
                    If Not IsDBNull(Row("NoControl")) AndAlso IsValid2Continue("NoControl", Row) Then .NoControl = CInt(Row("NoControl"))
                    If Not IsDBNull(Row("NoExterior")) AndAlso IsValid2Continue("NoExterior", Row) Then .NoExterior = CStr(Row("NoExterior"))
                    If Not IsDBNull(Row("NoInterior")) AndAlso IsValid2Continue("NoInterior", Row) Then .NoInterior = CInt(Row("NoInterior"))
                    If Not IsDBNull(Row("NumDiasPagados")) AndAlso IsValid2Continue("NumDiasPagados", Row) Then .NumDiasPagados = CDec(Row("NumDiasPagados"))
                    If Not IsDBNull(Row("NumEmpleado")) AndAlso IsValid2Continue("NumEmpleado", Row) Then .NumEmpleado = CStr(Row("NumEmpleado"))
                    If Not IsDBNull(Row("NumSeguridadSocial")) AndAlso IsValid2Continue("NumSeguridadSocial", Row) Then .NumSeguridadSocial = CStr(Row("NumSeguridadSocial"))
                    If Not IsDBNull(Row("Pais")) AndAlso IsValid2Continue("Pais", Row) Then .Pais = CStr(Row("Pais"))
                    If Not IsDBNull(Row("PeriodicidadPago")) AndAlso IsValid2Continue("PeriodicidadPago", Row) Then .PeriodicidadPago = CStr(Row("PeriodicidadPago"))
                    If Not IsDBNull(Row("Puesto")) AndAlso IsValid2Continue("Puesto", Row) Then .Puesto = CStr(Row("Puesto"))
                    If Not IsDBNull(Row("RazonSocial")) AndAlso IsValid2Continue("RazonSocial", Row) Then .RazonSocial = CStr(Row("RazonSocial"))
                    If Not IsDBNull(Row("Referencia")) AndAlso IsValid2Continue("Referencia", Row) Then .Referencia = CStr(Row("Referencia"))
                    If Not IsDBNull(Row("RegistroPatronal")) AndAlso IsValid2Continue("RegistroPatronal", Row) Then .RegistroPatronal = CStr(Row("RegistroPatronal"))
                    If Not IsDBNull(Row("RFC")) AndAlso IsValid2Continue("RFC", Row) Then .RFC = CStr(Row("RFC"))
                    If Not IsDBNull(Row("RiesgoPuesto")) AndAlso IsValid2Continue("RiesgoPuesto", Row) Then .RiesgoPuesto = CStr(Row("RiesgoPuesto"))
                    If Not IsDBNull(Row("SalarioBaseCotApor")) AndAlso IsValid2Continue("SalarioBaseCotApor", Row) Then .SalarioBaseCotApor = CDec(Row("SalarioBaseCotApor"))
                    If Not IsDBNull(Row("SalarioDiarioIntegrado")) AndAlso IsValid2Continue("SalarioDiarioIntegrado", Row) Then .SalarioDiarioIntegrado = CDec(Row("SalarioDiarioIntegrado"))
                    If Not IsDBNull(Row("Serie")) AndAlso IsValid2Continue("Serie", Row) Then .Serie = CStr(Row("Serie"))
                    If Not IsDBNull(Row("Subtotal")) AndAlso IsValid2Continue("Subtotal", Row) Then .Subtotal = CDec(Row("Subtotal"))
                    If Not IsDBNull(Row("Sucursal")) AndAlso IsValid2Continue("Sucursal", Row) Then .Sucursal = CInt(Row("Sucursal"))
                    If Not IsDBNull(Row("TipoContrato")) AndAlso IsValid2Continue("TipoContrato", Row) Then .TipoContrato = CStr(Row("TipoContrato"))
                    If Not IsDBNull(Row("TipodeCambio")) AndAlso IsValid2Continue("TipodeCambio", Row) Then .TipodeCambio = CInt(Row("TipodeCambio"))
                    If Not IsDBNull(Row("TipoHorasExtra")) AndAlso IsValid2Continue("TipoHorasExtra", Row) Then .TipoHorasExtra = CStr(Row("TipoHorasExtra"))
                    If Not IsDBNull(Row("TipoIncapacidad")) AndAlso IsValid2Continue("TipoIncapacidad", Row) Then .TipoIncapacidad = CInt(Row("TipoIncapacidad"))
                    If Not IsDBNull(Row("TipoJornada")) AndAlso IsValid2Continue("TipoJornada", Row) Then .TipoJornada = CStr(Row("TipoJornada"))
                    If Not IsDBNull(Row("TipoMovimiento")) AndAlso IsValid2Continue("TipoMovimiento", Row) Then .TipoMovimiento = CStr(Row("TipoMovimiento"))
                    If Not IsDBNull(Row("TipoPercepcion_Deduccion")) AndAlso IsValid2Continue("TipoPercepcion_Deduccion", Row) Then .TipoPercepcion_Deduccion = CStr(Row("TipoPercepcion_Deduccion"))
                    If Not IsDBNull(Row("TipoRegimen")) AndAlso IsValid2Continue("TipoRegimen", Row) Then .TipoRegimen = CStr(Row("TipoRegimen"))
                    If Not IsDBNull(Row("Total")) AndAlso IsValid2Continue("Total", Row) Then .Total = CDec(Row("Total"))
                    If Not IsDBNull(Row("IdOperation")) AndAlso IsValid2Continue("IdOperation", Row) Then .IdOperation = CInt(Row("IdOperation"))
                    If Not IsDBNull(Row("Folio")) AndAlso IsValid2Continue("Folio", Row) Then .Folio = CStr(Row("Folio"))
                    If Not IsDBNull(Row("Procesado")) AndAlso IsValid2Continue("Procesado", Row) Then .Procesado = CInt(Row("Procesado"))
                    If Not IsDBNull(Row("IdBitacora")) AndAlso IsValid2Continue("IdBitacora", Row) Then .IdBitacora = CInt(Row("IdBitacora"))
                    If Not IsDBNull(Row("ErrorMessage")) AndAlso IsValid2Continue("ErrorMessage", Row) Then .ErrorMessage = CStr(Row("ErrorMessage"))
                    If Not IsDBNull(Row("MetodoPago")) AndAlso IsValid2Continue("MetodoPago", Row) Then .MetodoPago = CStr(Row("MetodoPago"))
                    If Not IsDBNull(Row("CondicionesDePago")) AndAlso IsValid2Continue("CondicionesDePago", Row) Then .CondicionesDePago = CStr(Row("CondicionesDePago"))
                    If Not IsDBNull(Row("FormaPago")) AndAlso IsValid2Continue("FormaPago", Row) Then .FormaPago = CStr(Row("FormaPago"))
                    If Not IsDBNull(Row("ClaveNomina")) AndAlso IsValid2Continue("ClaveNomina", Row) Then .ClaveNomina = CStr(Row("ClaveNomina"))
                    If Not IsDBNull(Row("ConceptoPago")) AndAlso IsValid2Continue("ConceptoPago", Row) Then .ConceptoPago = CStr(Row("ConceptoPago"))
                    If Not IsDBNull(Row("ComprobanteId")) AndAlso IsValid2Continue("ComprobanteId", Row) Then .ComprobanteId = CInt(Row("ComprobanteId"))
                    If Not IsDBNull(Row("ComprobanteBookId")) AndAlso IsValid2Continue("ComprobanteBookId", Row) Then .ComprobanteBookId = CInt(Row("ComprobanteBookId"))
                    ' CBool accepts the Boolean from a bit column and also accepts numbers, where
                    ' any non-zero value gives True. Insert and Update store these flags back as 1
                    ' or 0.
                    If Not IsDBNull(Row("IsCanceled")) AndAlso IsValid2Continue("IsCanceled", Row) Then .IsCanceled = CBool(Row("IsCanceled"))
                    If Not IsDBNull(Row("Series_Folios")) AndAlso IsValid2Continue("Series_Folios", Row) Then .Series_Folios = CStr(Row("Series_Folios"))
                    If Not IsDBNull(Row("IsInGuardata")) AndAlso IsValid2Continue("IsInGuardata", Row) Then .IsInGuardata = CBool(Row("IsInGuardata"))

                    If Not IsDBNull(Row("EncExtraNumerico1")) AndAlso IsValid2Continue("EncExtraNumerico1", Row) Then .EncExtraNumerico1 = CDbl(Row("EncExtraNumerico1"))
                    If Not IsDBNull(Row("EncExtraNumerico2")) AndAlso IsValid2Continue("EncExtraNumerico2", Row) Then .EncExtraNumerico2 = CDbl(Row("EncExtraNumerico2"))
                    If Not IsDBNull(Row("EncExtraNumerico3")) AndAlso IsValid2Continue("EncExtraNumerico3", Row) Then .EncExtraNumerico3 = CDbl(Row("EncExtraNumerico3"))
                    If Not IsDBNull(Row("EncExtraNumerico4")) AndAlso IsValid2Continue("EncExtraNumerico4", Row) Then .EncExtraNumerico4 = CDbl(Row("EncExtraNumerico4"))
                    If Not IsDBNull(Row("EncExtraNumerico5")) AndAlso IsValid2Continue("EncExtraNumerico5", Row) Then .EncExtraNumerico5 = CDbl(Row("EncExtraNumerico5"))
                    If Not IsDBNull(Row("EncExtraNumerico6")) AndAlso IsValid2Continue("EncExtraNumerico6", Row) Then .EncExtraNumerico6 = CDbl(Row("EncExtraNumerico6"))
                    If Not IsDBNull(Row("EncExtraNumerico7")) AndAlso IsValid2Continue("EncExtraNumerico7", Row) Then .EncExtraNumerico7 = CDbl(Row("EncExtraNumerico7"))
                    If Not IsDBNull(Row("EncExtraNumerico8")) AndAlso IsValid2Continue("EncExtraNumerico8", Row) Then .EncExtraNumerico8 = CDbl(Row("EncExtraNumerico8"))
                    If Not IsDBNull(Row("EncExtraNumerico9")) AndAlso IsValid2Continue("EncExtraNumerico9", Row) Then .EncExtraNumerico9 = CDbl(Row("EncExtraNumerico9"))
                    If Not IsDBNull(Row("EncExtraNumerico10")) AndAlso IsValid2Continue("EncExtraNumerico10", Row) Then .EncExtraNumerico10 = CDbl(Row("EncExtraNumerico10"))

                    If Not IsDBNull(Row("DetExtraNumerico1")) AndAlso IsValid2Continue("DetExtraNumerico1", Row) Then .DetExtraNumerico1 = CDbl(Row("DetExtraNumerico1"))
                    If Not IsDBNull(Row("DetExtraNumerico2")) AndAlso IsValid2Continue("DetExtraNumerico2", Row) Then .DetExtraNumerico2 = CDbl(Row("DetExtraNumerico2"))
                    If Not IsDBNull(Row("DetExtraNumerico3")) AndAlso IsValid2Continue("DetExtraNumerico3", Row) Then .DetExtraNumerico3 = CDbl(Row("DetExtraNumerico3"))
                    If Not IsDBNull(Row("DetExtraNumerico4")) AndAlso IsValid2Continue("DetExtraNumerico4", Row) Then .DetExtraNumerico4 = CStr(Row("DetExtraNumerico4"))
                    If Not IsDBNull(Row("DetExtraNumerico5")) AndAlso IsValid2Continue("DetExtraNumerico5", Row) Then .DetExtraNumerico5 = CDbl(Row("DetExtraNumerico5"))
                    If Not IsDBNull(Row("DetExtraNumerico6")) AndAlso IsValid2Continue("DetExtraNumerico6", Row) Then .DetExtraNumerico6 = CDbl(Row("DetExtraNumerico6"))
                    If Not IsDBNull(Row("DetExtraNumerico7")) AndAlso IsValid2Continue("DetExtraNumerico7", Row) Then .DetExtraNumerico7 = CDbl(Row("DetExtraNumerico7"))
                    If Not IsDBNull(Row("DetExtraNumerico8")) AndAlso IsValid2Continue("DetExtraNumerico8", Row) Then .DetExtraNumerico8 = CDbl(Row("DetExtraNumerico8"))
                    If Not IsDBNull(Row("DetExtraNumerico9")) AndAlso IsValid2Continue("DetExtraNumerico9", Row) Then .DetExtraNumerico9 = CStr(Row("DetExtraNumerico9"))
                    If Not IsDBNull(Row("DetExtraNumerico10")) AndAlso IsValid2Continue("DetExtraNumerico10", Row) Then .DetExtraNumerico10 = CDbl(Row("DetExtraNumerico10"))

                    If Not IsDBNull(Row("EncObservaciones1")) AndAlso IsValid2Continue("EncObservaciones1", Row) Then .EncObservaciones1 = CStr(Row("EncObservaciones1"))
                    If Not IsDBNull(Row("EncObservaciones2")) AndAlso IsValid2Continue("EncObservaciones2", Row) Then .EncObservaciones2 = CStr(Row("EncObservaciones2"))
                    If Not IsDBNull(Row("EncObservaciones3")) AndAlso IsValid2Continue("EncObservaciones3", Row) Then .EncObservaciones3 = CStr(Row("EncObservaciones3"))
                    If Not IsDBNull(Row("EncObservaciones4")) AndAlso IsValid2Continue("EncObservaciones4", Row) Then .EncObservaciones4 = CStr(Row("EncObservaciones4"))
                    If Not IsDBNull(Row("EncObservaciones5")) AndAlso IsValid2Continue("EncObservaciones5", Row) Then .EncObservaciones5 = CStr(Row("EncObservaciones5"))
                    If Not IsDBNull(Row("EncObservaciones6")) AndAlso IsValid2Continue("EncObservaciones6", Row) Then .EncObservaciones6 = CStr(Row("EncObservaciones6"))
                    If Not IsDBNull(Row("EncObservaciones7")) AndAlso IsValid2Continue("EncObservaciones7", Row) Then .EncObservaciones7 = CStr(Row("EncObservaciones7"))
                    If Not IsDBNull(Row("EncObservaciones8")) AndAlso IsValid2Continue("EncObservaciones8", Row) Then .EncObservaciones8 = CStr(Row("EncObservaciones8"))
                    If Not IsDBNull(Row("EncObservaciones9")) AndAlso IsValid2Continue("EncObservaciones9", Row) Then .EncObservaciones9 = CStr(Row("EncObservaciones9"))
                    If Not IsDBNull(Row("EncObservaciones10")) AndAlso IsValid2Continue("EncObservaciones10", Row) Then .EncObservaciones10 = CStr(Row("EncObservaciones10"))

                    If Not IsDBNull(Row("DetObservaciones1")) AndAlso IsValid2Continue("DetObservaciones1", Row) Then .DetObservaciones1 = CStr(Row("DetObservaciones1"))
                    If Not IsDBNull(Row("DetObservaciones2")) AndAlso IsValid2Continue("DetObservaciones2", Row) Then .DetObservaciones2 = CStr(Row("DetObservaciones2"))
                    If Not IsDBNull(Row("DetObservaciones3")) AndAlso IsValid2Continue("DetObservaciones3", Row) Then .DetObservaciones3 = CStr(Row("DetObservaciones3"))
                    If Not IsDBNull(Row("DetObservaciones4")) AndAlso IsValid2Continue("DetObservaciones4", Row) Then .DetObservaciones4 = CStr(Row("DetObservaciones4"))
                    If Not IsDBNull(Row("DetObservaciones5")) AndAlso IsValid2Continue("DetObservaciones5", Row) Then .DetObservaciones5 = CStr(Row("DetObservaciones5"))
                    If Not IsDBNull(Row("DetObservaciones6")) AndAlso IsValid2Continue("DetObservaciones6", Row) Then .DetObservaciones6 = CStr(Row("DetObservaciones6"))
                    If Not IsDBNull(Row("DetObservaciones7")) AndAlso IsValid2Continue("DetObservaciones7", Row) Then .DetObservaciones7 = CStr(Row("DetObservaciones7"))
                    If Not IsDBNull(Row("DetObservaciones8")) AndAlso IsValid2Continue("DetObservaciones8", Row) Then .DetObservaciones8 = CStr(Row("DetObservaciones8"))
                    If Not IsDBNull(Row("DetObservaciones9")) AndAlso IsValid2Continue("DetObservaciones9", Row) Then .DetObservaciones9 = CStr(Row("DetObservaciones9"))
                    If Not IsDBNull(Row("DetObservaciones10")) AndAlso IsValid2Continue("DetObservaciones10", Row) Then .DetObservaciones10 = CStr(Row("DetObservaciones10"))

                    ' The espirit_ columns are copied as text, and Insert and Update write them
                    ' back under the same names.
                    If Not IsDBNull(Row("espirit_empresa")) AndAlso IsValid2Continue("espirit_empresa", Row) Then .espirit_empresa = CStr(Row("espirit_empresa"))
                    If Not IsDBNull(Row("espirit_sucursal")) AndAlso IsValid2Continue("espirit_sucursal", Row) Then .espirit_sucursal = CStr(Row("espirit_sucursal"))
                    If Not IsDBNull(Row("espirit_tiponomina")) AndAlso IsValid2Continue("espirit_tiponomina", Row) Then .espirit_tiponomina = CStr(Row("espirit_tiponomina"))
                    If Not IsDBNull(Row("espirit_periodo")) AndAlso IsValid2Continue("espirit_periodo", Row) Then .espirit_periodo = CStr(Row("espirit_periodo"))
                End With
                ' The object is returned even when no column had a value; its properties then keep
                ' their defaults.
                Return Z_info
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the live rows of one bitacora batch as CLS_ReciboInfo objects, or Nothing when
        ''' the batch has none. Calls with an Integer argument bind here. The Object overload below
        ''' runs the same query and returns the raw DataTable; it is chosen only when the argument
        ''' is typed Object.
        ''' </summary>
        Public Function GetEntityObjects(ByVal IdBitacora As Integer) As List(Of CLS_ReciboInfo)
            Try
                If Not String.IsNullOrWhiteSpace(HeaderTableName) Then
                    ' IdBitacora is an Integer, so formatting it into the statement gives a plain
                    ' number.
                    Dim SqlScms As String = String.Format("Select * from {0} where IdBitacora = {1} and num_doc >0", HeaderTableName, IdBitacora)
                    Dim Dt As DataTable = SqlHelper.ExecuteDatatable(SqlScms, m_ConnectionString)
                    If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                        Dim list As New List(Of CLS_ReciboInfo)
                        For Each Row As DataRow In Dt.Rows
                            list.Add(GetEntityObjects(Row))
                        Next
                        Return list
                    End If
                Else
                    Throw New Exception("No recibi el el string de conexion")
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            ' Returned when the batch has no live rows.
            Return Nothing
        End Function

        ''' <summary>
        ''' Same query as the Integer overload, but returns the DataTable itself. The value is
        ''' inserted through String.Format, so a string argument must already be a number that the
        ''' server accepts.
        ''' </summary>
        Public Function GetEntityObjects(ByVal IdBitacora As Object) As DataTable
            Try
                If Not String.IsNullOrWhiteSpace(HeaderTableName) Then
                    Dim SqlScms As String = String.Format("Select * from {0} where IdBitacora = {1} and num_doc >0", HeaderTableName, IdBitacora)
                    Dim Dt As DataTable = SqlHelper.ExecuteDatatable(SqlScms, m_ConnectionString)
                    If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                        ' An empty result returns Nothing instead of the empty table.
                        Return Dt
                    End If
                Else
                    Throw New Exception("No recibi el el string de conexion")
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds one CLS_FieldValues entry per column, pairing the column name with the property
        ''' value and, for numbers and dates, a FieldType. It then hands the list to
        ''' Functions.InsertinBook for the header table and returns its record count. Returns 0 when
        ''' the info is Nothing or HeaderTableName is empty. Entries without a FieldType use the
        ''' two-argument constructor's default.
        ''' </summary>
        Public Function Insert(ByVal m_ReciboInfo As CLS_ReciboInfo) As Integer
            Dim Records As Integer = 0
            Try
                If m_ReciboInfo IsNot Nothing Then
                    With m_ReciboInfo

                        Dim L_FV As New List(Of CLS_FieldValues)
                        L_FV.Add(New CLS_FieldValues("Antiguedad", .Antiguedad, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Banco", .Banco, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Calle", .Calle))
                        L_FV.Add(New CLS_FieldValues("CLABE", .CLABE))
                        L_FV.Add(New CLS_FieldValues("Clave", .Clave))
                        L_FV.Add(New CLS_FieldValues("CodigoPostal", .CodigoPostal))
                        L_FV.Add(New CLS_FieldValues("Colonia", .Colonia))
                        L_FV.Add(New CLS_FieldValues("Concepto", .Concepto))
                        L_FV.Add(New CLS_FieldValues("CURP", .CURP))
                        L_FV.Add(New CLS_FieldValues("Departamento", .Departamento))
                        L_FV.Add(New CLS_FieldValues("DescuentoIncapacidad", .DescuentoIncapacidad, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DiasHorasExtra", .DiasHorasExtra, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DiasIncapacidad", .DiasIncapacidad, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Email", .Email))
                        L_FV.Add(New CLS_FieldValues("Estado", .Estado))
                        L_FV.Add(New CLS_FieldValues("FechaFinalPago", .FechaFinalPago, FieldType.DateType))
                        L_FV.Add(New CLS_FieldValues("FechaInicialPago", .FechaInicialPago, FieldType.DateType))
                        L_FV.Add(New CLS_FieldValues("FechaInicioRelLaboral", .FechaInicioRelLaboral, FieldType.DateType))
                        L_FV.Add(New CLS_FieldValues("FechaPago", .FechaPago, FieldType.DateType))
                        L_FV.Add(New CLS_FieldValues("HorasExtra", .HorasExtra, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("ImporteExento", .ImporteExento, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("ImporteGravado", .ImporteGravado, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("ImportePagadoHorasExtra", .ImportePagadoHorasExtra, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("IVAImporte", .IVAImporte, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Localidad", .Localidad))
                        L_FV.Add(New CLS_FieldValues("Moneda", .Moneda))
                        L_FV.Add(New CLS_FieldValues("Municipio", .Municipio))
                        L_FV.Add(New CLS_FieldValues("NoControl", .NoControl))
                        L_FV.Add(New CLS_FieldValues("NoExterior", .NoExterior))
                        L_FV.Add(New CLS_FieldValues("NoInterior", .NoInterior))
                        L_FV.Add(New CLS_FieldValues("NumDiasPagados", .NumDiasPagados, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("NumEmpleado", .NumEmpleado))
                        L_FV.Add(New CLS_FieldValues("NumSeguridadSocial", .NumSeguridadSocial))
                        L_FV.Add(New CLS_FieldValues("Pais", .Pais))
                        L_FV.Add(New CLS_FieldValues("PeriodicidadPago", .PeriodicidadPago))
                        L_FV.Add(New CLS_FieldValues("Puesto", .Puesto))
                        L_FV.Add(New CLS_FieldValues("RazonSocial", .RazonSocial))
                        L_FV.Add(New CLS_FieldValues("Referencia", .Referencia))
                        L_FV.Add(New CLS_FieldValues("RegistroPatronal", .RegistroPatronal))
                        L_FV.Add(New CLS_FieldValues("RFC", .RFC))
                        L_FV.Add(New CLS_FieldValues("RiesgoPuesto", .RiesgoPuesto, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("SalarioBaseCotApor", .SalarioBaseCotApor, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("SalarioDiarioIntegrado", .SalarioDiarioIntegrado, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Serie", .Serie))
                        L_FV.Add(New CLS_FieldValues("Subtotal", .Subtotal, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Sucursal", .Sucursal, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("TipoContrato", .TipoContrato))
                        L_FV.Add(New CLS_FieldValues("TipodeCambio", .TipodeCambio))
                        L_FV.Add(New CLS_FieldValues("TipoHorasExtra", .TipoHorasExtra))
                        L_FV.Add(New CLS_FieldValues("TipoIncapacidad", .TipoIncapacidad, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("TipoJornada", .TipoJornada))
                        L_FV.Add(New CLS_FieldValues("TipoMovimiento", .TipoMovimiento))
                        L_FV.Add(New CLS_FieldValues("TipoPercepcion_Deduccion", .TipoPercepcion_Deduccion))
                        L_FV.Add(New CLS_FieldValues("TipoRegimen", .TipoRegimen, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Total", .Total, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Folio", .Folio))
                        L_FV.Add(New CLS_FieldValues("IdOperation", .IdOperation, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Procesado", .Procesado, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("IdBitacora", .IdBitacora, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("ErrorMessage", .ErrorMessage))
                        L_FV.Add(New CLS_FieldValues("MetodoPago", .MetodoPago))
                        L_FV.Add(New CLS_FieldValues("CondicionesDePago", .CondicionesDePago))
                        L_FV.Add(New CLS_FieldValues("FormaPago", .FormaPago))
                        L_FV.Add(New CLS_FieldValues("ClaveNomina", .ClaveNomina))
                        L_FV.Add(New CLS_FieldValues("ConceptoPago", .ConceptoPago))
                        ' ComprobanteId is written here. Update(info) leaves it out, so only
                        ' Insert and Update(ComprobanteId, ...) set that column.
                        L_FV.Add(New CLS_FieldValues("ComprobanteId", .ComprobanteId, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("ComprobanteBookId", .ComprobanteBookId, FieldType.NumericType))
                        ' Booleans are stored as 1 or 0 through IIf, and GetEntityObjects turns
                        ' them back with CBool. IsInGuardata two lines below follows the same
                        ' rule.
                        L_FV.Add(New CLS_FieldValues("IsCanceled", IIf(.IsCanceled, 1, 0), FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Series_Folios", .Series_Folios))
                        L_FV.Add(New CLS_FieldValues("IsInGuardata", IIf(.IsInGuardata, 1, 0), FieldType.NumericType))

                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico1", .EncExtraNumerico1, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico2", .EncExtraNumerico2, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico3", .EncExtraNumerico3, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico4", .EncExtraNumerico4, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico5", .EncExtraNumerico5, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico6", .EncExtraNumerico6, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico7", .EncExtraNumerico7, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico8", .EncExtraNumerico8, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico9", .EncExtraNumerico9, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico10", .EncExtraNumerico10, FieldType.NumericType))

                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico1", .DetExtraNumerico1, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico2", .DetExtraNumerico2, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico3", .DetExtraNumerico3, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico4", .DetExtraNumerico4, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico5", .DetExtraNumerico5, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico6", .DetExtraNumerico6, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico7", .DetExtraNumerico7, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico8", .DetExtraNumerico8, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico9", .DetExtraNumerico9, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico10", .DetExtraNumerico10, FieldType.NumericType))

                        L_FV.Add(New CLS_FieldValues("EncObservaciones1", .EncObservaciones1))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones2", .EncObservaciones2))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones3", .EncObservaciones3))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones4", .EncObservaciones4))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones5", .EncObservaciones5))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones6", .EncObservaciones6))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones7", .EncObservaciones7))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones8", .EncObservaciones8))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones9", .EncObservaciones9))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones10", .EncObservaciones10))

                        L_FV.Add(New CLS_FieldValues("DetObservaciones1", .DetObservaciones1))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones2", .DetObservaciones2))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones3", .DetObservaciones3))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones4", .DetObservaciones4))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones5", .DetObservaciones5))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones6", .DetObservaciones6))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones7", .DetObservaciones7))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones8", .DetObservaciones8))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones9", .DetObservaciones9))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones10", .DetObservaciones10))

                        L_FV.Add(New CLS_FieldValues("espirit_empresa", .espirit_empresa))
                        L_FV.Add(New CLS_FieldValues("espirit_sucursal", .espirit_sucursal))
                        L_FV.Add(New CLS_FieldValues("espirit_tiponomina", .espirit_tiponomina))
                        L_FV.Add(New CLS_FieldValues("espirit_periodo", .espirit_periodo))
                        ' With an empty HeaderTableName nothing is written, and the method falls
                        ' through to return 0.
                        If Not String.IsNullOrWhiteSpace(HeaderTableName) Then
                            ' The third argument is Nothing. The count from InsertinBook is
                            ' returned to the caller unchanged.
                            Records = Functions.InsertinBook(HeaderTableName, L_FV, Nothing, ConnectionString)
                            Return Records
                        End If
                    End With
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Records
        End Function

        ''' <summary>
        ''' Uses the same column list as Insert, except that ComprobanteId is absent, so an update
        ''' leaves that column as stored. NoControl is tagged NumericType here. The row is chosen by
        ''' m_ReciboInfo.Id through Functions.UpdateinBook on the header table. Returns 0 for
        ''' Nothing input or an empty HeaderTableName.
        ''' </summary>
        Public Function Update(ByVal m_ReciboInfo As CLS_ReciboInfo) As Integer
            Dim Records As Integer = 0
            Try

                If m_ReciboInfo IsNot Nothing Then
                    With m_ReciboInfo

                        Dim L_FV As New List(Of CLS_FieldValues)
                        L_FV.Add(New CLS_FieldValues("Antiguedad", .Antiguedad, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Banco", .Banco, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Calle", .Calle))
                        L_FV.Add(New CLS_FieldValues("CLABE", .CLABE))
                        L_FV.Add(New CLS_FieldValues("Clave", .Clave))
                        L_FV.Add(New CLS_FieldValues("CodigoPostal", .CodigoPostal))
                        L_FV.Add(New CLS_FieldValues("Colonia", .Colonia))
                        L_FV.Add(New CLS_FieldValues("Concepto", .Concepto))
                        L_FV.Add(New CLS_FieldValues("CURP", .CURP))
                        L_FV.Add(New CLS_FieldValues("Departamento", .Departamento))
                        L_FV.Add(New CLS_FieldValues("DescuentoIncapacidad", .DescuentoIncapacidad, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DiasHorasExtra", .DiasHorasExtra, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DiasIncapacidad", .DiasIncapacidad, FieldType.NumericType))

                        L_FV.Add(New CLS_FieldValues("Email", .Email))
                        L_FV.Add(New CLS_FieldValues("Estado", .Estado))
                        L_FV.Add(New CLS_FieldValues("FechaFinalPago", .FechaFinalPago, FieldType.DateType))
                        L_FV.Add(New CLS_FieldValues("FechaInicialPago", .FechaInicialPago, FieldType.DateType))
                        L_FV.Add(New CLS_FieldValues("FechaInicioRelLaboral", .FechaInicioRelLaboral, FieldType.DateType))
                        L_FV.Add(New CLS_FieldValues("FechaPago", .FechaPago, FieldType.DateType))
                        L_FV.Add(New CLS_FieldValues("HorasExtra", .HorasExtra, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("ImporteExento", .ImporteExento, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("ImporteGravado", .ImporteGravado, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("ImportePagadoHorasExtra", .ImportePagadoHorasExtra, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("IVAImporte", .IVAImporte, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Localidad", .Localidad))
                        L_FV.Add(New CLS_FieldValues("Moneda", .Moneda))
                        L_FV.Add(New CLS_FieldValues("Municipio", .Municipio))
                        L_FV.Add(New CLS_FieldValues("NoControl", .NoControl, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("NoExterior", .NoExterior))
                        L_FV.Add(New CLS_FieldValues("NoInterior", .NoInterior))
                        L_FV.Add(New CLS_FieldValues("NumDiasPagados", .NumDiasPagados, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("NumEmpleado", .NumEmpleado))
                        L_FV.Add(New CLS_FieldValues("NumSeguridadSocial", .NumSeguridadSocial))
                        L_FV.Add(New CLS_FieldValues("Pais", .Pais))
                        L_FV.Add(New CLS_FieldValues("PeriodicidadPago", .PeriodicidadPago))
                        L_FV.Add(New CLS_FieldValues("Puesto", .Puesto))
                        L_FV.Add(New CLS_FieldValues("RazonSocial", .RazonSocial))
                        L_FV.Add(New CLS_FieldValues("Referencia", .Referencia))
                        L_FV.Add(New CLS_FieldValues("RegistroPatronal", .RegistroPatronal))
                        L_FV.Add(New CLS_FieldValues("RFC", .RFC))
                        L_FV.Add(New CLS_FieldValues("RiesgoPuesto", .RiesgoPuesto, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("SalarioBaseCotApor", .SalarioBaseCotApor, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("SalarioDiarioIntegrado", .SalarioDiarioIntegrado, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Serie", .Serie))
                        L_FV.Add(New CLS_FieldValues("Subtotal", .Subtotal, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Sucursal", .Sucursal, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("TipoContrato", .TipoContrato))
                        L_FV.Add(New CLS_FieldValues("TipodeCambio", .TipodeCambio))
                        L_FV.Add(New CLS_FieldValues("TipoHorasExtra", .TipoHorasExtra))
                        L_FV.Add(New CLS_FieldValues("TipoIncapacidad", .TipoIncapacidad, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("TipoJornada", .TipoJornada))
                        L_FV.Add(New CLS_FieldValues("TipoMovimiento", .TipoMovimiento))
                        L_FV.Add(New CLS_FieldValues("TipoPercepcion_Deduccion", .TipoPercepcion_Deduccion))
                        L_FV.Add(New CLS_FieldValues("TipoRegimen", .TipoRegimen, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Total", .Total, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Folio", .Folio))
                        L_FV.Add(New CLS_FieldValues("IdOperation", .IdOperation, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Procesado", .Procesado, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("IdBitacora", .IdBitacora, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("ErrorMessage", .ErrorMessage))
                        L_FV.Add(New CLS_FieldValues("MetodoPago", .MetodoPago))
                        L_FV.Add(New CLS_FieldValues("CondicionesDePago", .CondicionesDePago))
                        L_FV.Add(New CLS_FieldValues("FormaPago", .FormaPago))
                        L_FV.Add(New CLS_FieldValues("ClaveNomina", .ClaveNomina))
                        L_FV.Add(New CLS_FieldValues("ConceptoPago", .ConceptoPago))
                        L_FV.Add(New CLS_FieldValues("ComprobanteBookId", .ComprobanteBookId, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("IsCanceled", IIf(.IsCanceled, 1, 0), FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("Series_Folios", .Series_Folios))
                        L_FV.Add(New CLS_FieldValues("IsInGuardata", IIf(.IsInGuardata, 1, 0), FieldType.NumericType))

                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico1", .EncExtraNumerico1, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico2", .EncExtraNumerico2, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico3", .EncExtraNumerico3, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico4", .EncExtraNumerico4, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico5", .EncExtraNumerico5, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico6", .EncExtraNumerico6, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico7", .EncExtraNumerico7, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico8", .EncExtraNumerico8, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico9", .EncExtraNumerico9, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("EncExtraNumerico10", .EncExtraNumerico10, FieldType.NumericType))

                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico1", .DetExtraNumerico1, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico2", .DetExtraNumerico2, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico3", .DetExtraNumerico3, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico4", .DetExtraNumerico4, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico5", .DetExtraNumerico5, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico6", .DetExtraNumerico6, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico7", .DetExtraNumerico7, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico8", .DetExtraNumerico8, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico9", .DetExtraNumerico9, FieldType.NumericType))
                        L_FV.Add(New CLS_FieldValues("DetExtraNumerico10", .DetExtraNumerico10, FieldType.NumericType))

                        L_FV.Add(New CLS_FieldValues("EncObservaciones1", .EncObservaciones1))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones2", .EncObservaciones2))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones3", .EncObservaciones3))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones4", .EncObservaciones4))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones5", .EncObservaciones5))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones6", .EncObservaciones6))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones7", .EncObservaciones7))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones8", .EncObservaciones8))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones9", .EncObservaciones9))
                        L_FV.Add(New CLS_FieldValues("EncObservaciones10", .EncObservaciones10))

                        L_FV.Add(New CLS_FieldValues("DetObservaciones1", .DetObservaciones1))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones2", .DetObservaciones2))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones3", .DetObservaciones3))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones4", .DetObservaciones4))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones5", .DetObservaciones5))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones6", .DetObservaciones6))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones7", .DetObservaciones7))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones8", .DetObservaciones8))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones9", .DetObservaciones9))
                        L_FV.Add(New CLS_FieldValues("DetObservaciones10", .DetObservaciones10))

                        L_FV.Add(New CLS_FieldValues("espirit_empresa", .espirit_empresa))
                        L_FV.Add(New CLS_FieldValues("espirit_sucursal", .espirit_sucursal))
                        L_FV.Add(New CLS_FieldValues("espirit_tiponomina", .espirit_tiponomina))
                        L_FV.Add(New CLS_FieldValues("espirit_periodo", .espirit_periodo))
                        If Not String.IsNullOrWhiteSpace(HeaderTableName) Then
                            ' m_ReciboInfo.Id is the key handed to UpdateinBook. The record count
                            ' it returns goes straight back to the caller.
                            Records = Functions.UpdateinBook(HeaderTableName, L_FV, Nothing, m_ReciboInfo.Id, m_ConnectionString)
                            Return Records
                        End If
                    End With
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Records
        End Function

        ''' <summary>
        ''' Marks a set of receipts as processed. For every num_doc in the comma-separated Num_Docs
        ''' it sets Procesado 1, ErrorMessage 'OK', the comprobante pair, and the series and folio
        ''' texts. GetImpuestos, GetComprobantesInfoList and GETComprobantesRecibonet filter on
        ''' these values. Text values have single quotes doubled, and Nothing becomes an empty
        ''' string.
        ''' </summary>
        Public Function Update(ByVal ComprobanteId As Integer, ByVal ComprobanteBookId As Integer, Num_Docs As String, Series_Folios As String, Serie As String, Folio As String) As Integer
            Try
                Dim SqlScms As String
                SqlScms = String.Format("Update eRecibos set Procesado = 1, ComprobanteId = {0}, ComprobanteBookId = {1}, ErrorMessage = 'OK', Series_Folios = '{2}', Serie = '{3}', ", ComprobanteId, ComprobanteBookId, If(Series_Folios, "").Replace("'", "''"), If(Serie, "").Replace("'", "''")) & _
                          String.Format(" Folio = '{0}' Where num_doc in ({1}) ; Select @@RowCount ", If(Folio, "").Replace("'", "''"), ToNumericList(Num_Docs))
                ' The trailing SELECT @@RowCount makes ExecuteScalar return the number of changed
                ' rows. Example: Num_Docs '12, 15' becomes IN (12,15), and if both rows exist, 2
                ' is returned. A non-integer item makes ToNumericList throw before anything is
                ' sent.
                Dim Records As Integer = SqlHelper.ExecuteScalar(SqlScms, ConnectionString)
                Return Records
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Stores an error text on each listed receipt without touching Procesado or the
        ''' comprobante fields, and returns the number of changed rows. Single quotes are removed
        ''' from the message rather than doubled, so "can't" is stored as "cant".
        ''' </summary>
        Public Function Update(ByVal ErrorMessage As String, ByVal Num_Docs As String) As Integer
            Try
                ' A Nothing message throws NullReferenceException at Contains, and that error is
                ' rethrown as a plain Exception.
                If ErrorMessage.Contains("'") Then ErrorMessage = ErrorMessage.Replace("'", "")
                Dim SqlScms As String = String.Format("Update eRecibos set ErrorMessage = '{0}'", ErrorMessage) & _
                                        String.Format("Where Num_Doc in ({0}) ; Select @@RowCount ", ToNumericList(Num_Docs))
                ' Example: Num_Docs '5,6' with both rows present returns 2.
                Dim Records As Integer = SqlHelper.ExecuteScalar(SqlScms, ConnectionString)
                Return Records
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Marks the live rows of one comprobante and RFC as cancelled, sets IsCancelledInGuardata,
        ''' and blanks ClaveNomina so ClaveNominaExists no longer finds that key. Unlike the
        ''' neighbouring methods it swallows exceptions, so 0 means either no matching rows or a
        ''' failed statement.
        ''' </summary>
        Public Function SetCancelledRecibo(ByVal ComprobanteId As Integer, ByVal ComprobanteBookId As Integer, ByVal RFC As String) As Integer
            Try
                Dim SqlScms As String
                SqlScms = String.Format("Update eRecibos Set IsCanceled = 1, ClaveNomina = '', IsCancelledInGuardata = 1 where ComprobanteId = {0} and ComprobanteBookId = {1} and RFC = '{2}' and num_Doc >0 select @@RowCount", ComprobanteId, ComprobanteBookId, If(RFC, "").Replace("'", "''"))
                ' The appended SELECT @@RowCount is the scalar returned. The RFC must match
                ' exactly, and Nothing matches only rows whose RFC is an empty string.
                Dim Records As Integer = SqlHelper.ExecuteScalar(SqlScms, ConnectionString)
                Return Records
            Catch ex As Exception
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Sets IsInGuardata to 1 on every live row of one comprobante and returns how many rows
        ''' changed. GetRecibosGenerated shows this flag as EnGuardata.
        ''' </summary>
        Public Function SetIsInGuardata(ByVal ComprobanteId As Integer, ByVal ComprobanteBookId As Integer) As Integer
            Try
                Dim SqlScms As String
                SqlScms = String.Format("Update eRecibos Set IsInGuardata = 1 where ComprobanteId = {0} and ComprobanteBookId = {1} and num_Doc >0 select @@RowCount", ComprobanteId, ComprobanteBookId)
                Dim Records As Integer = SqlHelper.ExecuteScalar(SqlScms, ConnectionString)
                Return Records
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Replaces Email on every live row of one comprobante, so all receipt lines of that
        ''' comprobante share the new address. Nothing is stored as an empty string.
        ''' </summary>
        Public Function UpdateEmail(ByVal ComprobanteId As Integer, ByVal ComprobanteBookId As Integer, Email As String) As Integer
            Try
                Dim SqlScms As String
                SqlScms = String.Format("Update eRecibos Set Email = '{0}' where ComprobanteId = {1} and ComprobanteBookId = {2} and num_Doc >0 select @@RowCount", If(Email, "").Replace("'", "''"), ComprobanteId, ComprobanteBookId)
                Dim Records As Integer = SqlHelper.ExecuteScalar(SqlScms, ConnectionString)
                Return Records
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns live, uncancelled rows whose Series_Folios equals the given text exactly, as
        ''' written by Update(ComprobanteId, ...). When nothing matches, an empty table comes back;
        ''' Nothing is returned only if SqlHelper itself returns Nothing.
        ''' </summary>
        Public Function GetRecibosBySeriesFolios(ByVal SeriesFolios As String) As DataTable
            Try
                ' SeriesFolios has its quotes doubled, and Nothing searches for an empty
                ' Series_Folios.
                Dim SqlScms As String = String.Format("select * from eRecibos where num_doc > 0 and Series_Folios = '{0}' and isnull(IsCanceled,0) = 0", If(SeriesFolios, "").Replace("'", "''"))
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(SqlScms, Me.ConnectionString)
                If dt IsNot Nothing Then
                    Return dt
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function


        ''' <summary>
        ''' Hides a receipt by negating its NUM_DOC instead of removing the row, so queries that
        ''' require num_doc &gt; 0 skip it. Returns 0 without a query when HeaderTableName is empty.
        ''' </summary>
        Public Function Delete(ByVal Id As Integer) As Integer
            Try
                If Not String.IsNullOrWhiteSpace(HeaderTableName) Then
                    ' Example: Id 42 turns NUM_DOC 42 into -42 and returns 1. Calling again with
                    ' 42 matches nothing and returns 0, while calling with -42 matches the hidden
                    ' row and turns it back into 42.
                    Dim SqlScms As String = String.Format("Update {0} set NUM_DOC = NUM_DOC * -1 where NUM_DOC = {1} select @@RowCount ", HeaderTableName, Id)
                    Dim Records As Integer = SqlHelper.ExecuteScalar(SqlScms, m_ConnectionString)
                    Return Records
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Asks the server for 1 or 0, depending on whether a processed, live, uncancelled row
        ''' already carries the ClaveNomina, and returns True only for 1. Exceptions are not wrapped
        ''' here. HeaderTableName is used without a check, so an empty name leaves the statement
        ''' without a table and it fails on the server.
        ''' </summary>
        Public Function ClaveNominaExists(ByVal ClaveNomina As String) As Boolean
            Dim sqlscms As String = String.Format("if exists(select num_doc from {0} where ClaveNomina = '{1}' and Procesado = 1 and num_Doc > 0 and isnull(isCanceled,0) = 0 ) select convert(int, 1) else select convert(int, 0); ", Me.HeaderTableName, If(ClaveNomina, "").Replace("'", "''"))
            Dim ob As Object = SqlHelper.ExecuteScalar(sqlscms, m_ConnectionString)
            ' The chain rules out Nothing, DBNull and non-numeric results before comparing. ob = 1
            ' is then a late-bound comparison on the boxed value.
            If ob IsNot Nothing AndAlso Not IsDBNull(ob) AndAlso IsNumeric(ob) AndAlso ob = 1 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Searches the CFDI table for up to 100 documents issued by the given RFC whose FOLIO
        ''' contains the text, and returns id, folio, series, receiver RFC, stamp date, total and
        ''' XML. The match is a substring LIKE, so '12' also finds '312' and '1200', and percent or
        ''' underscore in Folio keep their wildcard meaning. Without ORDER BY, which 100 rows come
        ''' back is up to the server. RFC may be Nothing, but Folio may not, since Trim is called on
        ''' it.
        ''' </summary>
        Public Function GetComprobantesFromCFDI(ByVal RFC As String, ByVal Folio As String) As DataTable
            Try
                Dim SqlScms As New Text.StringBuilder
                With SqlScms
                    .AppendLine("SELECT TOP 100 ID, FOLIO, SERIE, RECEPTORRFC, FECHATIMBRADO, TOTAL, CFDXML")
                    .AppendLine("FROM CFDI")
                    .AppendLine(String.Format("WHERE (EMISORRFC = '{0}') AND (FOLIO LIKE '%{1}%') ", If(RFC, "").Replace("'", "''"), Folio.Trim.Replace("'", "''")))
                End With
                ' Runs on CONN_STRING_CFD from the global configuration, not on ConnectionString.
                Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlScms.ToString, PROCNASA.GLOBAL.CONFIG.CONN_STRING_CFD, 999999)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Looks up the report definition named GetRecibosTimbrados through CLS_ReportBAL and runs
        ''' its stored procedure with the eight filters as named parameters. Every value is passed
        ''' as the string received. When no definition exists, the function ends without a Return
        ''' and yields Nothing.
        ''' </summary>
        Public Function GetRecibosTimbrados(ByVal Tipo As String, ByVal Empresa As String, ByVal Sucursal As String, ByVal TipoNomina As String, ByVal Periodo As String, ByVal FechaInicio As String, ByVal FechaFinal As String, ByVal origen As String) As DataTable
            Try
                Dim brep As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL() With {.ConnectionString = Me.ConnectionString}
                Dim Rep As CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = brep.GetReport("GetRecibosTimbrados")
                If Rep IsNot Nothing Then
                    ' The Hashtable keys are the parameter names given to the stored procedure,
                    ' including the @ prefix. Each name is added once, because Hashtable.Add
                    ' throws on a duplicate key.
                    Dim Ht As New Hashtable
                    Ht.Add("@Tipo", Tipo)
                    Ht.Add("@Empresa", Empresa)
                    Ht.Add("@Sucursal", Sucursal)
                    Ht.Add("@TipoNomina", TipoNomina)
                    Ht.Add("@Periodo", Periodo)
                    Ht.Add("@FechaInicio", FechaInicio)
                    Ht.Add("@FechaFinal", FechaFinal)
                    Ht.Add("@ORIGEN", origen)
                    ' The DataTable produced by the stored procedure is returned as it is.
                    Return brep.GetReportTableFromStoredProcedure(Rep, Ht)
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        Public Function GetRecibosIdGuardata() As Integer
            Try
                Dim SqlScms As String
                SqlScms = String.Format("SELECT idGuardataProject FROM RECIBOGENERALCONFIG")
                ' Assigning the scalar to an Integer converts it implicitly. A DBNull result makes
                ' that conversion throw, and the error is rethrown below.
                Dim idGuardata As Integer = SqlHelper.ExecuteScalar(SqlScms.ToString, Me.ConnectionString)
                Return idGuardata
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Lists stamped receipts for one month. The first query finds which header tables (TAB_ENC
        ''' in DBMAESTRA) hold comprobantes referenced by that month's live receipts. Then one
        ''' SELECT per table joins on comprobante number and book to pull the UUID, and the parts
        ''' are combined with UNION. Rows that are cancelled, unprocessed, without a comprobante or
        ''' without a UUID are left out. Returns Nothing when no table is found.
        ''' </summary>
        Public Function GetRecibosGenerated(ByVal Mes As Integer, ByVal Año As Integer) As DataTable
            Try
                Dim query As String = ""
                Dim tab_Enc As String
                ' The left outer join keeps receipts whose book has no DBMAESTRA row, and their
                ' TAB_ENC comes back null. Year and month are quoted, and the server converts them
                ' for comparison with YEAR() and MONTH().
                Dim strQuery As String = String.Format("SELECT DISTINCT M.TAB_ENC FROM eRecibos R LEFT OUTER JOIN DBMAESTRA M ON R.COMPROBANTEBOOKID=M.CVE_BLOQ where YEAR(R.FechaPago) = '{0}' and MONTH (R.FechaPago) = '{1}' AND R.NUM_DOC>0 AND ISNULL(R.ComprobanteBookId,'')<>''", Año, Mes)
                Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(strQuery, Me.ConnectionString, 999)
                Dim strUnion As String = "UNION"
                ' count and index decide where the UNION separators go.
                Dim count As Integer = dt.Rows.Count
                Dim index As Integer = 1
                For Each Row As DataRow In dt.Rows
                    ' CStr on a null TAB_ENC throws InvalidCastException, which ends the whole
                    ' call with the GetRecibosGenerated prefix.
                    tab_Enc = CStr(Row("TAB_ENC"))
                    ' The GROUP BY lists every selected column, so identical receipt lines
                    ' collapse into one row per distinct combination. The CASE yields 'True' when
                    ' IsInGuardata is 1 and NULL otherwise.
                    query += String.Format("Select R.Departamento, R.NoControl, R.Email , R.NumEmpleado, R.RazonSocial, R.RFC, R.Serie, R.Series_Folios,C.UUID ,R.Total, R.ComprobanteId, R.ComprobanteBookId ,R.ConceptoPago ,R.FechaPago , R.PeriodicidadPago, R.Sucursal,R.idBitacora,R.IsInGuardata, CASE WHEN R.IsInGuardata = 1 THEN 'True' END AS EnGuardata  from eRecibos R LEFT OUTER JOIN {2} C ON R.ComprobanteId=C.NUM_DOC AND R.ComprobanteBookId=C.CVE_BLOQ  where YEAR(FechaPago) = '{0}' and MONTH (FechaPago) = '{1}' and ISNULL(R.IsCanceled,0) = 0  and ISNULL(R.comprobanteid,0) >  0 and ISNULL( R.comprobantebookid,0) > 0 and ISNULL(R.Procesado,0) = 1 and  (R.NUM_DOC > 0) AND ISNULL(C.UUID,'')<>'' group by R.Email,R.NumEmpleado, R.RazonSocial, R.RFC, R.Serie, R.Series_Folios,C.UUID,R.Total, R.ComprobanteId, R.ComprobanteBookId, R.ConceptoPago,R.PeriodicidadPago,R.FechaPago, R.nocontrol, R.departamento, R.Sucursal, R.idBitacora, R.IsInGuardata", Año, Mes, tab_Enc)
                    ' A separator is added only while more tables follow. Example: with three
                    ' tables, UNION is appended after parts 1 and 2 but not after 3. UNION also
                    ' removes identical rows that appear in more than one part.
                    query &= IIf(count > index, String.Format("{0} {1} {0}", vbCrLf, strUnion), "")
                    index += 1
                Next
                ' The query text is empty only when the first query returned no tables.
                If String.IsNullOrEmpty(query) Then Return Nothing
                Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(query, Me.ConnectionString, 999)
            Catch ex As Exception
                Throw New Exception("GetRecibosGenerated:" & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns each payment year with its row count, newest first. The count column has no
        ''' alias. The count includes every row for the year, with no filter on status or num_doc.
        ''' </summary>
        Public Function GetYearsComprobante() As DataTable
            Try
                Dim SqlScms As New Text.StringBuilder
                With SqlScms
                    .AppendFormat("select YEAR(FechaPago) AS Anio,COUNT(YEAR(FechaPago))  from eRecibos ")
                    .AppendFormat("GROUP BY YEAR(FechaPago) ORDER BY YEAR(FechaPago) DESC ")
                End With
                Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlScms.ToString, Me.ConnectionString)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Counts processed, OK, live receipt rows for one year and month, grouped by ClaveNomina,
        ''' comprobante book, comprobante and payment date. ClaveNomina is grouped but not selected,
        ''' so a comprobante reached through two claves appears as two rows with separate counts.
        ''' GetIdBookandIdComprobantesRecibos uses this list to find which header tables to read.
        ''' </summary>
        Public Function GETComprobantesRecibonet(ByVal Year As Integer, ByVal Month As Integer) As DataTable
            Try
                Dim SqlScms As New Text.StringBuilder
                SqlScms.Append("SELECT ")
                ' COUNT(ComprobanteId) counts the receipt rows in each group and skips rows whose
                ' ComprobanteId is null.
                SqlScms.AppendFormat("COUNT(ComprobanteId) AS ContadorRecibo, ComprobanteBookId, ComprobanteId, FechaPago ")
                SqlScms.AppendFormat(" FROM eRecibos ")
                SqlScms.Append("WHERE ")
                ' Year and month arrive as Integers and are quoted, and the server converts them
                ' for the comparison with YEAR() and MONTH().
                SqlScms.AppendFormat("Procesado= 1 AND ErrorMessage ='OK' AND  YEAR(FechaPago)='{0}' AND NUM_DOC>0 ", Year)
                SqlScms.AppendFormat("AND MONTH(FechaPago)='{0}' ", Month)
                SqlScms.AppendFormat("group by CLAVENOMINA, comprobanteBookId, ComprobanteId, FechaPago ")
                Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlScms.ToString, Me.ConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(String.Format("GETComprobantesRecibonet:{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Collects the stamped documents behind one month's receipts and returns those whose UUID
        ''' is in the given list and that are not cancelled. It creates #TMPCANCELACION, fills it
        ''' from each book's DBENC header table with the comprobante numbers from
        ''' GETComprobantesRecibonet, and then filters it by UUID. The whole text runs as one batch.
        ''' </summary>
        Public Function GetIdBookandIdComprobantesRecibos(ByVal Year As Integer, ByVal Month As Integer, ByVal UUID As String) As DataTable
            Try
                Dim SqlScms As New Text.StringBuilder
                Dim Id As String = String.Empty
                Dim dtBookComprobanteId As DataTable = GETComprobantesRecibonet(Year, Month)
                ' The temporary table is created before the branch, so the closing SELECT always
                ' has a table to read, even when the month has no receipts.
                SqlScms.AppendFormat("CREATE TABLE #TMPCANCELACION(ID INT, UUID NVARCHAR(250) COLLATE SQL_Latin1_General_CP1_CI_AS,XMLDOC NVARCHAR(MAX),CANCELADO BIT,FECHACANCELACION DATETIME,FECHATIMBRADO DATETIME,EmisorRFC NVARCHAR(150) COLLATE SQL_Latin1_General_CP1_CI_AS,EmisorName NVARCHAR(150) COLLATE SQL_Latin1_General_CP1_CI_AS ,RFCTRABAJADOR NVARCHAR(50),NOMBRETRABAJADOR NVARCHAR(50),BookId INT ) ")
                If dtBookComprobanteId.Rows.Count > 0 Then
                    ' Each distinct book id produces one INSERT from its own header table.
                    Dim dtBook As DataTable = dtBookComprobanteId.DefaultView.ToTable(True, "ComprobanteBookId")
                    For Each Row As DataRow In dtBook.Rows
                        ' Picks this book's rows, and Id collects their comprobante numbers.
                        ' Example: ComprobanteId 10, 11 and 10 in book 7 give '10,11,10', and the
                        ' IN list accepts the repeated value.
                        Dim rows() As DataRow = dtBookComprobanteId.Select(String.Format("ComprobanteBookId={0}", Row("ComprobanteBookId").ToString()))
                        For Each dr As DataRow In rows
                            If String.IsNullOrEmpty(Id) Then
                                Id = Id & dr("ComprobanteId")
                            Else
                                Id += String.Format(",{0}", dr("ComprobanteId"))
                            End If
                        Next
                        ' INSERT ... SELECT fills columns by position, not by the aliases below.
                        ' NUM_DOC fills ID, CFDXML fills XMLDOC, ReceptorRFC fills RFCTRABAJADOR
                        ' and ReceptorName fills NOMBRETRABAJADOR, so the select list must stay in
                        ' the table's column order.
                        SqlScms.AppendFormat("INSERT INTO  #TMPCANCELACION  ")
                        SqlScms.AppendFormat("SELECT NUM_DOC, ")
                        SqlScms.AppendFormat("UUID,")
                        SqlScms.AppendFormat("CFDXML AS XML, ")
                        ' Only an IsCancelledSAT of '0' counts as not cancelled. NULL or any other
                        ' value falls to ELSE and becomes 1, so the final CANCELADO=0 filter drops
                        ' those documents.
                        SqlScms.AppendFormat("CASE WHEN IsCancelledSAT = '0' THEN 0 ELSE 1 END  AS CANCELADO ,")
                        SqlScms.AppendFormat("CancelledOnSAT AS FECHACANCELADO, ")
                        SqlScms.AppendFormat("FechaTimbrado, ")
                        SqlScms.AppendFormat("EmisorRFC, ")
                        SqlScms.AppendFormat("EmisorName, ")
                        SqlScms.AppendFormat("ReceptorRFC,")
                        SqlScms.AppendFormat("ReceptorName, ")
                        SqlScms.AppendFormat("{0} AS BookId ", Row("ComprobanteBookId").ToString())
                        ' The source table is DBENC followed by the book id taken from this loop's
                        ' distinct value.
                        SqlScms.AppendFormat("FROM DBENC{0} ", Row("ComprobanteBookId").ToString())
                        SqlScms.AppendLine("WHERE ")
                        SqlScms.AppendLine("NUM_DOC > 0 ")
                        SqlScms.AppendFormat("AND NUM_DOC IN ({0})  ", Id)
                        ' Cleared so that the next book starts its own list.
                        Id = String.Empty
                    Next
                Else
                    ' With no receipts, the batch runs a SELECT that returns no rows, followed by
                    ' the closing SELECT on the empty temporary table.
                    SqlScms.Append("SELECT ")
                    SqlScms.AppendFormat("'' AS NUM_DOC, ")
                    SqlScms.AppendFormat("'' AS UUID, ")
                    SqlScms.AppendFormat("'' AS FULLNAME, ")
                    SqlScms.AppendFormat("'' AS CANCELADO, ")
                    SqlScms.AppendFormat("'' AS FECHACANCELADO ")
                    ' FROM eRecibos WHERE 1=0 gives the column names with no rows.
                    SqlScms.AppendFormat(" FROM eRecibos ")
                    SqlScms.Append("WHERE ")
                    SqlScms.AppendLine("1=0")
                End If
                ' ToQuotedList turns the comma-separated UUID text into quoted SQL literals. An
                ' empty or Nothing UUID gives IN(''), which matches only an empty UUID.
                SqlScms.AppendFormat("SELECT * FROM #TMPCANCELACION  WHERE UUID IN({0})  AND CANCELADO=0 ", ToQuotedList(UUID))
                Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlScms.ToString, Me.ConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(String.Format("GetIdBookandIdComprobantesRecibos:{0}", ex.Message))
            End Try
        End Function


        ''' <summary>
        ''' Returns the UUIDs recorded as cancelled (CANCELADO 1 and Estatus 'Cancelado') for an
        ''' issuer RFC, reading the header table of the ComprobantesACancelar book. Inside this
        ''' method the ConnectionString parameter hides the instance property, so the query runs on
        ''' the argument.
        ''' </summary>
        Public Function GetRecibosCancelados(ByVal ConnectionString As String, ByVal Rfc As String) As DataTable
            Try
                Dim Brt As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
                Dim TabEnc As String = Brt.GetHeaderTableName("ComprobantesACancelar")

                Dim SqlScms As New Text.StringBuilder

                SqlScms.AppendFormat("SELECT UUID FROM {0} ", TabEnc)
                ' Rfc has its quotes doubled, and Nothing becomes an empty string.
                SqlScms.AppendFormat("WHERE RFCEmisor='{0}' AND  CANCELADO=1 AND Estatus ='Cancelado' ", If(Rfc, "").Replace("'", "''"))
                Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SqlScms.ToString, ConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(String.Format("GetComprobantesCancelados:{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Normalises a comma-separated list of integers for an SQL IN clause by parsing each
        ''' trimmed item as a Long and writing it back in invariant form. An empty string or Nothing
        ''' yields one empty item. Any item that is not an integer, such as '12a' or a blank between
        ''' two commas, makes Long.Parse throw FormatException.
        ''' </summary>
        Private Function ToNumericList(ByVal Values As String) As String
            Dim Items As New List(Of String)
            For Each Item As String In If(Values, "").Split(","c)
                ' NumberStyles.Integer allows surrounding spaces and a leading sign. Example: '
                ' 12, 015 ,-7' becomes '12,15,-7'.
                Items.Add(Long.Parse(Item.Trim, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture))
            Next
            Return String.Join(",", Items)
        End Function

        ''' <summary>
        ''' Turns a comma-separated list into quoted SQL string literals. Each item is trimmed, one
        ''' pair of surrounding single quotes is removed if present, inner quotes are doubled, and
        ''' the result is quoted again. Example: "'a1', b2" gives "'a1','b2'", and "O'x" gives
        ''' "'O''x'". A value cannot contain a comma, since the split happens first.
        ''' </summary>
        Private Function ToQuotedList(ByVal Values As String) As String
            Dim Items As New List(Of String)
            For Each Item As String In If(Values, "").Split(","c)
                Dim Value As String = Item.Trim
                ' The Length >= 2 test keeps a lone quote from being stripped to nothing. A lone
                ' quote is instead doubled and wrapped, giving ''''.
                If Value.Length >= 2 AndAlso Value.StartsWith("'") AndAlso Value.EndsWith("'") Then Value = Value.Substring(1, Value.Length - 2)
                Items.Add("'" & Value.Replace("'", "''") & "'")
            Next
            Return String.Join(",", Items)
        End Function

        ''' <summary>
        ''' Returns True only when the column value is not DBNull and its CStr text is neither empty
        ''' nor whitespace. Example: a numeric 0 gives "0" and passes, while "   " fails.
        ''' </summary>
        Private Function IsValid2Continue(Propertie As String, Row As DataRow) As Boolean
            Dim [Continue] As Boolean = False
            If Not IsDBNull(Row.Item(Propertie)) AndAlso Not String.IsNullOrWhiteSpace(CStr(Row.Item(Propertie))) Then Return True
            Return False
        End Function

#End Region

    End Class

End Namespace
