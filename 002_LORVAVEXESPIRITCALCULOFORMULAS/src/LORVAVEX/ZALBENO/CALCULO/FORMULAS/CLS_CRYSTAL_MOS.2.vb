' Computes one worker's payroll day counts and provisions, each function filling one concept in
' the shared concepts collection, keyed by a code such as "DNOM", "DVAC" or "PIMSP". Most
' functions first check whether the concept was captured by hand (Capturado) and then copy Cap1
' into Total; otherwise they derive Total from worker data, global parameters in gPARAMS02 or
' tables in MOD_TABLAS. Results pass between functions only through that collection, so call order
' matters. For example, DNOM reads DVAC, SEPD and the absence-day concepts, SEPD reads DNOM and
' DVIG, and the provision and social-welfare functions read DNOM and DPEND. Each function reports
' any error in a message box and returns Nothing, and also returns Nothing on success, so callers
' must read the collection rather than the return value.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_TABLAS
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_CRYSTAL_MOS
        'CRYSTAL
        Implements I_FORMULARIO
        ''' <summary>
        ''' Counts this worker's rest-day absences (tipo 'D') that fall inside the cut window and
        ''' stores the count in DDESC. When PagoVigencia is anything other than "NO", DDESC is left
        ''' as it was.
        ''' </summary>
        Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            Dim dFECHAINI As Date
            Dim dFECHAFIN As Date

            Try

                pTRABAJADOR = mTRABAJADOR
                pCONCEPTOS = mCONCEPTOS
                pPERIODO = mPERIODO

                Dim nCUANTOS As Integer = 0


                ' A hand-captured value always wins over the computed count.
                If pCONCEPTOS("DDESC").Capturado Then
                    pCONCEPTOS("DDESC").Total = pCONCEPTOS("DDESC").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then

                        ' TipoCorteAusentismo "A" selects the absence cut-off dates; any other
                        ' value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dFECHAINI = pPERIODO.FechaCorteInicial
                            dFECHAFIN = pPERIODO.FechaCorteFinal
                        Else
                            dFECHAINI = pPERIODO.FechaInicial
                            dFECHAFIN = pPERIODO.FechaFinal
                        End If

                        ' When the worker's last movement falls inside the window, the window
                        ' starts at that date instead. For example, with a 01–15 window and a last
                        ' movement on the 10th, only absences from the 10th to the 15th are
                        ' counted.
                        If pTRABAJADOR.FechaUltimoMov >= dFECHAINI And pTRABAJADOR.FechaUltimoMov <= dFECHAFIN Then
                            dFECHAINI = pTRABAJADOR.FechaUltimoMov
                        End If


                        Dim sFILTER As String

                        ' The dates are embedded as dd/MM/yyyy text in quotes, so how they compare
                        ' against fha194 depends on that column's type in gdtAUSENTISMOSc.
                        sFILTER = "(cve146='" & pTRABAJADOR.Clave.Trim & "') and " & _
                                  "(fha194>='" & Format(dFECHAINI, "dd/MM/yyyy") & "' and " & _
                                  "fha194<='" & Format(dFECHAFIN, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='D')"

                        Dim drAUSENTISMOSc() As DataRow
                        ' Each matching row counts as one day, so two rows on the same date count
                        ' twice.
                        drAUSENTISMOSc = MOD_TABLAS.gdtAUSENTISMOSc.Select(sFILTER)

                        nCUANTOS = drAUSENTISMOSc.Length

                        pCONCEPTOS("DDESC").Total = nCUANTOS

                    End If

                End If

            Catch ex As Exception

                ' The exception is shown and swallowed, which leaves DDESC.Total at whatever value
                ' it held before the failure.
                MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
                Return Nothing

            End Try

        End Function
        ''' <summary>
        ''' Follows the same steps as the rest-day count but selects absences of tipo 'X' and writes
        ''' the count to DIASX. It also shares the same captured override and PagoVigencia "NO"
        ''' guard.
        ''' </summary>
        Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            Dim dFECHAINI As Date
            Dim dFECHAFIN As Date

            Try
                pTRABAJADOR = mTRABAJADOR
                pCONCEPTOS = mCONCEPTOS
                pPERIODO = mPERIODO

                Dim nCUANTOS As Integer = 0


                If pCONCEPTOS("DIASX").Capturado Then
                    pCONCEPTOS("DIASX").Total = pCONCEPTOS("DIASX").Cap1
                Else


                    ' When PagoVigencia is not "NO", DIASX keeps its previous total.
                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dFECHAINI = pPERIODO.FechaCorteInicial
                            dFECHAFIN = pPERIODO.FechaCorteFinal
                        Else
                            dFECHAINI = pPERIODO.FechaInicial
                            dFECHAFIN = pPERIODO.FechaFinal
                        End If

                        If pTRABAJADOR.FechaUltimoMov >= dFECHAINI And pTRABAJADOR.FechaUltimoMov <= dFECHAFIN Then
                            dFECHAINI = pTRABAJADOR.FechaUltimoMov
                        End If


                        Dim sFILTER As String

                        sFILTER = "(cve146='" & pTRABAJADOR.Clave.Trim & "') and " & _
                                  "(fha194>='" & Format(dFECHAINI, "dd/MM/yyyy") & "' and " & _
                                  "fha194<='" & Format(dFECHAFIN, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='X')"

                        Dim drAUSENTISMOSc() As DataRow
                        drAUSENTISMOSc = MOD_TABLAS.gdtAUSENTISMOSc.Select(sFILTER)

                        nCUANTOS = drAUSENTISMOSc.Length

                        pCONCEPTOS("DIASX").Total = nCUANTOS


                    End If
                End If

            Catch ex As Exception

                MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
                Return Nothing

            End Try


        End Function
        ''' <summary>
        ''' Counts vacation rows (CLAVE_AUSENTISMO 'V') in gdtVACACIONES for this worker inside the
        ''' cut window and stores the count in DVAC. Unlike the absence counts, this one runs
        ''' whatever PagoVigencia holds.
        ''' </summary>
        Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            Dim dFECHAINI As Date
            Dim dFECHAFIN As Date

            Try
                pTRABAJADOR = mTRABAJADOR
                pCONCEPTOS = mCONCEPTOS
                pPERIODO = mPERIODO

                Dim nCUANTOS As Integer = 0


                If pCONCEPTOS("DVAC").Capturado Then
                    pCONCEPTOS("DVAC").Total = pCONCEPTOS("DVAC").Cap1
                Else

                    ' TipoCorteVacaciones is the vacation counterpart of TipoCorteAusentismo: "A"
                    ' selects the cut-off dates and any other value selects the period dates.
                    If gPARAMS02.TipoCorteVacaciones = "A" Then
                        dFECHAINI = pPERIODO.FechaCorteInicial
                        dFECHAFIN = pPERIODO.FechaCorteFinal
                    Else
                        dFECHAINI = pPERIODO.FechaInicial
                        dFECHAFIN = pPERIODO.FechaFinal
                    End If

                    ' This is the same late-start rule as the absence counts, so a worker whose
                    ' last movement falls mid-window is only counted from that date.
                    If pTRABAJADOR.FechaUltimoMov >= dFECHAINI And pTRABAJADOR.FechaUltimoMov <= dFECHAFIN Then
                        dFECHAINI = pTRABAJADOR.FechaUltimoMov
                    End If

                    Dim sFILTER As String

                    ' Column names here differ from the absence table (CLAVE_TRABAJADOR, FECHA,
                    ' CLAVE_AUSENTISMO), but the date text uses the same dd/MM/yyyy form.
                    sFILTER = "(CLAVE_TRABAJADOR='" & pTRABAJADOR.Clave.Trim & "') and " & _
                              "(FECHA>='" & Format(dFECHAINI, "dd/MM/yyyy") & "' and " & _
                              "FECHA<='" & Format(dFECHAFIN, "dd/MM/yyyy") & "') and " & _
                              "(CLAVE_AUSENTISMO ='V')"

                    Dim drVACACIONES() As DataRow
                    drVACACIONES = MOD_TABLAS.gdtVACACIONES.Select(sFILTER)

                    nCUANTOS = drVACACIONES.Length

                    pCONCEPTOS("DVAC").Total = nCUANTOS


                End If

            Catch ex As Exception

                MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
                Return Nothing

            End Try

        End Function

        ''' <summary>
        ''' Computes DNOM, the days to pay in this period. The order of precedence is a captured
        ''' DNOM, then a captured DVIG, then a formula that depends on PagoVigencia. On the default
        ''' branch it also refreshes Cap1 of the eight absence-type concepts and both fields of
        ''' DAUS. The result is clamped at zero at the end.
        ''' </summary>
        Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO

            Dim dDias_Trabajador As Double = 0
            Dim dDias_Pagados As Double = 0
            Dim dDias_Calcular As Double = 0

            Try

                pTRABAJADOR = mTRABAJADOR
                pPERIODO = mPERIODO
                pCONCEPTOS = mCONCEPTOS

                If pCONCEPTOS("DNOM").Capturado Then

                    pCONCEPTOS("DNOM").Total = pCONCEPTOS("DNOM").Cap1
                    ' A captured DNOM overwrites DVIG as well, so the two day counts stay equal
                    ' when either is entered by hand.
                    pCONCEPTOS("DVIG").Total = pCONCEPTOS("DNOM").Cap1

                Else

                    ' This copies DVIG.Total, not DVIG.Cap1, so it matches the captured value only
                    ' if the DVIG function has already copied Cap1 into Total.
                    If pCONCEPTOS("DVIG").Capturado Then
                        pCONCEPTOS("DNOM").Total = pCONCEPTOS("DVIG").Total
                    Else

                        If gPARAMS02.PagoVigencia = "SI" Then
                            'Esto es cuando quieren pagar la vigencia de la fecha de ingreso maxima al final de periodo

                            pCONCEPTOS("DNOM").Total = pTRABAJADOR.DiasTrabajados - pCONCEPTOS("DVAC").Total

                            dDias_Calcular = pCONCEPTOS("DNOM").Total
                            ' dDias_Trabajador and dDias_Pagados are still zero on this branch, so
                            ' the result is DiasTrabajados − DVAC + SEPD. For example, 15 − 3 +
                            ' 2.5 gives 14.5.
                            pCONCEPTOS("DNOM").Total = dDias_Calcular - (dDias_Trabajador + dDias_Pagados) + pCONCEPTOS("SEPD").Total

                        Else
                            ' Este es el default
                            dDias_Calcular = pTRABAJADOR.DiasTrabajados + pCONCEPTOS("SEPD").Total
                            ' These are the days the worker is away but that are handled by their
                            ' own concepts (vacation plus DIASC), and they are subtracted from
                            ' worked days plus the seventh-day share.
                            dDias_Trabajador = pCONCEPTOS("DVAC").Total + pCONCEPTOS("DIASC").Total
                            ' This sum is not used on this path. DNOM is reduced by the DAUS total
                            ' built below instead.
                            dDias_Pagados = pCONCEPTOS("DIASF").Total + _
                                           pCONCEPTOS("DINCAP").Total + _
                                           pCONCEPTOS("DIASM").Total + _
                                           pCONCEPTOS("DIAST").Total + _
                                           pCONCEPTOS("DIASO").Total + _
                                           pCONCEPTOS("DIASP").Total + _
                                           pCONCEPTOS("DIASR").Total + _
                                           pCONCEPTOS("DIASS").Total
                            ' Example: 15 worked days plus SEPD 2.5, minus DVAC 3 and DIASC 0,
                            ' gives 14.5 before absences are taken off.
                            pCONCEPTOS("DNOM").Total = dDias_Calcular - dDias_Trabajador

                            ' The first clamp happens before absences are subtracted, so a
                            ' negative intermediate value does not carry into the DAUS
                            ' subtraction.
                            If pCONCEPTOS("DNOM").Total < 0 Then
                                pCONCEPTOS("DNOM").Total = 0
                            End If

                            ' Copying each absence Total into Cap1 makes DAUS.Cap1 non-zero
                            ' whenever any absence exists. The DAUS function prefers a non-zero
                            ' Cap1, so it will keep this sum instead of reading the worker's own
                            ' absence count.
                            pCONCEPTOS("DIASF").Cap1 = pCONCEPTOS("DIASF").Total
                            pCONCEPTOS("DINCAP").Cap1 = pCONCEPTOS("DINCAP").Total
                            pCONCEPTOS("DIASM").Cap1 = pCONCEPTOS("DIASM").Total
                            pCONCEPTOS("DIAST").Cap1 = pCONCEPTOS("DIAST").Total
                            pCONCEPTOS("DIASO").Cap1 = pCONCEPTOS("DIASO").Total
                            pCONCEPTOS("DIASP").Cap1 = pCONCEPTOS("DIASP").Total
                            pCONCEPTOS("DIASR").Cap1 = pCONCEPTOS("DIASR").Total
                            pCONCEPTOS("DIASS").Cap1 = pCONCEPTOS("DIASS").Total


                            ' Cap1 and Total of DAUS both end up as the same sum of the eight
                            ' absence-type totals.
                            pCONCEPTOS("DAUS").Cap1 = pCONCEPTOS("DINCAP").Cap1 + _
                                                      pCONCEPTOS("DIASM").Cap1 + _
                                                      pCONCEPTOS("DIAST").Cap1 + _
                                                      pCONCEPTOS("DIASF").Cap1 + _
                                                      pCONCEPTOS("DIASO").Cap1 + _
                                                      pCONCEPTOS("DIASP").Cap1 + _
                                                      pCONCEPTOS("DIASR").Cap1 + _
                                                      pCONCEPTOS("DIASS").Cap1
                            pCONCEPTOS("DAUS").Total = pCONCEPTOS("DINCAP").Total + _
                                                       pCONCEPTOS("DIASM").Total + _
                                                       pCONCEPTOS("DIAST").Total + _
                                                       pCONCEPTOS("DIASF").Total + _
                                                       pCONCEPTOS("DIASO").Total + _
                                                       pCONCEPTOS("DIASP").Total + _
                                                       pCONCEPTOS("DIASR").Total + _
                                                       pCONCEPTOS("DIASS").Total

                            pCONCEPTOS("DAUS").Total = pCONCEPTOS("DIASF").Total + _
                                                        pCONCEPTOS("DINCAP").Total + _
                                                        pCONCEPTOS("DIASM").Total + _
                                                        pCONCEPTOS("DIAST").Total + _
                                                        pCONCEPTOS("DIASO").Total + _
                                                        pCONCEPTOS("DIASP").Total + _
                                                        pCONCEPTOS("DIASR").Total + _
                                                        pCONCEPTOS("DIASS").Total


                            ' Continuing the example, DIASF 1 and DINCAP 2 make DAUS 3, so DNOM
                            ' becomes 14.5 − 3 = 11.5.
                            pCONCEPTOS("DNOM").Total = pCONCEPTOS("DNOM").Total - pCONCEPTOS("DAUS").Total

                        End If

                    End If

                End If

                ' This final clamp also covers captured values and the DVIG copy, so DNOM is never
                ' negative after this function.
                If pCONCEPTOS("DNOM").Total < 0 Then
                    pCONCEPTOS("DNOM").Total = 0
                End If

            Catch ex As Exception

                ' The worker key is added to the message so a failing worker can be identified in
                ' a batch run.
                MessageBox.Show("c_DNOM_DiasDeNomina(" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
                Return Nothing

            End Try

        End Function

        ''' <summary>
        ''' Adds the Total of every perception-type concept (TipoConcepto "P") whose key appears in
        ''' the comma-separated list ConceptosPrevisionSocial into concept 49, then mirrors the
        ''' result into EX49.
        ''' </summary>
        Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            Dim sCONCEPTO As String
            Dim nCONCEPTO As Integer

            Try

                pTRABAJADOR = mTRABAJADOR
                pPERIODO = mPERIODO
                pCONCEPTOS = mCONCEPTOS


                ' DNOM can hold fractions, and the sum is converted to Integer here. With Option
                ' Strict Off that conversion rounds to the nearest even integer on halves, so 11.5
                ' becomes 12 and 12.5 becomes 12.
                Dim nDIAS As Integer = pCONCEPTOS("DNOM").Total + pCONCEPTOS("DPEND").Total
                Dim oCONCEPTO As CLS_CONCEPTO

                Dim nSAL_MIN_Gral As Double
                nSAL_MIN_Gral = GetSalarioMinimo_(pTRABAJADOR, pPERIODO)

                Dim nTOTAL_CALCULO As Double = nSAL_MIN_Gral * nDIAS

                nTOTAL_CALCULO = Decimal.Truncate(nTOTAL_CALCULO)

                ' Every concept in the collection is visited, including ones with zero totals, and
                ' those add nothing.
                For Each oCONCEPTO In mCONCEPTOS

                    ' Keys are matched as whole entries: the list is wrapped in commas, so
                    ' ConceptosPrevisionSocial needs no leading or trailing comma.
                    sCONCEPTO = oCONCEPTO.Clave.Trim & ","

                    ' Spaces are stripped from the list first. For example, "01, 05" becomes
                    ' ",01,05," and key "05" is found as ",05,", while key "5" (searched as ",5,")
                    ' is not found.
                    If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & sCONCEPTO) > 0 And oCONCEPTO.TipoConcepto.Trim = "P" Then
                        ' The amount is added to the current total of 49 rather than replacing it,
                        ' so the result includes whatever 49 held on entry.
                        pCONCEPTOS("49").Total += oCONCEPTO.Total
                    End If

                Next

                ' EX49 receives the full total of 49, with no limit applied.
                pCONCEPTOS("EX49").Total = pCONCEPTOS("49").Total


            Catch ex As Exception
                MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
                Return Nothing
            End Try

        End Function
        ''' <summary>
        ''' Sets DVAC from the captured value or from the worker's DiasVacaciones. In either case a
        ''' zero value leaves DVAC.Total untouched, so any earlier count (such as the one from the
        ''' vacation-table function) survives.
        ''' </summary>
        Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            Dim nDIAS As Integer = 0
            Dim totDados As Integer = 0

            Try

                pTRABAJADOR = mTRABAJADOR
                pPERIODO = mPERIODO
                pCONCEPTOS = mCONCEPTOS


                If pCONCEPTOS("DVAC").Capturado Then
                    ' A captured DVAC with Cap1 of zero is ignored rather than forcing the total
                    ' to zero.
                    If pCONCEPTOS("DVAC").Cap1 <> 0 Then
                        pCONCEPTOS("DVAC").Total = pCONCEPTOS("DVAC").Cap1
                    End If
                Else
                    ' Negative or zero vacation days from the worker are also ignored.
                    nDIAS = pTRABAJADOR.DiasVacaciones
                    If nDIAS > 0 Then
                        pCONCEPTOS("DVAC").Total = nDIAS
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Computes DVIG, the worked days in force. It starts from the worker's DiasTrabajados,
        ''' removes vacation, DIASC and DPXP days, caps fortnightly payrolls at 15 under
        ''' PagoVigencia "NO", and clamps the result at zero.
        ''' </summary>
        Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            Dim dDias_Trabajador As Double = 0
            Dim dDias_Pagados As Double = 0

            Try
                pTRABAJADOR = mTRABAJADOR
                pPERIODO = mPERIODO
                pCONCEPTOS = mCONCEPTOS

                If pCONCEPTOS("DVIG").Capturado Then
                    pCONCEPTOS("DVIG").Total = pCONCEPTOS("DVIG").Cap1
                Else

                    ' These are the days deducted from worked days. DINCAP, DIASM and DIAST are
                    ' not part of either sum here.
                    dDias_Trabajador = pCONCEPTOS("DVAC").Total + pCONCEPTOS("DIASC").Total + pCONCEPTOS("DPXP").Total
                    ' This sum only decides the fortnightly cap below. It is never subtracted from
                    ' DVIG.
                    dDias_Pagados = pCONCEPTOS("DIASF").Total + pCONCEPTOS("DIASO").Total + pCONCEPTOS("DIASP").Total + pCONCEPTOS("DIASR").Total + pCONCEPTOS("DIASS").Total

                    ' Example: 15 worked days minus DVAC 3, DIASC 0 and DPXP 0 gives DVIG 12.
                    pCONCEPTOS("DVIG").Total = pTRABAJADOR.DiasTrabajados - dDias_Trabajador

                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' For a period whose category starts with "Q", paid absences of 15 or more
                        ' reset DVIG to exactly 15. For example, DIASF 10 plus DIASP 5 gives 15,
                        ' even if the subtraction above gave fewer.
                        If Mid(pPERIODO.Categoria, 1, 1) = "Q" And dDias_Pagados >= 15 Then pCONCEPTOS("DVIG").Total = 15 ' Solo para nominas quincenales
                    End If

                    ' The clamp runs after the cap, so only the subtraction can drive the value
                    ' negative.
                    If pCONCEPTOS("DVIG").Total < 0 Then
                        pCONCEPTOS("DVIG").Total = 0
                    End If


                End If

            Catch ex As Exception

                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Sets the seventh-day share in SEPD as one sixth of the day counts. It also rebuilds DAUS
        ''' according to PagoVigencia.
        ''' </summary>
        Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            Dim nCalculo As Object
            Dim nCONCEPTO As Integer

            Try

                pTRABAJADOR = mTRABAJADOR
                pPERIODO = mPERIODO
                pCONCEPTOS = mCONCEPTOS

                If gPARAMS02.PagoVigencia = "NO" Then
                    nCalculo = pCONCEPTOS("DNOM").Total / 6
                Else
                    nCalculo = pCONCEPTOS("DVIG").Total / 6
                End If

                ' Cap1 and Total hold different bases: Cap1 is DNOM/6 and Total is DVIG/6. The
                ' DNOM function reads SEPD.Total, so it receives the DVIG-based share. For
                ' example, DVIG 12 gives SEPD.Total 2.
                pCONCEPTOS("SEPD").Cap1 = pCONCEPTOS("DNOM").Total / 6
                pCONCEPTOS("SEPD").Total = pCONCEPTOS("DVIG").Total / 6
                ' A seven-day period gets no separate seventh-day share, so both fields are
                ' zeroed.
                If pPERIODO.Dias = 7 Then
                    pCONCEPTOS("SEPD").Cap1 = 0
                    pCONCEPTOS("SEPD").Total = 0
                End If

                ' Under "NO", DAUS becomes the sum of the eight absence-type totals, which matches
                ' the sum the DNOM function builds.
                If gPARAMS02.PagoVigencia = "NO" Then
                    pCONCEPTOS("DAUS").Total = pCONCEPTOS("DIASF").Total + _
                                                pCONCEPTOS("DINCAP").Total + _
                                                pCONCEPTOS("DIASM").Total + _
                                                pCONCEPTOS("DIAST").Total + _
                                                pCONCEPTOS("DIASO").Total + _
                                                pCONCEPTOS("DIASP").Total + _
                                                pCONCEPTOS("DIASR").Total + _
                                                pCONCEPTOS("DIASS").Total
                Else
                    ' Under any other PagoVigencia value, DAUS is set to a fixed 7 and no absence
                    ' concept is read.
                    pCONCEPTOS("DAUS").Total = 7
                End If


            Catch ex As Exception

                MessageBox.Show("c_SEPD_SeptimoDia (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
                Return Nothing

            End Try

        End Function

        ''' <summary>
        ''' Sets DAUS from Cap1 when Cap1 is non-zero or the concept was captured. Otherwise it uses
        ''' the worker's own DiasAusentismo.
        ''' </summary>
        Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                pTRABAJADOR = mTRABAJADOR
                pCONCEPTOS = mCONCEPTOS

                ' The Cap1 check matters because the DNOM function writes the absence sum into
                ' DAUS.Cap1. Once that has run, this function keeps that sum even though DAUS was
                ' not captured by hand.
                If pCONCEPTOS("DAUS").Cap1 <> 0 Or pCONCEPTOS("DAUS").Capturado Then
                    pCONCEPTOS("DAUS").Total = pCONCEPTOS("DAUS").Cap1
                Else
                    pCONCEPTOS("DAUS").Total = pTRABAJADOR.DiasAusentismo
                End If

            Catch ex As Exception

                MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
                Return Nothing
            End Try

        End Function
        ''' <summary>
        ''' Counts the worker's special-permission absences (tipo_ausentismo 'PE') dated inside the
        ''' period and stores the count in DPE.
        ''' </summary>
        Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            Dim dsAUSENTISMOS As DataTable
            Dim nCUANTOS As Integer

            Try
                pTRABAJADOR = mTRABAJADOR
                pCONCEPTOS = mCONCEPTOS
                pPERIODO = mPERIODO

                ' When the worker has no absence table, the count stays at its default of zero and
                ' DPE is still written as 0.
                dsAUSENTISMOS = pTRABAJADOR.GetAusentismos

                If dsAUSENTISMOS IsNot Nothing Then

                    Dim sFILTER As String

                    ' The # delimiters make the filter parser read a date literal, which is why
                    ' the month/day/year order is used here instead of the quoted dd/MM/yyyy text
                    ' of the other filters. The period dates are used directly, with no cut-off or
                    ' last-movement adjustment.
                    sFILTER = "(fecha_ausentismo>=#" & Format(pPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                              "(fecha_ausentismo<=#" & Format(pPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                              "(tipo_ausentismo IN ('PE'))"


                    Dim drAUSENTISMOS() As DataRow
                    drAUSENTISMOS = dsAUSENTISMOS.Select(sFILTER)

                    ' Each matching row counts as one day.
                    nCUANTOS = drAUSENTISMOS.Length

                End If

                pCONCEPTOS("DPE").Total = nCUANTOS


            Catch ex As Exception

                MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
                Return Nothing

            End Try
        End Function

        ''' <summary>
        ''' Copies the worker's DiasDescanso into DDESC unconditionally, with no captured-value
        ''' check. It therefore overwrites anything the other rest-day function or a capture put
        ''' there.
        ''' </summary>
        Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                pCONCEPTOS = mCONCEPTOS
                pCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

            Catch ex As Exception

                MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
                Return Nothing

            End Try
        End Function
        ''' <summary>
        ''' Sets DINCAP from Cap1 when Cap1 is non-zero or the concept was captured. Otherwise it
        ''' uses the worker's DiasIncapacidad, following the same rule as the DAUS function.
        ''' </summary>
        Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Try

                pCONCEPTOS = mCONCEPTOS
                If pCONCEPTOS("DINCAP").Cap1 <> 0 Or pCONCEPTOS("DINCAP").Capturado Then
                    pCONCEPTOS("DINCAP").Total = pCONCEPTOS("DINCAP").Cap1
                Else
                    pCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            Catch ex As Exception
                MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
                Return Nothing
            End Try

        End Function
        ''' <summary>
        ''' Estimates the employer social-security provision for the period and stores it in PIMSP,
        ''' also storing two of its parts in PROIV and PROCV. Each part multiplies a salary base by
        ''' a number of days and by a percentage rate. It reads the latest rate row, the worker's
        ''' registry row, and DAUS, DINCAP, DNOM and DPEND from the collection.
        ''' </summary>
        Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pPERIODO As CLS_PERIODO
            Dim nMONTO As Double

            'PROVISIONES
            Dim nSAL_MIN_DF As Double
            Dim nPROVISIONES_CUOTA_FIJA As Double
            'Prestaciones en dinero
            Dim nPROVISIONES_EX_EXCEDENTE As Double
            Dim nPROVISIONES_DINERO As Double
            'Prestaciones en Especie
            Dim nPROVISIONES_ESPECIE As Double

            'Gastos Medicos por Pensionados
            Dim nPROVISIONES_CUOTA_VARIABLE As Double
            'Riesgos
            Dim nPROVISIONES_RIESGOS_TRABAJO As Double
            'IV 
            Dim nPROVISIONES_IV As Double
            'Guarderia
            Dim nPROVISIONES_GUARDERIA As Double
            'IMSS Proyectados 
            Dim nPROVISIONES_IMSS_Proyectadon As Double
            'Aportaciones Infonavit
            Dim nPROVISIONES_INFONAVIT As Double


            Dim dTASA_CF As Double
            Dim dTASA_EX As Double
            Dim dTASA_DIN As Double
            Dim dTASA_ESP As Double
            Dim dTASA_PEN As Double
            Dim dTASA_IV_Basico As Double
            Dim dAPORTACIONES_INFONAVIT As Double
            Dim drTASAS() As DataRow
            Dim drTASA As DataRow
            Dim nRETIRO As Double
            Dim nCVP As Double
            Dim nAPINF As Double
            Dim nRT As Double
            Dim drREGPATRONALES() As DataRow
            Dim drREGPATRONAL As DataRow

            ' These are multiples of the minimum wage. The salary limits derived from them pick
            ' which branch each part takes.
            Const nSALARIO_VECES As Double = 25
            Const nSALARIO_EX As Double = 3


            Try

                pPERIODO = mPERIODO
                pCONCEPTOS = mCONCEPTOS
                pTRABAJADOR = mTRABAJADOR

                ' With a minimum wage of 100, the limits below are 2500 (25 times) and 300 (3
                ' times).
                nSAL_MIN_DF = gPARAMS02.SalarioMinimoDf
                Dim nPARAM_SAL_MIN_25 As Double = nSAL_MIN_DF * nSALARIO_VECES
                Dim nPARAM_SAL_MIN_3 As Double = nSAL_MIN_DF * nSALARIO_EX

                Dim nTOT_DIAS_MES As Integer
                nTOT_DIAS_MES = DateTime.DaysInMonth(Year(pPERIODO.FechaInicial), Month(pPERIODO.FechaInicial))


                Dim nDIAS_BONO_GUARDERIA As Integer = 0

                ' Rows are sorted by FECHA descending, so the first row is the most recent one
                ' dated on or before the current moment. Now is turned into text by the current
                ' culture for the comparison.
                drTASAS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                If drTASAS.Length > 0 Then
                    drTASA = drTASAS(0)

                    ' Several variable names do not match the parts they feed: cpp drives the
                    ' excess part, pdp drives ESPECIE, crpp drives DINERO, ivp drives IV, and
                    ' guard drives GUARDERIA. Go by the column read, not the variable name. When
                    ' no rate row exists, every rate stays 0 and so does every part.
                    dTASA_CF = drTASA("cfp")
                    dTASA_EX = drTASA("cpp")
                    dTASA_ESP = drTASA("pdp")
                    dTASA_PEN = drTASA("crpp")
                    dTASA_DIN = drTASA("ivp")
                    dAPORTACIONES_INFONAVIT = drTASA("guard")
                    dTASA_IV_Basico = drTASA("ivst")
                    ' Only these three columns are checked for DBNull, and a null becomes a rate
                    ' of 0.
                    nRETIRO = IIf(Not IsDBNull(drTASA("retiro")), drTASA("retiro"), 0)
                    nCVP = IIf(Not IsDBNull(drTASA("cvp")), drTASA("cvp"), 0)
                    nAPINF = IIf(Not IsDBNull(drTASA("APINF")), drTASA("APINF"), 0)
                End If

                ' Disability days (RE) are taken apart from the other absences (RV). Both are
                ' converted to Integer, so fractional day totals are rounded. Example: DAUS 3 and
                ' DINCAP 2 give RV 1 and RE 2.
                Dim nDIA_RV As Integer = pCONCEPTOS("DAUS").Total - pCONCEPTOS("DINCAP").Total
                Dim nDIA_RE As Integer = pCONCEPTOS("DINCAP").Total

                ' Only the first registry row for the worker is used. A worker with no row gets a
                ' work-risk rate of 0.
                drREGPATRONALES = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

                If drREGPATRONALES.Length > 0 Then
                    drREGPATRONAL = drREGPATRONALES(0)
                    nRT = drREGPATRONAL("RIESGO_TRABAJO")
                Else
                    nRT = 0
                End If

                ' The fixed part is charged on the minimum wage for period days minus disability
                ' days. For example, 100 × (15 − 2) × cfp/100.
                nPROVISIONES_CUOTA_FIJA = (nSAL_MIN_DF * (pPERIODO.Dias + nDIAS_BONO_GUARDERIA - nDIA_RE)) * (dTASA_CF / 100)
                '(Salario mayor a 3 Salarios Minimos)
                If pTRABAJADOR.SueldoIntegrado > nPARAM_SAL_MIN_3 Then
                    ' Only the part of the integrated salary above 3 minimum wages is charged. For
                    ' example, a salary of 500 gives (500 − 300) × 13 days × cpp/100.
                    nPROVISIONES_EX_EXCEDENTE = (pTRABAJADOR.SueldoIntegrado - nPARAM_SAL_MIN_3) * (pPERIODO.Dias + nDIAS_BONO_GUARDERIA - nDIA_RE) * (dTASA_EX / 100)
                Else
                    nPROVISIONES_EX_EXCEDENTE = 0
                End If

                ' These two parts use the full integrated salary over period days minus disability
                ' days.
                nPROVISIONES_ESPECIE = pTRABAJADOR.SueldoIntegrado * (pPERIODO.Dias + nDIAS_BONO_GUARDERIA - nDIA_RE) * (dTASA_ESP / 100)
                nPROVISIONES_DINERO = pTRABAJADOR.SueldoIntegrado * (pPERIODO.Dias + nDIAS_BONO_GUARDERIA - nDIA_RE) * (dTASA_PEN / 100)
                ' Work risk also removes the other absence days. In the example that gives 15 − (2
                ' + 1) = 12 days at the registry's RIESGO_TRABAJO rate.
                nPROVISIONES_RIESGOS_TRABAJO = pTRABAJADOR.SueldoIntegrado * (pPERIODO.Dias + nDIAS_BONO_GUARDERIA - (nDIA_RE + nDIA_RV)) * (nRT / 100)

                If pTRABAJADOR.SueldoIntegrado >= nPARAM_SAL_MIN_25 Then
                    ' At or above 25 minimum wages, the salary base becomes the minimum wage times
                    ' the ivst value instead of the worker's integrated salary.
                    nPROVISIONES_IV = nSAL_MIN_DF * dTASA_IV_Basico * (pPERIODO.Dias - (nDIA_RE + nDIA_RV)) * (dTASA_DIN / 100)
                Else
                    nPROVISIONES_IV = pTRABAJADOR.SueldoIntegrado * (pPERIODO.Dias + nDIAS_BONO_GUARDERIA - (nDIA_RE + nDIA_RV)) * (dTASA_DIN / 100)
                End If

                ' This part uses the integrated salary over the reduced day count, at the rate
                ' read from the guard column.
                nPROVISIONES_GUARDERIA = pTRABAJADOR.SueldoIntegrado * (pPERIODO.Dias + nDIAS_BONO_GUARDERIA - (nDIA_RE + nDIA_RV)) * (dAPORTACIONES_INFONAVIT / 100)

                ' The same 25-minimum-wage limit switches the variable-fee part and the
                ' housing-fund part to the minimum-wage base.
                If pTRABAJADOR.SueldoIntegrado >= nPARAM_SAL_MIN_25 Then
                    nPROVISIONES_CUOTA_VARIABLE = nSAL_MIN_DF * dTASA_IV_Basico * (pPERIODO.Dias + nDIAS_BONO_GUARDERIA - (nDIA_RE + nDIA_RV)) * (nCVP / 100)
                    ' The housing-fund part counts payroll days plus pending days (DNOM + DPEND)
                    ' rather than period days.
                    nPROVISIONES_INFONAVIT = nSAL_MIN_DF * dTASA_IV_Basico * (pCONCEPTOS("DNOM").Total + pCONCEPTOS("DPEND").Total + nDIAS_BONO_GUARDERIA) * (nAPINF / 100)
                Else
                    nPROVISIONES_CUOTA_VARIABLE = pTRABAJADOR.SueldoIntegrado * ((pPERIODO.Dias + nDIAS_BONO_GUARDERIA) - (nDIA_RE + nDIA_RV)) * (nCVP / 100)
                    nPROVISIONES_INFONAVIT = pTRABAJADOR.SueldoIntegrado * (pCONCEPTOS("DNOM").Total + pCONCEPTOS("DPEND").Total + nDIAS_BONO_GUARDERIA) * (nAPINF / 100)
                End If

                ' IV and the variable-fee part are also stored on their own in PROIV and PROCV, in
                ' addition to being included in PIMSP.
                pCONCEPTOS("PROIV").Total = nPROVISIONES_IV
                pCONCEPTOS("PROCV").Total = nPROVISIONES_CUOTA_VARIABLE

                'PROVISIONES IMSS
                nMONTO = nPROVISIONES_CUOTA_FIJA + nPROVISIONES_EX_EXCEDENTE + nPROVISIONES_ESPECIE + nPROVISIONES_DINERO + nPROVISIONES_RIESGOS_TRABAJO + nPROVISIONES_IV + nPROVISIONES_GUARDERIA + nPROVISIONES_CUOTA_VARIABLE
                ' PIMSP holds the sum of eight parts. The housing-fund part and the retiro rate do
                ' not enter this total.
                pCONCEPTOS("PIMSP").Total = nMONTO

            Catch ex As Exception

                MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
                Return Nothing

            End Try

        End Function

    End Class
End Namespace
