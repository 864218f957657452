' Computes a worker's day counts for the payroll period and an employer social-security provision,
' writing each result into the concept collection under codes such as DNOM, DVIG, DVAC, DAUS and
' PIMSP. Most methods first keep a captured value (Capturado or Cap1) and otherwise derive one
' from worker fields, period dates, the global gPARAMS02 settings, or row counts from global or
' per-worker DataTables. Methods read totals that other methods have written, so call order
' matters: DNOM reads SEPD and the absence concepts, SEPD reads DNOM and DVIG, and PIMSP reads
' DAUS, DINCAP, DNOM and DPEND. Each method catches its own exceptions and shows them in a message
' box, so a failure leaves totals partly written and the run continues.
Imports LORVAVEX.ESPIRIT.MOD_PERIODOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

#Region "Metodos de calculo 20.10.2009 "


    ''' <summary>
    ''' Counts rest days ('D' rows in gdtAUSENTISMOSc) for DDESC when no value was captured. This
    ''' happens only when PagoVigencia is "NO"; otherwise an uncaptured DDESC keeps whatever total
    ''' it already had. The window is the cut-off dates when TipoCorteAusentismo is "A" and the
    ''' period dates otherwise. For example, with a 1–15 window, a last movement on the 10th and 'D'
    ''' rows on the 9th, 11th and 12th, the window becomes 10–15 and DDESC is 2.
    ''' c_DDESC_DiasDescanso also writes DDESC, so whichever runs later wins.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PERIODO As CLS_PERIODO
            Dim mydFechaInicialVigencia As Date
            Dim mydFechaFinalVigencia As Date
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim SqlDias As String
            Dim arDiasFalt() As DataRow
            Dim MisDias As Integer = 0
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            If CONCEPTOS("DDESC").Capturado = True Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    'DIAS DE DESCANSO
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mydFechaInicialVigencia = PERIODO.FechaCorteInicial
                        mydFechaFinalVigencia = PERIODO.FechaCorteFinal
                    Else
                        mydFechaInicialVigencia = PERIODO.FechaInicial
                        mydFechaFinalVigencia = PERIODO.FechaFinal
                    End If

                    ' When the worker's last movement falls inside the window, counting starts
                    ' from that date. Rows dated before it are left out.
                    If TRABAJADOR.FechaUltimoMov >= mydFechaInicialVigencia And _
                  TRABAJADOR.FechaUltimoMov <= mydFechaFinalVigencia Then
                        mydFechaInicialVigencia = TRABAJADOR.FechaUltimoMov
                    End If

                    ' The filter matches on the worker key, a date range on fha194 written as
                    ' quoted dd/MM/yyyy text, and the absence type. Each matching row counts as
                    ' one day.
                    SqlDias = "(cve146='" & TRABAJADOR.Clave.Trim & "')" & _
                              " and (fha194>='" & Format(mydFechaInicialVigencia, "dd/MM/yyyy") & _
                              "' and fha194<='" & Format(mydFechaFinalVigencia, "dd/MM/yyyy") & _
                              "') and (tipo ='D')"
                    arDiasFalt = gdtAUSENTISMOSc.Select(SqlDias)
                    MisDias = arDiasFalt.Length
                    CONCEPTOS("DDESC").Total = MisDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Uses the same rules and window as c_DDESC_DiasDeDescanso, but counts 'X' rows from
    ''' gdtAUSENTISMOSc into DIASX.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PERIODO As CLS_PERIODO
            Dim mydFechaInicialVigencia As Date
            Dim mydFechaFinalVigencia As Date
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim SqlDias As String
            Dim arDiasFalt() As DataRow
            Dim MisDias As Integer = 0
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            If CONCEPTOS("DIASX").Capturado = True Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    'DIAS DE DESCANSO
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mydFechaInicialVigencia = PERIODO.FechaCorteInicial
                        mydFechaFinalVigencia = PERIODO.FechaCorteFinal
                    Else
                        mydFechaInicialVigencia = PERIODO.FechaInicial
                        mydFechaFinalVigencia = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= mydFechaInicialVigencia And _
                  TRABAJADOR.FechaUltimoMov <= mydFechaFinalVigencia Then
                        mydFechaInicialVigencia = TRABAJADOR.FechaUltimoMov
                    End If

                    SqlDias = "(cve146='" & TRABAJADOR.Clave.Trim & "')" & _
                              " and (fha194>='" & Format(mydFechaInicialVigencia, "dd/MM/yyyy") & _
                              "' and fha194<='" & Format(mydFechaFinalVigencia, "dd/MM/yyyy") & _
                              "') and (tipo ='X')"
                    arDiasFalt = gdtAUSENTISMOSc.Select(SqlDias)
                    MisDias = arDiasFalt.Length
                    CONCEPTOS("DIASX").Total = MisDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Counts vacation days into DVAC from gdtVACACIONES rows of type 'V'. Unlike the rest-day
    ''' counters, this runs whatever the value of PagoVigencia is. The window follows
    ''' TipoCorteVacaciones and starts no earlier than the worker's last movement when that date
    ''' falls inside it. c_DIAS_DiasVacaciones also writes DVAC.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PERIODO As CLS_PERIODO
            Dim mydFechaInicialVigencia As Date
            Dim mydFechaFinalVigencia As Date
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim SqlDias As String
            Dim arDiasFalt() As DataRow
            Dim MisDias As Integer = 0
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            If CONCEPTOS("DVAC").Capturado = True Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
            Else
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    mydFechaInicialVigencia = PERIODO.FechaCorteInicial
                    mydFechaFinalVigencia = PERIODO.FechaCorteFinal
                Else
                    mydFechaInicialVigencia = PERIODO.FechaInicial
                    mydFechaFinalVigencia = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mydFechaInicialVigencia And _
                       TRABAJADOR.FechaUltimoMov <= mydFechaFinalVigencia Then
                    mydFechaInicialVigencia = TRABAJADOR.FechaUltimoMov
                End If
                ' This table uses CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO instead of the
                ' cve146/fha194/tipo columns used by the other counters.
                SqlDias = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "')" & _
                              " and (FECHA>='" & Format(mydFechaInicialVigencia, "dd/MM/yyyy") & _
                              "' and FECHA<='" & Format(mydFechaFinalVigencia, "dd/MM/yyyy") & _
                              "') and (CLAVE_AUSENTISMO ='V')"
                arDiasFalt = gdtVACACIONES.Select(SqlDias)
                MisDias = arDiasFalt.Length
                CONCEPTOS("DVAC").Total = MisDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets the payable days DNOM. A captured DNOM wins and is copied into DVIG as well. Otherwise
    ''' a captured DVIG is reused, which relies on c_DVIG_DiasTrabajados having already put Cap1
    ''' into DVIG.Total. If neither is captured, DNOM is derived from DiasTrabajados, SEPD, the
    ''' vacation days and the absence concepts, depending on PagoVigencia. The result is never
    ''' negative.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Dim DiasVacaciones As Double = 0
        Dim DiasNomina As Double = 0
        Dim DiasDescanso As Double = 0


        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DNOM").Capturado = True Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else
                If CONCEPTOS("DVIG").Capturado Then
                    CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' In the "SI" mode, DiasVacaciones and DiasDescanso are still 0 at this
                        ' point. So DNOM is DiasTrabajados − DVAC + SEPD; for example 15 − 3 + 2.5
                        ' = 14.5.
                        CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                        DiasNomina = CONCEPTOS("DNOM").Total
                        CONCEPTOS("DNOM").Total = DiasNomina - (DiasVacaciones + DiasDescanso) + CONCEPTOS("SEPD").Total
                    Else
                        'DIAS TRABAJADOS MAS SEPTIMO DIA
                        DiasNomina = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                        ' Worked example for the "NO" mode: DiasTrabajados 15, SEPD 2.5, DVAC 3,
                        ' DIASC 0 gives 14.5. With DIASF 1 and DINCAP 2, DAUS becomes 3 and DNOM
                        ' ends at 11.5.
                        DiasVacaciones = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                        DiasDescanso = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + _
                                           CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                        CONCEPTOS("DNOM").Total = DiasNomina - DiasVacaciones
                        ' This clamp runs before absences are subtracted. The final clamp after
                        ' the branches covers the result of that subtraction.
                        If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0

                        ' Copying each absence total into Cap1 makes it non-zero.
                        ' c_DINCAP_DiasIncapacidad and c_DAUS_DiasAusentismos treat a non-zero
                        ' Cap1 as captured, so a later call to them keeps these values instead of
                        ' reloading them from the worker.
                        CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                        CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                        CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                        CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                        CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                        CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                        CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                        CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total


                        ' DAUS.Cap1 gets the eight-concept sum. A later c_DAUS_DiasAusentismos
                        ' call then keeps that sum rather than TRABAJADOR.DiasAusentismo.
                        CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 _
                                + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 _
                                + CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 _
                                + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 _
                                + CONCEPTOS("DIASS").Cap1

                        CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total _
                                + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total _
                                + CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total _
                                + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total _
                                + CONCEPTOS("DIASS").Total

                        CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total _
                                                  + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total _
                                                  + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total _
                                                  + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                        ' DAUS includes DINCAP and the other seven absence concepts, so every
                        ' absence day reduces the payable days once.
                        CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total

                    End If
                End If
            End If

            If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Adds up the totals of the type "P" concepts listed in ConceptosPrevisionSocial into concept
    ''' 49. It then adds to EX49 the smaller of that sum and a cap of minimum wage × (DNOM + DPEND),
    ''' truncated to whole units. For example, a wage of 100 over 15 days gives a cap of 1500;
    ''' listed concepts totalling 1800 add 1500 to EX49. Both 49 and EX49 are increased rather than
    ''' reset, so calling this twice for the same worker adds the amounts twice.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim SalarioMinimoZona As Double
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Concepto As CLS_CONCEPTO
            Dim lDias As Integer
            Dim DPrevision49 As Double
            Dim Concepto49 As Double
            Dim lClave As String
            Dim i As Integer

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' lDias is an Integer, so a fractional DNOM + DPEND (for example 14.5) is rounded when
            ' it is assigned.
            lDias = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total
            SalarioMinimoZona = GetSalarioMinimo_(TRABAJADOR, PERIODO)
            DPrevision49 = SalarioMinimoZona * lDias
            DPrevision49 = Convert.ToDouble(Decimal.Truncate(DPrevision49))
            For Each Concepto In mCONCEPTOS
                ' The key is matched with a comma on each side, so a list entry is found only when
                ' a comma follows it in ConceptosPrevisionSocial. Spaces in the list are removed
                ' before matching.
                lClave = Concepto.Clave.Trim & ","
                ' Only a whole key from the list passes; a key that is just the tail of a longer
                ' key does not.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & lClave) And (Concepto.TipoConcepto.Trim = "P") Then
                    CONCEPTOS("49").Total = CONCEPTOS("49").Total + Concepto.Total
                End If
            Next
            CONCEPTOS("EX49").Total = CONCEPTOS("EX49").Total + Math.Min(CONCEPTOS("49").Total, DPrevision49)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Fills DVAC from a captured Cap1 only when it is non-zero, so a captured zero leaves the
    ''' current total. Without capture it uses the worker's DiasVacaciones only when that is
    ''' positive; a zero or negative value also leaves DVAC unchanged.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim DiasVacaciones As Integer
            Dim DiasVacacionesReglas As Integer = 0

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVAC").Capturado Then
                If (CONCEPTOS("DVAC").Cap1 <> 0) Then
                    CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                End If
            Else
                DiasVacaciones = TRABAJADOR.DiasVacaciones
                If DiasVacaciones > 0 Then
                    CONCEPTOS("DVAC").Total = DiasVacaciones
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets the period's worked days DVIG when not captured: DiasTrabajados minus DVAC, DIASC and
    ''' DPXP, clamped at zero. In the "NO" mode, a period whose Categoria starts with "Q" gets
    ''' exactly 15 when DIASF, DIASO, DIASP, DIASR and DIASS add up to 15 or more. DINCAP, DIASM and
    ''' DIAST are not part of that sum. For example, DiasTrabajados 15 with DVAC 2 gives 13, but
    ''' with 16 absence days it becomes 15.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasVacacionesCap As Double = 0
        Dim DiasAusCap As Double = 0

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVIG").Capturado = True Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else

                'Empate de Total Nomina con funciones del Sistema
                DiasVacacionesCap = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total
                DiasAusCap = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - DiasVacacionesCap
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And DiasAusCap >= 15 Then
                        CONCEPTOS("DVIG").Total = 15
                    End If
                End If

                If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets the seventh-day share SEPD as one sixth of the days: Cap1 from DNOM and Total from
    ''' DVIG. For example, DVIG 12 gives Total 2 and DNOM 9 gives Cap1 1.5. Both are zeroed for
    ''' seven-day periods. c_DNOM_DiasDeNomina reads SEPD.Total while this method reads DNOM, so
    ''' each sees whichever value the other left from its last run.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SEPTIMODIA As Integer = 0
        Dim VAlorSeptimo


        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            If gPARAMS02.PagoVigencia = "NO" Then
                VAlorSeptimo = CONCEPTOS("DNOM").Total / 6
            Else
                VAlorSeptimo = CONCEPTOS("DVIG").Total / 6
            End If

            CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DNOM").Total / 6
            CONCEPTOS("SEPD").Total = CONCEPTOS("DVIG").Total / 6

            If PERIODO.Dias = 7 Then
                CONCEPTOS("SEPD").Cap1 = 0
                CONCEPTOS("SEPD").Total = 0
            End If

            ' DAUS is overwritten here as well. In the "NO" mode it is the same eight-concept sum
            ' used in c_DNOM_DiasDeNomina; otherwise it is set to 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total _
                                      + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total _
                                      + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total _
                                      + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            Else
                CONCEPTOS("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Keeps DAUS.Cap1 when it is non-zero or captured, and otherwise loads the worker's
    ''' DiasAusentismo. c_DNOM_DiasDeNomina and c_SEPD_SeptimoDia also overwrite DAUS, so the final
    ''' value depends on which ran last.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            If ((CONCEPTOS("DAUS").Cap1 <> 0) Or (CONCEPTOS("DAUS").Capturado)) Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1
            Else
                CONCEPTOS("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Counts special-permit ('PE') rows from the worker's own absence table within the period
    ''' dates, not the cut-off dates, into DPE. When GetAusentismos returns Nothing, dato stays 0
    ''' and DPE is set to 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dato As Integer
        Dim tblAUSENTISMO As DataTable
        Dim Registros() As DataRow
        Dim Where As String


        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO


            'Modificación para considerar salidas programadas (Permisos) para el Septimo Dia.
            tblAUSENTISMO = TRABAJADOR.GetAusentismos
            If (tblAUSENTISMO IsNot Nothing) Then
                ' Dates are written as #MM/dd/yyyy# literals, the date-literal form that DataTable
                ' filter expressions expect. The other counters here compare against quoted
                ' dd/MM/yyyy text instead.
                Where = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#)" &
                        " AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#)" &
                        " AND (tipo_ausentismo IN ('PE'))"

                Registros = tblAUSENTISMO.Select(Where)
                dato = Registros.Length
            End If

            CONCEPTOS("DPE").Total = dato

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets DDESC straight from the worker's DiasDescanso, with no check for a captured value. It
    ''' replaces whatever c_DDESC_DiasDeDescanso wrote when it runs after it.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS

            CONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)

        End Try
    End Function
    'Dias Incapacidad
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Keeps DINCAP.Cap1 when it is non-zero or captured, and otherwise loads the worker's
        ' DiasIncapacidad. Once c_DNOM_DiasDeNomina has copied the total into Cap1, later calls
        ' keep that value.
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


            CONCEPTOS = mCONCEPTOS

            If ((CONCEPTOS("DINCAP").Cap1 <> 0) Or (CONCEPTOS("DINCAP").Capturado)) Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                CONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)

        End Try
    End Function
    'Provision Imss
    'Se calcula SDI * DiasPeriodo(Incluir Faltas) * Cuota Patron(Mantener Porcentaje de %)

    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Builds the employer IMSS provision PIMSP from the minimum wage, the worker's
        ' SueldoIntegrado, the period days and the rates in dbPORCIMSS, plus the worker's riesgo
        ' de trabajo rate. It also stores two of its components in PROIV and PROCV. It needs DAUS,
        ' DINCAP, DNOM and DPEND to be set already.
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Drows() As DataRow
        Dim Drow As DataRow

        Dim DiasPeriodo As Integer         'Dias de Ausentismo Menos Dias de Incapacidad
        Dim DiasMesPeriodo As Integer      'Dias del Mes del Periodo
        Dim SalarioMinimo As Double
        Dim TopeMaximo As Double
        Dim SDI3SMG As Double

        Dim Dias As Integer

        Dim CuotaFija As Double
        Dim CuotaFija_ As Double
        Dim ExecedenteSMGP As Double
        Dim DiasIncapacidad As Integer
        Dim DisminucionIncapacidad As Double
        Dim PatrImssIVST As Double
        Dim GuarderiasPRESTSocial As Double
        Dim CVPatronal_ As Double
        Dim Contribucion As Double
        Dim RiesgoTrabajo As Double

        Dim PrevPrestacionDinero As Double
        Dim PrevGuarderiasPRESTSocial As Double
        Dim PatronalRT As Double
        Dim apinf As Double

        Dim ExcedenteSMGT As Double
        Dim PrestDineroIVP As Double
        Dim PrestDineroIVST As Double
        Dim guardet As Double
        Dim cv As Double
        Dim ClasePatronal As Double

        Dim IVP As Double


        Try
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            SalarioMinimo = gPARAMS02.SalarioMinimoDf

            ' This threshold is 25 times the minimum wage. At or above it, the IVST, cv and
            ' Contribucion components use minimum wage × apinf as their base instead of
            ' SueldoIntegrado.
            SDI3SMG = SalarioMinimo * 25

            ' Only SueldoIntegrado above 3 minimum wages feeds the excess component. For example,
            ' SDI 400 with a wage of 100 leaves 100 a day charged at the cpp rate.
            TopeMaximo = SalarioMinimo * 3 'Indica el tope maximo de Tres Salarios Minimos 

            DiasMesPeriodo = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            ' Dias stays 0, so every "+ Dias" term below leaves the day counts unchanged.
            Dias = 0

            'Se obtienen los Objetos Tabla Porcentajes IMSS
            Drows = dbPORCIMSS.Select("FECHA<=#" & PERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            ' This takes the rate row with the latest FECHA not after the period start. If there is none, every
            ' rate stays 0 and PIMSP reduces to the riesgo de trabajo component.
            If (Drows.Length > 0) Then
                Drow = Drows(0)
                ' Each variable takes the column shown. Trace rates by these pairings rather than
                ' by the variable names: for example, column guard drives the guardet component
                ' and column ivst is the apinf factor. Only retiro, cvp and APINF fall back to 0
                ' on DBNull; a DBNull in any other column makes the assignment throw into the
                ' catch.
                CuotaFija_ = Drow("cfp")
                ExecedenteSMGP = Drow("cpp")
                PrestDineroIVP = Drow("pdp")
                GuarderiasPRESTSocial = Drow("crpp")
                IVP = Drow("ivp") 'Porcentaje Invalidez y Vida del Patron
                PatrImssIVST = Drow("guard")
                apinf = Drow("ivst")
                DisminucionIncapacidad = IIf(Not IsDBNull(Drow("retiro")), Drow("retiro"), 0)
                CVPatronal_ = IIf(Not IsDBNull(Drow("cvp")), Drow("cvp"), 0)
                ClasePatronal = IIf(Not IsDBNull(Drow("APINF")), Drow("APINF"), 0)
            End If

            'Calculo de la Provision


            DiasPeriodo = CONCEPTOS("DAUS").Total - CONCEPTOS("DINCAP").Total
            ' DAUS includes DINCAP, so DiasPeriodo is the absence days other than incapacity. For
            ' example, DAUS 3 and DINCAP 2 give 1.
            DiasIncapacidad = CONCEPTOS("DINCAP").Total

            'Se obtiene el porcentaje de Riesgo de Trabajo del Registro Patronal
            Drows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If (Drows.Length > 0) Then
                Drow = Drows(0)
                RiesgoTrabajo = Drow("RIESGO_TRABAJO")
            Else
                RiesgoTrabajo = 0
            End If

            'Componente      Cuota Fija
            CuotaFija = SalarioMinimo * (PERIODO.Dias + Dias - DiasIncapacidad) * (CuotaFija_ / 100)
            'Componente      Excedente de los SMG del Patron
            If mTRABAJADOR.SueldoIntegrado > TopeMaximo Then
                ' The cuota fija, excess, prestaciones en dinero and guarderías components charge
                ' PERIODO.Dias minus incapacity days. With a 15-day period and DINCAP 2, that is
                ' 13 days.
                ExcedenteSMGT = (mTRABAJADOR.SueldoIntegrado - TopeMaximo) * (PERIODO.Dias + Dias - DiasIncapacidad) * (ExecedenteSMGP / 100)
            Else
                ExcedenteSMGT = 0
            End If

            'Componente      Prestaciones en Dinero IVP
            PrevPrestacionDinero = (mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + Dias - DiasIncapacidad) * (PrestDineroIVP / 100))
            'Componente      Garderias Prestaciones Sociales
            PrevGuarderiasPRESTSocial = (mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + Dias - DiasIncapacidad) * ((GuarderiasPRESTSocial) / 100))
            'Componente      Riesgo de Trabajo
            PatronalRT = (mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + Dias - (DiasIncapacidad + DiasPeriodo)) * ((RiesgoTrabajo) / 100))

            'Componente      Prestacion en Dinero IVST del Patron
            If mTRABAJADOR.SueldoIntegrado >= SDI3SMG Then
                PrestDineroIVST = SalarioMinimo * apinf * (PERIODO.Dias - (DiasIncapacidad + DiasPeriodo)) * (IVP / 100)
            Else
                PrestDineroIVST = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + Dias - (DiasIncapacidad + DiasPeriodo)) * (IVP / 100)
            End If

            'Componente      Guarderias y Prestacione Sociales del Patron
            guardet = (mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + Dias - (DiasIncapacidad + DiasPeriodo)) * ((PatrImssIVST) / 100))

            ' The threshold picks the base for both cv and Contribucion. Contribucion counts DNOM
            ' + DPEND days rather than period days minus absences.
            If mTRABAJADOR.SueldoIntegrado >= SDI3SMG Then
                'Componente        Cuota Fija al Patron para el Seguro de Vida 
                cv = (SalarioMinimo * apinf * (PERIODO.Dias + Dias - (DiasIncapacidad + DiasPeriodo)) * (CVPatronal_ / 100))
                'Componente        Clase Patronal
                Contribucion = SalarioMinimo * apinf * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + Dias) * ((ClasePatronal) / 100)
            Else
                'Componente        Cuota Fija al Patron para el Seguro de Vida del Trabajador
                cv = (mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + Dias - (DiasIncapacidad + DiasPeriodo)) * ((CVPatronal_) / 100))
                'Componente        Clase Patronal
                Contribucion = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + Dias) * ((ClasePatronal) / 100)
            End If

            ' PROIV and PROCV keep the IVST and cv components on their own. PIMSP adds them to the
            ' other six components.
            CONCEPTOS("PROIV").Total = PrestDineroIVST
            CONCEPTOS("PROCV").Total = cv

            CONCEPTOS("PIMSP").Total = CuotaFija + ExcedenteSMGT + PrevPrestacionDinero + PrevGuarderiasPRESTSocial + PatronalRT + PrestDineroIVST + _
                                       guardet + cv
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)

        End Try
    End Function

#End Region '----- Metodos de calculo 20.10.2009

End Class
