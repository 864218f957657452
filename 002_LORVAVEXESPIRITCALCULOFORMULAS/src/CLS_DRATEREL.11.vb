' Computes day counts for absence, incapacity, leave, rest and vacation concepts for one worker in
' one pay period, writing them into the shared concept collection keyed by concept code. Each
' method either copies a hand-entered Cap1 into Total when the concept is marked Capturado, or
' counts matching rows in one of the global in-memory tables (gdtINCAPACIDADES, gdtFALTAS,
' gdtAUSENTISMOSc, gdtVACACIONES). To count, it picks a date window from the period's cut-off or
' regular dates according to a global cut type, then moves the window's start up to the worker's
' last movement date when that date falls inside it. Apart from DVAC, the database counts run only
' when the global PagoVigencia setting is "NO". The methods return no value, so results travel
' only through the collection, and DAUS reads DIASF, DIASO, DIASP, DIASR and DIASS, so it must run
' after those entries are filled for the same worker and period.
Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO


#Region "Ausentismos, Incapacidades, Permisos y Vacaciones"

    ''' <summary>
    ''' Fills DIASM with the number of gdtINCAPACIDADES rows for this worker whose tipo is 'I' and
    ''' clasificacion is 'M' inside the pay window, unless the value was captured by hand. The
    ''' function has no return statement, so a caller receives Nothing and must read the result from
    ''' the collection.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFECHAF As Date
            Dim mFECHAI As Date
            Dim mREGISTROS As Integer
            ' Variable que almacenara el SQL
            Dim SQL As String
            Dim CURREC() As DataRow
            Dim COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Inicializar variable de registros
            mREGISTROS = 0
            ' When Capturado is set, the hand-entered Cap1 wins and the table is never queried;
            ' Cap1 itself is left unchanged and only Total is refreshed from it.
            If COLLECTION_CONCEPTOS("DIASM").Capturado = True Then
                COLLECTION_CONCEPTOS("DIASM").Total = COLLECTION_CONCEPTOS("DIASM").Cap1
            Else
                'Si los ausentismos se toman de la base de datos, obtener las faltas
                'capturadas correspondientes al periodo de pago
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Reached only when PagoVigencia is exactly "NO"; for any other value neither
                    ' Cap1 nor Total is written, so the concept keeps whatever it held before the
                    ' call. TipoCorteIncapacidades "A" selects the period's cut-off dates, and any
                    ' other value, including blank, falls back to the period's own start and end
                    ' dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFECHAI = PERIODO.FechaCorteInicial
                        mFECHAF = PERIODO.FechaCorteFinal
                    Else
                        mFECHAI = PERIODO.FechaInicial
                        mFECHAF = PERIODO.FechaFinal
                    End If
                    ' A worker whose last movement falls inside the window has records counted
                    ' only from that date on. Example: a window from day 1 to day 15 with a last
                    ' movement on day 10 becomes day 10 to day 15, so a record on day 9 is
                    ' dropped, while a movement outside the window leaves it untouched.
                    If (TRABAJADOR.FechaUltimoMov >= mFECHAI) And (TRABAJADOR.FechaUltimoMov <= mFECHAF) Then
                        mFECHAI = TRABAJADOR.FechaUltimoMov
                    End If
                    ' This is a DataTable.Select filter expression, not a database query; doubling
                    ' single quotes keeps a worker key that contains an apostrophe inside its
                    ' string literal. Both date bounds are inclusive.
                    SQL = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') " &
                          "and (FECHA>='" & Format(mFECHAI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFECHAF, "dd/MM/yyyy") & "')" &
                          " and (tipo ='I') and (clasificacion = 'M')"
                    ' Each matching row counts as one, so two rows carrying the same date add two
                    ' to the result.
                    CURREC = gdtINCAPACIDADES.Select(SQL)
                    mREGISTROS = CURREC.Length
                    '<<< 20091001(001)
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mREGISTROS > 6 Then
                        ' For payroll type "1", compared after trimming, the count is capped at 6:
                        ' eight matching rows store 6, while any other payroll type keeps 8.
                        mREGISTROS = 6
                    End If
                    ' Both fields are overwritten, so any earlier Cap1 value is replaced by the
                    ' computed count.
                    COLLECTION_CONCEPTOS("DIASM").Cap1 = mREGISTROS
                    COLLECTION_CONCEPTOS("DIASM").Total = mREGISTROS
                End If
            End If
        Catch ex As Exception
            ' Any exception is shown in a message box prefixed with the method name and then
            ' swallowed; the caller is not told, and the concept keeps the values written before
            ' the failure.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as DIASM but counts incapacity rows with clasificacion 'T' into DIAST,
    ''' sharing the TipoCorteIncapacidades window rule and the cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFECHAF As Date
            Dim mFECHAI As Date
            Dim mREGISTROS As Integer
            ' Variable que almacenara el SQL
            Dim SQL As String
            Dim CURREC() As DataRow
            Dim COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Inicializar variable de registros
            mREGISTROS = 0
            If COLLECTION_CONCEPTOS("DIAST").Capturado = True Then
                COLLECTION_CONCEPTOS("DIAST").Total = COLLECTION_CONCEPTOS("DIAST").Cap1
            Else
                'Si los ausentismos se toman de la base de datos, obtener las faltas
                'capturadas correspondientes al periodo de pago
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFECHAI = PERIODO.FechaCorteInicial
                        mFECHAF = PERIODO.FechaCorteFinal
                    Else
                        mFECHAI = PERIODO.FechaInicial
                        mFECHAF = PERIODO.FechaFinal
                    End If
                    ' The same last-movement adjustment as in DIASM narrows the window, so both
                    ' incapacity counts start from the same date for a given worker and period.
                    If (TRABAJADOR.FechaUltimoMov >= mFECHAI) And (TRABAJADOR.FechaUltimoMov <= mFECHAF) Then
                        mFECHAI = TRABAJADOR.FechaUltimoMov
                    End If
                    SQL = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') " &
                          "and (FECHA>='" & Format(mFECHAI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFECHAF, "dd/MM/yyyy") & "')" &
                          " and (tipo ='I') and (clasificacion = 'T')"
                    ' Only the clasificacion letter differs from the DIASM filter, so a single
                    ' incapacity row is counted by at most one of the two methods.
                    CURREC = gdtINCAPACIDADES.Select(SQL)
                    mREGISTROS = CURREC.Length
                    '<<< 20091001(001)
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mREGISTROS > 6 Then
                        mREGISTROS = 6
                    End If
                    ' DIAST is stored in both fields just like DIASM.
                    COLLECTION_CONCEPTOS("DIAST").Cap1 = mREGISTROS
                    COLLECTION_CONCEPTOS("DIAST").Total = mREGISTROS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'O' into DIASO. It differs from the incapacity methods in
    ''' the table, in the column names (cve146 holds the worker key, fha194 the date) and in
    ''' choosing the window through TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFECHAF As Date
            Dim mFECHAI As Date
            Dim mREGISTROS As Integer
            ' Variable que almacenara el SQL
            Dim SQL As String
            Dim CURREC() As DataRow
            Dim COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Inicializar variable de registros
            mREGISTROS = 0
            If COLLECTION_CONCEPTOS("DIASO").Capturado = True Then
                COLLECTION_CONCEPTOS("DIASO").Total = COLLECTION_CONCEPTOS("DIASO").Cap1
            Else
                'Si los ausentismos se toman de la base de datos, obtener las faltas
                'capturadas correspondientes al periodo de pago
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' TipoCorteAusentismo drives the window for every gdtFALTAS and
                    ' gdtAUSENTISMOSc count in this region, so changing it moves the window for
                    ' absence, leave, lateness, suspension, rest-day and DAUS calculations
                    ' together.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFECHAI = PERIODO.FechaCorteInicial
                        mFECHAF = PERIODO.FechaCorteFinal
                    Else
                        mFECHAI = PERIODO.FechaInicial
                        mFECHAF = PERIODO.FechaFinal
                    End If
                    If (TRABAJADOR.FechaUltimoMov >= mFECHAI) And (TRABAJADOR.FechaUltimoMov <= mFECHAF) Then
                        mFECHAI = TRABAJADOR.FechaUltimoMov
                    End If
                    SQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') " &
                          "and (fha194>='" & Format(mFECHAI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAF, "dd/MM/yyyy") & "')" &
                          " and (tipo ='O')"
                    ' No matching rows yields an empty array, so 0 is stored rather than the
                    ' previous values being kept.
                    CURREC = gdtFALTAS.Select(SQL)
                    mREGISTROS = CURREC.Length
                    '<<< 20091001(001)
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mREGISTROS > 6 Then
                        mREGISTROS = 6
                    End If
                    ' DAUS sums DIASO's Cap1 and Total, so this method must run before it for the
                    ' same worker.
                    COLLECTION_CONCEPTOS("DIASO").Cap1 = mREGISTROS
                    COLLECTION_CONCEPTOS("DIASO").Total = mREGISTROS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'P' into DIASP, using the same window, filter shape and cap
    ''' as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFECHAF As Date
            Dim mFECHAI As Date
            Dim mREGISTROS As Integer
            ' Variable que almacenara el SQL
            Dim SQL As String
            Dim CURREC() As DataRow
            Dim COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Inicializar variable de registros
            mREGISTROS = 0
            If COLLECTION_CONCEPTOS("DIASP").Capturado = True Then
                COLLECTION_CONCEPTOS("DIASP").Total = COLLECTION_CONCEPTOS("DIASP").Cap1
            Else
                'Si los ausentismos se toman de la base de datos, obtener las faltas
                'capturadas correspondientes al periodo de pago
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFECHAI = PERIODO.FechaCorteInicial
                        mFECHAF = PERIODO.FechaCorteFinal
                    Else
                        mFECHAI = PERIODO.FechaInicial
                        mFECHAF = PERIODO.FechaFinal
                    End If
                    If (TRABAJADOR.FechaUltimoMov >= mFECHAI) And (TRABAJADOR.FechaUltimoMov <= mFECHAF) Then
                        mFECHAI = TRABAJADOR.FechaUltimoMov
                    End If
                    ' The tipo letter is the only thing that separates the gdtFALTAS-based methods
                    ' here; a row whose tipo is none of 'O', 'P', 'R' or 'S' is counted by none of
                    ' them.
                    SQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') " &
                          "and (fha194>='" & Format(mFECHAI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAF, "dd/MM/yyyy") & "')" &
                          " and (tipo ='P')"
                    CURREC = gdtFALTAS.Select(SQL)
                    mREGISTROS = CURREC.Length
                    '<<< 20091001(001)
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mREGISTROS > 6 Then
                        ' The cap of 6 for payroll type "1" applies to each concept separately, so
                        ' the DAUS sum of several capped concepts can exceed 6.
                        mREGISTROS = 6
                    End If
                    ' Both fields feed the DAUS sum.
                    COLLECTION_CONCEPTOS("DIASP").Cap1 = mREGISTROS
                    COLLECTION_CONCEPTOS("DIASP").Total = mREGISTROS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'R' into DIASR. Only the number of rows is used; no column
    ''' of the matching rows is read.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFECHAF As Date
            Dim mFECHAI As Date
            Dim mREGISTROS As Integer
            ' Variable que almacenara el SQL
            Dim SQL As String
            Dim CURREC() As DataRow
            Dim COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Inicializar variable de registros
            mREGISTROS = 0
            If COLLECTION_CONCEPTOS("DIASR").Capturado = True Then
                COLLECTION_CONCEPTOS("DIASR").Total = COLLECTION_CONCEPTOS("DIASR").Cap1
            Else
                'Si los ausentismos se toman de la base de datos, obtener las faltas
                'capturadas correspondientes al periodo de pago
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFECHAI = PERIODO.FechaCorteInicial
                        mFECHAF = PERIODO.FechaCorteFinal
                    Else
                        mFECHAI = PERIODO.FechaInicial
                        mFECHAF = PERIODO.FechaFinal
                    End If
                    ' Because VB's And evaluates both comparisons, FechaUltimoMov is compared
                    ' against both bounds even when the first test fails; a movement exactly on
                    ' the window's start leaves it unchanged.
                    If (TRABAJADOR.FechaUltimoMov >= mFECHAI) And (TRABAJADOR.FechaUltimoMov <= mFECHAF) Then
                        mFECHAI = TRABAJADOR.FechaUltimoMov
                    End If
                    SQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') " &
                          "and (fha194>='" & Format(mFECHAI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAF, "dd/MM/yyyy") & "')" &
                          " and (tipo ='R')"
                    CURREC = gdtFALTAS.Select(SQL)
                    mREGISTROS = CURREC.Length
                    '<<< 20091001(001)
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mREGISTROS > 6 Then
                        ' Example: a payroll type "1" worker with seven matching rows gets 6 in
                        ' both fields.
                        mREGISTROS = 6
                    End If
                    COLLECTION_CONCEPTOS("DIASR").Cap1 = mREGISTROS
                    COLLECTION_CONCEPTOS("DIASR").Total = mREGISTROS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'S' into DIASS, under the same captured-value, PagoVigencia,
    ''' window and cap rules as the other gdtFALTAS methods.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFECHAF As Date
            Dim mFECHAI As Date
            Dim mREGISTROS As Integer
            ' Variable que almacenara el SQL
            Dim SQL As String
            Dim CURREC() As DataRow
            Dim COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Inicializar variable de registros
            mREGISTROS = 0
            If COLLECTION_CONCEPTOS("DIASS").Capturado = True Then
                COLLECTION_CONCEPTOS("DIASS").Total = COLLECTION_CONCEPTOS("DIASS").Cap1
            Else
                'Si los ausentismos se toman de la base de datos, obtener las faltas
                'capturadas correspondientes al periodo de pago
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFECHAI = PERIODO.FechaCorteInicial
                        mFECHAF = PERIODO.FechaCorteFinal
                    Else
                        mFECHAI = PERIODO.FechaInicial
                        mFECHAF = PERIODO.FechaFinal
                    End If
                    If (TRABAJADOR.FechaUltimoMov >= mFECHAI) And (TRABAJADOR.FechaUltimoMov <= mFECHAF) Then
                        mFECHAI = TRABAJADOR.FechaUltimoMov
                    End If
                    SQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') " &
                          "and (fha194>='" & Format(mFECHAI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAF, "dd/MM/yyyy") & "')" &
                          " and (tipo ='S')"
                    ' Rows for other workers or outside the inclusive window are excluded by the
                    ' filter, so the count reflects only this worker's records in the chosen
                    ' range.
                    CURREC = gdtFALTAS.Select(SQL)
                    mREGISTROS = CURREC.Length
                    '<<< 20091001(001)
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mREGISTROS > 6 Then
                        mREGISTROS = 6
                    End If
                    ' DIASS is the last of the four entries shown here that DAUS adds up.
                    COLLECTION_CONCEPTOS("DIASS").Cap1 = mREGISTROS
                    COLLECTION_CONCEPTOS("DIASS").Total = mREGISTROS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds DAUS from five other concepts instead of querying a table. It has no Capturado
    ''' branch, so a hand-entered DAUS value is overwritten whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFECHAF As Date
            Dim mFECHAI As Date
            Dim mREGISTROS As Integer
            ' Variable que almacenara el SQL
            Dim SQL As String
            Dim CURREC() As DataRow
            Dim COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Inicializar variable de registros
            mREGISTROS = 0
            'Si los ausentismos se toman de la base de datos, obtener las faltas
            'capturadas correspondientes al periodo de pago
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHAI = PERIODO.FechaCorteInicial
                    mFECHAF = PERIODO.FechaCorteFinal
                Else
                    mFECHAI = PERIODO.FechaInicial
                    mFECHAF = PERIODO.FechaFinal
                End If
                If (TRABAJADOR.FechaUltimoMov >= mFECHAI) And (TRABAJADOR.FechaUltimoMov <= mFECHAF) Then
                    mFECHAI = TRABAJADOR.FechaUltimoMov
                End If
                ' Cap1 and Total are summed separately. For DIASO, DIASP, DIASR and DIASS the two
                ' fields agree after their methods run, so the sums can differ only if DIASF's
                ' fields do; DIASF is read as it stands in the collection. Example: DIASF 1, DIASO
                ' 0, DIASP 2, DIASR 1 and DIASS 0 give 4 in each field.
                COLLECTION_CONCEPTOS("DAUS").Cap1 = COLLECTION_CONCEPTOS("DIASF").Cap1 + COLLECTION_CONCEPTOS("DIASO").Cap1 + COLLECTION_CONCEPTOS("DIASP").Cap1 + COLLECTION_CONCEPTOS("DIASR").Cap1 + COLLECTION_CONCEPTOS("DIASS").Cap1
                COLLECTION_CONCEPTOS("DAUS").Total = COLLECTION_CONCEPTOS("DIASF").Total + COLLECTION_CONCEPTOS("DIASO").Total + COLLECTION_CONCEPTOS("DIASP").Total + COLLECTION_CONCEPTOS("DIASR").Total + COLLECTION_CONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception
            ' On failure the message box names DAUS, and DAUS keeps its earlier values.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'C' into DIASC. Unlike the gdtFALTAS methods, it
    ''' writes only Total, leaving Cap1 untouched, and applies no cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFECHAF As Date
            Dim mFECHAI As Date
            Dim mREGISTROS As Integer
            ' Variable que almacenara el SQL
            Dim SQL As String
            Dim CURREC() As DataRow
            Dim COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Inicializar variable de registros
            mREGISTROS = 0
            If COLLECTION_CONCEPTOS("DIASC").Capturado = True Then
                COLLECTION_CONCEPTOS("DIASC").Total = COLLECTION_CONCEPTOS("DIASC").Cap1
            Else
                'Si los ausentismos se toman de la base de datos, obtener los Permisos c
                'capturados correspondientes al periodo de pago
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFECHAI = PERIODO.FechaCorteInicial
                        mFECHAF = PERIODO.FechaCorteFinal
                    Else
                        mFECHAI = PERIODO.FechaInicial
                        mFECHAF = PERIODO.FechaFinal
                    End If
                    If (TRABAJADOR.FechaUltimoMov >= mFECHAI) And (TRABAJADOR.FechaUltimoMov <= mFECHAF) Then
                        ' The window start still moves to the last movement date, so leave taken
                        ' before that date in the same period is not counted.
                        mFECHAI = TRABAJADOR.FechaUltimoMov
                    End If
                    SQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') " &
                          "and (fha194>='" & Format(mFECHAI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAF, "dd/MM/yyyy") & "')" &
                          " and (tipo ='C')"
                    ' Example: nine matching rows give a Total of 9 for any payroll type.
                    CURREC = gdtAUSENTISMOSc.Select(SQL)
                    mREGISTROS = CURREC.Length
                    COLLECTION_CONCEPTOS("DIASC").Total = mREGISTROS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'D' into DDESC, following the same rules as DIASC:
    ''' only Total is written and no cap applies.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFECHAF As Date
            Dim mFECHAI As Date
            Dim mREGISTROS As Integer
            ' Variable que almacenara el SQL
            Dim SQL As String
            Dim CURREC() As DataRow
            Dim COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Inicializar variable de registros
            mREGISTROS = 0
            If COLLECTION_CONCEPTOS("DDESC").Capturado = True Then
                COLLECTION_CONCEPTOS("DDESC").Total = COLLECTION_CONCEPTOS("DDESC").Cap1
            Else
                'Si los ausentismos se toman de la base de datos, obtener los Dias de Descanso
                'capturados correspondientes al periodo de pago
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The rest-day window follows TipoCorteAusentismo, not a separate setting.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFECHAI = PERIODO.FechaCorteInicial
                        mFECHAF = PERIODO.FechaCorteFinal
                    Else
                        mFECHAI = PERIODO.FechaInicial
                        mFECHAF = PERIODO.FechaFinal
                    End If
                    If (TRABAJADOR.FechaUltimoMov >= mFECHAI) And (TRABAJADOR.FechaUltimoMov <= mFECHAF) Then
                        mFECHAI = TRABAJADOR.FechaUltimoMov
                    End If
                    SQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') " &
                          "and (fha194>='" & Format(mFECHAI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAF, "dd/MM/yyyy") & "')" &
                          " and (tipo ='D')"
                    ' Shares its table with DIASC and DIASX; the tipo letter keeps the three
                    ' counts apart.
                    CURREC = gdtAUSENTISMOSc.Select(SQL)
                    mREGISTROS = CURREC.Length
                    ' Cap1 keeps its previous value, so after a computed run Cap1 and Total can
                    ' disagree.
                    COLLECTION_CONCEPTOS("DDESC").Total = mREGISTROS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'X' into DIASX, with the same Total-only, uncapped
    ''' behaviour as DIASC and DDESC.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFECHAF As Date
            Dim mFECHAI As Date
            Dim mREGISTROS As Integer
            ' Variable que almacenara el SQL
            Dim SQL As String
            Dim CURREC() As DataRow
            Dim COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Inicializar variable de registros
            mREGISTROS = 0
            If COLLECTION_CONCEPTOS("DIASX").Capturado = True Then
                COLLECTION_CONCEPTOS("DIASX").Total = COLLECTION_CONCEPTOS("DIASX").Cap1
            Else
                'Si los ausentismos se toman de la base de datos, obtener los Dias de Descanso de Vacaciones
                'capturados correspondientes al periodo de pago
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFECHAI = PERIODO.FechaCorteInicial
                        mFECHAF = PERIODO.FechaCorteFinal
                    Else
                        mFECHAI = PERIODO.FechaInicial
                        mFECHAF = PERIODO.FechaFinal
                    End If
                    ' The same inclusive last-movement check narrows the window for this count
                    ' too.
                    If (TRABAJADOR.FechaUltimoMov >= mFECHAI) And (TRABAJADOR.FechaUltimoMov <= mFECHAF) Then
                        mFECHAI = TRABAJADOR.FechaUltimoMov
                    End If
                    SQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') " &
                          "and (fha194>='" & Format(mFECHAI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAF, "dd/MM/yyyy") & "')" &
                          " and (tipo ='X')"
                    CURREC = gdtAUSENTISMOSc.Select(SQL)
                    mREGISTROS = CURREC.Length
                    ' Only Total receives the count; because Cap1 is left as it was, a later call
                    ' with Capturado set would copy the old Cap1, not this count.
                    COLLECTION_CONCEPTOS("DIASX").Total = mREGISTROS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtVACACIONES rows with CLAVE_AUSENTISMO 'V' into DVAC. It is the only method here
    ''' without a PagoVigencia check, so when the value is not captured, the table is queried on
    ''' every call, and the window follows TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFECHAF As Date
            Dim mFECHAI As Date
            Dim mREGISTROS As Integer
            'Variable que Almacenara el SQL
            Dim SQL As String
            Dim CURREC() As DataRow
            Dim COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            ' mREGISTROS starts at 0, and an empty result keeps it there, so DVAC gets a Total of
            ' 0 when no vacation rows match.
            mREGISTROS = 0
            If COLLECTION_CONCEPTOS("DVAC").Capturado = True Then
                COLLECTION_CONCEPTOS("DVAC").Total = COLLECTION_CONCEPTOS("DVAC").Cap1
            Else
                'Obtener las Vacaciones capturadas de la base de datos para el periodo de pago
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    mFECHAI = PERIODO.FechaCorteInicial
                    mFECHAF = PERIODO.FechaCorteFinal
                Else
                    mFECHAI = PERIODO.FechaInicial
                    mFECHAF = PERIODO.FechaFinal
                End If
                ' A last movement inside the window moves its start forward, so vacation days
                ' booked before that date in the same period are not counted.
                If (TRABAJADOR.FechaUltimoMov >= mFECHAI) And (TRABAJADOR.FechaUltimoMov <= mFECHAF) Then
                    mFECHAI = TRABAJADOR.FechaUltimoMov
                End If
                ' The worker and date column names match gdtINCAPACIDADES, not the cve146 and
                ' fha194 names of the absence tables.
                SQL = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') " &
                      "and (FECHA>='" & Format(mFECHAI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFECHAF, "dd/MM/yyyy") & "')" &
                      " and (CLAVE_AUSENTISMO ='V')"
                CURREC = gdtVACACIONES.Select(SQL)
                mREGISTROS = CURREC.Length
                ' Only Total is written and no cap applies, so twelve matching rows give 12
                ' regardless of payroll type.
                COLLECTION_CONCEPTOS("DVAC").Total = mREGISTROS
            End If
        Catch ex As Exception
            ' As elsewhere, the exception is shown and swallowed, and DVAC keeps its previous
            ' values.
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
#End Region

End Class
