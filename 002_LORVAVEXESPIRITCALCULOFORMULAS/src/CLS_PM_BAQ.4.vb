' Computes a set of payroll concepts held in a string-keyed concepts collection: codes 30, 31, 40,
' 41, 42, 44, 44A and 44Z. Each method either takes a captured amount from Cap1 to Cap3 or derives
' one from other concepts' totals and from the global gPARAMS02 settings. It then splits the total
' into exempt and taxable parts, writing the exempt amount into a companion "EX…" concept and
' adding the taxable excess to the running "PGR2" or "PSGR" totals. The call order matters: 40, 41
' and 42 read totals "01", "02" and the day-count concepts, 44 and 44A add the total of "42", and
' 44Z sums 44, 44A and 28 before zeroing them. Errors are shown in a message box, and any values
' already written stay in the collection.
Option Strict Off
Option Explicit On

Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO
    '===================================================================================================
    '===================================================================================================
    '======================================= PERCEPCIONES ==============================================
    '===================================================================================================
    '===================================================================================================
    '=======================================p_30_AGUINALDO ===========================================
    '===================================================================================================

    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Results go only into the collection; the function returns no value. The concept 30 total
        ' comes from Cap1 days times the worker's SueldoDiario. The exempt part is capped at 30
        ' days of UMA_Diario or SalarioMinimoDf, less what EX30 has already accumulated this year.
        Try
            ' A captured concept prefers Cap1 as a day count, then Cap2 as a direct amount, and
            ' otherwise totals zero.
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = CDbl(mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' Without capture, Cap1 is still used as the day count, so an empty Cap1 gives a
                ' zero total.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            Dim salExento As Double
            ' Exento_UMA picks the base for the 30-day ceiling. For example, a UMA_Diario of 100
            ' gives a ceiling of 3000.
            salExento = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Comparing the text forms means that when the ceiling and the annual accumulation
            ' print the same, the remainder is exactly 0 rather than a tiny floating-point residue
            ' from the subtraction.
            If CStr(salExento) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                salExento = 0
            Else
                salExento = salExento - mANUALES("EX30").AcumuladoAnual
            End If
            ' Once the annual accumulation passes the ceiling the remainder goes negative;
            ' clamping it to 0 makes the whole amount taxable.
            salExento = IIf(salExento <= 0, 0, salExento)
            ' Worked example: a ceiling of 3000 and 1000 already accumulated leave 2000 exempt. A
            ' total of 5000 then gives EX30 = 2000, Exento 2000, Gravado 3000, and adds 3000 to
            ' PGR2.
            If mCONCEPTOS("30").Total > salExento Then
                mCONCEPTOS("EX30").Total = salExento
                ' PGR2 is added to, not assigned, so it keeps whatever earlier concepts put into
                ' it, and calling this method twice counts the excess twice.
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = salExento
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                ' In this branch the whole total is exempt, so the amount added to PGR2 is always
                ' 0.
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    '===================================================================================================
    '======================================= p_31_PTU_PAGO_    =========================================
    '===================================================================================================
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 31 takes its amount only from captured values. Its exempt part is capped at 15
        ' days of UMA_Diario or SalarioMinimoDf, and unlike concept 30 nothing from annual
        ' accumulations is subtracted.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The first nonzero of Cap1, Cap2, Cap3 becomes the total. When the
                        ' concept is not captured, its existing Total is used unchanged.
                        If .Item("31").Capturado Then
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1

                            ElseIf .Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If

                        Dim salExento As Double
                        ' For example, a SalarioMinimoDf of 200 with Exento_UMA off gives a
                        ' ceiling of 3000.
                        salExento = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        ' A total of 4000 against a 3000 ceiling sets EX31 and Exento to 3000,
                        ' Gravado to 1000, and adds 1000 to PGR2.
                        If .Item("31").Total > salExento Then
                            .Item("EX31").Total = salExento
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = salExento
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    '===================================================================================================
    '======================================= p_40_PremioPuntualidad ====================================
    '===================================================================================================
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 40 is either captured from Cap1 or calculated from gPARAMS02 settings. The
        ' calculation is capped at the daily base times the DNOM days, and the whole result is
        ' treated as taxable.
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            With mTRABAJADOR
                With mPERIODO
                    Dim salarioDiario As Double
                    Dim salExento As Double
                    Dim salCotizadoIMSS As Double
                    ' AplicaUma equal to "SI" selects UMA_Diario as the daily base; any other
                    ' value selects SalarioMinimoDf.
                    salarioDiario = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    salCotizadoIMSS = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim dias As Integer
                    ' dias is the length of the calendar month holding the period's start date,
                    ' for example 28 or 29 for February. It divides the fixed monthly amount
                    ' below.
                    dias = DateTime.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
                    Dim bdiasnom As Double
                    bdiasnom = mCONCEPTOS("DNOM").Total()
                    ' The cap is the daily base times the DNOM total. For example, 100 × 15 =
                    ' 1500.
                    salExento = salarioDiario * bdiasnom
                    mCONCEPTO = mCONCEPTOS("40")
                    With mCONCEPTO
                        ' A captured value bypasses both the calculation and the cap.
                        If .Capturado Then
                            .Total = .Cap1
                        Else
                            ' The worker key is searched as ",key," inside Trab_p_punt, so every
                            ' listed key, the first and last included, needs commas on both sides.
                            ' A match leaves the function before Total, Exento or Gravado are
                            ' touched.
                            If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") Then Exit Function

                            Dim bdiasdesc As Double
                            Dim diasfactor As Double
                            Dim suma As Double
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' When PagoVigencia is "NO", absence days in DAUS reduce the day
                                ' count that prorates the fixed amount. Any other value ignores
                                ' absences.
                                bdiasdesc = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                            Else
                                bdiasdesc = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            End If
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                                diasfactor = 15
                            ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                diasfactor = 7
                            End If
                            ' The factor-based option multiplies the sum of the "01" and "02"
                            ' totals, so those concepts must already be computed.
                            suma = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                            ' Workers whose CategoriaFactor is "C" use the Cp/Cc pair, and all
                            ' others use Sp/Sc. Exactly one of each pair must be positive: when
                            ' both or neither are positive, neither branch runs and Total keeps
                            ' its prior value.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                If gPARAMS02.PremioPuntualidadCp > 0 And gPARAMS02.PremioPuntualidadCc = 0 Then
                                    .Total = suma * gPARAMS02.PremioPuntualidadCp
                                ElseIf gPARAMS02.PremioPuntualidadCp = 0 And gPARAMS02.PremioPuntualidadCc > 0 Then
                                    ' The fixed amount is prorated by day. For example, Cc = 600
                                    ' over a 30-day month with 15 counted days gives 300.
                                    .Total = (gPARAMS02.PremioPuntualidadCc / dias) * bdiasdesc
                                End If
                            Else
                                If gPARAMS02.PremioPuntualidadSp > 0 And gPARAMS02.PremioPuntualidadSc = 0 Then
                                    .Total = suma * gPARAMS02.PremioPuntualidadSp
                                ElseIf gPARAMS02.PremioPuntualidadSp = 0 And gPARAMS02.PremioPuntualidadSc > 0 Then
                                    .Total = (gPARAMS02.PremioPuntualidadSc / dias) * bdiasdesc
                                End If
                            End If
                            ' Only the calculated amount is capped here. For example, a 2000
                            ' result against a 1500 cap becomes 1500.
                            If .Total >= salExento Then
                                .Total = salExento
                            End If
                        End If
                    End With
                    ' Exento is forced to 0 for both captured and calculated values, so Gravado
                    ' always equals Total.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    '===================================================================================================
    '======================================= p_41_PremioAsistencia =====================================
    '===================================================================================================

    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 41 follows the same steps as p_40_PremioPuntualidad. It uses the
        ' PremioAsistencia settings and the Trab_p_asis exclusion list, caps the calculated amount
        ' at the daily base times DNOM, and treats the full total as taxable.
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                With mPERIODO
                    Dim salarioDiario As Double
                    Dim salExento As Double
                    Dim salCotizadoIMSS As Double
                    salarioDiario = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    salCotizadoIMSS = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim dias As Integer
                    dias = DateTime.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
                    Dim bdiasnom As Double
                    bdiasnom = mCONCEPTOS("DNOM").Total()
                    salExento = salarioDiario * bdiasnom
                    mCONCEPTO = mCONCEPTOS("41")
                    With mCONCEPTO
                        If .Capturado Then
                            .Total = .Cap1
                        Else
                            ' A key listed in Trab_p_asis (comma-delimited on both sides) ends the
                            ' method with concept 41 left as it was.
                            If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") Then Exit Function

                            Dim bdiasdesc As Double
                            Dim diasfactor As Double
                            Dim suma As Double
                            If gPARAMS02.PagoVigencia = "NO" Then
                                bdiasdesc = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                            Else
                                bdiasdesc = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            End If
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                                diasfactor = 15
                            ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                diasfactor = 7
                            End If
                            suma = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                            ' Selection is by CategoriaFactor "C" as in concept 40; a parameter
                            ' pair with both or neither values positive leaves Total unchanged.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                If gPARAMS02.PremioAsistenciaCp > 0 And gPARAMS02.PremioAsistenciaCc = 0 Then
                                    .Total = suma * gPARAMS02.PremioAsistenciaCp
                                ElseIf gPARAMS02.PremioAsistenciaCp = 0 And gPARAMS02.PremioAsistenciaCc > 0 Then
                                    .Total = (gPARAMS02.PremioAsistenciaCc / dias) * bdiasdesc
                                End If
                            Else
                                If gPARAMS02.PremioAsistenciaSp > 0 And gPARAMS02.PremioAsistenciaSc = 0 Then
                                    .Total = suma * gPARAMS02.PremioAsistenciaSp
                                ElseIf gPARAMS02.PremioAsistenciaSp = 0 And gPARAMS02.PremioAsistenciaSc > 0 Then
                                    .Total = (gPARAMS02.PremioAsistenciaSc / dias) * bdiasdesc
                                End If
                            End If
                            ' For example, a 1200 result with a daily base of 100 and DNOM of 10
                            ' is cut to 1000.
                            If .Total >= salExento Then
                                .Total = salExento
                            End If
                        End If
                    End With
                    ' The total is reported fully taxable, whether captured or calculated.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function


    '===================================================================================================
    '======================================= p_42_FONDO_AHORRO________ =================================
    '===================================================================================================
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)


        ' Concept 42 is either captured or calculated, then bounded by two limits. The period
        ' limit scales a monthly base to the days counted. The worker limit is a monthly ceiling
        ' less the EX42 monthly accumulation. The exempt part goes to EX42 and the taxable rest is
        ' added to PSGR.
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim BDIASDESC As Double = 0
        Dim BDIASFALTA As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim diasfactor As Double
                        Dim bdiasprestamo As Double
                        Dim sueldocotizado As Double

                        ' sueldocotizado, chosen by AplicaUma, drives the period limit; exento,
                        ' chosen by Exento_UMA, drives the worker limit.
                        sueldocotizado = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim exento As Double
                        exento = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' bdiasprestamo sums the DVAC, DVAA and SEPVA day counts so that those
                        ' days count toward the limit and the day base.
                        bdiasprestamo = .Item("DVAC").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                        Dim dias As Integer
                        dias = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))


                        ' In calculation mode "F" these extra days are left out of both the limit
                        ' and the day base.
                        If MOD_CALCULO = "F" Then
                            bdiasprestamo = 0
                        End If
                        Dim LIMITASUPERIOTRABAJADOR As Double
                        Dim LIMITASUPENORMASO As Double


                        ' Monthly base: with sueldocotizado = 100, 100 × 30.4 × 10 × 0.13 = 3952.
                        LIMITASUPENORMASO = sueldocotizado * 30.4 * 10 * 0.13
                        ' Prorated to the counted days: 3952 / 30 × 15 days ≈ 1976.
                        LIMITASUPENORMASO = (LIMITASUPENORMASO / 30) * ((.Item("DNOM").Total) + bdiasprestamo + .Item("SEPD").Total + .Item("DPEND").Total + .item("DIASO").Total)

                        ' With exento = 100 the monthly ceiling is 100 × 30 × 10 × 0.13 = 3900.
                        LIMITASUPERIOTRABAJADOR = exento * 30 * 10 * 0.13

                        ' Subtracting what EX42 has accumulated this month leaves the remaining
                        ' room. For example, 3900 − 1000 = 2900, clamped to 0 below if negative.
                        LIMITASUPERIOTRABAJADOR = LIMITASUPERIOTRABAJADOR - mANUALES("EX42").AcumuladoMensual

                        LIMITASUPERIOTRABAJADOR = IIf(LIMITASUPERIOTRABAJADOR <= 0, 0, LIMITASUPERIOTRABAJADOR)

                        Dim diasperiodo As Integer
                        diasperiodo = mPERIODO.Dias

                        Dim bdiaspfa As Double
                        Dim salreal As Double


                        Dim bdiasnoslab As Double
                        Dim bdiasauscg As Double
                        Dim bdiasause As Double
                        Dim bpromfaltas As Double
                        ' A captured Cap1 is taken as the amount. Only the worker limit bounds its
                        ' exempt part; the period limit is not applied.
                        If mCONCEPTOS("42").Capturado Then
                            mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                            salreal = mCONCEPTOS("42").Total
                            ' In mode "F", a concept not flagged IsFiniquito is cleared of all
                            ' captured values and its capture flag, so it totals 0.
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                salreal = 0
                                mCONCEPTOS("42").Cap1 = salreal
                                mCONCEPTOS("42").Cap2 = salreal
                                mCONCEPTOS("42").Cap3 = salreal
                                mCONCEPTOS("42").Total = salreal
                                mCONCEPTOS("42").Capturado = False
                            End If
                            ' Exento is the smaller of the amount and the worker limit. For
                            ' example, 2000 against 2900 is fully exempt.
                            If salreal > LIMITASUPERIOTRABAJADOR Then
                                .Item("42").Exento = LIMITASUPERIOTRABAJADOR
                            Else
                                .Item("42").Exento = salreal
                            End If
                        Else


                            ' Department and position keys are matched as ",key," in their lists.
                            ' A match exits before Total, EX42 or PSGR are written, so concept 42
                            ' keeps its prior state.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function


                            Dim bbasediario As Double
                            bbasediario = .Item("DVIG").Total + bdiasprestamo + .Item("SEPD").Total + .Item("DPEND").Total
                            ' Days counted toward the base: the extra days plus DIASC, DPEND and
                            ' SEPD.
                            BDIASDESC = bdiasprestamo + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            ' Missing days are DAUS less DIASO, so DIASO days offset absences.
                            BDIASFALTA = .Item("DAUS").Total - .Item("DIASO").Total
                            ' Example: DVIG 15, no extra days and DAUS 2 with DIASO 0 give a day
                            ' base of 13. A negative result is floored to 0 below.
                            bbasediario = .Item("DVIG").Total + BDIASDESC - BDIASFALTA
                            If bbasediario <= 0 Then
                                bbasediario = 0
                            End If
                            Dim bpromperce As Double
                            ' The factor option applies to the sum of the "01" and "02" totals,
                            ' which must already be calculated.
                            bpromperce = .Item("01").Total + .Item("02").Total
                            ' A TipoTrabajador starting with "S" uses the Sp/Sc pair, and any
                            ' other uses Cp/Cc. When both or neither values of a pair are
                            ' positive, salreal stays 0.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                If gPARAMS02.FondoAhorroSp > 0 And gPARAMS02.FondoAhorroSc = 0 Then
                                    salreal = bpromperce * gPARAMS02.FondoAhorroSp
                                ElseIf gPARAMS02.FondoAhorroSp = 0 And gPARAMS02.FondoAhorroSc > 0 Then
                                    salreal = (gPARAMS02.FondoAhorroSc / dias) * bbasediario
                                End If
                            Else
                                If gPARAMS02.FondoAhorroCp > 0 And gPARAMS02.FondoAhorroCc = 0 Then
                                    salreal = bpromperce * gPARAMS02.FondoAhorroCp
                                ElseIf gPARAMS02.FondoAhorroCp = 0 And gPARAMS02.FondoAhorroCc > 0 Then
                                    salreal = (gPARAMS02.FondoAhorroCc / dias) * bbasediario
                                End If
                            End If
                            ' The day base is stored in Cap1 alongside the calculated amount.
                            mCONCEPTOS("42").Cap1 = bbasediario
                            mCONCEPTOS("42").Total = salreal
                            ' Mode "F" without IsFiniquito zeroes the calculated amount and clears
                            ' the captured fields, so nothing is paid or exempted.
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                salreal = 0
                                mCONCEPTOS("42").Cap1 = salreal
                                mCONCEPTOS("42").Cap2 = salreal
                                mCONCEPTOS("42").Cap3 = salreal
                                mCONCEPTOS("42").Total = salreal
                                mCONCEPTOS("42").Capturado = False
                            End If
                            ' The period limit bounds the amount itself. For example, 2000 against
                            ' a limit of 1976 becomes 1976.
                            If salreal > LIMITASUPENORMASO Then
                                salreal = LIMITASUPENORMASO
                            End If
                            ' The worker limit then bounds only the exempt part. With a limit of
                            ' 1500, 1976 splits into 1500 exempt and 476 taxable.
                            If salreal > LIMITASUPERIOTRABAJADOR Then
                                .Item("42").Exento = LIMITASUPERIOTRABAJADOR
                            Else
                                .Item("42").Exento = salreal
                            End If

                        End If
                        ' Total is rewritten with the bounded amount, replacing the unbounded
                        ' value set earlier.
                        .Item("42").Total = salreal
                        .Item("EX42").Total = .Item("42").Exento
                        ' PSGR is added to, not assigned, so it keeps earlier contributions and
                        ' counts again if this method is rerun.
                        .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '===================================================================================================
    '=======================================p4_44_LIQUIDACION_FONDO_DE_AHORRO_TRABAJADOR___=========================================
    '===================================================================================================

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 44 is either captured or built from the "54" balance plus this period's concept
        ' 42 total, and is fully exempt. EX44 is set to its exempt amount.
        Try
            With mCONCEPTOS("44")
                ' A captured value takes the first nonzero of Cap1, Cap2, Cap3, or 0, and is fully
                ' exempt.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' The balance seeds Total and Exento only when a "54" entry exists. Otherwise,
                    ' the values already in the concept are the base that "42" is added to.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    ' Adding the concept 42 total requires p_42_FondoAhorro to have run. For
                    ' example, a 5000 balance plus 400 gives 5400.
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    ENd Function


    '===================================================================================================
    '=======================================p4_44A_LIQUIDACION_FONDO_DE_AHORRO_PATRON   ______=========================================
    '===================================================================================================

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 44A mirrors p_44 using the "54A" balance plus the concept 42 total. Its exempt
        ' amount also feeds EX44.
        Try
            With mCONCEPTOS("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    ' In the captured branch EX44 is assigned, which replaces any amount p_44
                    ' wrote there.
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    ' In the calculated branch EX44 is added to, so it holds the sum of both
                    ' exempt amounts only if p_44 ran first.
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    '===================================================================================================
    '=======================================p4_44Z_LIQFAEMPTRAB___=========================================
    '===================================================================================================

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 44Z takes the combined totals of 44, 44A and 28, then zeroes those three so the
        ' amount appears only under 44Z. 44Z itself is reported with no exempt or taxable split.
        Try
            'LIQFAEMPTRAB
            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2, Cap3 is used. If all are zero, Total keeps its
                ' prior value.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' For example, 5400 from 44, 5400 from 44A and 300 from 28 give 11100. This
                    ' must run after all three are calculated.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' Only the totals of 44, 44A and 28 are cleared. Their Exento values and the EX44
                ' total stay as computed.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function


End Class
