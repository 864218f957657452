' These routines compute payroll perception concepts for one worker and one period. They read
' captured inputs (Cap1, Cap2, Cap3 and Capturado) from a concepts collection keyed by concept
' code. Each routine writes Total, Exento and Gravado on its own concept and adds to shared
' accumulator concepts: "PGR1" for taxed amounts and "EXEN" for exempt ones, with helpers such as
' "EX19", "EX21", "DVAC" and "SEPD". Because the accumulators only grow through +=, the caller has
' to reset them and run each routine once per calculation. The proportional vacation premium reads
' the Totals of "20" and "20A", so those routines must run first.
Imports System.Windows.Forms

Partial Public Class CLS_TELBEREN : Implements I_FORMULARIO

#Region "PERCEPCIONES"


    ''' <summary>
    ''' Uses the first non-zero capture, checked in the order Cap1, Cap2, Cap3, as the amount. For
    ''' example, Cap1=0, Cap2=500 and Cap3=300 gives Total 500. If all three are zero, Total keeps
    ''' whatever value it already held, and that value is still added to PGR1. The whole amount is
    ''' taxed.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim I As CLS_COLLECTION_CONCEPTOS
        Try
            I = mCONCEPTOS
            'CAPTURA 13 GRATIFICACIONES
            If I.Item("13").Cap1 <> 0 Then
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("13").Total = CDbl(CType(I, CLS_COLLECTION_CONCEPTOS).Item("13").Cap1)
            ElseIf CType(I, CLS_COLLECTION_CONCEPTOS).Item("13").Cap2 <> 0 Then
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("13").Total = CDbl(CType(I, CLS_COLLECTION_CONCEPTOS).Item("13").Cap2)
            ElseIf CType(I, CLS_COLLECTION_CONCEPTOS).Item("13").Cap3 <> 0 Then
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("13").Total = CDbl(CType(I, CLS_COLLECTION_CONCEPTOS).Item("13").Cap3)
            End If
            ' PGR1 is a running sum shared by every perception in this region, so running this
            ' twice in one calculation counts the gratification twice.
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("13").Total
            'EXENTO
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("13").Exento = 0
            'GRAVADO
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("13").Gravado =
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("13").Total -
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("13").Exento
        Catch ex As Exception
            ' A failure is only reported in a message box. Any writes made before the exception
            ' stay in the collection, and the caller carries on.
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero selection as concept "13", applied to "13A". Cap1 wins over Cap2, and
    ''' Cap2 wins over Cap3. If all three are zero the prior Total is kept, and the amount is fully
    ''' taxed into PGR1.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim I As CLS_COLLECTION_CONCEPTOS

        Try
            I = mCONCEPTOS
            ' CAPTURA  GRATIFICACION ESPECIAL
            If I.Item("13A").Cap1 <> 0 Then
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("13A").Total = CDbl(CType(I, CLS_COLLECTION_CONCEPTOS).Item("13A").Cap1)
            ElseIf CType(I, CLS_COLLECTION_CONCEPTOS).Item("13A").Cap2 <> 0 Then
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("13A").Total = CDbl(CType(I, CLS_COLLECTION_CONCEPTOS).Item("13A").Cap2)
            ElseIf CType(I, CLS_COLLECTION_CONCEPTOS).Item("13A").Cap3 <> 0 Then
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("13A").Total = CDbl(CType(I, CLS_COLLECTION_CONCEPTOS).Item("13A").Cap3)
            End If
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("13A").Total
            'EXENTO
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("13A").Exento = 0
            'GRAVADO
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("13A").Gravado =
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("13A").Total -
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("13A").Exento
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 holds the taxed part and Cap2 the exempt part, and both are added together. For
    ''' example, Cap1=1000 and Cap2=200 gives Total 1200, adds 1000 to PGR1 and 200 to EXEN. Unlike
    ''' the first-non-zero routines, Total is always overwritten here, and it becomes 0 when both
    ''' captures are zero.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim I As CLS_COLLECTION_CONCEPTOS
        Dim noGRAVADO As Double
        Dim GRAVADO As Double

        Try
            I = mCONCEPTOS
            'CAPTURA GRAVADO Y EXENTO
            If I.Item("14").Cap1 <> 0 Then GRAVADO = CDbl(CType(I, CLS_COLLECTION_CONCEPTOS).Item("14").Cap1)
            If I.Item("14").Cap2 <> 0 Then noGRAVADO = CDbl(CType(I, CLS_COLLECTION_CONCEPTOS).Item("14").Cap2)
            ' GRAVADO and noGRAVADO start at 0 as locals, so a zero capture simply adds nothing.
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("14").Total = GRAVADO + noGRAVADO

            CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += GRAVADO
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("EXEN").Total += noGRAVADO


            CType(I, CLS_COLLECTION_CONCEPTOS).Item("14").Exento = noGRAVADO
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("14").Gravado = GRAVADO

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 counts double shifts, and each one pays twice the daily wage. For example, Cap1=3 with
    ''' SueldoDiario=400 gives 3 × 800 = 2400. Both branches of the Capturado test end with Cap1 × 2
    ''' × SueldoDiario, which is 0 when Cap1 is 0. The whole amount is taxed into PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim I As CLS_COLLECTION_CONCEPTOS

        Try
            I = mCONCEPTOS
            'CAPTURA 15 TURNOS DOBLES
            If CType(I, CLS_COLLECTION_CONCEPTOS).Item("15").Capturado Then
                If CType(I, CLS_COLLECTION_CONCEPTOS).Item("15").Cap1 <> 0 Then
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("15").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("15").Total = 0.0
                End If
            Else
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("15").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("15").Total
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("15").Exento = 0
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("15").Gravado =
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("15").Total -
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero capture selection as concept "13", applied to "16", with the full amount
    ''' taxed into PGR1. A Total from earlier survives when all three captures are zero.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim I As CLS_COLLECTION_CONCEPTOS

        Try
            I = mCONCEPTOS
            'CAPTURA 16 COMPENSACIONES
            If I.Item("16").Cap1 <> 0 Then
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("16").Total = CDbl(CType(I, CLS_COLLECTION_CONCEPTOS).Item("16").Cap1)
            ElseIf CType(I, CLS_COLLECTION_CONCEPTOS).Item("16").Cap2 <> 0 Then
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("16").Total = CDbl(CType(I, CLS_COLLECTION_CONCEPTOS).Item("16").Cap2)
            ElseIf CType(I, CLS_COLLECTION_CONCEPTOS).Item("16").Cap3 <> 0 Then
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("16").Total = CDbl(CType(I, CLS_COLLECTION_CONCEPTOS).Item("16").Cap3)
            End If

            CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("16").Total
            'EXENTO
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("16").Exento = 0
            'GRAVADO
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("16").Gravado =
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("16").Total -
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("16").Exento
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Sunday premium is days × SueldoDiario × gPARAMS02.PrimaDominical, and the exempt part is
    ''' capped at SMG per day. For example, 2 days at a daily wage of 500 with a factor of 0.25
    ''' gives 250, and with SMG=200 the cap is 400, so all 250 is exempt. At a daily wage of 2000
    ''' the Total is 1000, so EX19=400, PGR1 rises by 600 and Gravado is 600. Cap2 takes priority
    ''' over Cap1. When only Capturado is set and both captures are zero, nothing is computed.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim I As CLS_COLLECTION_CONCEPTOS
        Dim SMG As Double
        Dim tmpPERIODO As CLS_PERIODO
        Dim tmpTRABAJADOR As CLS_TRABAJADORc

        Try
            tmpTRABAJADOR = mTRABAJADOR
            tmpPERIODO = mPERIODO
            I = mCONCEPTOS
            'CAPTURA DOMINICAL DURANTE EL PERIODO EN VEZ DE UN SUELDO PAGARA LA PRIMADOMINICAL
            If CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Cap1 <> 0 _
            Or CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Cap2 <> 0 _
            Or CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Capturado Then
                'TIENE ASISTENCIA AL TRABAJO PERO FALTO/NO PAGO ANTES
                If CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Cap2 <> 0 Then
                    ' Cap2 is the day count for this branch. It is used without the department,
                    ' position and worker-type exclusions that apply to the Cap1 branch below.
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Cap2 * tmpTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    ' SMG is whatever GetSalarioMinimo_ returns for this worker and period, and it
                    ' is used as the exempt allowance per Sunday.
                    SMG = GetSalarioMinimo_(tmpTRABAJADOR, tmpPERIODO)

                    ' The exempt limit grows with the number of days. Only the part above SMG ×
                    ' days goes to PGR1, while EX19 takes the capped exempt amount.
                    If CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Total > SMG * CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Cap2 Then
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX19").Total = SMG * CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Cap2
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Total - (SMG * CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Cap2)
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Exento = SMG * CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Cap2
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Gravado =
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Total -
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Exento
                    Else
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX19").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Total
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Exento = CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Total
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Gravado =
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Total -
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Exento
                    End If
                ElseIf CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Cap1 <> 0 Then
                    'SOLO SE LE PAGA LA PRIMA DOMINICAL PERO SI LABORO SUS DOMINICALES
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, tmpTRABAJADOR.TipoTrabajador.Trim) <> 0 Then Exit Function
                    ' Each exclusion list is tested with InStr, which checks for a substring. A
                    ' worker is excluded when the trimmed code appears anywhere inside the
                    ' parameter string. Exit Function also skips the EXEN update at the end, so
                    ' EX19 is not added to EXEN for excluded workers.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, tmpTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then Exit Function
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, tmpTRABAJADOR.ClavePuesto.Trim) <> 0 Then Exit Function

                    ' Same formula and cap as the Cap2 branch, but driven by Cap1 days, and
                    ' reached only after the worker passes the three exclusion lists.
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Cap1 * tmpTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    SMG = GetSalarioMinimo_(tmpTRABAJADOR, tmpPERIODO)
                    If CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Total > SMG * CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Cap1 Then
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX19").Total = SMG * CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Cap1
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Total - (SMG * CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Cap1)
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Exento = SMG * CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Cap1
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Gravado =
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Total -
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Exento
                    Else
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX19").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Total
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Exento = CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Total
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Gravado =
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Total -
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("19").Exento
                    End If
                End If
            End If
            ' Runs for every path that gets here, including when no branch above set EX19. In that
            ' case EXEN receives whatever EX19 already held.
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("EXEN").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The vacation day count comes from Cap1, and then from Cap2 or Cap3, times the daily wage.
    ''' Only the Cap1 path records the days in DVAC. If all captures are zero, an earlier DVAC total
    ''' is used as the day count, so 5 DVAC days at a wage of 400 gives 2000. The whole amount is
    ''' taxed into PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim I As CLS_COLLECTION_CONCEPTOS
        Dim TMPTRABAJADOR As CLS_TRABAJADORc
        Dim diasVAC As Integer

        Try
            TMPTRABAJADOR = mTRABAJADOR
            I = mCONCEPTOS
            If I.Item("20").Cap1 <> 0 Then
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Cap1 * TMPTRABAJADOR.SueldoDiario
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("DVAC").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Cap1
            ElseIf I.Item("20").Cap2 <> 0 Then
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Cap2 * mTRABAJADOR.SueldoDiario
            ElseIf I.Item("20").Cap3 <> 0 Then
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Cap3 * mTRABAJADOR.SueldoDiario
            Else
                If CType(I, CLS_COLLECTION_CONCEPTOS).Item("DVAC").Total > 0 Then
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Total = TMPTRABAJADOR.SueldoDiario * CType(I, CLS_COLLECTION_CONCEPTOS).Item("DVAC").Total
                End If
            End If

            If CType(I, CLS_COLLECTION_CONCEPTOS).Item("DVAC").Total > 0 Then
                ' For every 6 vacation days, one extra day is added to concept "02" Cap1. For
                ' example, DVAC=6 adds 1, and DVAC=9 adds 1.5.
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("02").Cap1 += CType(I, CLS_COLLECTION_CONCEPTOS).Item("DVAC").Total / 6
                ' The amount multiplies the whole updated "02" Cap1, not only the increment. If
                ' "02" Cap1 was 5 and becomes 6, "02" Total grows by 6 × SueldoDiario. The result
                ' therefore depends on what "02" held when this routine runs.
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("02").Total += TMPTRABAJADOR.SueldoDiario * CType(I, CLS_COLLECTION_CONCEPTOS).Item("02").Cap1
                ' SEPD also receives the full "02" Cap1 rather than only the days added here.
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("SEPD").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("02").Cap1
            End If

            CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Total
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Exento = 0
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Gravado =
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Total -
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured mode pays Cap1 days at the daily wage, or Cap2 as a direct amount, or 0. Otherwise
    ''' it pays vacation earned in proportion to the days from the last anniversary of the hire date
    ''' up to the termination date (FechaBaja). The day count is written back into Cap1 and the
    ''' amount into Total, and either way the amount is fully taxed into PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim diasVAC As Integer
        Dim I As CLS_COLLECTION_CONCEPTOS
        Dim Vproporcionales As Double
        Dim DiasTrabajadorAnio As Integer
        Dim TC As Double
        Dim Pvacacional As Double
        Dim PrimaVacacional As Double
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

        ' This assignment sits outside the Try, but it is a plain reference copy.
        I = mCONCEPTOS
        Try
            If CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Capturado Then
                If CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Cap1 <> 0 Then
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Cap1 * oTRABAJADOR.SueldoDiario
                ElseIf CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Cap2 <> 0 Then
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Cap2
                Else
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Total = 0
                End If
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Total
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Exento = 0
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Gravado =
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Total -
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Exento
            Else
                ' fnUltimoAniversario gives the reference anniversary. When the termination date
                ' falls before it, the count starts one year earlier, so the span stays within the
                ' current service year.
                Dim Fecha As Date = fnUltimoAniversario(oTRABAJADOR.FechaIngreso)
                If oTRABAJADOR.FechaBaja < Fecha Then
                    Fecha = DateAdd(DateInterval.Year, -1, Fecha)
                End If
                ' The +1 counts both end dates, so termination on the anniversary day itself
                ' counts as 1 day.
                DiasTrabajadorAnio = DateDiff(DateInterval.Day, Fecha, oTRABAJADOR.FechaBaja) + 1
                ' TC is the vacation days earned per calendar day. For example, a benefit of 12
                ' days gives 12/365 ≈ 0.0329, and 146 days worked then gives 4.8 days. At a daily
                ' wage of 500 that is 2400.
                TC = (oTRABAJADOR.PrestacionVacaciones / 365)
                Vproporcionales = TC * DiasTrabajadorAnio
                PrimaVacacional = Vproporcionales * oTRABAJADOR.SueldoDiario
                Pvacacional = (PrimaVacacional + CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Total) * (oTRABAJADOR.PrestacionPrimaVacacional / 100)
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Cap1 = Vproporcionales
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Total = PrimaVacacional
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += PrimaVacacional
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Exento = 0
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Gravado =
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Total -
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses the premium method from gPARAMS02.TipoPrimaVacacional, where "P" is proportional and
    ''' "A" is by anniversary. Any other value computes nothing and leaves concept "21", "EX21" and
    ''' EXEN untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim I As CLS_COLLECTION_CONCEPTOS
        Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim PVacacional As CLS_CONCEPTO
        Dim oPeriodo As CLS_PERIODO
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try
            I = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPeriodo = mPERIODO
            oCONCEPTOSANUALES = mCONCEPTOSANUALES
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                ''REGLAMENTO INAC
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTRABAJADOR, oPeriodo, I, oCONCEPTOSANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                ''POR ANIVERSARIO
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oTRABAJADOR, oPeriodo, I, oCONCEPTOSANUALES)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The premium is 25% of the vacation pay already in the Totals of "20" and "20A", unless it is
    ''' captured. A captured Cap1 gives days × wage × 25%, Cap2 gives a direct amount, and Cap3
    ''' gives a percentage of "20" plus "20A". The exempt share is limited to 15 × SMG for the year.
    ''' For example, with "20" at 3000 and "20A" at 0, the default premium is 750.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim I As CLS_COLLECTION_CONCEPTOS
        Dim AN As CLS_COLLECTION_CONCEPTOS
        Dim PVacacional As CLS_CONCEPTO
        Dim diasVAC As Integer
        Dim SMG As Double
        Dim oPeriodo As CLS_PERIODO
        Dim PPV As Double
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try
            I = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPeriodo = mPERIODO
            AN = mCONCEPTOSANUALES

            ' GetSalarioMinimo_ is multiplied by 15 to give the exempt ceiling. For example, 200
            ' becomes 3000.
            SMG = (GetSalarioMinimo_(oTRABAJADOR, oPeriodo) * 15)

            If CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Capturado Then
                If CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Cap1 <> 0 Then
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Cap1 * oTRABAJADOR.SueldoDiario * (25 / 100)
                ElseIf CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Cap2 <> 0 Then
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Cap2
                ElseIf CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Cap3 <> 0 Then
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total = (CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Total + CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Total) * (CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Cap3 / 100)
                Else
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total = 0
                End If
            Else
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total = (CType(I, CLS_COLLECTION_CONCEPTOS).Item("20").Total + CType(I, CLS_COLLECTION_CONCEPTOS).Item("20A").Total) * (25 / 100)
            End If

            ' With the annual concepts available, the allowance left is the ceiling minus the EX21
            ' already accumulated this year. At the first period of the year the full ceiling
            ' applies. For example, a ceiling of 3000 with 2500 used leaves PPV=500, so a premium
            ' of 750 splits into 500 exempt and 250 added to PGR1.
            If AN IsNot Nothing Then
                PVacacional = CType(AN, CLS_COLLECTION_CONCEPTOS).Item("EX21")

                If oPeriodo.IsAnioInicio Then
                    PPV = SMG
                Else
                    PPV = SMG - PVacacional.AcumuladoAnual
                End If

                ' Clamping at zero stops a used-up allowance from turning negative and inflating
                ' the taxed part.
                If PPV < 0 Then PPV = 0

                If PPV > CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total Then
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX21").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento = CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Gravado =
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total -
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento
                Else
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX21").Total = PPV
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total - PPV
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento = PPV
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Gravado =
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total -
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento
                End If
            Else
                ' Without annual data, the full 15 × SMG ceiling is applied to this period alone.
                ' A zero or negative Total goes to the else branch and is recorded entirely as
                ' exempt.
                If SMG < CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total And CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total > 0 Then
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX21").Total = SMG
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total - SMG
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento = SMG
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Gravado =
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total -
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento
                Else
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX21").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento = CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Gravado =
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total -
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento
                End If
            End If
            ' EX21 is added to EXEN on every path that reaches here, and PGR1 only ever receives
            ' the amount above the allowance.
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("EXEN").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The premium is paid in the period that contains this year's hire anniversary. Its value is
    ''' the vacation days × the daily wage × the premium percentage, both looked up by worker type
    ''' and years of service. The exempt share uses the same 15 × SMG annual allowance as the
    ''' proportional method, reduced by the accumulated EX21 when the annual concepts are supplied.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim ANT As Double
        Dim I As CLS_COLLECTION_CONCEPTOS
        Dim AN As CLS_COLLECTION_CONCEPTOS
        Dim diasVAC As Integer = 0
        Dim F As Date
        Dim PVacacional As CLS_CONCEPTO
        Dim SMG As Double
        Dim oPeriodo As CLS_PERIODO
        Dim pv As Integer = 0
        Dim DR() As DataRow
        Dim PPV As Double
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try
            I = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPeriodo = mPERIODO
            AN = mCONCEPTOSANUALES

            SMG = (GetSalarioMinimo_(oTRABAJADOR, oPeriodo) * 15)
            ' When FechaIngreso holds the default Date value, FechaAlta is used as the start of
            ' service.
            F = IIf(oTRABAJADOR.FechaIngreso = Nothing, oTRABAJADOR.FechaAlta, oTRABAJADOR.FechaIngreso)

            ' The premium is computed only when hiring came before the period start and this
            ' calendar year's anniversary (hire day and month in Now.Year, 29 Feb on 28 Feb) falls
            ' between the period's start and end dates. Otherwise 21 keeps its earlier Total, and
            ' EX21 is still added to EXEN below.
            Dim Aniversario As Date = New Date(Now.Year, F.Month, Math.Min(F.Day, Date.DaysInMonth(Now.Year, F.Month)))
            If (F < oPeriodo.FechaInicial) _
            And oPeriodo.FechaInicial <= Aniversario _
            And oPeriodo.FechaFinal >= Aniversario Then

                ' Seniority is measured up to two months before the period start, then truncated
                ' and increased by 1. For example, 1900 days / 365 ≈ 5.2 truncates to 5, giving
                ' service year 6.
                ANT = DateDiff(DateInterval.Day, F, oPeriodo.FechaInicial.AddMonths(-2)) / 365
                ANT = Decimal.Truncate(ANT)
                ANT = ANT + 1

                ' The worker type is escaped by doubling single quotes, as DataTable.Select
                ' expressions require. ANT is compared as text, so an integral value such as 6
                ' becomes '6'.
                DR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ANT & "'")
                ' With no matching row, diasVAC and pv stay 0 and the premium comes out as 0.
                If DR.Length > 0 Then
                    diasVAC = CInt(DR(0)("dias_vacaciones"))
                    pv = CInt(DR(0)("porcentaje_prima"))
                End If

                ' For example, 12 days at a daily wage of 500 with a 25% premium gives 1500.
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total = diasVAC * oTRABAJADOR.SueldoDiario * (pv / 100)

                If AN IsNot Nothing Then
                    PVacacional = CType(AN, CLS_COLLECTION_CONCEPTOS).Item("EX21")

                    If oPeriodo.IsAnioInicio Then
                        PPV = SMG
                    Else
                        PPV = SMG - PVacacional.AcumuladoAnual
                    End If

                    If PPV < 0 Then PPV = 0

                    ' Same allowance split as the proportional method: everything is exempt while
                    ' the remaining PPV exceeds the premium, and otherwise PPV is exempt and the
                    ' rest goes to PGR1.
                    If PPV > CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total Then
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX21").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento = CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Gravado =
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total -
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento
                    Else
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX21").Total = PPV
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total - PPV
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento = PPV
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Gravado =
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total -
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento
                    End If
                Else
                    ' Without annual data, the whole 15 × SMG ceiling applies to this single
                    ' premium.
                    If SMG < CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total And CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total > 0 Then
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX21").Total = SMG
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total - SMG
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento = SMG
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Gravado =
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total -
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento
                    Else
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX21").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento = CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Gravado =
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Total -
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("21").Exento
                    End If
                End If
            End If

            ' Also runs when the anniversary falls outside the period. In that case EXEN receives
            ' whatever EX21 already held.
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("EXEN").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, it pays Cap1 days × the daily wage × the Cap2 percentage if both are
    ''' non-zero. For example, 10 days at 400 with 25% gives 1000. Otherwise it uses Cap3 as a
    ''' direct amount. When neither applies, or the concept is not captured, the earlier Total is
    ''' kept, and that Total is still added to PGR1 as fully taxed.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim I As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPeriodo As CLS_PERIODO

        Try
            I = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPeriodo = mPERIODO
            'SI TIENE PRIMA VACACIONAL DE ACUERDO AL SALARIO POR CADA PERSONA
            If CType(I, CLS_COLLECTION_CONCEPTOS).Item("21A").Capturado Then
                If CType(I, CLS_COLLECTION_CONCEPTOS).Item("21A").Cap1 <> 0 AndAlso CType(I, CLS_COLLECTION_CONCEPTOS).Item("21A").Cap2 <> 0 Then
                    CType(I, CLS_COLLECTION_CONCEPTOS).Item("21A").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("21A").Cap1 * oTRABAJADOR.SueldoDiario * (CType(I, CLS_COLLECTION_CONCEPTOS).Item("21A").Cap2 / 100)
                Else
                    If CType(I, CLS_COLLECTION_CONCEPTOS).Item("21A").Cap3 <> 0 Then
                        CType(I, CLS_COLLECTION_CONCEPTOS).Item("21A").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("21A").Cap3
                    End If
                End If
            End If

            CType(I, CLS_COLLECTION_CONCEPTOS).Item("PGR1").Total += CType(I, CLS_COLLECTION_CONCEPTOS).Item("21A").Total
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("21A").Exento = 0
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("21A").Gravado =
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("21A").Total -
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes Cap1 as the amount. Otherwise the bonus comes from the worker's
    ''' bono_productividad in gdtDATOsEXTRAS, but it is applied only in periods whose Categoria
    ''' starts with "Q", and only for the worker keys listed below in the sequence stated. Unlike
    ''' the other perceptions here, this routine does not add its Total to PGR1. It only sets Exento
    ''' to 0 and Gravado to the Total.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim I As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim DR() As DataRow
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oMontoProductividad As Double

        Try
            I = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            If I.Item("22").Capturado Then
                CType(I, CLS_COLLECTION_CONCEPTOS).Item("22").Total = CType(I, CLS_COLLECTION_CONCEPTOS).Item("22").Cap1
            Else
                oMontoProductividad = 0
                ' The worker key is escaped by doubling single quotes before it goes into the
                ' Select filter, and only the first matching row is used.
                DR = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                If DR.Length > 0 Then
                    ' A DBNull bonus becomes 0. IIf evaluates both arguments, so the check has to
                    ' guard the value itself rather than a later access to it.
                    oMontoProductividad = IIf(Not IsDBNull(DR(0)("bono_productividad")), DR(0)("bono_productividad"), 0)
                End If

                ' Only the first character of Categoria is compared, and SecuenciaActual picks the
                ' half of the month. Three listed keys are paid in sequence 2 and one in sequence
                ' 1. Every other worker keeps the Total the concept already had.
                If Mid(oPERIODO.Categoria, 1, 1) = "Q" Then
                    If oPERIODO.SecuenciaActual = 2 Then
                        If oTRABAJADOR.Clave.Trim = "000006" Or oTRABAJADOR.Clave.Trim = "000199" Or oTRABAJADOR.Clave.Trim = "000307" Then
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("22").Total = oMontoProductividad
                        End If
                    End If
                    If oPERIODO.SecuenciaActual = 1 Then
                        If oTRABAJADOR.Clave.Trim = "000302" Then
                            CType(I, CLS_COLLECTION_CONCEPTOS).Item("22").Total = oMontoProductividad
                        End If
                    End If
                End If
            End If

            'EXENTO
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("22").Exento = 0
            'GRAVADO
            CType(I, CLS_COLLECTION_CONCEPTOS).Item("22").Gravado =
             CType(I, CLS_COLLECTION_CONCEPTOS).Item("22").Total -
             CType(I, CLS_COLLECTION_CONCEPTOS).Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
