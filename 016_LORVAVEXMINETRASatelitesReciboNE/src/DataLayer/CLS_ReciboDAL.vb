' Reads and writes payroll receipt rows in SQL Server, mostly in the eRecibos table, and builds
' reports over them: monthly per-employee tax totals, paid years, issued comprobantes, QR
' generation and cancellation lookups. The constructor takes the connection string from CONFIG and
' resolves HeaderTableName from the eRecibos book. The insert, update, delete, ClaveNominaExists
' and GetEntityObjects paths use that resolved name, while the other queries name eRecibos
' directly. Rows become CLS_ReciboInfo objects through the GetEntityObjects(Row) mapper, and
' Insert and Update turn them back into CLS_FieldValues lists. A positive NUM_DOC marks a live
' row; Delete negates it, and most reads filter such rows out.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer


Namespace DataLayer
''' <summary>
''' Each instance keeps its own connection string and header table name, and there is no mutable
''' shared state, so separate instances can point at different databases through ConnectionString.
''' </summary>
Public Class CLS_ReciboDAL

    ''' <summary>
    ''' Book name passed to CLS_MAESTRA.GetHeaderTableName in the constructor; the table it maps to
    ''' becomes HeaderTableName for the book-based methods.
    ''' </summary>
    Public Const BookName As String = "eRecibos"
    ''' <summary>
    ''' Header table of the eRecibos book. It stays empty when CONFIG has no system connection
    ''' string. In that case GetEntityObjects throws, while Insert, Update(CLS_ReciboInfo) and
    ''' Delete return 0 without touching the database.
    ''' </summary>
    Private HeaderTableName As String = String.Empty
    ''' <summary>
    ''' Backing store of ConnectionString. The book-based methods read this field directly and the
    ''' rest use the property, so both always see the same value.
    ''' </summary>
    Private m_ConnectionString As String
    Public Const RecibosTMP As String = "RecibosTMP"

    ''' <summary>
    ''' The header table is resolved only when CONFIG supplies a connection string; otherwise
    ''' ConnectionString stays Nothing and HeaderTableName stays empty.
    ''' </summary>
    Public Sub New()
        If Not String.IsNullOrWhiteSpace(CONFIG.SystemConnectionString) Then
            ConnectionString = CONFIG.SystemConnectionString
            ' HeaderTableName starts as String.Empty, so this test always passes in the
            ' constructor and the lookup runs exactly once per instance.
            If String.IsNullOrWhiteSpace(HeaderTableName) Then
                ' CLS_MAESTRA is given the same connection string before the lookup, so the header
                ' table is resolved in the database this instance will query.
                Dim ObjDalCore As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
                ObjDalCore.ConnectionString = m_ConnectionString
                HeaderTableName = ObjDalCore.GetHeaderTableName(BookName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Assigning a new value later redirects every query that uses it, but HeaderTableName keeps
    ''' the value resolved in the constructor. GetImpuestos, GetImpuestos2, GetAnios,
    ''' GetComprobantesFromCFDI and GetRecibosCancelados do not read this property.
    ''' </summary>
    Public Property ConnectionString As String
        Get
            Return m_ConnectionString
        End Get
        Set(value As String)
            m_ConnectionString = value
        End Set
    End Property

