' Fills day-count concepts in a concept collection for one worker and one pay period by counting
' matching rows in in-memory DataTables of absences, incapacities and faults. Each counting method
' follows the same path: if the concept was captured by hand, its Cap1 becomes its Total;
' otherwise it picks a date window, narrows the start to the worker's last movement date, builds a
' DataTable.Select filter and counts the rows. Most methods only count when the global
' gPARAMS02.PagoVigencia is "NO". c_DAUS_DiasDeAusentismos adds up five concepts, so those must
' already be filled when it runs. Every method reports exceptions in a message box and returns
' Nothing.
Imports System.Windows.Forms
Imports System.Math
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_PRIRERA
Imports LORVAVEX.ESPIRIT.MOD_PRIRERA.MOD_ERY
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FECHAS
Imports LORVAVEX.ESPIRIT.MOD_DECLARACIONES
Imports LORVAVEX.ESPIRIT.MOD_CALCULO02
Imports System.Data

Partial Public Class CLS_PRIRERA : Implements I_FORMULARIO

    'DIAS PERMISO PATERNIDAD XPER
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The parameters are copied into locals and all results are written into the concept
        ' collection, since the function has no Return statement.
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim STR_WHERE As String = ""
        Dim ROWS() As DataRow = Nothing
        Dim TOTAL As Integer = 0
        Dim FECHA_INICIAL As Date = Date.Now
        Dim FECHA_FINAL As Date = Date.Now
        Dim PERIODO As CLS_PERIODO = Nothing
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TOTAL = 0
            With CONCEPTOS
                ' A concept marked as captured keeps its hand-entered Cap1 as the total and skips
                ' the lookup.
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    ' When TipoCorteAusentismo is "A", the period's cut-off dates are used; any
                    ' other value uses the period's own start and end dates. Unlike the methods
                    ' below, this one does not check PagoVigencia.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHA_INICIAL = PERIODO.FechaCorteInicial
                        FECHA_FINAL = PERIODO.FechaCorteFinal
                    Else
                        FECHA_INICIAL = PERIODO.FechaInicial
                        FECHA_FINAL = PERIODO.FechaFinal
                    End If
                    ' If the worker's last movement date falls inside the window (both ends
                    ' inclusive), counting starts there. For example, with a window of 01/03 to
                    ' 15/03 and FechaUltimoMov of 10/03, the window becomes 10/03 to 15/03. A
                    ' FechaUltimoMov of 20/02 leaves the window unchanged.
                    If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                        FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                    End If
                    ' The key is trimmed and its single quotes are doubled so it stays one string
                    ' literal in the filter expression; for example, O'NEIL becomes O''NEIL. Both
                    ' dates are written as dd/MM/yyyy text inside quotes, and both bounds are
                    ' inclusive. Only rows of type PP are taken.
                    STR_WHERE = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='" & "PP" & "')"
                    ROWS = gdtAUSENTISMOSc.Select(STR_WHERE)
                    ' Each matching row counts as one day, so the result is the row count, which
                    ' is 0 when nothing matches.
                    TOTAL = ROWS.Length
                    ' Cap1 and Total both receive the count, so readers of either field see the
                    ' same computed value.
                    .Item("DPXP").Cap1 = TOTAL
                    .Item("DPXP").Total = TOTAL
                End If
            End With
        Catch ex As Exception
            ' Any failure, such as a missing concept key or a Nothing period, is only shown to the
            ' user and not rethrown. Values already written to the concepts stay as they are.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    'DIAS INCAPACIDAD ENFERMEDAD GENERAL

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim STR_WHERE As String = ""
        Dim ROWS() As DataRow = Nothing
        Dim TOTAL As Integer = 0
        Dim FECHA_INICIAL As Date = Date.Now
        Dim FECHA_FINAL As Date = Date.Now
        Dim PERIODO As CLS_PERIODO = Nothing
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TOTAL = 0
            With CONCEPTOS
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    ' Counting runs only when PagoVigencia is "NO". Otherwise a concept that was
                    ' not captured keeps whatever Cap1 and Total it already had.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Incapacity methods choose the window with TipoCorteIncapacidades, not
                        ' TipoCorteAusentismo, so the two kinds of record can use different date
                        ' cuts.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FECHA_INICIAL = PERIODO.FechaCorteInicial
                            FECHA_FINAL = PERIODO.FechaCorteFinal
                        Else
                            FECHA_INICIAL = PERIODO.FechaInicial
                            FECHA_FINAL = PERIODO.FechaFinal
                        End If
                        ' The same inclusive last-movement adjustment as in the absence methods
                        ' moves the start of the window forward.
                        If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                            FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                        End If
                        ' The incapacity table uses the CLAVE_TRABAJADOR and FECHA columns. Rows
                        ' must have tipo 'I' and clasificacion 'E'; the maternity and RT methods
                        ' differ only in that letter.
                        STR_WHERE = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='" & "I" & "') and (clasificacion = 'E')"
                        ' gdtINCAPACIDADES is a shared global table, so its contents must be
                        ' loaded before any incapacity concept is computed.
                        ROWS = gdtINCAPACIDADES.Select(STR_WHERE)
                        TOTAL = ROWS.Length
                        ' The row count goes to both Cap1 and Total, as in the other incapacity
                        ' concepts.
                        .Item("DINCAP").Cap1 = TOTAL
                        .Item("DINCAP").Total = TOTAL
                    End If
                End If
            End With
        Catch ex As Exception
            ' The method name prefixes the message so the user can tell which concept failed.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    'DIAS INCAPACIDAD MATERNIDAD

    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim STR_WHERE As String = ""
        Dim ROWS() As DataRow = Nothing
        Dim TOTAL As Integer = 0
        Dim FECHA_INICIAL As Date = Date.Now
        Dim FECHA_FINAL As Date = Date.Now
        Dim PERIODO As CLS_PERIODO = Nothing
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TOTAL = 0
            With CONCEPTOS
                ' A captured value takes priority over the table lookup.
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FECHA_INICIAL = PERIODO.FechaCorteInicial
                            FECHA_FINAL = PERIODO.FechaCorteFinal
                        Else
                            FECHA_INICIAL = PERIODO.FechaInicial
                            FECHA_FINAL = PERIODO.FechaFinal
                        End If
                        If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                            FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                        End If
                        ' Same filter as c_DINCAP_DiasIncapacidadEG, except that clasificacion is
                        ' 'M'.
                        STR_WHERE = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='" & "I" & "') and (clasificacion = 'M')"
                        ' Each matching row counts as one day.
                        ROWS = gdtINCAPACIDADES.Select(STR_WHERE)
                        TOTAL = ROWS.Length
                        .Item("DIASM").Cap1 = TOTAL
                        .Item("DIASM").Total = TOTAL
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity rows with clasificacion 'T' for the worker in the window. The flow is the
    ''' same as the other incapacity concepts: capture check, PagoVigencia gate,
    ''' TipoCorteIncapacidades window and last-movement adjustment.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim STR_WHERE As String = ""
        Dim ROWS() As DataRow = Nothing
        Dim TOTAL As Integer = 0
        Dim FECHA_INICIAL As Date = Date.Now
        Dim FECHA_FINAL As Date = Date.Now
        Dim PERIODO As CLS_PERIODO = Nothing
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TOTAL = 0
            With CONCEPTOS
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FECHA_INICIAL = PERIODO.FechaCorteInicial
                            FECHA_FINAL = PERIODO.FechaCorteFinal
                        Else
                            FECHA_INICIAL = PERIODO.FechaInicial
                            FECHA_FINAL = PERIODO.FechaFinal
                        End If
                        If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                            FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                        End If
                        ' Filter on worker key, inclusive date range, tipo 'I' and clasificacion
                        ' 'T'.
                        STR_WHERE = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='" & "I" & "') and (clasificacion = 'T')"
                        ROWS = gdtINCAPACIDADES.Select(STR_WHERE)
                        TOTAL = ROWS.Length
                        ' Cap1 mirrors the computed total.
                        .Item("DIAST").Cap1 = TOTAL
                        .Item("DIAST").Total = TOTAL
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of type 'O' for the worker in the window. The window comes from
    ''' TipoCorteAusentismo, and the result feeds c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim STR_WHERE As String = ""
        Dim ROWS() As DataRow = Nothing
        Dim TOTAL As Integer = 0
        Dim FECHA_INICIAL As Date = Date.Now
        Dim FECHA_FINAL As Date = Date.Now
        Dim PERIODO As CLS_PERIODO = Nothing
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TOTAL = 0
            With CONCEPTOS
                If .Item("DIASO").Capturado Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Fault-based concepts share the absence cut setting, not the incapacity
                        ' one.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FECHA_INICIAL = PERIODO.FechaCorteInicial
                            FECHA_FINAL = PERIODO.FechaCorteFinal
                        Else
                            FECHA_INICIAL = PERIODO.FechaInicial
                            FECHA_FINAL = PERIODO.FechaFinal
                        End If
                        If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                            FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                        End If
                        ' gdtFALTAS uses the same cve146 and fha194 columns as gdtAUSENTISMOSc.
                        ' Only the tipo letter separates the fault concepts (O, P, R, S).
                        STR_WHERE = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='" & "O" & "')"
                        ROWS = gdtFALTAS.Select(STR_WHERE)
                        TOTAL = ROWS.Length
                        ' Cap1 is set as well as Total because c_DAUS_DiasDeAusentismos adds up
                        ' the Cap1 values of this concept.
                        .Item("DIASO").Cap1 = TOTAL
                        .Item("DIASO").Total = TOTAL
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of type 'P'. It follows the same capture, gate, window and count path
    ''' as c_DIASO_DiasPermisoSolidario.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim STR_WHERE As String = ""
        Dim ROWS() As DataRow = Nothing
        Dim TOTAL As Integer = 0
        Dim FECHA_INICIAL As Date = Date.Now
        Dim FECHA_FINAL As Date = Date.Now
        Dim PERIODO As CLS_PERIODO = Nothing
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TOTAL = 0
            With CONCEPTOS
                If .Item("DIASP").Capturado Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FECHA_INICIAL = PERIODO.FechaCorteInicial
                            FECHA_FINAL = PERIODO.FechaCorteFinal
                        Else
                            FECHA_INICIAL = PERIODO.FechaInicial
                            FECHA_FINAL = PERIODO.FechaFinal
                        End If
                        If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                            FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                        End If
                        ' Rows of type 'P' in the inclusive window for this worker.
                        STR_WHERE = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='" & "P" & "')"
                        ROWS = gdtFALTAS.Select(STR_WHERE)
                        TOTAL = ROWS.Length
                        ' Both fields are needed because DAUS adds up Cap1 and Total separately.
                        .Item("DIASP").Cap1 = TOTAL
                        .Item("DIASP").Total = TOTAL
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of type 'R'. Each row is one occurrence, with no weighting.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim STR_WHERE As String = ""
        Dim ROWS() As DataRow = Nothing
        Dim TOTAL As Integer = 0
        Dim FECHA_INICIAL As Date = Date.Now
        Dim FECHA_FINAL As Date = Date.Now
        Dim PERIODO As CLS_PERIODO = Nothing
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TOTAL = 0
            With CONCEPTOS
                If .Item("DIASR").Capturado Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FECHA_INICIAL = PERIODO.FechaCorteInicial
                            FECHA_FINAL = PERIODO.FechaCorteFinal
                        Else
                            FECHA_INICIAL = PERIODO.FechaInicial
                            FECHA_FINAL = PERIODO.FechaFinal
                        End If
                        If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                            FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                        End If
                        ' Rows of type 'R' in the inclusive window for this worker.
                        STR_WHERE = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='" & "R" & "')"
                        ROWS = gdtFALTAS.Select(STR_WHERE)
                        TOTAL = ROWS.Length
                        ' Feeds both sums in c_DAUS_DiasDeAusentismos.
                        .Item("DIASR").Cap1 = TOTAL
                        .Item("DIASR").Total = TOTAL
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of type 'S', using the same flow as the other fault concepts.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim STR_WHERE As String = ""
        Dim ROWS() As DataRow = Nothing
        Dim TOTAL As Integer = 0
        Dim FECHA_INICIAL As Date = Date.Now
        Dim FECHA_FINAL As Date = Date.Now
        Dim PERIODO As CLS_PERIODO = Nothing
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TOTAL = 0
            With CONCEPTOS
                If .Item("DIASS").Capturado Then
                    .Item("DIASS").Total = .Item("DIASS").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FECHA_INICIAL = PERIODO.FechaCorteInicial
                            FECHA_FINAL = PERIODO.FechaCorteFinal
                        Else
                            FECHA_INICIAL = PERIODO.FechaInicial
                            FECHA_FINAL = PERIODO.FechaFinal
                        End If
                        If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                            FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                        End If
                        ' Rows of type 'S' in the inclusive window for this worker.
                        STR_WHERE = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='" & "S" & "')"
                        ROWS = gdtFALTAS.Select(STR_WHERE)
                        TOTAL = ROWS.Length
                        ' Feeds both sums in c_DAUS_DiasDeAusentismos.
                        .Item("DIASS").Cap1 = TOTAL
                        .Item("DIASS").Total = TOTAL
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds DAUS from the concepts already computed, not from a table, so DIASF, DIASO, DIASP,
    ''' DIASR and DIASS must be filled before it is called. There is no Capturado check, so a
    ''' hand-captured DAUS is overwritten whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim STR_WHERE As String = ""
        Dim ROWS() As DataRow = Nothing
        Dim TOTAL As Integer = 0
        Dim FECHA_INICIAL As Date = Date.Now
        Dim FECHA_FINAL As Date = Date.Now
        Dim PERIODO As CLS_PERIODO = Nothing
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TOTAL = 0
            With CONCEPTOS
                ' When PagoVigencia is not "NO", DAUS is left untouched.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHA_INICIAL = PERIODO.FechaCorteInicial
                        FECHA_FINAL = PERIODO.FechaCorteFinal
                    Else
                        FECHA_INICIAL = PERIODO.FechaInicial
                        FECHA_FINAL = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                        FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                    End If
                    ' For example, DIASF 2, DIASO 1, DIASP 0, DIASR 3 and DIASS 1 give a DAUS Cap1
                    ' of 7. DIASF is not filled by any method in this file.
                    .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                    ' Totals are added up separately from Cap1. A captured component has Total
                    ' equal to Cap1, so the two sums match once every component has gone through
                    ' its own method.
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts special-permission days from the worker's own absence table over the period's own
    ''' dates. It applies no capture check, no PagoVigencia gate, no cut-off dates and no
    ''' last-movement adjustment.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim STR_WHERE As String = ""
        Dim ROWS() As DataRow = Nothing
        Dim TABLA As DataTable = Nothing
        Dim TOTAL As Integer = 0
        Dim PERIODO As CLS_PERIODO = Nothing
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            ' GetAusentismos returns a table for this worker only, so the filter needs no worker
            ' key. When it returns Nothing, TOTAL stays 0 and DPE is set to 0.
            TABLA = TRABAJADOR.GetAusentismos
            If Not TABLA Is Nothing Then
                ' Dates use # delimiters in MM/dd/yyyy order, which is how DataTable expressions
                ' read date literals. The IN list holds the single type 'PE'.
                STR_WHERE = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('" & "PE" & "'))"
                ROWS = TABLA.Select(STR_WHERE)
                TOTAL = ROWS.Length
            End If
            ' Only Total is written; Cap1 of DPE is left as it was.
            CONCEPTOS.Item("DPE").Total = TOTAL
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of type 'C' using the usual capture, gate, window and count
    ''' path. This concept is not part of DAUS.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim STR_WHERE As String = ""
        Dim ROWS() As DataRow = Nothing
        Dim TOTAL As Integer = 0
        Dim FECHA_INICIAL As Date = Date.Now
        Dim FECHA_FINAL As Date = Date.Now
        Dim PERIODO As CLS_PERIODO = Nothing
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TOTAL = 0
            With CONCEPTOS
                If .Item("DIASC").Capturado Then
                    .Item("DIASC").Total = .Item("DIASC").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FECHA_INICIAL = PERIODO.FechaCorteInicial
                            FECHA_FINAL = PERIODO.FechaCorteFinal
                        Else
                            FECHA_INICIAL = PERIODO.FechaInicial
                            FECHA_FINAL = PERIODO.FechaFinal
                        End If
                        If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                            FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                        End If
                        STR_WHERE = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='" & "C" & "')"
                        ' The same absence table and columns as DPXP, filtered by type 'C'.
                        ROWS = gdtAUSENTISMOSc.Select(STR_WHERE)
                        TOTAL = ROWS.Length
                        ' Only Total is set here, so Cap1 keeps its previous value when the count
                        ' is computed.
                        .Item("DIASC").Total = TOTAL
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of type 'D' for the worker in the window. It follows the same
    ''' path as c_DIASC_DiasPermisoConSueldo.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim STR_WHERE As String = ""
        Dim ROWS() As DataRow = Nothing
        Dim TOTAL As Integer = 0
        Dim FECHA_INICIAL As Date = Date.Now
        Dim FECHA_FINAL As Date = Date.Now
        Dim PERIODO As CLS_PERIODO = Nothing
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TOTAL = 0
            With CONCEPTOS
                If .Item("DDESC").Capturado Then
                    .Item("DDESC").Total = .Item("DDESC").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FECHA_INICIAL = PERIODO.FechaCorteInicial
                            FECHA_FINAL = PERIODO.FechaCorteFinal
                        Else
                            FECHA_INICIAL = PERIODO.FechaInicial
                            FECHA_FINAL = PERIODO.FechaFinal
                        End If
                        If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                            FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                        End If
                        ' Rows of type 'D' in the inclusive window, with the worker key escaped
                        ' the same way.
                        STR_WHERE = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='" & "D" & "')"
                        ROWS = gdtAUSENTISMOSc.Select(STR_WHERE)
                        TOTAL = ROWS.Length
                        ' As in DIASC, Cap1 is not updated with the computed count.
                        .Item("DDESC").Total = TOTAL
                    End If
                End If
            End With
        Catch ex As Exception
            ' Errors are shown and swallowed, so DDESC may keep an earlier value.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

End Class
