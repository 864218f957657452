' Day-count payroll concepts are computed here for one worker in one period, and each result is
' written into the concepts collection by key. Each counting routine follows the same path. A
' manually captured concept copies Cap1 into Total. Otherwise, when gPARAMS02.PagoVigencia is
' "NO", the routine picks a date window, moves its start to the worker's last movement date if
' that date falls inside it, and counts the matching rows of a shared global DataTable. c_DAUS and
' c_DNOM only read totals that other routines have already filled, so they must run after them.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.MODELO

Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO


    '//8. DIAS DE INCAPACIDADES POR RIESGO DE TRABAJO
    '//
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The function never sets a return value, so callers read the outcome from
        ' mCONCEPTOS("DIAST") after the call, not from the function result.
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO

        Dim sFiltroIncap As String
        Dim finclap As DateTime
        Dim fcap As DateTime
        Dim DiasIncap As Integer


        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO

            ' The period's pay dates are the default window; the branch below may replace them
            ' with the cut dates.
            finclap = cPERIODO.FechaInicial
            fcap = cPERIODO.FechaFinal
            DiasIncap = 0
            Dim dtInc() As DataRow

            ' A captured value wins: Total mirrors the typed-in Cap1 and the incapacity table is
            ' not queried at all.
            If cCONCEPTOS("DIAST").Capturado Then
                cCONCEPTOS("DIAST").Total = cCONCEPTOS("DIAST").Cap1
            Else
                ' If PagoVigencia is anything other than "NO" and nothing was captured, this
                ' routine leaves DIAST exactly as it found it.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' A TipoCorteIncapacidades of "A" counts against the period's cut dates; any
                    ' other value falls back to the period's pay dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        finclap = cPERIODO.FechaCorteInicial
                        fcap = cPERIODO.FechaCorteFinal
                    Else
                        finclap = cPERIODO.FechaInicial
                        fcap = cPERIODO.FechaFinal
                    End If
                    ' This trims the window for a worker whose last movement happened mid-window.
                    ' For example, with a window of day 1 to day 15 and FechaUltimoMov on day 10,
                    ' only days 10 to 15 are counted; a movement on day 20 leaves the window
                    ' unchanged.
                    If cTRABAJADOR.FechaUltimoMov >= finclap And cTRABAJADOR.FechaUltimoMov <= fcap Then
                        finclap = cTRABAJADOR.FechaUltimoMov
                    End If
                    ' Single quotes in the worker key are doubled so the key stays one literal
                    ' inside the DataTable.Select expression. Both date bounds are inclusive, and
                    ' only rows with tipo 'I' and clasificacion 'T' are selected.
                    sFiltroIncap = "(CLAVE_TRABAJADOR='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(finclap, "dd/MM/yyyy") & "' and FECHA<='" & Format(fcap, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    dtInc = gdtINCAPACIDADES.Select(sFiltroIncap)
                    ' Each matching row counts as one day, so two rows for the same date add two
                    ' days.
                    DiasIncap = dtInc.Length
                    'Si el trabajador es ECC
                    If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasIncap > 6 Then DiasIncap = 6
                    ' The stored count is the value after the cap for payroll type "1" (for
                    ' example, 8 rows become 6). It goes into both Cap1 and Total, so the two
                    ' agree after an automatic count.
                    cCONCEPTOS("DIAST").Cap1 = DiasIncap
                    cCONCEPTOS("DIAST").Total = DiasIncap
                End If
            End If

        Catch ex As Exception
            ' Any exception is only shown in a message box and then swallowed. DIAST keeps
            ' whatever values it held before the failure, and the caller goes on as if the call
            ' had succeeded.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function


    '//9. DIAS DE PERMISO SOLIDARIO
    '//
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This routine has the same flow as the incapacity count above. It counts gdtFALTAS rows
        ' with tipo 'O', and its window follows TipoCorteAusentismo instead of
        ' TipoCorteIncapacidades.
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO

        Dim sFiltroAusen As String
        Dim finclau As DateTime
        Dim fcau As DateTime
        Dim DiasAusen As Integer


        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO

            ' The window starts as the period's pay dates and is replaced only inside the
            ' PagoVigencia "NO" branch.
            finclau = cPERIODO.FechaInicial
            fcau = cPERIODO.FechaFinal
            DiasAusen = 0
            Dim dtIncs() As DataRow

            ' If the concept was captured, Total takes the captured days and no rows are counted.
            If cCONCEPTOS("DIASO").Capturado Then
                cCONCEPTOS("DIASO").Total = cCONCEPTOS("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finclau = cPERIODO.FechaCorteInicial
                        fcau = cPERIODO.FechaCorteFinal
                    Else
                        finclau = cPERIODO.FechaInicial
                        fcau = cPERIODO.FechaFinal
                    End If
                    ' As in the other counters, the start moves to FechaUltimoMov only when that
                    ' date lies inside the chosen window, with both ends inclusive.
                    If cTRABAJADOR.FechaUltimoMov >= finclau And cTRABAJADOR.FechaUltimoMov <= fcau Then
                        finclau = cTRABAJADOR.FechaUltimoMov
                    End If
                    ' In gdtFALTAS the worker key is in column cve146 and the date is in column
                    ' fha194; the bounds are inclusive, and tipo 'O' selects this kind of absence.
                    sFiltroAusen = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(finclau, "dd/MM/yyyy") & "' and fha194<='" & Format(fcau, "dd/MM/yyyy") & "') and (tipo ='O')"
                    dtIncs = gdtFALTAS.Select(sFiltroAusen)
                    DiasAusen = dtIncs.Length
                    'Si el trabajador es ECC
                    If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasAusen > 6 Then DiasAusen = 6
                    ' The count, capped at 6 for payroll type "1", is written to both Cap1 and
                    ' Total.
                    cCONCEPTOS("DIASO").Cap1 = DiasAusen
                    cCONCEPTOS("DIASO").Total = DiasAusen
                End If
            End If

        Catch ex As Exception
            ' Failures are reported and swallowed, so DIASO may keep a value from before this
            ' call.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function


    '//10. DIASP DIAS DE PERMISO SINSUELDO
    '//
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This is the same absence counter over gdtFALTAS with tipo 'P' and key DIASP. A change to
        ' the window or cap logic has to be repeated in each of these copies to keep them
        ' consistent.
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO

        Dim sFiltroAusen As String
        Dim finclau As DateTime
        Dim fcau As DateTime
        Dim DiasAusen As Integer


        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO

            finclau = cPERIODO.FechaInicial
            fcau = cPERIODO.FechaFinal
            DiasAusen = 0
            Dim dtIncs() As DataRow

            ' A captured DIASP bypasses the table and simply copies Cap1 into Total.
            If cCONCEPTOS("DIASP").Capturado Then
                cCONCEPTOS("DIASP").Total = cCONCEPTOS("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The choice between cut dates and pay dates is driven by TipoCorteAusentismo,
                    ' the same setting used by the other absence counters.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finclau = cPERIODO.FechaCorteInicial
                        fcau = cPERIODO.FechaCorteFinal
                    Else
                        finclau = cPERIODO.FechaInicial
                        fcau = cPERIODO.FechaFinal
                    End If
                    If cTRABAJADOR.FechaUltimoMov >= finclau And cTRABAJADOR.FechaUltimoMov <= fcau Then
                        finclau = cTRABAJADOR.FechaUltimoMov
                    End If
                    ' The filter is identical to the other gdtFALTAS counters except for tipo 'P'.
                    sFiltroAusen = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(finclau, "dd/MM/yyyy") & "' and fha194<='" & Format(fcau, "dd/MM/yyyy") & "') and (tipo ='P')"
                    dtIncs = gdtFALTAS.Select(sFiltroAusen)
                    DiasAusen = dtIncs.Length
                    'Si el trabajador es ECC
                    If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasAusen > 6 Then DiasAusen = 6
                    ' Cap1 and Total both receive the capped count; for example, 9 rows for a type
                    ' "1" worker store 6.
                    cCONCEPTOS("DIASP").Cap1 = DiasAusen
                    cCONCEPTOS("DIASP").Total = DiasAusen
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function


    '//11. DIASR DIAS DE RETARDO
    '//
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This counter handles tipo 'R' rows of gdtFALTAS and writes them to DIASR, following the
        ' same captured, window and cap rules as the routines above.
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO

        Dim sFiltroAusen As String
        Dim finclau As DateTime
        Dim fcau As DateTime
        Dim DiasAusen As Integer


        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO

            finclau = cPERIODO.FechaInicial
            fcau = cPERIODO.FechaFinal
            DiasAusen = 0
            Dim dtIncs() As DataRow

            ' If DIASR was captured, its Total simply mirrors Cap1.
            If cCONCEPTOS("DIASR").Capturado Then
                cCONCEPTOS("DIASR").Total = cCONCEPTOS("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finclau = cPERIODO.FechaCorteInicial
                        fcau = cPERIODO.FechaCorteFinal
                    Else
                        finclau = cPERIODO.FechaInicial
                        fcau = cPERIODO.FechaFinal
                    End If
                    If cTRABAJADOR.FechaUltimoMov >= finclau And cTRABAJADOR.FechaUltimoMov <= fcau Then
                        finclau = cTRABAJADOR.FechaUltimoMov
                    End If
                    ' Only rows with tipo 'R' are counted; the rest of the filter matches the
                    ' other gdtFALTAS counters.
                    sFiltroAusen = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(finclau, "dd/MM/yyyy") & "' and fha194<='" & Format(fcau, "dd/MM/yyyy") & "') and (tipo ='R')"
                    dtIncs = gdtFALTAS.Select(sFiltroAusen)
                    DiasAusen = dtIncs.Length
                    'Si el trabajador es ECC
                    If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasAusen > 6 Then DiasAusen = 6
                    ' After the six-day cap for payroll type "1", the count is stored in both Cap1
                    ' and Total.
                    cCONCEPTOS("DIASR").Cap1 = DiasAusen
                    cCONCEPTOS("DIASR").Total = DiasAusen
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function


    '//12. DIASS DIAS DE SUSPENSION
    '//
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This counter handles tipo 'S' rows of gdtFALTAS and writes them to DIASS, following the
        ' same captured, window and cap rules.
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO

        Dim sFiltroAusen As String
        Dim finclau As DateTime
        Dim fcau As DateTime
        Dim DiasAusen As Integer


        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO

            finclau = cPERIODO.FechaInicial
            fcau = cPERIODO.FechaFinal
            DiasAusen = 0
            Dim dtIncs() As DataRow

            ' A captured DIASS short-circuits the count and keeps the typed-in Cap1 as its Total.
            If cCONCEPTOS("DIASS").Capturado Then
                cCONCEPTOS("DIASS").Total = cCONCEPTOS("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finclau = cPERIODO.FechaCorteInicial
                        fcau = cPERIODO.FechaCorteFinal
                    Else
                        finclau = cPERIODO.FechaInicial
                        fcau = cPERIODO.FechaFinal
                    End If
                    If cTRABAJADOR.FechaUltimoMov >= finclau And cTRABAJADOR.FechaUltimoMov <= fcau Then
                        finclau = cTRABAJADOR.FechaUltimoMov
                    End If
                    ' Only rows with tipo 'S' are counted; the rest of the filter matches the
                    ' other gdtFALTAS counters.
                    sFiltroAusen = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(finclau, "dd/MM/yyyy") & "' and fha194<='" & Format(fcau, "dd/MM/yyyy") & "') and (tipo ='S')"
                    dtIncs = gdtFALTAS.Select(sFiltroAusen)
                    DiasAusen = dtIncs.Length
                    'Si el trabajador es ECC
                    If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasAusen > 6 Then DiasAusen = 6
                    ' Cap1 and Total both receive the capped count.
                    cCONCEPTOS("DIASS").Cap1 = DiasAusen
                    cCONCEPTOS("DIASS").Total = DiasAusen
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function


    '//13. DIAS DE AUSENTISMO DIAS DE LAS FALTAS, PERMISOS SINGOCE, INJUSTIFICADOS y SUSPENDIDOS
    '//
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unlike the counters, this routine has no Capturado check. Whenever PagoVigencia is "NO",
        ' DAUS is overwritten from the component concepts, so it must run after all five of them.
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO

        Dim sFiltroAusencs As String
        Dim finclau As DateTime
        Dim fcau As DateTime
        Dim DiasAusencs As Integer


        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO

            finclau = cPERIODO.FechaInicial
            fcau = cPERIODO.FechaFinal
            DiasAusencs = 0
            Dim dtAusencs() As DataRow

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    finclau = cPERIODO.FechaCorteInicial
                    fcau = cPERIODO.FechaCorteFinal
                Else
                    finclau = cPERIODO.FechaInicial
                    fcau = cPERIODO.FechaFinal
                End If
                If cTRABAJADOR.FechaUltimoMov >= finclau And cTRABAJADOR.FechaUltimoMov <= fcau Then
                    finclau = cTRABAJADOR.FechaUltimoMov
                End If

                ' Cap1 is the sum of the five components' Cap1 values. For example, DIASF 1, DIASO
                ' 0, DIASP 2, DIASR 0 and DIASS 1 give 4. DIAST, DINCAP and DIASM are not included
                ' here.
                cCONCEPTOS("DAUS").Cap1 = cCONCEPTOS("DIASF").Cap1 + cCONCEPTOS("DIASO").Cap1 + cCONCEPTOS("DIASP").Cap1 + cCONCEPTOS("DIASR").Cap1 + cCONCEPTOS("DIASS").Cap1
                ' Total is summed from the components' Totals. For a captured component, Total was
                ' copied from Cap1, so it adds the same amount to both sums.
                cCONCEPTOS("DAUS").Total = cCONCEPTOS("DIASF").Total + cCONCEPTOS("DIASO").Total + cCONCEPTOS("DIASP").Total + cCONCEPTOS("DIASR").Total + cCONCEPTOS("DIASS").Total

            End If
        Catch ex As Exception
            ' If any referenced key is missing or the sum fails, DAUS keeps its previous values
            ' and only a message is shown.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function


    '//14. DIASC DIAS DE PERMISO CON SUELDO
    '// Un permiso es todo aquello que se entrega a los trabajadores de una empresa, que no quiere decir que pudiese faltar al trabajo y no estar presente, sino que es un motivo que fuera justificado o no, debe ser aprobado y avisado con tiempo. Ejemplo: fallecimiento de cualquier pariente directo no cuenta como vacaciones sino que lo cuenta como permiso.
    '//
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This routine counts rows of gdtAUSENTISMOSc with tipo 'C'. Unlike the gdtFALTAS
        ' counters, it applies no six-day cap and writes only Total, so Cap1 keeps whatever it
        ' held before.
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO

        Dim sFiltroAusen As String
        Dim finclau As DateTime
        Dim fcau As DateTime
        Dim DiasAusen As Integer


        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO

            finclau = cPERIODO.FechaInicial
            fcau = cPERIODO.FechaFinal
            DiasAusen = 0
            Dim dtIncs() As DataRow

            ' A captured DIASC copies Cap1 into Total and skips the table.
            If cCONCEPTOS("DIASC").Capturado Then
                cCONCEPTOS("DIASC").Total = cCONCEPTOS("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finclau = cPERIODO.FechaCorteInicial
                        fcau = cPERIODO.FechaCorteFinal
                    Else
                        finclau = cPERIODO.FechaInicial
                        fcau = cPERIODO.FechaFinal
                    End If
                    ' The window start is moved to FechaUltimoMov only when that date lies inside
                    ' the chosen window.
                    If cTRABAJADOR.FechaUltimoMov >= finclau And cTRABAJADOR.FechaUltimoMov <= fcau Then
                        finclau = cTRABAJADOR.FechaUltimoMov
                    End If
                    ' The column names match the gdtFALTAS filters, but the rows come from
                    ' gdtAUSENTISMOSc, and tipo 'C' selects this kind of leave.
                    sFiltroAusen = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(finclau, "dd/MM/yyyy") & "' and fha194<='" & Format(fcau, "dd/MM/yyyy") & "') and (tipo ='C')"
                    dtIncs = gdtAUSENTISMOSc.Select(sFiltroAusen)
                    DiasAusen = dtIncs.Length
                    ' The raw row count is stored uncapped; for example, 8 matching rows store 8
                    ' even for payroll type "1".
                    cCONCEPTOS("DIASC").Total = DiasAusen
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function


    '//15. DIAS DE DESCANSO y OTROS RETARDOS
    '// Días de descanso no trabajados o simplemente NO TRABAJADOS
    '//
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This routine counts tipo 'D' rows of gdtAUSENTISMOSc into DDESC, with the same rules as
        ' DIASC: no cap, and only Total is written.
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO

        Dim sFiltroAusen As String
        Dim finclau As DateTime
        Dim fcau As DateTime
        Dim DiasAusen As Integer


        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO

            finclau = cPERIODO.FechaInicial
            fcau = cPERIODO.FechaFinal
            DiasAusen = 0
            Dim dtIncs() As DataRow

            ' If DDESC was captured, its Total is taken from Cap1 and no rows are counted.
            If cCONCEPTOS("DDESC").Capturado Then
                cCONCEPTOS("DDESC").Total = cCONCEPTOS("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finclau = cPERIODO.FechaCorteInicial
                        fcau = cPERIODO.FechaCorteFinal
                    Else
                        finclau = cPERIODO.FechaInicial
                        fcau = cPERIODO.FechaFinal
                    End If
                    If cTRABAJADOR.FechaUltimoMov >= finclau And cTRABAJADOR.FechaUltimoMov <= fcau Then
                        finclau = cTRABAJADOR.FechaUltimoMov
                    End If
                    ' Only rows with tipo 'D' are counted, using inclusive bounds on fha194.
                    sFiltroAusen = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(finclau, "dd/MM/yyyy") & "' and fha194<='" & Format(fcau, "dd/MM/yyyy") & "') and (tipo ='D')"
                    dtIncs = gdtAUSENTISMOSc.Select(sFiltroAusen)
                    DiasAusen = dtIncs.Length
                    ' Cap1 is not updated here, so after an automatic count Cap1 and Total can
                    ' differ.
                    cCONCEPTOS("DDESC").Total = DiasAusen
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function


    '//16. DIAS DE DESCANSO TRABAJADOS x VACACIONES
    '// Días de descanso puestos o laborados x no tener vacaciones
    '//
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This routine counts tipo 'X' rows of gdtAUSENTISMOSc into DIASX, with the same rules as
        ' DIASC and DDESC.
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO

        Dim sFiltroAusen As String
        Dim finclau As DateTime
        Dim fcau As DateTime
        Dim DiasAusen As Integer


        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO

            finclau = cPERIODO.FechaInicial
            fcau = cPERIODO.FechaFinal
            DiasAusen = 0
            Dim dtIncs() As DataRow

            ' A captured DIASX keeps its typed-in Cap1 as its Total.
            If cCONCEPTOS("DIASX").Capturado Then
                cCONCEPTOS("DIASX").Total = cCONCEPTOS("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        finclau = cPERIODO.FechaCorteInicial
                        fcau = cPERIODO.FechaCorteFinal
                    Else
                        finclau = cPERIODO.FechaInicial
                        fcau = cPERIODO.FechaFinal
                    End If
                    If cTRABAJADOR.FechaUltimoMov >= finclau And cTRABAJADOR.FechaUltimoMov <= fcau Then
                        finclau = cTRABAJADOR.FechaUltimoMov
                    End If
                    ' Only rows with tipo 'X' are counted, using inclusive bounds on fha194.
                    sFiltroAusen = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(finclau, "dd/MM/yyyy") & "' and fha194<='" & Format(fcau, "dd/MM/yyyy") & "') and (tipo ='X')"
                    dtIncs = gdtAUSENTISMOSc.Select(sFiltroAusen)
                    DiasAusen = dtIncs.Length
                    ' The count is stored only in Total and is not capped.
                    cCONCEPTOS("DIASX").Total = DiasAusen
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function


    '//17. DIAS DE VACACIONES
    '// it returns the total number of vacation days of every employeer according to the working style an legal terms
    '// Date (15/Marzo/2007) !!!
    '///
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This routine always recomputes DVAC. It has no Capturado check and no PagoVigencia
        ' condition, so a captured value is overwritten on every call.
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO

        Dim sFiltroDVac As String
        Dim sFiltroDVacAnti As String
        Dim finclac As DateTime
        Dim fcac As DateTime
        Dim DiasVacac As Integer
        Dim DiasVacAnti As Integer


        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO

            DiasVacac = 0
            DiasVacAnti = 0
            Dim dtVac() As DataRow
            Dim dtVacAnti() As DataRow

            ' The window follows TipoCorteVacaciones, which is independent of the incapacity and
            ' absence settings.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                finclac = cPERIODO.FechaCorteInicial
                fcac = cPERIODO.FechaCorteFinal
            Else
                finclac = cPERIODO.FechaInicial
                fcac = cPERIODO.FechaFinal
            End If
            ' As elsewhere, a last movement inside the window moves the start forward to that
            ' date.
            If cTRABAJADOR.FechaUltimoMov >= finclac And cTRABAJADOR.FechaUltimoMov <= fcac Then
                finclac = cTRABAJADOR.FechaUltimoMov
            End If
            ' The filter selects this worker's gdtVACACIONES rows with CLAVE_AUSENTISMO 'V' whose
            ' fecha lies within the inclusive window.
            sFiltroDVac = "(CLAVE_TRABAJADOR = '" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fecha >= '" & _
                        Format(finclac, "dd/MM/yyyy") & "' and fecha <='" & Format(fcac, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            dtVac = gdtVACACIONES.Select(sFiltroDVac)
            DiasVacac = dtVac.Length
            'FILTRO DE VACACIONES ANTICIPADAS
            sFiltroDVacAnti = "(CLAVE_TRABAJADOR = '" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (CLAVE_AUSENTISMO ='V')"
            ' The advance-vacation query has no date condition, so every 'V' row for this worker
            ' in gdtVACACIONESANTI counts, whatever its date.
            dtVacAnti = gdtVACACIONESANTI.Select(sFiltroDVacAnti)
            DiasVacAnti = dtVacAnti.Length
            ' Cap1 holds the in-period days, Cap2 holds the advance days, and Total holds their
            ' sum; for example, 3 in-period days and 2 advance days give Cap1 3, Cap2 2 and Total
            ' 5.
            cCONCEPTOS("DVAC").Cap1 = DiasVacac
            cCONCEPTOS("DVAC").Cap2 = DiasVacAnti
            cCONCEPTOS("DVAC").Total = DiasVacac + DiasVacAnti

        Catch ex As Exception
            ' On failure, the DVAC fields keep their earlier values and only a message box reports
            ' the error.
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function


    '//18. DIAS DE NÓMINA
    '// It returns the number of days that the employeer should be paid, they depend al holidays falls in the period, the
    '//days of vacations, the anual bonus days
    '// Date (12/Oct/2006)
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Both factors start at 0. In the PagoVigencia "SI" branch they are never reassigned, so
        ' subtracting them there changes nothing.
        Dim dFACTInt As Double = 0
        Dim dFACTExt As Double = 0
        Dim dDiasPagados As Double = 0
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO
        Dim cTRABAJADOR As CLS_TRABAJADORc

        Try
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            cCONCEPTOS = mCONCEPTOS

            ' A captured DNOM sets both DNOM and DVIG totals to the captured days, and none of the
            ' component concepts are touched.
            If cCONCEPTOS("DNOM").Capturado Then
                cCONCEPTOS("DNOM").Total = cCONCEPTOS("DNOM").Cap1
                cCONCEPTOS("DVIG").Total = cCONCEPTOS("DNOM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "SI" Then
                    ' When PagoVigencia is "SI", the worked days minus vacation days are stored in
                    ' DNOM before the SEPD adjustment that follows.
                    cCONCEPTOS("DNOM").Total = cTRABAJADOR.DiasTrabajados - cCONCEPTOS("DVAC").Total
                    dDiasPagados = cCONCEPTOS("DNOM").Total
                    ' The result is DiasTrabajados minus DVAC plus SEPD; for example, 15 minus 3
                    ' plus 1 gives 13.
                    cCONCEPTOS("DNOM").Total = dDiasPagados - (dFACTInt + dFACTExt) + cCONCEPTOS("SEPD").Total
                Else
                    ' This branch handles any PagoVigencia value other than "SI". For payroll type
                    ' "1" with DVIG above 6 outside a year-end period, the paid base is 6 plus
                    ' SEPD; in every other case it is DiasTrabajados plus SEPD.
                    If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And cCONCEPTOS("DVIG").Total > 6 And Not cPERIODO.IsAnioFin Then _
                        dDiasPagados = 6 + cCONCEPTOS("SEPD").Total _
                        Else dDiasPagados = cTRABAJADOR.DiasTrabajados + cCONCEPTOS("SEPD").Total

                    ' The deduction is vacation days plus paid-leave days, so DVAC and DIASC must
                    ' already be filled when this runs.
                    dFACTInt = cCONCEPTOS("DVAC").Total + cCONCEPTOS("DIASC").Total
                    dFACTExt = cCONCEPTOS("DIASF").Total + cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + _
                    cCONCEPTOS("DIAST").Total + cCONCEPTOS("DIASO").Total + cCONCEPTOS("DIASP").Total + _
                    cCONCEPTOS("DIASR").Total + cCONCEPTOS("DIASS").Total
                    ' Only the vacation and paid-leave days are subtracted from the base. For
                    ' example, a base of 15 with DVAC 2 and DIASC 1 gives 12.
                    cCONCEPTOS("DNOM").Total = dDiasPagados - dFACTInt

                    ' The same six-day ceiling is applied again to the result for payroll type "1"
                    ' outside a year-end period; for example, 7 becomes 6.
                    If (cTRABAJADOR.ClaveTipoNomina.Trim = "1" And cCONCEPTOS("DNOM").Total > 6) And Not cPERIODO.IsAnioFin Then
                        cCONCEPTOS("DNOM").Total = 6
                    End If

                    ' Deductions larger than the base are clamped to zero; for example, a base of
                    ' 6 with DVAC 8 gives -2, which is stored as 0.
                    If cCONCEPTOS("DNOM").Total < 0 Then cCONCEPTOS("DNOM").Total = 0

                    ' Each component's Cap1 is overwritten with its Total, so captured and
                    ' computed values agree after this routine.
                    cCONCEPTOS("DIASF").Cap1 = cCONCEPTOS("DIASF").Total
                    cCONCEPTOS("DINCAP").Cap1 = cCONCEPTOS("DINCAP").Total
                    cCONCEPTOS("DIASM").Cap1 = cCONCEPTOS("DIASM").Total
                    cCONCEPTOS("DIAST").Cap1 = cCONCEPTOS("DIAST").Total
                    cCONCEPTOS("DIASO").Cap1 = cCONCEPTOS("DIASO").Total
                    cCONCEPTOS("DIASP").Cap1 = cCONCEPTOS("DIASP").Total
                    cCONCEPTOS("DIASR").Cap1 = cCONCEPTOS("DIASR").Total
                    cCONCEPTOS("DIASS").Cap1 = cCONCEPTOS("DIASS").Total


                    ' DAUS Cap1 is rebuilt from the five component Cap1 values, the same way
                    ' c_DAUS builds it.
                    cCONCEPTOS("DAUS").Cap1 = cCONCEPTOS("DIASF").Cap1 + cCONCEPTOS("DIASO").Cap1 + _
                    cCONCEPTOS("DIASP").Cap1 + cCONCEPTOS("DIASR").Cap1 + cCONCEPTOS("DIASS").Cap1
                    ' DAUS Total is first summed over the same five components.
                    cCONCEPTOS("DAUS").Total = cCONCEPTOS("DIASF").Total + cCONCEPTOS("DIASO").Total + _
                        cCONCEPTOS("DIASP").Total + cCONCEPTOS("DIASR").Total + cCONCEPTOS("DIASS").Total

                    If gPARAMS02.PagoVigencia = "NO" Then
                    End If
                    ' DAUS Total is then replaced by a wider sum that also includes DINCAP, DIASM
                    ' and DIAST. As a result, DAUS Cap1 and Total can differ; for example, DIASF 1
                    ' and DIAST 2 give Cap1 1 and Total 3.
                    cCONCEPTOS("DAUS").Total = cCONCEPTOS("DIASF").Total + cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + _
                    cCONCEPTOS("DIAST").Total + cCONCEPTOS("DIASO").Total + cCONCEPTOS("DIASP").Total + _
                    cCONCEPTOS("DIASR").Total + cCONCEPTOS("DIASS").Total
                End If
                ' This final clamp also covers the PagoVigencia "SI" branch, where a vacation
                ' count larger than the worked days would otherwise leave a negative DNOM.
                If cCONCEPTOS("DNOM").Total < 0 Then cCONCEPTOS("DNOM").Total = 0

            End If

        Catch ex As Exception
            ' The error message includes the worker key, which helps identify which worker's
            ' calculation failed when many are processed in one run.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