#Region "Get Impuestos"
    ''' <summary>
    ''' Returns one row per employee and payment month of the year Periodo, with perception,
    ''' taxable, exempt, tax and subsidy totals and a derived TOTALIMPUESTOCALCULADO. The whole
    ''' script is sent as one batch, so the temporary tables it creates are built and dropped within
    ''' that single command.
    ''' </summary>
    Public Function GetImpuestos(Periodo As Integer) As DataTable

        Try

            Dim strSQL As New Text.StringBuilder()

            ' The working set copies only that year's rows that are processed, marked OK, not
            ' cancelled (a NULL IsCanceled counts as not cancelled) and live. Every total below
            ' reads from this copy, not from ERECIBOS.
            strSQL.AppendLine("Select * INTO #TMP_ERECIBOS FROM ERECIBOS ")
            ' AppendFormat adds no line break, so each fragment keeps a trailing space to stay
            ' separated from the next clause.
            strSQL.AppendFormat("WHERE YEAR(FechaPago) = {0} ", Periodo)
            strSQL.AppendFormat("AND {0} = 'OK' ", "ErrorMessage")
            strSQL.AppendFormat("AND {0} = 1 ", "Procesado")
            strSQL.AppendFormat("AND ISNULL({0},0) = 0 ", "IsCanceled")
            ' NUM_DOC above zero excludes rows soft-deleted by Delete, which negates NUM_DOC.
            strSQL.AppendFormat("AND {0} > 0 ", "NUM_DOC")

            strSQL.AppendLine("SELECT ")
            strSQL.AppendFormat("MONTH({0}) AS MES, ", "FechaPago")
            strSQL.AppendFormat("{0},", "NumEmpleado")
            ' Each total is a correlated subquery over the same employee and month, filtered by
            ' movement type, and TipoMovimiento 'P' rows feed the perception totals. SUM over zero
            ' rows gives NULL, which ISNULL turns into 0. Because the two sums are added before
            ' ISNULL, a month in which one of the two columns is NULL on every matching row also
            ' reports 0.
            strSQL.AppendFormat("ISNULL((SELECT SUM({0})+SUM({1}) FROM #TMP_ERECIBOS AS T1 WHERE T1.{2} = #TMP_ERECIBOS.{2} AND MONTH(T1.{3}) = MONTH(#TMP_ERECIBOS.{3}) AND {4} = 'P' ),0) AS [TOTALPERCEPCIONES],", "ImporteGravado", "ImporteExento", "NumEmpleado", "FechaPago", "TipoMovimiento")
            strSQL.AppendFormat("ISNULL((SELECT SUM({0}) FROM #TMP_ERECIBOS AS T1 WHERE T1.{1} = #TMP_ERECIBOS.{1} AND MONTH(T1.{2}) = MONTH(#TMP_ERECIBOS.{2}) AND {3} = 'P' ),0) AS [TOTALGRAVADO],", "ImporteGravado", "NumEmpleado", "FechaPago", "TipoMovimiento")
            ' TOTALEXENTO uses the same 'P' filter as the two totals above, so TOTALPERCEPCIONES
            ' equals TOTALGRAVADO plus TOTALEXENTO whenever both sums are non-NULL.
            strSQL.AppendFormat("ISNULL((SELECT SUM({0}) FROM #TMP_ERECIBOS AS T1 WHERE T1.{1} = #TMP_ERECIBOS.{1} AND MONTH(T1.{2}) = MONTH(#TMP_ERECIBOS.{2}) AND {3} = 'P' ),0) AS [TOTALEXENTO],", "ImporteExento", "NumEmpleado", "FechaPago", "TipoMovimiento")

            ' Tax is the gravado plus exento of 'D' rows whose TipoPercepcion_Deduccion is '002'.
            strSQL.AppendFormat("ISNULL((SELECT SUM({0})+SUM({1}) FROM #TMP_ERECIBOS AS T1 WHERE T1.{2} = #TMP_ERECIBOS.{2} AND MONTH(T1.{3}) = MONTH(#TMP_ERECIBOS.{3}) AND {4} = 'D' AND {5} = '002' ),0) AS [TOTALIMPUESTO],", "ImporteGravado", "ImporteExento", "NumEmpleado", "FechaPago", "TipoMovimiento", "TipoPercepcion_Deduccion")
            ' The format arguments put TipoMovimiento in both {3} and {4} and TipoOtroPago in {5},
            ' so the filter is TipoMovimiento 'O' with TipoOtroPago '002', and {4} is not used.
            ' The next total takes OtroPagoImporte under the same filter.
            strSQL.AppendFormat("ISNULL((SELECT SUM({0}) FROM #TMP_ERECIBOS AS T1 WHERE T1.{1} = #TMP_ERECIBOS.{1} AND MONTH(T1.{2}) = MONTH(#TMP_ERECIBOS.{2}) AND {3} = 'O' AND {5} = '002' ),0) AS [TOTALSUBSIDIOCALCULADO],", "OtroPagoSubsidioCausado", "NumEmpleado", "FechaPago", "TipoMovimiento", "TipoMovimiento", "TipoOtroPago")
            strSQL.AppendFormat("ISNULL((SELECT SUM({0}) FROM #TMP_ERECIBOS AS T1 WHERE T1.{1} = #TMP_ERECIBOS.{1} AND MONTH(T1.{2}) = MONTH(#TMP_ERECIBOS.{2}) AND {3} = 'O' AND {5} = '002' ),0) AS [TOTALSUBSIDIOPAGADO]", "OtroPagoImporte", "NumEmpleado", "FechaPago", "TipoMovimiento", "TipoMovimiento", "TipoOtroPago")
            strSQL.AppendLine("INTO #TMP_VISTA ")
            strSQL.AppendLine("FROM #TMP_ERECIBOS ")
            ' Grouping by month and employee produces one output row per pair found in the working
            ' set. A total with no matching movements for that pair is 0.
            strSQL.AppendFormat("GROUP BY MONTH({0}),{1} ", "FechaPago", "NumEmpleado")
            ' TOTALIMPUESTOCALCULADO is tax plus subsidy caused minus subsidy paid. Take one
            ' employee and month with 'P' rows of gravado 1000 and exento 200, and of 500 and 0; a
            ' 'D' '002' row of 150; and an 'O' '002' row with 50 caused and 30 paid. The row shows
            ' percepciones 1700, gravado 1500, exento 200, impuesto 150, and calculated tax 150 +
            ' 50 - 30 = 170.
            strSQL.AppendLine("SELECT #TMP_VISTA.*, ([TOTALIMPUESTO]+[TOTALSUBSIDIOCALCULADO]-[TOTALSUBSIDIOPAGADO]) AS [TOTALIMPUESTOCALCULADO]  FROM #TMP_VISTA ")
            ' Rows come out by employee with months ascending. The DROP statements follow the
            ' final SELECT, so its result set is still returned.
            strSQL.AppendLine("ORDER BY NUMEMPLEADO, MES ")
            strSQL.AppendLine("DROP TABLE #TMP_VISTA ")
            strSQL.AppendLine("DROP TABLE #TMP_ERECIBOS")
            ' The script runs on CONFIG.SystemConnectionString, not on this instance's
            ' ConnectionString.
            Return SqlHelper.ExecuteDatatable(strSQL.ToString, CONFIG.SystemConnectionString, 999)

        Catch ex As Exception
            ' Only the message survives: the caller gets a plain Exception without the original
            ' exception type or inner exception, as in the other catch blocks of this class.
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same working set and grouping as GetImpuestos, with three differences. Perceptions
    ''' cover TipoMovimiento P, H, S and J. Deductions with claves 02A to 02H are netted out of
    ''' perceptions and gravado. The result has no TOTALIMPUESTOCALCULADO column. It also runs on
    ''' CONFIG.SystemConnectionString.
    ''' </summary>
    Public Function GetImpuestos2(Periodo As Integer) As DataTable

        Try

            Dim strSQL As New Text.StringBuilder()

            strSQL.AppendLine("Select * INTO #TMP_ERECIBOS FROM ERECIBOS ")
            ' The working set uses the same five filters as GetImpuestos: year, OK message,
            ' processed, not cancelled, live.
            strSQL.AppendFormat("WHERE YEAR(FechaPago) = {0} ", Periodo)
            strSQL.AppendFormat("AND {0} = 'OK' ", "ErrorMessage")
            strSQL.AppendFormat("AND {0} = 1 ", "Procesado")
            strSQL.AppendFormat("AND ISNULL({0},0) = 0 ", "IsCanceled")
            strSQL.AppendFormat("AND {0} > 0 ", "NUM_DOC")

            ' #TMP_D holds the deductions with claves 02A to 02H, summed per employee and month
            ' and made negative. For example, a 500 deduction becomes IMPORTE -500.
            strSQL.AppendFormat("SELECT {0},MONTH({1}) AS MES,(SUM({3})+SUM({4}))*-1 AS IMPORTE INTO #TMP_D FROM #TMP_ERECIBOS WHERE {5}='D' AND {2} IN('02A','02B','02C','02D','02E','02F','02G','02H') GROUP BY {0},MONTH({1}) ", "NumEmpleado", "FechaPago", "Clave", "ImporteExento", "ImporteGravado", "TipoMovimiento")
            ' The per-month view is built as in GetImpuestos, only with the wider perception
            ' filter, so #TMP_VISTA still carries the raw totals before the 02A to 02H netting.
            strSQL.AppendLine("SELECT ")
            strSQL.AppendFormat("MONTH({0}) AS MES, ", "FechaPago")
            strSQL.AppendFormat("{0},", "NumEmpleado")
            ' 'P', 'H', 'S' and 'J' rows all count as perceptions here, for total, gravado and
            ' exento alike.
            strSQL.AppendFormat("ISNULL((SELECT SUM({0})+SUM({1}) FROM #TMP_ERECIBOS AS T1 WHERE T1.{2} = #TMP_ERECIBOS.{2} AND MONTH(T1.{3}) = MONTH(#TMP_ERECIBOS.{3}) AND {4} IN( 'P','H','S','J') ),0) AS [TOTALPERCEPCIONES],", "ImporteGravado", "ImporteExento", "NumEmpleado", "FechaPago", "TipoMovimiento")
            strSQL.AppendFormat("ISNULL((SELECT SUM({0}) FROM #TMP_ERECIBOS AS T1 WHERE T1.{1} = #TMP_ERECIBOS.{1} AND MONTH(T1.{2}) = MONTH(#TMP_ERECIBOS.{2}) AND {3} IN('P','H','S','J')),0) AS [TOTALGRAVADO],", "ImporteGravado", "NumEmpleado", "FechaPago", "TipoMovimiento")
            strSQL.AppendFormat("ISNULL((SELECT SUM({0}) FROM #TMP_ERECIBOS AS T1 WHERE T1.{1} = #TMP_ERECIBOS.{1} AND MONTH(T1.{2}) = MONTH(#TMP_ERECIBOS.{2}) AND {3} IN('P','H','S','J')),0) AS [TOTALEXENTO],", "ImporteExento", "NumEmpleado", "FechaPago", "TipoMovimiento")

            strSQL.AppendFormat("ISNULL((SELECT SUM({0})+SUM({1}) FROM #TMP_ERECIBOS AS T1 WHERE T1.{2} = #TMP_ERECIBOS.{2} AND MONTH(T1.{3}) = MONTH(#TMP_ERECIBOS.{3}) AND {4} = 'D' AND {5} = '002' ),0) AS [TOTALIMPUESTO],", "ImporteGravado", "ImporteExento", "NumEmpleado", "FechaPago", "TipoMovimiento", "TipoPercepcion_Deduccion")
            strSQL.AppendFormat("ISNULL((SELECT SUM({0}) FROM #TMP_ERECIBOS AS T1 WHERE T1.{1} = #TMP_ERECIBOS.{1} AND MONTH(T1.{2}) = MONTH(#TMP_ERECIBOS.{2}) AND {3} = 'O' AND {5} = '002' ),0) AS [TOTALSUBSIDIOCALCULADO],", "OtroPagoSubsidioCausado", "NumEmpleado", "FechaPago", "TipoMovimiento", "TipoMovimiento", "TipoOtroPago")
            strSQL.AppendFormat("ISNULL((SELECT SUM({0}) FROM #TMP_ERECIBOS AS T1 WHERE T1.{1} = #TMP_ERECIBOS.{1} AND MONTH(T1.{2}) = MONTH(#TMP_ERECIBOS.{2}) AND {3} = 'O' AND {5} = '002' ),0) AS [TOTALSUBSIDIOPAGADO]", "OtroPagoImporte", "NumEmpleado", "FechaPago", "TipoMovimiento", "TipoMovimiento", "TipoOtroPago")
            strSQL.AppendLine("INTO #TMP_VISTA ")
            strSQL.AppendLine("FROM #TMP_ERECIBOS ")
            strSQL.AppendFormat("GROUP BY MONTH({0}),{1} ", "FechaPago", "NumEmpleado")
            ' The negative IMPORTE from #TMP_D is added to TOTALPERCEPCIONES and TOTALGRAVADO
            ' only, while TOTALEXENTO and the tax and subsidy totals pass through unchanged. For
            ' example, percepciones 1700 and gravado 1500 with a 300 deduction under clave 02A
            ' become 1400 and 1200, and exento stays 200.
            strSQL.AppendLine("SELECT #TMP_VISTA.MES, #TMP_VISTA.NumEmpleado,(#TMP_VISTA.TOTALPERCEPCIONES +ISNULL(#TMP_D.IMPORTE,0)) AS TOTALPERCEPCIONES, (#TMP_VISTA.TOTALGRAVADO+ISNULL(#TMP_D.IMPORTE,0))AS TOTALGRAVADO, #TMP_VISTA.TOTALEXENTO, #TMP_VISTA.TOTALIMPUESTO, #TMP_VISTA.TOTALSUBSIDIOCALCULADO, #TMP_VISTA.TOTALSUBSIDIOPAGADO  FROM #TMP_VISTA  ")
            ' LEFT JOIN keeps months with no 02A to 02H deduction, and the ISNULL calls above add
            ' 0 for them. #TMP_D holds one row per employee and month, so the join never
            ' duplicates a view row.
            strSQL.AppendLine("LEFT JOIN #TMP_D ON #TMP_D.NUMEMPLEADO = #TMP_VISTA.NUMEMPLEADO AND #TMP_VISTA.MES = #TMP_D.MES ")

            strSQL.AppendLine("ORDER BY #TMP_VISTA.NUMEMPLEADO, #TMP_VISTA.MES ")
            strSQL.AppendLine("DROP TABLE #TMP_VISTA ")
            strSQL.AppendLine("DROP TABLE #TMP_ERECIBOS ")
            ' All three temporary tables are dropped after the final SELECT, inside the same
            ' batch.
            strSQL.AppendLine("DROP TABLE #TMP_D ")
            Return SqlHelper.ExecuteDatatable(strSQL.ToString, CONFIG.SystemConnectionString, 999)

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Lists each distinct payment year in eRecibos, newest first. No status filter applies, so
    ''' years holding only cancelled or soft-deleted rows still appear. Rows with a NULL FechaPago
    ''' form one NULL year, which the descending sort places last.
    ''' </summary>
    Public Function GetAnios() As DataTable
        Try
            Dim strSQL As New Text.StringBuilder

            strSQL.AppendLine("SELECT ")
            strSQL.AppendFormat("Year({0}) as Anio ", "FechaPago")
            strSQL.AppendFormat("From erecibos ")
            strSQL.AppendFormat("Group By Year({0}) ", "FechaPago")

            strSQL.AppendFormat("Order By Year({0}) desc", "FechaPago")
            ' Uses CONFIG.SystemConnectionString rather than this instance's connection.
            Return SqlHelper.ExecuteDatatable(strSQL.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Creates the Qr Codes comprobantes related to eRecibos entre las fechas indicadas.
    ''' </summary>
    ''' <param name="FechaInicial"> LA Fecha inicial.</param>
    ''' <param name="FechaFinal"> LA Fecha Final.</param>
    ''' <returns></returns>
    Public Function CreateQrCodesxDates(FechaInicial As Date, FechaFinal As Date) As Boolean
        ' The dates are formatted as yyyyMMdd HH:mm:ss with the invariant culture, and that text
        ' is placed in a SQL literal, which the server reads the same way under any date settings.
        Dim ObjcomprobanteList As List(Of CLS_ComprobanteInfo) = Me.GetComprobantesInfoList(FechaInicial.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), FechaFinal.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
        Dim Success As Boolean
        ' GetComprobantesInfoList returns Nothing, not an empty list, when the range holds no
        ' comprobante, so this check is what makes an empty range return False.
        If ObjcomprobanteList IsNot Nothing AndAlso ObjcomprobanteList.Count > 0 Then
            For Each objComprobante As CLS_ComprobanteInfo In ObjcomprobanteList
                Dim ObjQRBAL As New CLS_QRCodeBAL()
                ' Each distinct comprobante gets its QR code through a new CLS_QRCodeBAL. An
                ' exception from BuildAndInsertQRCode stops the loop, with the comprobantes before
                ' it already handled.
                ObjQRBAL.BuildAndInsertQRCode(objComprobante)
            Next
            ' True depends only on the list being non-empty, not on what each QR build did.
            Success = True
        Else
            Success = False
        End If
        Return Success
    End Function
    ''' <summary>
    ''' Gets the comprobantes Info List.
    ''' </summary>
    ''' <param name="FechaInicial"> Fecha inicial.</param>
    ''' <param name="FechaFinal"> Fecha final.</param>
    ''' <returns><see cref="CLS_ComprobanteInfo"/></returns>
    Private Function GetComprobantesInfoList(FechaInicial As String, FechaFinal As String) As List(Of CLS_ComprobanteInfo)

        ' Selects each distinct comprobanteid and comprobantebookid pair among processed,
        ' non-cancelled, live receipts whose FechaPago lies in the range. BETWEEN includes both
        ' ends, and because the bounds carry a time, a FechaFinal at midnight leaves out later
        ' payments on that last day. ErrorMessage is not checked here, unlike in GetImpuestos.
        Dim strSQL As String = "select comprobanteid, comprobantebookid from erecibos where num_doc >0 and procesado = 1 and (iscanceled is  null or iscanceled = 0) and fechapago between '" & FechaInicial & "' and '" & FechaFinal & "' group by comprobanteid, comprobantebookid"
        Try

            ' Runs on this instance's ConnectionString.
            Dim rows As DataTable = SqlHelper.ExecuteDatatable(strSQL, ConnectionString)
            ' No rows gives Nothing rather than an empty list, and CreateQrCodesxDates relies on
            ' its Nothing check for that case.
            If rows IsNot Nothing AndAlso rows.Rows.Count > 0 Then
                Dim objComprobanteList As New List(Of CLS_ComprobanteInfo)

                For Each row As DataRow In rows.Rows
                    Dim ComprobanteBal As New CLS_ComprobanteBAL
                    ' Each pair becomes a full comprobante through one
                    ' CLS_ComprobanteBAL.GetComprobante call. A NULL in either id column makes the
                    ' CType to Integer throw, which the catch rewraps.
                    objComprobanteList.Add(ComprobanteBal.GetComprobante(New CLS_ComprobanteInfo() With {.Id = CType(row.Item("comprobanteid"), Integer), .ComprobanteBookId = CType(row.Item("comprobantebookid"), Integer)}))
                Next

                Return objComprobanteList

            Else
                ''no se econtraron registros de esa consulta.
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
#Region "GetRFC"

    ''' <summary>
    ''' Extrae los RFC.
    ''' </summary>
    ''' <param name="dt"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' En el datatable recibido solo hay un elemento RFC.
    ''' </remarks>
    Public Function GetRFCs(dt As DataTable) As String()
        ' Collects each distinct RFC in first-seen order after trimming. List.Contains compares
        ' ordinally and case-sensitively, so 'ABC' and 'abc' are kept apart while ' ABC ' and
        ' 'ABC' merge. A NULL RFC becomes an empty-string entry. A Nothing or empty table gives an
        ' empty array, never Nothing, and the table must have an RFC column.
        Dim lista As New List(Of String)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            For Each row As DataRow In dt.Rows
                If Not lista.Contains(row("RFC").ToString.Trim) Then
                    lista.Add(row("RFC").ToString.Trim)
                End If
            Next
        End If
        Return lista.ToArray
    End Function
#End Region

    ''' <summary>
    ''' Removes eRecibos rows that have no comprobante and were never processed, then brings the
    ''' eRecibos folio counter and each affected bitacora into line with what remains. Returns True
    ''' when any such row existed and False when nothing matched, in which case nothing is changed.
    ''' </summary>
    Public Function DepurateTable() As Boolean
        ' NULL and 0 count alike for comprobanteid, comprobantebookid and procesado, and all three
        ' conditions must hold for a row to qualify.
        Dim strSQL As String = "select * from erecibos  where (comprobanteid is null or comprobanteid = 0) and (comprobantebookid is null or comprobantebookid = 0) and (procesado is null or procesado = 0)"
        Using ObjTrans As New DataAccess.CLS_SqlCommandWithTransaction(ConnectionString)

            Try
                Dim objbitacora As New CLS_BitacoraInfo
                Dim ObjBitacoraDAL As New CLS_BitacoraDAL
                ' The matching rows are read first, on their own command, and the bitacora
                ' adjustments below are based on this snapshot. The delete that follows reuses the
                ' same filter inside the transaction.
                Dim rows As DataTable = SqlHelper.ExecuteDatatable(strSQL, ConnectionString)
                If rows IsNot Nothing AndAlso rows.Rows.Count > 0 Then
                    Dim IdBitacora As Integer
                    strSQL = "delete from erecibos  where (comprobanteid is null or comprobanteid = 0) and (comprobantebookid is null or comprobantebookid = 0) and (procesado is null or procesado = 0)"
                    ' Only this delete runs inside the transaction. Once it is committed, it
                    ' stands whatever happens in the steps below, which run as separate commands
                    ' outside it.
                    ObjTrans.ExecuteNonQuery(strSQL)
                    ObjTrans.CommitTransaction()
                    ObjTrans.Dispose()
                    Dim num_doc As Object = " select  max (num_doc) as ultimo from erecibos"
                    ' IIf evaluates both of its arguments, so the max query runs twice. A NULL
                    ' max, as on an empty table, becomes 0.
                    num_doc = IIf(IsDBNull(SqlHelper.ExecuteScalar(num_doc, ConnectionString)), 0, SqlHelper.ExecuteScalar(num_doc, ConnectionString))
                    ' fol_act of the dbconf_bloq row for eRecibos becomes the highest remaining
                    ' num_doc plus one. For example, a max of 57 stores '58', and an empty table
                    ' stores '1'. While any live row exists, soft-deleted rows hold negative
                    ' num_doc values and do not raise the max.
                    SqlHelper.ExecuteNonQuery(String.Format("Update dbconf_bloq set fol_act = '" & num_doc + 1 & "' where des_bloq = '" & "eRecibos" & "'"), ConnectionString)
                    ' Makes one pass per distinct IdBitacora among the deleted rows. The distinct
                    ' ToTable on the view keeps just that column.
                    Dim distinctIDB As DataRow() = rows.DefaultView.ToTable(True, "IdBitacora").Select()
                    For i As Integer = 0 To distinctIDB.Length - 1 Step 1
                        IdBitacora = CInt(distinctIDB(i)("Idbitacora"))
                        objbitacora = ObjBitacoraDAL.GetentityObject(IdBitacora)
                        Dim RFCs() As String = GetRFCs(rows)
                        ' dr holds this bitacora's deleted rows from the snapshot, and its length
                        ' is subtracted from NumRegistros. The id is written as a quoted literal,
                        ' which the DataTable filter converts to the column type for the
                        ' comparison.
                        Dim dr() As DataRow = rows.Select("Idbitacora = '" & CStr(IdBitacora) & "'")
                        With objbitacora
                            ' NumRecibos is set to NumRecinosGenerados when that is positive and
                            ' to 0 otherwise. So the equality test that follows holds whenever the
                            ' generated count is zero or more, and the bitacora is then marked
                            ' complete without error.
                            If .NumRecinosGenerados > 0 Then
                                .NumRecibos = .NumRecinosGenerados
                            Else
                                .NumRecibos = 0
                            End If
                            ' For example, a bitacora with 120 registros, 100 generated and 20
                            ' deleted rows ends with NumRecibos 100, NumRegistros 100 and Completo
                            ' True.
                            .NumRegistros = .NumRegistros - dr.Length
                            If .NumRecibos = .NumRecinosGenerados Then
                                .Completo = True
                                .HasError = False
                            End If
                        End With
                        ' Each bitacora is saved through CLS_BitacoraDAL.Update right after its
                        ' own adjustment, one call per IdBitacora.
                        ObjBitacoraDAL.Update(objbitacora)
                    Next

                    Return True

                Else
                    Return False
                End If
            Catch ex As Exception
                ' A failure rolls the transaction back and surfaces as a plain Exception carrying
                ' only the message.
                ObjTrans.RollBackTransaction()
                ObjTrans.Dispose()
                Throw New System.Exception(ex.Message)
            End Try
        End Using
    End Function
#Region "GetEntityObject"

    ''' <summary>
    ''' Loads every live row of the header table (Num_doc above zero) and maps each one through
    ''' GetEntityObjects(Row). An empty result returns Nothing rather than an empty list, and an
    ''' unresolved HeaderTableName throws.
    ''' </summary>
    Public Function GetEntityObjects() As List(Of CLS_ReciboInfo)
        Try
            If Not String.IsNullOrWhiteSpace(HeaderTableName) Then
                Dim objList As New List(Of CLS_ReciboInfo)
                ' All columns are read because the row mapper requires every column it names to
                ' exist in the row.
                Dim Rows As DataTable = SqlHelper.ExecuteDatatable(String.Format("select * from {0} " & "where Num_doc > 0", HeaderTableName), m_ConnectionString)
                If Rows IsNot Nothing AndAlso Rows.Rows.Count > 0 Then
                    For Each Row As DataRow In Rows.Rows
                        objList.Add(Me.GetEntityObjects(Row))
                    Next
                    ' The list is returned only when at least one row came back; otherwise control
                    ' falls through to the final Return Nothing.
                    Return objList
                End If
            Else
                ' Raised whenever HeaderTableName is empty, for example when the constructor found
                ' no system connection string.
                Throw New Exception("No recibi el string de conexion.")
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies one eRecibos row into a new CLS_ReciboInfo, column by column. A property is set only
    ''' when its column is not NULL and its text form is not blank; otherwise it keeps the default
    ''' of CLS_ReciboInfo. Every named column must exist in the row, or the indexer throws and the
    ''' call fails as a plain Exception.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow) As CLS_ReciboInfo
        Try
            Dim Obj As New CLS_ReciboInfo
            With Obj
                ' AndAlso short-circuits, so IsValid2Continue runs only for non-NULL values. An
                ' Email of three spaces is skipped, while a numeric 0 passes because its text '0'
                ' is not blank.
                If Not IsDBNull(Row("Antiguedad")) AndAlso Me.IsValid2Continue("Antiguedad", Row) Then
                    ' CType converts the stored value to the property's type. A value that cannot
                    ' convert to that type raises an exception, and the whole row fails.
                    .Antiguedad = CType(Row("Antiguedad"), Integer)
                End If
                If Not IsDBNull(Row("Banco")) AndAlso Me.IsValid2Continue("Banco", Row) Then
                    .Banco = CType(Row("Banco"), String)
                End If
                If Not IsDBNull(Row("Calle")) AndAlso Me.IsValid2Continue("Calle", Row) Then
                    .Calle = CType(Row("Calle"), String)
                End If
                If Not IsDBNull(Row("CLABE")) AndAlso Me.IsValid2Continue("CLABE", Row) Then
                    .CLABE = CType(Row("CLABE"), String)
                End If
                If Not IsDBNull(Row("Clave")) AndAlso Me.IsValid2Continue("Clave", Row) Then
                    .Clave = CType(Row("Clave"), String)
                End If
                If Not IsDBNull(Row("CodigoPostal")) AndAlso Me.IsValid2Continue("CodigoPostal", Row) Then
                    .CodigoPostal = CType(Row("CodigoPostal"), String)
                End If
                If Not IsDBNull(Row("Colonia")) AndAlso Me.IsValid2Continue("Colonia", Row) Then
                    .Colonia = CType(Row("Colonia"), String)
                End If
                If Not IsDBNull(Row("Concepto")) AndAlso Me.IsValid2Continue("Concepto", Row) Then
                    .Concepto = CType(Row("Concepto"), String)
                End If
                If Not IsDBNull(Row("CURP")) AndAlso Me.IsValid2Continue("CURP", Row) Then
                    .CURP = CType(Row("CURP"), String)
                End If
                If Not IsDBNull(Row("Departamento")) AndAlso Me.IsValid2Continue("Departamento", Row) Then
                    .Departamento = CType(Row("Departamento"), String)
                End If
                If Not IsDBNull(Row("DescuentoIncapacidad")) AndAlso Me.IsValid2Continue("DescuentoIncapacidad", Row) Then
                    .DescuentoIncapacidad = CType(Row("DescuentoIncapacidad"), Decimal)
                End If
                If Not IsDBNull(Row("DiasHorasExtra")) AndAlso Me.IsValid2Continue("DiasHorasExtra", Row) Then
                    .DiasHorasExtra = CType(Row("DiasHorasExtra"), Integer)
                End If
                If Not IsDBNull(Row("DiasIncapacidad")) AndAlso Me.IsValid2Continue("DiasIncapacidad", Row) Then
                    .DiasIncapacidad = CType(Row("DiasIncapacidad"), Decimal)
                End If
                If Not IsDBNull(Row("Email")) AndAlso Me.IsValid2Continue("Email", Row) Then
                    .Email = CType(Row("Email"), String)
                End If
                If Not IsDBNull(Row("Estado")) AndAlso Me.IsValid2Continue("Estado", Row) Then
                    .Estado = CType(Row("Estado"), String)
                End If
                If Not IsDBNull(Row("FechaFinalPago")) AndAlso Me.IsValid2Continue("FechaFinalPago", Row) Then
                    ' The date is checked as text by IsValid2Continue, but the assignment converts
                    ' the original column value, not that text.
                    .FechaFinalPago = CType(Row("FechaFinalPago"), Date)
                End If
                If Not IsDBNull(Row("FechaInicialPago")) AndAlso Me.IsValid2Continue("FechaInicialPago", Row) Then
                    .FechaInicialPago = CType(Row("FechaInicialPago"), Date)
                End If
                If Not IsDBNull(Row("FechaInicioRelLaboral")) AndAlso Me.IsValid2Continue("FechaInicioRelLaboral", Row) Then
                    .FechaInicioRelLaboral = CType(Row("FechaInicioRelLaboral"), Date)
                End If
                If Not IsDBNull(Row("FechaPago")) AndAlso Me.IsValid2Continue("FechaPago", Row) Then
                    .FechaPago = CType(Row("FechaPago"), Date)
                End If
                If Not IsDBNull(Row("HorasExtra")) AndAlso Me.IsValid2Continue("HorasExtra", Row) Then
                    .HorasExtra = CType(Row("HorasExtra"), Integer)
                End If
                If Not IsDBNull(Row("ImporteExento")) AndAlso Me.IsValid2Continue("ImporteExento", Row) Then
                    .ImporteExento = CType(Row("ImporteExento"), Decimal)
                End If
                If Not IsDBNull(Row("ImporteGravado")) AndAlso Me.IsValid2Continue("ImporteGravado", Row) Then
                    .ImporteGravado = CType(Row("ImporteGravado"), Decimal)
                End If
                If Not IsDBNull(Row("ImportePagadoHorasExtra")) AndAlso Me.IsValid2Continue("ImportePagadoHorasExtra", Row) Then
                    .ImportePagadoHorasExtra = CType(Row("ImportePagadoHorasExtra"), Decimal)
                End If
                If Not IsDBNull(Row("IVAImporte")) AndAlso Me.IsValid2Continue("IVAImporte", Row) Then
                    .IVAImporte = CType(Row("IVAImporte"), Integer)
                End If
                If Not IsDBNull(Row("Localidad")) AndAlso Me.IsValid2Continue("Localidad", Row) Then
                    .Localidad = CType(Row("Localidad"), String)
                End If
                If Not IsDBNull(Row("Moneda")) AndAlso Me.IsValid2Continue("Moneda", Row) Then
                    .Moneda = CType(Row("Moneda"), String)
                End If
                If Not IsDBNull(Row("Municipio")) AndAlso Me.IsValid2Continue("Municipio", Row) Then
                    .Municipio = CType(Row("Municipio"), String)
                End If
                If Not IsDBNull(Row("NoControl")) AndAlso Me.IsValid2Continue("NoControl", Row) Then
                    .NoControl = CType(Row("NoControl"), Integer)
                End If
                If Not IsDBNull(Row("NoExterior")) AndAlso Me.IsValid2Continue("NoExterior", Row) Then
                    .NoExterior = CType(Row("NoExterior"), String)
                End If
                If Not IsDBNull(Row("NoInterior")) AndAlso Me.IsValid2Continue("NoInterior", Row) Then
                    .NoInterior = CType(Row("NoInterior"), Integer)
                End If
                If Not IsDBNull(Row("NumDiasPagados")) AndAlso Me.IsValid2Continue("NumDiasPagados", Row) Then
                    .NumDiasPagados = CType(Row("NumDiasPagados"), Decimal)
                End If
                If Not IsDBNull(Row("NumEmpleado")) AndAlso Me.IsValid2Continue("NumEmpleado", Row) Then
                    .NumEmpleado = CType(Row("NumEmpleado"), String)
                End If
                If Not IsDBNull(Row("NumSeguridadSocial")) AndAlso Me.IsValid2Continue("NumSeguridadSocial", Row) Then
                    .NumSeguridadSocial = CType(Row("NumSeguridadSocial"), String)
                End If
                If Not IsDBNull(Row("Pais")) AndAlso Me.IsValid2Continue("Pais", Row) Then
                    .Pais = CType(Row("Pais"), String)
                End If
                If Not IsDBNull(Row("PeriodicidadPago")) AndAlso Me.IsValid2Continue("PeriodicidadPago", Row) Then
                    .PeriodicidadPago = CType(Row("PeriodicidadPago"), String)
                End If
                If Not IsDBNull(Row("Puesto")) AndAlso Me.IsValid2Continue("Puesto", Row) Then
                    .Puesto = CType(Row("Puesto"), String)
                End If
                If Not IsDBNull(Row("RazonSocial")) AndAlso Me.IsValid2Continue("RazonSocial", Row) Then
                    .RazonSocial = CType(Row("RazonSocial"), String)
                End If
                If Not IsDBNull(Row("Referencia")) AndAlso Me.IsValid2Continue("Referencia", Row) Then
                    .Referencia = CType(Row("Referencia"), String)
                End If
                If Not IsDBNull(Row("RegistroPatronal")) AndAlso Me.IsValid2Continue("RegistroPatronal", Row) Then
                    .RegistroPatronal = CType(Row("RegistroPatronal"), String)
                End If
                If Not IsDBNull(Row("RFC")) AndAlso Me.IsValid2Continue("RFC", Row) Then
                    .RFC = CType(Row("RFC"), String)
                End If
                If Not IsDBNull(Row("RiesgoPuesto")) AndAlso Me.IsValid2Continue("RiesgoPuesto", Row) Then
                    .RiesgoPuesto = CType(Row("RiesgoPuesto"), String)
                End If
                If Not IsDBNull(Row("SalarioBaseCotApor")) AndAlso Me.IsValid2Continue("SalarioBaseCotApor", Row) Then
                    .SalarioBaseCotApor = CType(Row("SalarioBaseCotApor"), Decimal)
                End If
                If Not IsDBNull(Row("SalarioDiarioIntegrado")) AndAlso Me.IsValid2Continue("SalarioDiarioIntegrado", Row) Then
                    .SalarioDiarioIntegrado = CType(Row("SalarioDiarioIntegrado"), Decimal)
                End If
                If Not IsDBNull(Row("Serie")) AndAlso Me.IsValid2Continue("Serie", Row) Then
                    .Serie = CType(Row("Serie"), String)
                End If
                If Not IsDBNull(Row("Subtotal")) AndAlso Me.IsValid2Continue("Subtotal", Row) Then
                    .Subtotal = CType(Row("Subtotal"), Decimal)
                End If
                If Not IsDBNull(Row("Sucursal")) AndAlso Me.IsValid2Continue("Sucursal", Row) Then
                    .Sucursal = CType(Row("Sucursal"), Integer)
                End If
                If Not IsDBNull(Row("TipoContrato")) AndAlso Me.IsValid2Continue("TipoContrato", Row) Then
                    .TipoContrato = CType(Row("TipoContrato"), String)
                End If
                If Not IsDBNull(Row("TipodeCambio")) AndAlso Me.IsValid2Continue("TipodeCambio", Row) Then
                    .TipodeCambio = CType(Row("TipodeCambio"), Integer)
                End If
                If Not IsDBNull(Row("TipoHorasExtra")) AndAlso Me.IsValid2Continue("TipoHorasExtra", Row) Then
                    .TipoHorasExtra = CType(Row("TipoHorasExtra"), String)
                End If
                If Not IsDBNull(Row("TipoIncapacidad")) AndAlso Me.IsValid2Continue("TipoIncapacidad", Row) Then
                    .TipoIncapacidad = CType(Row("TipoIncapacidad"), Integer)
                End If
                If Not IsDBNull(Row("TipoJornada")) AndAlso Me.IsValid2Continue("TipoJornada", Row) Then
                    .TipoJornada = CType(Row("TipoJornada"), String)
                End If
                If Not IsDBNull(Row("TipoMovimiento")) AndAlso Me.IsValid2Continue("TipoMovimiento", Row) Then
                    .TipoMovimiento = CType(Row("TipoMovimiento"), String)
                End If
                If Not IsDBNull(Row("TipoPercepcion_Deduccion")) AndAlso Me.IsValid2Continue("TipoPercepcion_Deduccion", Row) Then
                    .TipoPercepcion_Deduccion = CType(Row("TipoPercepcion_Deduccion"), String)
                End If
                If Not IsDBNull(Row("TipoRegimen")) AndAlso Me.IsValid2Continue("TipoRegimen", Row) Then
                    .TipoRegimen = CType(Row("TipoRegimen"), String)
                End If
                If Not IsDBNull(Row("Total")) AndAlso Me.IsValid2Continue("Total", Row) Then
                    .Total = CType(Row("Total"), Decimal)
                End If
                If Not IsDBNull(Row("IdOperation")) AndAlso Me.IsValid2Continue("IdOperation", Row) Then
                    .IdOperation = CType(Row("IdOperation"), Integer)
                End If
                If Not IsDBNull(Row("Folio")) AndAlso Me.IsValid2Continue("Folio", Row) Then
                    .Folio = CType(Row("Folio"), String)
                End If
                If Not IsDBNull(Row("Procesado")) AndAlso Me.IsValid2Continue("Procesado", Row) Then
                    .Procesado = CType(Row("Procesado"), Integer)
                End If
                If Not IsDBNull(Row("IdBitacora")) AndAlso Me.IsValid2Continue("IdBitacora", Row) Then
                    .IdBitacora = CType(Row("IdBitacora"), Integer)
                End If
                If Not IsDBNull(Row("ErrorMessage")) AndAlso Me.IsValid2Continue("ErrorMessage", Row) Then
                    .ErrorMessage = CType(Row("ErrorMessage"), String)
                End If
                If Not IsDBNull(Row("MetodoPago")) AndAlso Me.IsValid2Continue("MetodoPago", Row) Then
                    .MetodoPago = CType(Row("MetodoPago"), String)
                End If
                If Not IsDBNull(Row("CondicionesDePago")) AndAlso Me.IsValid2Continue("CondicionesDePago", Row) Then
                    .CondicionesDePago = CType(Row("CondicionesDePago"), String)
                End If
                If Not IsDBNull(Row("FormaPago")) AndAlso Me.IsValid2Continue("FormaPago", Row) Then
                    .FormaPago = CType(Row("FormaPago"), String)
                End If
                If Not IsDBNull(Row("ClaveNomina")) AndAlso Me.IsValid2Continue("ClaveNomina", Row) Then
                    .ClaveNomina = CType(Row("ClaveNomina"), String)
                End If
                If Not IsDBNull(Row("ConceptoPago")) AndAlso Me.IsValid2Continue("ConceptoPago", Row) Then
                    .ConceptoPago = CType(Row("ConceptoPago"), String)
                End If
                If Not IsDBNull(Row("ComprobanteId")) AndAlso Me.IsValid2Continue("ComprobanteId", Row) Then
                    .ComprobanteId = CType(Row("ComprobanteId"), Integer)
                End If
                If Not IsDBNull(Row("ComprobanteBookId")) AndAlso Me.IsValid2Continue("ComprobanteBookId", Row) Then
                    .ComprobanteBookId = CType(Row("ComprobanteBookId"), Integer)
                End If
                If Not IsDBNull(Row("IsCanceled")) AndAlso Me.IsValid2Continue("IsCanceled", Row) Then
                    ' Boolean columns pass the blank check as 'True' or 'False', so a stored False
                    ' is copied rather than skipped.
                    .IsCanceled = CType(Row("IsCanceled"), Boolean)
                End If
                If Not IsDBNull(Row("Series_Folios")) AndAlso Me.IsValid2Continue("Series_Folios", Row) Then
                    .Series_Folios = CType(Row("Series_Folios"), String)
                End If
                If Not IsDBNull(Row("IsInGuardata")) AndAlso Me.IsValid2Continue("IsInGuardata", Row) Then
                    .IsInGuardata = CType(Row("IsInGuardata"), Boolean)
                End If
                If Not IsDBNull(Row("EncExtraNumerico1")) AndAlso Me.IsValid2Continue("EncExtraNumerico1", Row) Then
                    .EncExtraNumerico1 = CType(Row("EncExtraNumerico1"), Double)
                End If
                If Not IsDBNull(Row("EncExtraNumerico2")) AndAlso Me.IsValid2Continue("EncExtraNumerico2", Row) Then
                    .EncExtraNumerico2 = CType(Row("EncExtraNumerico2"), Double)
                End If
                If Not IsDBNull(Row("EncExtraNumerico3")) AndAlso Me.IsValid2Continue("EncExtraNumerico3", Row) Then
                    .EncExtraNumerico3 = CType(Row("EncExtraNumerico3"), Double)
                End If
                If Not IsDBNull(Row("EncExtraNumerico4")) AndAlso Me.IsValid2Continue("EncExtraNumerico4", Row) Then
                    .EncExtraNumerico4 = CType(Row("EncExtraNumerico4"), Double)
                End If
                If Not IsDBNull(Row("EncExtraNumerico5")) AndAlso Me.IsValid2Continue("EncExtraNumerico5", Row) Then
                    .EncExtraNumerico5 = CType(Row("EncExtraNumerico5"), Double)
                End If
                If Not IsDBNull(Row("EncExtraNumerico6")) AndAlso Me.IsValid2Continue("EncExtraNumerico6", Row) Then
                    .EncExtraNumerico6 = CType(Row("EncExtraNumerico6"), Double)
                End If
                If Not IsDBNull(Row("EncExtraNumerico7")) AndAlso Me.IsValid2Continue("EncExtraNumerico7", Row) Then
                    .EncExtraNumerico7 = CType(Row("EncExtraNumerico7"), Double)
                End If
                If Not IsDBNull(Row("EncExtraNumerico8")) AndAlso Me.IsValid2Continue("EncExtraNumerico8", Row) Then
                    .EncExtraNumerico8 = CType(Row("EncExtraNumerico8"), Double)
                End If
                If Not IsDBNull(Row("EncExtraNumerico9")) AndAlso Me.IsValid2Continue("EncExtraNumerico9", Row) Then
                    .EncExtraNumerico9 = CType(Row("EncExtraNumerico9"), Double)
                End If
                If Not IsDBNull(Row("EncExtraNumerico10")) AndAlso Me.IsValid2Continue("EncExtraNumerico10", Row) Then
                    .EncExtraNumerico10 = CType(Row("EncExtraNumerico10"), Double)
                End If
                If Not IsDBNull(Row("DetExtraNumerico1")) AndAlso Me.IsValid2Continue("DetExtraNumerico1", Row) Then
                    .DetExtraNumerico1 = CType(Row("DetExtraNumerico1"), Double)
                End If
                If Not IsDBNull(Row("DetExtraNumerico2")) AndAlso Me.IsValid2Continue("DetExtraNumerico2", Row) Then
                    .DetExtraNumerico2 = CType(Row("DetExtraNumerico2"), Double)
                End If
                If Not IsDBNull(Row("DetExtraNumerico3")) AndAlso Me.IsValid2Continue("DetExtraNumerico3", Row) Then
                    .DetExtraNumerico3 = CType(Row("DetExtraNumerico3"), Double)
                End If
                If Not IsDBNull(Row("DetExtraNumerico4")) AndAlso Me.IsValid2Continue("DetExtraNumerico4", Row) Then
                    ' DetExtraNumerico4 and DetExtraNumerico9 are read as String while the other
                    ' DetExtraNumerico columns are read as Double. Insert and Update also pass
                    ' those two without conversion.
                    .DetExtraNumerico4 = CType(Row("DetExtraNumerico4"), String)
                End If
                If Not IsDBNull(Row("DetExtraNumerico5")) AndAlso Me.IsValid2Continue("DetExtraNumerico5", Row) Then
                    .DetExtraNumerico5 = CType(Row("DetExtraNumerico5"), Double)
                End If
                If Not IsDBNull(Row("DetExtraNumerico6")) AndAlso Me.IsValid2Continue("DetExtraNumerico6", Row) Then
                    .DetExtraNumerico6 = CType(Row("DetExtraNumerico6"), Double)
                End If
                If Not IsDBNull(Row("DetExtraNumerico7")) AndAlso Me.IsValid2Continue("DetExtraNumerico7", Row) Then
                    .DetExtraNumerico7 = CType(Row("DetExtraNumerico7"), Double)
                End If
                If Not IsDBNull(Row("DetExtraNumerico8")) AndAlso Me.IsValid2Continue("DetExtraNumerico8", Row) Then
                    .DetExtraNumerico8 = CType(Row("DetExtraNumerico8"), Double)
                End If
                If Not IsDBNull(Row("DetExtraNumerico9")) AndAlso Me.IsValid2Continue("DetExtraNumerico9", Row) Then
                    .DetExtraNumerico9 = CType(Row("DetExtraNumerico9"), String)
                End If
                If Not IsDBNull(Row("DetExtraNumerico10")) AndAlso Me.IsValid2Continue("DetExtraNumerico10", Row) Then
                    .DetExtraNumerico10 = CType(Row("DetExtraNumerico10"), Double)
                End If
                If Not IsDBNull(Row("EncObservaciones1")) AndAlso Me.IsValid2Continue("EncObservaciones1", Row) Then
                    .EncObservaciones1 = CType(Row("EncObservaciones1"), String)
                End If
                If Not IsDBNull(Row("EncObservaciones2")) AndAlso Me.IsValid2Continue("EncObservaciones2", Row) Then
                    .EncObservaciones2 = CType(Row("EncObservaciones2"), String)
                End If
                If Not IsDBNull(Row("EncObservaciones3")) AndAlso Me.IsValid2Continue("EncObservaciones3", Row) Then
                    .EncObservaciones3 = CType(Row("EncObservaciones3"), String)
                End If
                If Not IsDBNull(Row("EncObservaciones4")) AndAlso Me.IsValid2Continue("EncObservaciones4", Row) Then
                    .EncObservaciones4 = CType(Row("EncObservaciones4"), String)
                End If
                If Not IsDBNull(Row("EncObservaciones5")) AndAlso Me.IsValid2Continue("EncObservaciones5", Row) Then
                    .EncObservaciones5 = CType(Row("EncObservaciones5"), String)
                End If
                If Not IsDBNull(Row("EncObservaciones6")) AndAlso Me.IsValid2Continue("EncObservaciones6", Row) Then
                    .EncObservaciones6 = CType(Row("EncObservaciones6"), String)
                End If
                If Not IsDBNull(Row("EncObservaciones7")) AndAlso Me.IsValid2Continue("EncObservaciones7", Row) Then
                    .EncObservaciones7 = CType(Row("EncObservaciones7"), String)
                End If
                If Not IsDBNull(Row("EncObservaciones8")) AndAlso Me.IsValid2Continue("EncObservaciones8", Row) Then
                    .EncObservaciones8 = CType(Row("EncObservaciones8"), String)
                End If
                If Not IsDBNull(Row("EncObservaciones9")) AndAlso Me.IsValid2Continue("EncObservaciones9", Row) Then
                    .EncObservaciones9 = CType(Row("EncObservaciones9"), String)
                End If
                If Not IsDBNull(Row("EncObservaciones10")) AndAlso Me.IsValid2Continue("EncObservaciones10", Row) Then
                    .EncObservaciones10 = CType(Row("EncObservaciones10"), String)
                End If
                If Not IsDBNull(Row("DetObservaciones1")) AndAlso Me.IsValid2Continue("DetObservaciones1", Row) Then
                    .DetObservaciones1 = CType(Row("DetObservaciones1"), String)
                End If
                If Not IsDBNull(Row("DetObservaciones2")) AndAlso Me.IsValid2Continue("DetObservaciones2", Row) Then
                    .DetObservaciones2 = CType(Row("DetObservaciones2"), String)
                End If
                If Not IsDBNull(Row("DetObservaciones3")) AndAlso Me.IsValid2Continue("DetObservaciones3", Row) Then
                    .DetObservaciones3 = CType(Row("DetObservaciones3"), String)
                End If
                If Not IsDBNull(Row("DetObservaciones4")) AndAlso Me.IsValid2Continue("DetObservaciones4", Row) Then
                    .DetObservaciones4 = CType(Row("DetObservaciones4"), String)
                End If
                If Not IsDBNull(Row("DetObservaciones5")) AndAlso Me.IsValid2Continue("DetObservaciones5", Row) Then
                    .DetObservaciones5 = CType(Row("DetObservaciones5"), String)
                End If
                If Not IsDBNull(Row("DetObservaciones6")) AndAlso Me.IsValid2Continue("DetObservaciones6", Row) Then
                    .DetObservaciones6 = CType(Row("DetObservaciones6"), String)
                End If
                If Not IsDBNull(Row("DetObservaciones7")) AndAlso Me.IsValid2Continue("DetObservaciones7", Row) Then
                    .DetObservaciones7 = CType(Row("DetObservaciones7"), String)
                End If
                If Not IsDBNull(Row("DetObservaciones8")) AndAlso Me.IsValid2Continue("DetObservaciones8", Row) Then
                    .DetObservaciones8 = CType(Row("DetObservaciones8"), String)
                End If
                If Not IsDBNull(Row("DetObservaciones9")) AndAlso Me.IsValid2Continue("DetObservaciones9", Row) Then
                    .DetObservaciones9 = CType(Row("DetObservaciones9"), String)
                End If
                If Not IsDBNull(Row("DetObservaciones10")) AndAlso Me.IsValid2Continue("DetObservaciones10", Row) Then
                    .DetObservaciones10 = CType(Row("DetObservaciones10"), String)
                End If
                If Not IsDBNull(Row("espirit_empresa")) AndAlso Me.IsValid2Continue("espirit_empresa", Row) Then
                    .espirit_empresa = CType(Row("espirit_empresa"), String)
                End If
                If Not IsDBNull(Row("espirit_sucursal")) AndAlso Me.IsValid2Continue("espirit_sucursal", Row) Then
                    .espirit_sucursal = CType(Row("espirit_sucursal"), String)
                End If
                If Not IsDBNull(Row("espirit_tiponomina")) AndAlso Me.IsValid2Continue("espirit_tiponomina", Row) Then
                    .espirit_tiponomina = CType(Row("espirit_tiponomina"), String)
                End If
                If Not IsDBNull(Row("espirit_periodo")) AndAlso Me.IsValid2Continue("espirit_periodo", Row) Then
                    .espirit_periodo = CType(Row("espirit_periodo"), String)
                End If

            End With
            ' The object is returned even when no column was copied, so an all-NULL row yields a
            ' CLS_ReciboInfo holding only defaults.
            Return Obj
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the parameterless overload but is limited to one bitacora. Overload resolution
    ''' picks this version for an Integer argument; a Long, a String or an Object-typed argument
    ''' binds to the DataTable overload below.
    ''' </summary>
    Public Function GetEntityObjects(ByVal IdBitacora As Integer) As List(Of CLS_ReciboInfo)
        Try
            If Not String.IsNullOrWhiteSpace(HeaderTableName) Then
                ' IdBitacora is an Integer here, so its formatted text is always a plain number.
                Dim Rows As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where IdBitacora = {1} and num_doc >0", HeaderTableName, IdBitacora), m_ConnectionString)
                If Rows IsNot Nothing AndAlso Rows.Rows.Count > 0 Then
                    Dim objList As New List(Of CLS_ReciboInfo)
                    For Each Row As DataRow In Rows.Rows
                        objList.Add(Me.GetEntityObjects(Row))
                    Next
                    Return objList
                End If
            Else
                Throw New Exception("No recibi el el string de conexion")
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        ' Nothing is returned when the bitacora has no live rows.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns one bitacora's raw live rows as a DataTable instead of mapped objects, or Nothing
    ''' when there are none.
    ''' </summary>
    Public Function GetEntityObjects(ByVal IdBitacora As Object) As DataTable
        Dim Result As DataTable = Nothing
        Try
            If Not String.IsNullOrWhiteSpace(HeaderTableName) Then
                ' IdBitacora goes into the SQL as its ToString text, so it must render as a number
                ' for the query to parse.
                Dim Rows As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where IdBitacora = {1} and num_doc >0", HeaderTableName, IdBitacora), m_ConnectionString)
                If Rows IsNot Nothing AndAlso Rows.Rows.Count > 0 Then
                    Result = Rows
                End If
            Else
                Throw New Exception("No recibi el el string de conexion")
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Result
    End Function

#End Region

#Region "Insert"
    ''' <summary>
    ''' Writes one receipt into the header table through Functions.InsertinBook and returns whatever
    ''' that helper returns. It returns 0 when the object is Nothing or HeaderTableName is empty.
    ''' Each CLS_FieldValues pairs a column name with its value as text. Fields tagged Numerico or
    ''' Fecha carry that type, and the rest use the constructor's default.
    ''' </summary>
    Public Function Insert(ByVal m_ReciboInfo As CLS_ReciboInfo) As Integer
        Dim Result As Integer = 0
        Try
            If m_ReciboInfo IsNot Nothing Then
                With m_ReciboInfo
                    Dim objfieldsvalues As New List(Of CLS_FieldValues)
                    ' Numbers and dates become text through CType, which formats them with the
                    ' current culture.
                    objfieldsvalues.Add(New CLS_FieldValues("Antiguedad", CType(.Antiguedad, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Banco", .Banco, ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Calle", .Calle))
                    objfieldsvalues.Add(New CLS_FieldValues("CLABE", .CLABE))
                    objfieldsvalues.Add(New CLS_FieldValues("Clave", .Clave))
                    objfieldsvalues.Add(New CLS_FieldValues("CodigoPostal", .CodigoPostal))
                    objfieldsvalues.Add(New CLS_FieldValues("Colonia", .Colonia))
                    objfieldsvalues.Add(New CLS_FieldValues("Concepto", .Concepto))
                    objfieldsvalues.Add(New CLS_FieldValues("CURP", .CURP))
                    objfieldsvalues.Add(New CLS_FieldValues("Departamento", .Departamento))
                    objfieldsvalues.Add(New CLS_FieldValues("DescuentoIncapacidad", CType(.DescuentoIncapacidad, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DiasHorasExtra", CType(.DiasHorasExtra, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DiasIncapacidad", CType(.DiasIncapacidad, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Email", .Email))
                    objfieldsvalues.Add(New CLS_FieldValues("Estado", .Estado))
                    objfieldsvalues.Add(New CLS_FieldValues("FechaFinalPago", CType(.FechaFinalPago, String), ModEnums.FieldType.Fecha))
                    objfieldsvalues.Add(New CLS_FieldValues("FechaInicialPago", CType(.FechaInicialPago, String), ModEnums.FieldType.Fecha))
                    objfieldsvalues.Add(New CLS_FieldValues("FechaInicioRelLaboral", CType(.FechaInicioRelLaboral, String), ModEnums.FieldType.Fecha))
                    objfieldsvalues.Add(New CLS_FieldValues("FechaPago", CType(.FechaPago, String), ModEnums.FieldType.Fecha))
                    objfieldsvalues.Add(New CLS_FieldValues("HorasExtra", CType(.HorasExtra, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("ImporteExento", CType(.ImporteExento, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("ImporteGravado", CType(.ImporteGravado, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("ImportePagadoHorasExtra", CType(.ImportePagadoHorasExtra, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("IVAImporte", CType(.IVAImporte, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Localidad", .Localidad))
                    objfieldsvalues.Add(New CLS_FieldValues("Moneda", .Moneda))
                    objfieldsvalues.Add(New CLS_FieldValues("Municipio", .Municipio))
                    objfieldsvalues.Add(New CLS_FieldValues("NoControl", CType(.NoControl, String)))
                    objfieldsvalues.Add(New CLS_FieldValues("NoExterior", .NoExterior))
                    objfieldsvalues.Add(New CLS_FieldValues("NoInterior", CType(.NoInterior, String)))
                    objfieldsvalues.Add(New CLS_FieldValues("NumDiasPagados", CType(.NumDiasPagados, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("NumEmpleado", .NumEmpleado))
                    objfieldsvalues.Add(New CLS_FieldValues("NumSeguridadSocial", .NumSeguridadSocial))
                    objfieldsvalues.Add(New CLS_FieldValues("Pais", .Pais))
                    objfieldsvalues.Add(New CLS_FieldValues("PeriodicidadPago", .PeriodicidadPago))
                    objfieldsvalues.Add(New CLS_FieldValues("Puesto", .Puesto))
                    objfieldsvalues.Add(New CLS_FieldValues("RazonSocial", .RazonSocial))
                    objfieldsvalues.Add(New CLS_FieldValues("Referencia", .Referencia))
                    objfieldsvalues.Add(New CLS_FieldValues("RegistroPatronal", .RegistroPatronal))
                    objfieldsvalues.Add(New CLS_FieldValues("RFC", .RFC))
                    objfieldsvalues.Add(New CLS_FieldValues("RiesgoPuesto", .RiesgoPuesto, ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("SalarioBaseCotApor", CType(.SalarioBaseCotApor, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("SalarioDiarioIntegrado", CType(.SalarioDiarioIntegrado, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Serie", .Serie))
                    objfieldsvalues.Add(New CLS_FieldValues("Subtotal", CType(.Subtotal, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Sucursal", CType(.Sucursal, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("TipoContrato", .TipoContrato))
                    objfieldsvalues.Add(New CLS_FieldValues("TipodeCambio", CType(.TipodeCambio, String)))
                    objfieldsvalues.Add(New CLS_FieldValues("TipoHorasExtra", .TipoHorasExtra))
                    objfieldsvalues.Add(New CLS_FieldValues("TipoIncapacidad", CType(.TipoIncapacidad, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("TipoJornada", .TipoJornada))
                    objfieldsvalues.Add(New CLS_FieldValues("TipoMovimiento", .TipoMovimiento))
                    objfieldsvalues.Add(New CLS_FieldValues("TipoPercepcion_Deduccion", .TipoPercepcion_Deduccion))
                    objfieldsvalues.Add(New CLS_FieldValues("TipoRegimen", .TipoRegimen, ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Total", CType(.Total, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Folio", .Folio))
                    objfieldsvalues.Add(New CLS_FieldValues("IdOperation", CType(.IdOperation, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Procesado", CType(.Procesado, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("IdBitacora", CType(.IdBitacora, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("ErrorMessage", .ErrorMessage))
                    objfieldsvalues.Add(New CLS_FieldValues("MetodoPago", .MetodoPago))
                    objfieldsvalues.Add(New CLS_FieldValues("CondicionesDePago", .CondicionesDePago))
                    objfieldsvalues.Add(New CLS_FieldValues("FormaPago", .FormaPago))
                    objfieldsvalues.Add(New CLS_FieldValues("ClaveNomina", .ClaveNomina))
                    objfieldsvalues.Add(New CLS_FieldValues("ConceptoPago", .ConceptoPago))
                    objfieldsvalues.Add(New CLS_FieldValues("ComprobanteId", CType(.ComprobanteId, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("ComprobanteBookId", CType(.ComprobanteBookId, String), ModEnums.FieldType.Numerico))
                    ' IIf maps True to 1 and False to 0 before the text conversion, and
                    ' IsInGuardata below follows the same rule.
                    objfieldsvalues.Add(New CLS_FieldValues("IsCanceled", CType(IIf(.IsCanceled = True, 1, 0), String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Series_Folios", .Series_Folios))
                    objfieldsvalues.Add(New CLS_FieldValues("IsInGuardata", CType(IIf(.IsInGuardata = True, 1, 0), String), ModEnums.FieldType.Numerico))

                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico1", CType(.EncExtraNumerico1, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico2", CType(.EncExtraNumerico2, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico3", CType(.EncExtraNumerico3, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico4", CType(.EncExtraNumerico4, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico5", CType(.EncExtraNumerico5, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico6", CType(.EncExtraNumerico6, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico7", CType(.EncExtraNumerico7, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico8", CType(.EncExtraNumerico8, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico9", CType(.EncExtraNumerico9, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico10", CType(.EncExtraNumerico10, String), ModEnums.FieldType.Numerico))

                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico1", CType(.DetExtraNumerico1, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico2", CType(.DetExtraNumerico2, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico3", CType(.DetExtraNumerico3, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico4", .DetExtraNumerico4, ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico5", CType(.DetExtraNumerico5, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico6", CType(.DetExtraNumerico6, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico7", CType(.DetExtraNumerico7, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico8", CType(.DetExtraNumerico8, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico9", .DetExtraNumerico9, ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico10", CType(.DetExtraNumerico10, String), ModEnums.FieldType.Numerico))

                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones1", .EncObservaciones1))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones2", .EncObservaciones2))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones3", .EncObservaciones3))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones4", .EncObservaciones4))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones5", .EncObservaciones5))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones6", .EncObservaciones6))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones7", .EncObservaciones7))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones8", .EncObservaciones8))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones9", .EncObservaciones9))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones10", .EncObservaciones10))

                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones1", .DetObservaciones1))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones2", .DetObservaciones2))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones3", .DetObservaciones3))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones4", .DetObservaciones4))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones5", .DetObservaciones5))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones6", .DetObservaciones6))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones7", .DetObservaciones7))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones8", .DetObservaciones8))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones9", .DetObservaciones9))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones10", .DetObservaciones10))

                    objfieldsvalues.Add(New CLS_FieldValues("espirit_empresa", .espirit_empresa))
                    objfieldsvalues.Add(New CLS_FieldValues("espirit_sucursal", .espirit_sucursal))
                    objfieldsvalues.Add(New CLS_FieldValues("espirit_tiponomina", .espirit_tiponomina))
                    objfieldsvalues.Add(New CLS_FieldValues("espirit_periodo", .espirit_periodo))
                    If Not String.IsNullOrWhiteSpace(HeaderTableName) Then
                        ' The returned value comes straight from InsertinBook; this method gives
                        ' it no meaning of its own.
                        Result = Functions.InsertinBook(HeaderTableName, objfieldsvalues, Nothing, ConnectionString)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Result
    End Function
#End Region

#Region "Update"

#Region "Default"
    ''' <summary>
    ''' Rewrites the header-table row identified by the object's Id with all the listed fields
    ''' through Functions.UpdateinBook, and returns that helper's result. It returns 0 when the
    ''' object is Nothing or HeaderTableName is empty. The list mirrors Insert but carries no
    ''' ComprobanteId entry. ComprobanteId is written by the overload that takes it explicitly.
    ''' </summary>
    Public Function Update(ByVal m_ReciboInfo As CLS_ReciboInfo) As Integer
        Dim Result As Integer = 0
        Try
            If m_ReciboInfo IsNot Nothing Then
                With m_ReciboInfo
                    Dim objfieldsvalues As New List(Of CLS_FieldValues)
                    objfieldsvalues.Add(New CLS_FieldValues("Antiguedad", CType(.Antiguedad, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Banco", .Banco, ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Calle", .Calle))
                    objfieldsvalues.Add(New CLS_FieldValues("CLABE", .CLABE))
                    objfieldsvalues.Add(New CLS_FieldValues("Clave", .Clave))
                    objfieldsvalues.Add(New CLS_FieldValues("CodigoPostal", .CodigoPostal))
                    objfieldsvalues.Add(New CLS_FieldValues("Colonia", .Colonia))
                    objfieldsvalues.Add(New CLS_FieldValues("Concepto", .Concepto))
                    objfieldsvalues.Add(New CLS_FieldValues("CURP", .CURP))
                    objfieldsvalues.Add(New CLS_FieldValues("Departamento", .Departamento))
                    objfieldsvalues.Add(New CLS_FieldValues("DescuentoIncapacidad", CType(.DescuentoIncapacidad, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DiasHorasExtra", CType(.DiasHorasExtra, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DiasIncapacidad", CType(.DiasIncapacidad, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DiasHorasExtra", CType(.DiasHorasExtra, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DiasIncapacidad", CType(.DiasIncapacidad, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Email", .Email))
                    objfieldsvalues.Add(New CLS_FieldValues("Estado", .Estado))
                    objfieldsvalues.Add(New CLS_FieldValues("FechaFinalPago", CType(.FechaFinalPago, String), ModEnums.FieldType.Fecha))
                    objfieldsvalues.Add(New CLS_FieldValues("FechaInicialPago", CType(.FechaInicialPago, String), ModEnums.FieldType.Fecha))
                    objfieldsvalues.Add(New CLS_FieldValues("FechaInicioRelLaboral", CType(.FechaInicioRelLaboral, String), ModEnums.FieldType.Fecha))
                    objfieldsvalues.Add(New CLS_FieldValues("FechaPago", CType(.FechaPago, String), ModEnums.FieldType.Fecha))
                    objfieldsvalues.Add(New CLS_FieldValues("HorasExtra", CType(.HorasExtra, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("ImporteExento", CType(.ImporteExento, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("ImporteGravado", CType(.ImporteGravado, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("ImportePagadoHorasExtra", CType(.ImportePagadoHorasExtra, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("IVAImporte", CType(.IVAImporte, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Localidad", .Localidad))
                    objfieldsvalues.Add(New CLS_FieldValues("Moneda", .Moneda))
                    objfieldsvalues.Add(New CLS_FieldValues("Municipio", .Municipio))
                    objfieldsvalues.Add(New CLS_FieldValues("NoControl", CType(.NoControl, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("NoExterior", .NoExterior))
                    objfieldsvalues.Add(New CLS_FieldValues("NoInterior", CType(.NoInterior, String)))
                    objfieldsvalues.Add(New CLS_FieldValues("NumDiasPagados", CType(.NumDiasPagados, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("NumEmpleado", .NumEmpleado))
                    objfieldsvalues.Add(New CLS_FieldValues("NumSeguridadSocial", .NumSeguridadSocial))
                    objfieldsvalues.Add(New CLS_FieldValues("Pais", .Pais))
                    objfieldsvalues.Add(New CLS_FieldValues("PeriodicidadPago", .PeriodicidadPago))
                    objfieldsvalues.Add(New CLS_FieldValues("Puesto", .Puesto))
                    objfieldsvalues.Add(New CLS_FieldValues("RazonSocial", .RazonSocial))
                    objfieldsvalues.Add(New CLS_FieldValues("Referencia", .Referencia))
                    objfieldsvalues.Add(New CLS_FieldValues("RegistroPatronal", .RegistroPatronal))
                    objfieldsvalues.Add(New CLS_FieldValues("RFC", .RFC))
                    objfieldsvalues.Add(New CLS_FieldValues("RiesgoPuesto", .RiesgoPuesto, ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("SalarioBaseCotApor", CType(.SalarioBaseCotApor, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("SalarioDiarioIntegrado", CType(.SalarioDiarioIntegrado, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Serie", .Serie))

                    objfieldsvalues.Add(New CLS_FieldValues("Subtotal", CType(.Subtotal, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Sucursal", CType(.Sucursal, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("TipoContrato", .TipoContrato))
                    objfieldsvalues.Add(New CLS_FieldValues("TipodeCambio", CType(.TipodeCambio, String)))
                    objfieldsvalues.Add(New CLS_FieldValues("TipoHorasExtra", .TipoHorasExtra))
                    objfieldsvalues.Add(New CLS_FieldValues("TipoIncapacidad", CType(.TipoIncapacidad, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("TipoJornada", .TipoJornada))
                    objfieldsvalues.Add(New CLS_FieldValues("TipoMovimiento", .TipoMovimiento))
                    objfieldsvalues.Add(New CLS_FieldValues("TipoPercepcion_Deduccion", .TipoPercepcion_Deduccion))
                    objfieldsvalues.Add(New CLS_FieldValues("TipoRegimen", .TipoRegimen, ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Total", CType(.Total, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Folio", .Folio))
                    objfieldsvalues.Add(New CLS_FieldValues("IdOperation", CType(.IdOperation, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Procesado", CType(.Procesado, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("IdBitacora", CType(.IdBitacora, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("ErrorMessage", .ErrorMessage))
                    objfieldsvalues.Add(New CLS_FieldValues("MetodoPago", .MetodoPago))
                    objfieldsvalues.Add(New CLS_FieldValues("CondicionesDePago", .CondicionesDePago))
                    objfieldsvalues.Add(New CLS_FieldValues("FormaPago", .FormaPago))
                    objfieldsvalues.Add(New CLS_FieldValues("ClaveNomina", .ClaveNomina))
                    objfieldsvalues.Add(New CLS_FieldValues("ConceptoPago", .ConceptoPago))

                    objfieldsvalues.Add(New CLS_FieldValues("ComprobanteBookId", CType(.ComprobanteBookId, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("IsCanceled", CType(IIf(.IsCanceled = True, 1, 0), String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("Series_Folios", .Series_Folios))
                    objfieldsvalues.Add(New CLS_FieldValues("IsInGuardata", CType(IIf(.IsInGuardata = True, 1, 0), String), ModEnums.FieldType.Numerico))

                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico1", CType(.EncExtraNumerico1, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico2", CType(.EncExtraNumerico2, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico3", CType(.EncExtraNumerico3, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico4", CType(.EncExtraNumerico4, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico5", CType(.EncExtraNumerico5, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico6", CType(.EncExtraNumerico6, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico7", CType(.EncExtraNumerico7, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico8", CType(.EncExtraNumerico8, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico9", CType(.EncExtraNumerico9, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("EncExtraNumerico10", CType(.EncExtraNumerico10, String), ModEnums.FieldType.Numerico))

                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico1", CType(.DetExtraNumerico1, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico2", CType(.DetExtraNumerico2, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico3", CType(.DetExtraNumerico3, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico4", .DetExtraNumerico4, ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico5", CType(.DetExtraNumerico5, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico6", CType(.DetExtraNumerico6, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico7", CType(.DetExtraNumerico7, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico8", CType(.DetExtraNumerico8, String), ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico9", .DetExtraNumerico9, ModEnums.FieldType.Numerico))
                    objfieldsvalues.Add(New CLS_FieldValues("DetExtraNumerico10", CType(.DetExtraNumerico10, String), ModEnums.FieldType.Numerico))

                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones1", .EncObservaciones1))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones2", .EncObservaciones2))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones3", .EncObservaciones3))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones4", .EncObservaciones4))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones5", .EncObservaciones5))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones6", .EncObservaciones6))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones7", .EncObservaciones7))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones8", .EncObservaciones8))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones9", .EncObservaciones9))
                    objfieldsvalues.Add(New CLS_FieldValues("EncObservaciones10", .EncObservaciones10))

                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones1", .DetObservaciones1))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones2", .DetObservaciones2))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones3", .DetObservaciones3))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones4", .DetObservaciones4))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones5", .DetObservaciones5))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones6", .DetObservaciones6))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones7", .DetObservaciones7))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones8", .DetObservaciones8))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones9", .DetObservaciones9))
                    objfieldsvalues.Add(New CLS_FieldValues("DetObservaciones10", .DetObservaciones10))

                    objfieldsvalues.Add(New CLS_FieldValues("espirit_empresa", .espirit_empresa))
                    objfieldsvalues.Add(New CLS_FieldValues("espirit_sucursal", .espirit_sucursal))
                    objfieldsvalues.Add(New CLS_FieldValues("espirit_tiponomina", .espirit_tiponomina))
                    objfieldsvalues.Add(New CLS_FieldValues("espirit_periodo", .espirit_periodo))
                    If Not String.IsNullOrWhiteSpace(HeaderTableName) Then
                        ' .Id selects the row to change; m_ConnectionString is the same value the
                        ' ConnectionString property returns.
                        Result = Functions.UpdateinBook(HeaderTableName, objfieldsvalues, Nothing, .Id, m_ConnectionString)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Result
    End Function
#End Region

#Region "Particular"

    Public Function Update(ComprobanteId As Integer, ComprobanteBookId As Integer, Num_Docs As String, Series_Folios As String, Serie As String, Folio As String) As Integer
        Try
            ' Text values have their apostrophes doubled, and Nothing becomes an empty string.
            ' Num_Docs passes through ToNumericList, so ' 12,13 ' with Folio A'1 ends as Folio =
            ' 'A''1' Where num_doc in (12,13) and returns 2 if both rows exist. An empty list
            ' yields IN (), which the server rejects, so the call throws.
            Return SqlHelper.ExecuteScalar(String.Format("Update eRecibos set Procesado = 1, ComprobanteId = {0}, ComprobanteBookId = {1}, ErrorMessage = 'OK', Series_Folios = '{2}', Serie = '{3}', ", ComprobanteId, ComprobanteBookId, If(Series_Folios, "").Replace("'", "''"), If(Serie, "").Replace("'", "''")) & String.Format(" Folio = '{0}' Where num_doc in ({1}) ; Select @@RowCount ", If(Folio, "").Replace("'", "''"), ToNumericList(Num_Docs)), ConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes ErrorMessage on every row whose num_doc is in Num_Docs and returns how many rows
    ''' changed. Unlike the overload above, it leaves Procesado and the comprobante links as they
    ''' are. Num_Docs goes through ToNumericList in the same way.
    ''' </summary>
    Public Function Update(ErrorMessage As String, Num_Docs As String) As Integer
        Dim Rows As Integer = 0
        Try
            ' Apostrophes are removed, not doubled, so a message such as can't is stored as cant.
            ' A Nothing ErrorMessage fails on Contains and surfaces as a plain Exception.
            If ErrorMessage.Contains("'") Then
                ErrorMessage = ErrorMessage.Replace("'", "")
            End If
            Rows = SqlHelper.ExecuteScalar(String.Format("Update eRecibos set ErrorMessage = '{0}'", ErrorMessage) & String.Format("Where Num_Doc in ({0}) ; Select @@RowCount ", ToNumericList(Num_Docs)), ConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Rows
    End Function

    ''' <summary>
    ''' Updates the record with the values setted in the parameters.
    ''' </summary>
    ''' <param Name="ComprobanteId"></param>
    ''' <param Name="ComprobanteBookId"></param>
    ''' <param Name="RFC"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetCancelledRecibo(ComprobanteId As Integer, ComprobanteBookId As Integer, RFC As String) As Integer
        ' Only live rows (num_Doc above zero) of that comprobante and RFC are flagged, and rows of
        ' the same comprobante under another RFC stay untouched. A Nothing RFC is matched as an
        ' empty string.
        Try
            ' Also clears ClaveNomina, so a later ClaveNominaExists check for that clave no longer
            ' finds the cancelled receipt. A failure is raised as an exception, so 0 means no
            ' matching row.
            Return SqlHelper.ExecuteScalar(String.Format("Update eRecibos Set IsCanceled = 1, ClaveNomina = '', IsCancelledInGuardata = 1 where ComprobanteId = {0} and ComprobanteBookId = {1} and RFC = '{2}' and num_Doc >0 select @@RowCount", ComprobanteId, ComprobanteBookId, If(RFC, "").Replace("'", "''")), ConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Updates the record with the values setted in the parameters.
    ''' </summary>
    ''' <param Name="ComprobanteId"></param>
    ''' <param Name="ComprobanteBookId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetIsInGuardata(ComprobanteId As Integer, ComprobanteBookId As Integer) As Integer
        ' Flags every live row of the comprobante, so a comprobante covering three receipt rows
        ' returns 3, and 0 means nothing matched.
        Try
            Return SqlHelper.ExecuteScalar(String.Format("Update eRecibos Set IsInGuardata = 1 where ComprobanteId = {0} and ComprobanteBookId = {1} and num_Doc >0 select @@RowCount", ComprobanteId, ComprobanteBookId), ConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Function UpdateEmail(ComprobanteId As Integer, ComprobanteBookId As Integer, Email As String) As Integer
        ' Sets the same Email on all live rows of the comprobante and returns the number of rows
        ' changed. A Nothing Email is stored as an empty string, and apostrophes are doubled.
        Try
            Return SqlHelper.ExecuteScalar(String.Format("Update eRecibos Set Email = '{0}' where ComprobanteId = {1} and ComprobanteBookId = {2} and num_Doc >0 select @@RowCount", If(Email, "").Replace("'", "''"), ComprobanteId, ComprobanteBookId), ConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region "Recibos Generados"
    ''' <summary>
    ''' Returns the live, non-cancelled rows whose Series_Folios equals the given text exactly, or
    ''' an empty table when none match. A Nothing argument is matched as an empty string. Nothing
    ''' comes back only if ExecuteDatatable itself yields Nothing.
    ''' </summary>
    Public Function GetRecibosBySeriesFolios(ByVal SeriesFolios As String) As DataTable
        Try
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("select * from eRecibos where num_doc > 0 and Series_Folios = '{0}' and isnull(IsCanceled,0) = 0", If(SeriesFolios, "").Replace("'", "''")), ConnectionString)
            If dt IsNot Nothing Then
                Return dt
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function
#End Region

#Region "Delete"

    ''' <summary>
    ''' Soft-deletes by negating NUM_DOC. Id is a NUM_DOC value, not a row key, so 57 becomes -57,
    ''' and the reads that filter num_doc &gt; 0 then skip that row. A second call with 57 finds
    ''' nothing and returns 0. The method also returns 0 when HeaderTableName is empty.
    ''' </summary>
    Public Function Delete(ByVal Id As Integer) As Integer
        Try
            If Not String.IsNullOrWhiteSpace(HeaderTableName) Then
                ' @@RowCount after the update reports how many rows were negated, and 0 when none
                ' matched.
                Return SqlHelper.ExecuteScalar(String.Format("Update {0} set NUM_DOC = NUM_DOC * -1 where NUM_DOC = {1} select @@RowCount ", HeaderTableName, Id), m_ConnectionString)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return 0
    End Function

#End Region

    ''' <summary>
    ''' Returns True when a processed, live, non-cancelled row in the header table already carries
    ''' this ClaveNomina. A Nothing argument is looked up as an empty string, with apostrophes
    ''' doubled.
    ''' </summary>
    Public Function ClaveNominaExists(ClaveNomina As String) As Boolean
        Dim obj As Object = SqlHelper.ExecuteScalar(String.Format("if exists(select num_doc from {0} where ClaveNomina = '{1}' and Procesado = 1 and num_Doc > 0 and isnull(isCanceled,0) = 0 ) select convert(int, 1) else select convert(int, 0); ", HeaderTableName, If(ClaveNomina, "").Replace("'", "''")), m_ConnectionString)
        ' The query always yields an int 1 or 0. obj = 1 is compared late-bound because obj is
        ' Object, and a missing or NULL scalar falls to False.
        If obj IsNot Nothing AndAlso Not IsDBNull(obj) AndAlso IsNumeric(obj) AndAlso obj = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Looks up stamped CFDI documents of an issuer whose FOLIO contains the given text, returning
    ''' at most 100 rows. TOP 100 has no ORDER BY, so the server decides which 100 come back when
    ''' more match.
    ''' </summary>
    Public Function GetComprobantesFromCFDI(RFC As String, Folio As String) As DataTable
        Dim rows As DataTable
        Try
            Dim strSql As New Text.StringBuilder()
            strSql.AppendLine("SELECT TOP 100 ID, FOLIO, SERIE, RECEPTORRFC, FECHATIMBRADO, TOTAL, CFDXML")
            strSql.AppendLine("FROM CFDI")
            ' RFC is compared exactly, while Folio is trimmed and placed between % wildcards.
            ' Folio '12' matches 'A12', '120' and '512', and % or _ inside Folio keep their LIKE
            ' meaning. A Nothing Folio throws at Trim.
            strSql.AppendLine(String.Format("WHERE (EMISORRFC = '{0}') AND (FOLIO LIKE '%{1}%') ", If(RFC, "").Replace("'", "''"), Folio.Trim().Replace("'", "''")))
            ' The CFDI table is read on CONFIG.CONN_STRING_CFD, a connection separate from this
            ' instance's.
            rows = SqlHelper.ExecuteDatatable(strSql.ToString, CONFIG.CONN_STRING_CFD, 999999)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        Return rows
    End Function

    ''' <summary>
    ''' Runs the stored procedure behind the report definition named GetRecibosTimbrados, passing
    ''' the eight filters as @-named parameters, all as strings. Returns Nothing when CLS_ReportBAL
    ''' finds no report with that name.
    ''' </summary>
    Public Function GetRecibosTimbrados(ByVal Tipo As String, Empresa As String, Sucursal As String, TipoNomina As String, Periodo As String, FechaInicio As String, FechaFinal As String, origen As String) As DataTable

        Try

            ' The report definition is looked up on this instance's connection string.
            Dim ObjReport As New CLS_ReportBAL With {.ConnectionString = ConnectionString}
            Dim repo As CLS_ReportInfo = ObjReport.GetReport("GetRecibosTimbrados")
            If repo IsNot Nothing Then

                Dim parameters As New Hashtable
                parameters.Add("@Tipo", Tipo)
                parameters.Add("@Empresa", Empresa)
                parameters.Add("@Sucursal", Sucursal)
                parameters.Add("@TipoNomina", TipoNomina)
                parameters.Add("@Periodo", Periodo)
                parameters.Add("@FechaInicio", FechaInicio)
                parameters.Add("@FechaFinal", FechaFinal)
                parameters.Add("@ORIGEN", origen)
                ' The report layer runs the procedure and returns its table unchanged.
                Return ObjReport.GetReportTableFromStoredProcedure(repo, parameters)

            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns idGuardataProject from the first row of RECIBOGENERALCONFIG. If the scalar comes
    ''' back as Nothing, CInt gives 0. A NULL value from the database fails the conversion and is
    ''' rethrown as a plain Exception.
    ''' </summary>
    Public Function GetRecibosIdGuardata() As Integer
        Dim strSQL As String = String.Format("SELECT idGuardataProject FROM RECIBOGENERALCONFIG").ToString()
        Try

            Dim rows As Integer = CInt(SqlHelper.ExecuteScalar(strSQL, ConnectionString))
            Return rows

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    '''     ''Nombre  : GetRecibosGenerated
    '''               ''realiza una consulta a la tabla eRecibos y Comprobantes que pertenezcan a un mes y año especificado.
    ''' </summary>
    ''' <param Name="Mes">Unterger de Mes</param>
    ''' <param Name="Año">Unterger de Año</param>
    ''' <returns>
    '''''      dt: DataTable que contiene la consulta a los eRecibos y Comprobantes del mes y año recuperados.(NÚMERO DE FILAS = 0 SI NO HAY COMPROBANTES) 
    '''''      ó
    '''''      Null: Si no se encontró información en los campos.
    ''' </returns>
    ''' <remarks>Modulo del DataAccessLayer</remarks>
    Public Function GetRecibosGenerated(Mes As Integer, Año As Integer) As DataTable
        ' Builds one SELECT per comprobante header table involved in the month and year, joins
        ' them with UNION, and runs the result as a single query.
        Try

            Dim TableRecibosGenerated As String = ""
            ' Finds each distinct header table (DBMAESTRA.TAB_ENC) that holds the comprobantes of
            ' live receipts paid in that month and year with a non-empty ComprobanteBookId.
            Dim dtStringTableRecibos As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT DISTINCT M.TAB_ENC FROM eRecibos R LEFT OUTER JOIN DBMAESTRA M ON R.COMPROBANTEBOOKID=M.CVE_BLOQ where YEAR(R.FechaPago) = '{0}' and MONTH (R.FechaPago) = '{1}' AND R.NUM_DOC>0 AND ISNULL(R.ComprobanteBookId,'')<>''", Año, Mes), ConnectionString, 999)
            Dim toUnion As String = "UNION"
            Dim count As Integer = dtStringTableRecibos.Rows.Count
            Dim inicio As Integer = 1
            Dim TabEnc As String
            For Each Row As DataRow In dtStringTableRecibos.Rows
                ' A NULL TAB_ENC, which comes from a receipt whose book id has no DBMAESTRA entry,
                ' fails this conversion, and the whole call throws.
                TabEnc = CType(Row("TAB_ENC"), String)
                ' Each part joins eRecibos to that header table on comprobante id and book id. It
                ' keeps only processed, non-cancelled, live receipts whose comprobante has a UUID.
                ' Grouping collapses a receipt's several movement rows into one output row.
                ' EnGuardata is 'True' when IsInGuardata = 1 and NULL otherwise.
                TableRecibosGenerated = TableRecibosGenerated & String.Format("Select R.Departamento, R.NoControl, R.Email , R.NumEmpleado, R.RazonSocial, R.RFC, R.Serie, R.Series_Folios,C.UUID ,R.Total, R.ComprobanteId, R.ComprobanteBookId ,R.ConceptoPago ,R.FechaPago , R.PeriodicidadPago, R.Sucursal,R.idBitacora,R.IsInGuardata, CASE WHEN R.IsInGuardata = 1 THEN 'True' END AS EnGuardata  from eRecibos R LEFT OUTER JOIN {2} C ON R.ComprobanteId=C.NUM_DOC AND R.ComprobanteBookId=C.CVE_BLOQ  where YEAR(FechaPago) = '{0}' and MONTH (FechaPago) = '{1}' and ISNULL(R.IsCanceled,0) = 0  and ISNULL(R.comprobanteid,0) >  0 and ISNULL( R.comprobantebookid,0) > 0 and ISNULL(R.Procesado,0) = 1 and  (R.NUM_DOC > 0) AND ISNULL(C.UUID,'')<>'' group by R.Email,R.NumEmpleado, R.RazonSocial, R.RFC, R.Serie, R.Series_Folios,C.UUID,R.Total, R.ComprobanteId, R.ComprobanteBookId, R.ConceptoPago,R.PeriodicidadPago,R.FechaPago, R.nocontrol, R.departamento, R.Sucursal, R.idBitacora, R.IsInGuardata", Año, Mes, TabEnc)
                ' UNION is placed only between parts. With three tables, inicio is 1 and 2 on the
                ' first two passes, so UNION follows parts one and two but not part three. UNION
                ' also drops identical rows across parts.
                TableRecibosGenerated = TableRecibosGenerated & (IIf(count > inicio, String.Format("{0} {1} {0}", vbCrLf, toUnion), ""))
                inicio = inicio + 1
            Next

            ' No book tables means no query text, and the method then returns Nothing rather than
            ' an empty table.
            If String.IsNullOrEmpty(TableRecibosGenerated) Then
                Return Nothing
            End If
            ' The combined UNION query runs in one call on this instance's connection.
            Return SqlHelper.ExecuteDatatable(TableRecibosGenerated, ConnectionString, 999)

        Catch ex As Exception
            ' The method name is prefixed to the message so callers that see only the text can
            ' tell where it came from.
            Throw New Exception(String.Format("GetRecibosGenerated:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    '''     ''Nombre  : GetYearsComprobante
    '''               ''obtiene los año de los comprobantes de eRecibos y comprobantes con su respectiva cantidad de comprobantes.
    ''' </summary>
    ''' <returns>
    '''''      dt: DataTable que contiene informacion de los anios obtenidos y sus cantidades de comprobantes (NÚMERO DE FILAS = 0 SI NO HAY REGISTROS) 
    '''''      ó
    '''''      Null: Si no se encontró información.
    ''' </returns>
    ''' <remarks>Modulo del DataAccessLayer</remarks>
    Public Function GetYearsComprobante() As DataTable
        ' Counts eRecibos rows per payment year, newest first. Every row counts, one per movement,
        ' including cancelled and soft-deleted ones. Rows with a NULL FechaPago form a NULL year
        ' with count 0, because COUNT skips NULL values.
        Try
            Dim strSQL As New Text.StringBuilder
            With strSQL
                ' The count column has no alias, so callers must read it by position.
                .AppendFormat("select YEAR(FechaPago) AS Anio,COUNT(YEAR(FechaPago))  from eRecibos ")
                .AppendFormat("GROUP BY YEAR(FechaPago) ORDER BY YEAR(FechaPago) DESC ")
            End With
            Return SqlHelper.ExecuteDatatable(strSQL.ToString, ConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function


    ''' <summary>
    '''     ''Nombre  : GetComprobantesRecibonet
    '''               ''obtiene los IDComprobante y BookId de los eRecibos creados por recibonet en relacion al anio y mes especificado.
    ''' </summary>
    ''' <param Name="Month">Unterger de Mes</param>
    ''' <param Name="Year">Unterger de Año</param>
    ''' <returns>
    '''''      dt: DataTable que contiene informacion de los anios obtenidos y sus cantidades de comprobantes (NÚMERO DE FILAS = 0 SI NO HAY REGISTROS) 
    '''''      ó
    '''''      Null: Si no se encontró información.
    ''' </returns>
    ''' <remarks>Modulo del DataAccessLayer</remarks>
    Public Function GETComprobantesRecibonet(Year As Integer, Month As Integer) As DataTable
        ' Returns one row per ClaveNomina, book, comprobante and payment date among processed, OK,
        ' live receipts of that month, and ContadorRecibo counts the eRecibos rows in each group.
        ' A receipt stored as five movement rows under one ClaveNomina yields one row with
        ' ContadorRecibo 5. IsCanceled is not part of the filter.
        Try
            Dim strSQL = New Text.StringBuilder()
            With strSQL
                .Append("SELECT ")
                .AppendFormat("COUNT(ComprobanteId) AS ContadorRecibo, ComprobanteBookId, ComprobanteId, FechaPago ")
                .AppendFormat(" FROM eRecibos ")
                .Append("WHERE ")
                ' Year and month are compared as quoted literals, which SQL Server converts to
                ' match the integer results of YEAR and MONTH.
                .AppendFormat("Procesado= 1 AND ErrorMessage ='OK' AND  YEAR(FechaPago)='{0}' AND NUM_DOC>0 ", Year)
                .AppendFormat("AND MONTH(FechaPago)='{0}' ", Month)
                .AppendFormat("group by CLAVENOMINA, comprobanteBookId, ComprobanteId, FechaPago ")
            End With

            Return SqlHelper.ExecuteDatatable(strSQL.ToString(), ConnectionString, 9999)

        Catch ex As Exception
            Throw New Exception(String.Format("GETComprobantesRecibonet:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    '''     ''Nombre  : GetComprobantesRecibos
    '''               ''realiza una consulta a los eRecibos que pertenezcan a un mes y año especificado.
    ''' </summary>
    ''' <param Name="Month">Unterger de Mes</param>
    ''' <param Name="Year">Unterger de Año</param>
    ''' <returns>
    '''''      dt: DataTable que contiene la consulta a los eRecibos del mes y año recuperados.(NÚMERO DE FILAS = 0 SI NO HAY COMPROBANTES) 
    '''''      ó
    '''''      Null: Si no se encontró información en los campos.
    ''' </returns>
    ''' <remarks>Modulo del DataAccessLayer</remarks>
    Public Function GetIdBookandIdComprobantesRecibos(Year As Integer, Month As Integer, UUID As String) As DataTable
        ' Gathers, per comprobante book, the header rows of the comprobantes that
        ' GETComprobantesRecibonet finds for the month and puts them into a temporary table. It
        ' then returns those whose UUID is in the given comma list and that are not marked
        ' cancelled.
        Try
            Dim sql As New Text.StringBuilder()

            Dim InQuery As String = String.Empty
            Dim dt As DataTable = GETComprobantesRecibonet(Year, Month)
            ' The temporary table is filled by position: NUM_DOC goes into ID, CFDXML into XMLDOC
            ' and CancelledOnSAT into FECHACANCELACION. ReceptorRFC and ReceptorName go into
            ' RFCTRABAJADOR and NOMBRETRABAJADOR, which hold at most 50 characters each.
            sql.AppendFormat("CREATE TABLE #TMPCANCELACION(ID INT, UUID NVARCHAR(250) COLLATE SQL_Latin1_General_CP1_CI_AS,XMLDOC NVARCHAR(MAX),CANCELADO BIT,FECHACANCELACION DATETIME,FECHATIMBRADO DATETIME,EmisorRFC NVARCHAR(150) COLLATE SQL_Latin1_General_CP1_CI_AS,EmisorName NVARCHAR(150) COLLATE SQL_Latin1_General_CP1_CI_AS ,RFCTRABAJADOR NVARCHAR(50),NOMBRETRABAJADOR NVARCHAR(50),BookId INT ) ")
            If (dt.Rows.Count > 0) Then

                Dim dtFilter As DataTable
                ' The distinct book ids decide how many INSERT blocks the batch gets, one per
                ' book.
                dtFilter = dt.DefaultView.ToTable(True, "ComprobanteBookId")


                For Each row As DataRow In dtFilter.Rows

                    Dim lookUpDR() As DataRow
                    ' dt.Select picks this book's rows from the full result, and the book id comes
                    ' from the data itself as a number.
                    lookUpDR = dt.Select(String.Format("ComprobanteBookId={0}", row("ComprobanteBookId").ToString()))

                    ' Builds the comma list of comprobante ids for this book. Rows (book 7, id
                    ' 10), (book 7, id 11) and (book 9, id 4) produce DBENC7 with IN (10,11) and
                    ' DBENC9 with IN (4). An id that appears in several groups is listed more than
                    ' once, which IN accepts.
                    For Each drShipID As DataRow In lookUpDR
                        If (String.IsNullOrEmpty(InQuery)) Then
                            InQuery = InQuery & drShipID("ComprobanteId")
                        Else
                            InQuery = InQuery & String.Format(",{0}", drShipID("ComprobanteId"))
                        End If
                    Next

                    sql.AppendFormat("INSERT INTO  #TMPCANCELACION  ")
                    sql.AppendFormat("SELECT NUM_DOC, ")
                    sql.AppendFormat("UUID,")
                    sql.AppendFormat("CFDXML AS XML, ")
                    ' A NULL IsCancelledSAT falls to the ELSE branch and counts as cancelled. The
                    ' final CANCELADO = 0 filter therefore keeps only rows whose flag is exactly
                    ' '0'.
                    sql.AppendFormat("CASE WHEN IsCancelledSAT = '0' THEN 0 ELSE 1 END  AS CANCELADO ,")
                    sql.AppendFormat("CancelledOnSAT AS FECHACANCELADO, ")
                    sql.AppendFormat("FechaTimbrado, ")
                    sql.AppendFormat("EmisorRFC, ")
                    sql.AppendFormat("EmisorName, ")
                    sql.AppendFormat("ReceptorRFC,")
                    sql.AppendFormat("ReceptorName, ")
                    sql.AppendFormat("{0} AS BookId ", row("ComprobanteBookId").ToString())
                    ' The header table name is built from the book id, so each book's comprobantes
                    ' are read from the table named DBENC followed by that id.
                    sql.AppendFormat("FROM DBENC{0} ", row("ComprobanteBookId").ToString())
                    sql.AppendLine("WHERE ")
                    sql.AppendLine("NUM_DOC > 0 ")
                    sql.AppendFormat("AND NUM_DOC IN ({0})  ", InQuery)
                    ' Resetting the list here keeps one book's ids out of the next book's IN
                    ' clause.
                    InQuery = String.Empty
                Next
            Else
                ' With no comprobantes for the month, the batch carries this query, which returns
                ' no rows, ahead of the final SELECT over the still-empty temporary table.
                sql.Append("SELECT ")
                sql.AppendFormat("'' AS NUM_DOC, ")
                sql.AppendFormat("'' AS UUID, ")
                sql.AppendFormat("'' AS FULLNAME, ")
                sql.AppendFormat("'' AS CANCELADO, ")
                sql.AppendFormat("'' AS FECHACANCELADO ")
                sql.AppendFormat(" FROM eRecibos ")
                sql.Append("WHERE ")
                sql.AppendLine("1=0")
            End If

            ' UUID is turned into a quoted list by ToQuotedList. An empty UUID string gives IN (),
            ' which the server rejects.
            sql.AppendFormat("SELECT * FROM #TMPCANCELACION  WHERE UUID IN({0})  AND CANCELADO=0 ", ToQuotedList(UUID))
            Return SqlHelper.ExecuteDatatable(sql.ToString, ConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("GetIdBookandIdComprobantesRecibos:{0}", ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' Returns the UUIDs recorded with CANCELADO = 1 and Estatus 'Cancelado' for the issuing RFC,
    ''' read from the header table of the ComprobantesACancelar book. The ConnectionString parameter
    ''' hides the class property, so the query runs on whichever connection the caller passes.
    ''' </summary>
    Public Function GetRecibosCancelados(ConnectionString As String, Rfc As String) As DataTable
        Try

            ' The returned name is placed into the FROM clause as it is.
            Dim tableName As String = New CLS_MAESTRA().GetHeaderTableName("ComprobantesACancelar")
            Dim sql As New Text.StringBuilder()

            sql.AppendFormat("SELECT UUID FROM {0} ", tableName)
            ' A Nothing Rfc is matched as an empty string, with apostrophes doubled.
            sql.AppendFormat("WHERE RFCEmisor='{0}' AND  CANCELADO=1 AND Estatus ='Cancelado' ", If(Rfc, "").Replace("'", "''"))
            Return SqlHelper.ExecuteDatatable(sql.ToString, ConnectionString, 9999)

        Catch ex As Exception
            Throw New Exception(String.Format("GetComprobantesCancelados:{0}", ex.Message))
        End Try
    End Function

#Region "Others"
    ''' <summary>
    ''' Normalizes a comma list of document numbers before it goes into an IN clause. Each item is
    ''' trimmed, blanks are dropped, and each item must parse as a whole number with an optional
    ''' sign. ' 12, +13 ,,-4' becomes '12,13,-4', while '12a', '1.5' or a value beyond Long throws
    ''' ArgumentException, which callers rewrap. Nothing or an all-blank list gives an empty string.
    ''' </summary>
    Private Function ToNumericList(ByVal Values As String) As String
        Dim items As New List(Of String)
        For Each part As String In If(Values, "").Split(","c)
            Dim trimmed As String = part.Trim()
            If trimmed.Length = 0 Then Continue For
            Dim number As Long
            If Not Long.TryParse(trimmed, System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, number) Then
                Throw New ArgumentException("Lista de documentos no valida.")
            End If
            ' Writing the parsed Long back with the invariant culture drops a leading plus sign
            ' and leading zeros, so '007' becomes '7'.
            items.Add(number.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", items)
    End Function

    ''' <summary>
    ''' Builds a quoted SQL list from comma-separated text. One pair of surrounding apostrophes is
    ''' removed if present, inner apostrophes are doubled, and blank items are dropped. "'abc', d'e,
    ''' ,''" becomes "'abc','d''e'", because the last item is empty once its quotes are removed. The
    ''' split is on every comma, so a value cannot itself contain a comma.
    ''' </summary>
    Private Function ToQuotedList(ByVal Values As String) As String
        Dim items As New List(Of String)
        For Each part As String In If(Values, "").Split(","c)
            Dim trimmed As String = part.Trim()
            ' Only a pair at both ends is stripped. A lone leading apostrophe, as in 'abc, stays
            ' and is doubled, which gives '''abc'.
            If trimmed.Length >= 2 AndAlso trimmed.StartsWith("'") AndAlso trimmed.EndsWith("'") Then
                trimmed = trimmed.Substring(1, trimmed.Length - 2)
            End If
            If trimmed.Length = 0 Then Continue For
            items.Add("'" & trimmed.Replace("'", "''") & "'")
        Next
        Return String.Join(",", items)
    End Function

    ''' <summary>
    ''' Returns True only when the column is not NULL and its value, converted to text, is neither
    ''' empty nor white space. The name must be a column of the row, or the indexer throws.
    ''' GetEntityObjects(Row) calls it for every column it maps.
    ''' </summary>
    Private Function IsValid2Continue(ByVal Propertie As String, ByVal Row As DataRow) As Boolean
        If Not IsDBNull(Row(Propertie)) AndAlso Not String.IsNullOrWhiteSpace(CType(Row(Propertie), String)) Then
            Return True
        End If
        Return False
    End Function

#End Region

End Class
End Namespace
