' Computes a worker's final settlement by overriding or adding formulas on a shared concept
' collection keyed by concept code. Each formula reads and writes the Total, Cap1..Cap3,
' Capturado, Exento and Gravado fields of those concepts, so one formula's output becomes the next
' one's input. Running totals such as PGR1, PGR2 and EXEN are added to by many formulas.
' ProcesarCalculoFiniquito fixes the call order: day counts first, then earnings and their
' exemptions, then tax, then deductions, then the final totals. Each shown formula catches its own
' exceptions and reports them in a message box, so one failure does not stop the sequence.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement version of the formulas. It overrides several CLS_VELNENEX formulas and adds
''' settlement-only ones. All of them work on the shared concept collection, keyed by concept code.
''' </summary>
Public Class CLS_VELNENEX_fin
    Inherits CLS_VELNENEX

#Region "FORMULAS GLOBALES"

    ''' <summary>
    ''' Prices overtime hours (10 and 11) and the day-based concepts 17 and 18, and splits them into
    ''' exempt and taxable parts. The exempt parts of 10, 17 and 18 share one cap of minimum wage ×
    ''' 5 × MULTI, and they use it up in that order. Example: daily salary 400, minimum 200, Cap1 of
    ''' 10 = 6 hours, so MULTI is 1 and the cap is 1000. Total = 400/8×2×6 = 600. Half of it, 300,
    ''' is within the cap, so 300 is exempt and 300 is added to PGR1.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            Dim ua As Integer
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR
            Dim PERIODO As CLS_PERIODO
            Dim MULTI As Integer
            Dim mSM As Double
            Dim mTOPE As Double
            Dim ub As Integer

            mCONCEPTO = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            ' These totals are reset so that a repeated run does not carry over amounts from an
            ' earlier calculation.
            mCONCEPTO("10").Total = 0
            mCONCEPTO("11").Total = 0
            mCONCEPTO("EX10").Total = 0


            ' The multiplier comes only from the hours captured on concept 10. It also scales the
            ' caps used for 17 and 18 below.
            MULTI = IIf(mCONCEPTO("10").Cap1 < 9, 1, 2)

            If mCONCEPTO("10").Capturado = True Then
                mSM = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                mTOPE = mSM * 5 * MULTI

                mCONCEPTO("10").Total = ((TRABAJADOR.SueldoDiario / 8) * 2) * mCONCEPTO("10").Cap1
                ' When the salary is at or below the minimum wage, the whole amount is exempt and
                ' nothing is added to PGR1.
                If TRABAJADOR.SueldoDiario <= mSM Then
                    mCONCEPTO("EX10").Total = mCONCEPTO("10").Total
                    mCONCEPTO("10").Exento = mCONCEPTO("10").Total
                    mCONCEPTO("10").Gravado = mCONCEPTO("10").Total - mCONCEPTO("10").Exento
                Else
                    ' Above the minimum wage, only half of the amount can be exempt, and it is
                    ' also limited by the cap. Whatever is not exempt goes into the PGR1 taxable
                    ' total.
                    If (mCONCEPTO("10").Total / 2) <= mTOPE Then
                        mCONCEPTO("EX10").Total = (mCONCEPTO("10").Total / 2)
                        mCONCEPTO("PGR1").Total += (mCONCEPTO("10").Total / 2)
                        mCONCEPTO("10").Exento = (mCONCEPTO("10").Total / 2)
                        mCONCEPTO("10").Gravado = mCONCEPTO("10").Total - mCONCEPTO("10").Exento
                    Else
                        mCONCEPTO("EX10").Total = mTOPE
                        mCONCEPTO("PGR1").Total += (mCONCEPTO("10").Total - (mTOPE))
                        mCONCEPTO("10").Exento = mTOPE
                        mCONCEPTO("10").Gravado = mCONCEPTO("10").Total - mCONCEPTO("10").Exento
                    End If
                End If
            End If
            If mCONCEPTO("11").Capturado = True Then
                mCONCEPTO("11").Total = (TRABAJADOR.SueldoDiario / 8) * 3 * mCONCEPTO("11").Cap1
                mCONCEPTO("PGR1").Total += mCONCEPTO("11").Total
                mCONCEPTO("11").Exento = 0
                mCONCEPTO("11").Gravado = mCONCEPTO("11").Total - mCONCEPTO("11").Exento
            End If
            ' Concept 17 is priced as daily salary × 2 per captured unit. Its exempt half is
            ' tested against the cap that remains after EX10.
            If mCONCEPTO("17").Capturado = True Then
                mSM = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                mTOPE = mSM * 5 * MULTI


                mCONCEPTO("17").Total = ((TRABAJADOR.SueldoDiario) * 2) * mCONCEPTO("17").Cap1
                If TRABAJADOR.SueldoDiario <= mSM Then
                    mCONCEPTO("EX17").Total = mCONCEPTO("17").Total
                    mCONCEPTO("17").Exento = mCONCEPTO("17").Total
                    mCONCEPTO("17").Gravado = mCONCEPTO("17").Total - mCONCEPTO("17").Exento
                Else
                    ' The cap is shared with EX10. If half of 17 would push the combined exempt
                    ' amount past the cap, 17 only receives what is left. Example: cap 1000, EX10
                    ' 300 and a half of 800 gives 17 an exemption of 700.
                    If ((mCONCEPTO("17").Total / 2) + mCONCEPTO("EX10").Total) <= mTOPE Then
                        mCONCEPTO("EX17").Total = (mCONCEPTO("17").Total / 2)
                        mCONCEPTO("PGR1").Total += (mCONCEPTO("17").Total / 2)
                        mCONCEPTO("17").Exento = (mCONCEPTO("17").Total / 2)
                        mCONCEPTO("17").Gravado = mCONCEPTO("17").Total - mCONCEPTO("17").Exento
                    Else
                        mCONCEPTO("EX17").Total = mTOPE - mCONCEPTO("EX10").Total
                        mCONCEPTO("PGR1").Total += (mCONCEPTO("17").Total - mCONCEPTO("EX17").Total)
                        mCONCEPTO("17").Exento = mTOPE - mCONCEPTO("EX10").Total
                        mCONCEPTO("17").Gravado = mCONCEPTO("17").Total - mCONCEPTO("17").Exento
                    End If
                End If
            End If
            If mCONCEPTO("18").Capturado = True Then

                mSM = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                mTOPE = mSM * 5 * MULTI

                mCONCEPTO("18").Total = ((TRABAJADOR.SueldoDiario) * 2) * mCONCEPTO("18").Cap1
                If TRABAJADOR.SueldoDiario <= mSM Then
                    mCONCEPTO("EX18").Total = mCONCEPTO("18").Total
                    mCONCEPTO("18").Exento = mCONCEPTO("18").Total
                    mCONCEPTO("18").Gravado = mCONCEPTO("18").Total - mCONCEPTO("18").Exento
                Else
                    ' Concept 18 receives what is left of the cap after both EX10 and EX17.
                    If ((mCONCEPTO("18").Total / 2) + mCONCEPTO("EX10").Total + mCONCEPTO("EX17").Total) <= mTOPE Then
                        mCONCEPTO("EX18").Total = (mCONCEPTO("18").Total / 2)
                        mCONCEPTO("PGR1").Total += (mCONCEPTO("18").Total / 2)
                        mCONCEPTO("18").Exento = (mCONCEPTO("18").Total / 2)
                        mCONCEPTO("18").Gravado = mCONCEPTO("18").Total - mCONCEPTO("18").Exento
                    Else
                        mCONCEPTO("EX18").Total = mTOPE - mCONCEPTO("EX10").Total - mCONCEPTO("EX17").Total
                        mCONCEPTO("PGR1").Total += (mCONCEPTO("18").Total - mCONCEPTO("EX18").Total)
                        mCONCEPTO("18").Exento = mTOPE - mCONCEPTO("EX10").Total - mCONCEPTO("EX17").Total
                        mCONCEPTO("18").Gravado = mCONCEPTO("18").Total - mCONCEPTO("18").Exento
                    End If
                End If
            End If

            ' The overtime exemptions are added to the overall exempt total EXEN, so EXEN is
            ' expected to be reset by the caller before the formulas run.
            mCONCEPTO("EXEN").Total += mCONCEPTO("EX10").Total
            mCONCEPTO("EXEN").Total += mCONCEPTO("EX17").Total
            mCONCEPTO("EXEN").Total += mCONCEPTO("EX18").Total


        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation pay (20A). When captured, Cap1 is an amount and Cap2 is a number of
    ''' days paid at the daily salary. Otherwise it is accrued from the last anniversary to the
    ''' leave date at PrestacionVacaciones/365 days per day. Example: entitlement 12, 146 days
    ''' elapsed, so 12/365×146 = 4.8 days. At a salary of 300 that is 1440, all of it taxable.
    ''' </summary>
    Public Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim ua As Integer
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            Dim Dias As Double
            Dim FechaBase As Date
            Dim DiasTranscurridos As Integer
            Dim PrestacionXDia As Double

            If mCONCEPTO("20A").Capturado = True Then
                If mCONCEPTO("20A").Cap1 <> 0 Then
                    mCONCEPTO("20A").Total = mCONCEPTO("20A").Cap1
                ElseIf mCONCEPTO("20A").Cap2 <> 0 Then
                    mCONCEPTO("20A").Total = mCONCEPTO("20A").Cap2 * TRABAJADOR.SueldoDiario
                Else
                    mCONCEPTO("20A").Total = 0
                End If
                mCONCEPTO("PGR1").Total += mCONCEPTO("20A").Total
                mCONCEPTO("20A").Exento = 0
                mCONCEPTO("20A").Gravado = mCONCEPTO("20A").Total - mCONCEPTO("20A").Exento
            Else
                ' The anniversary helper measures against the current date, so the base is moved
                ' back one year when the leave date falls before it.
                FechaBase = fnUltimoAniversario(TRABAJADOR.FechaIngreso)

                If TRABAJADOR.FechaBaja < FechaBase Then
                    FechaBase = DateAdd(DateInterval.Year, -1, FechaBase)
                End If

                ' The +1 makes the count inclusive of both the base date and the leave date.
                DiasTranscurridos = DateDiff(DateInterval.Day, FechaBase, TRABAJADOR.FechaBaja) + 1
                PrestacionXDia = TRABAJADOR.PrestacionVacaciones / 365
                Dias = PrestacionXDia * DiasTranscurridos
                Dim totVac As Double
                Dim monPrimaVac As Double

                totVac = Dias * TRABAJADOR.SueldoDiario
                monPrimaVac = (totVac + mCONCEPTO("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)

                ' In the automatic path Cap1 is overwritten with the computed days, so the accrued
                ' days can be seen on the concept.
                mCONCEPTO("20A").Cap1 = Dias
                mCONCEPTO("20A").Total = totVac
                mCONCEPTO("PGR1").Total += totVac
                mCONCEPTO("20A").Exento = 0
                mCONCEPTO("20A").Gravado = mCONCEPTO("20A").Total - mCONCEPTO("20A").Exento

            End If

        Catch ex As Exception

            MessageBox.Show("CLS_VELNENEX_fin.p_20A_VACACIONES_prop_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Pending vacation days (20B). It is only computed when captured, as Cap1 days × daily salary.
    ''' It is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_20B_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try

            If mCONCEPTO("20B").Capturado = True Then
                If mCONCEPTO("20B").Cap1 <> 0 Then
                    mCONCEPTO("20B").Total = mCONCEPTO("20B").Cap1 * TRABAJADOR.SueldoDiario
                Else
                    mCONCEPTO("20B").Total = 0
                End If
                mCONCEPTO("PGR1").Total += mCONCEPTO("20B").Total
                mCONCEPTO("20B").Exento = 0
                mCONCEPTO("20B").Gravado = mCONCEPTO("20B").Total - mCONCEPTO("20B").Exento
            End If

        Catch ex As Exception

            MessageBox.Show("p_20B_VACACIONES_  : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Year-end bonus (30) for the settlement. A captured amount is taken from the first nonzero
    ''' Cap. Otherwise it is accrued from the start of the leave year, or from the hire date if
    ''' later, at PrestacionAguinaldo/365 days per day worked, less absences. The exempt part is
    ''' then capped at 30 minimum wages less the exemption already used this year (mANUALES EX30).
    ''' </summary>
    Public Overrides Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim ua As Integer
            Dim TRABAJADOR As CLS_TRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim DiasTrab As Integer
            Dim Monto As Double
            Dim FechaRefer As Date
            Dim dtAusentismos As DataTable
            Dim SQL As String
            Dim rAusentismos() As DataRow
            Dim Faltas As Integer
            Dim SalMin As Double

            TRABAJADOR = mTRABAJADOR
            mCONCEPTO = mCONCEPTOS
            PERIODO = mPERIODO

            If mCONCEPTO("30").Capturado = True Then
                If mCONCEPTO("30").Cap1 <> 0 Then
                    mCONCEPTO("30").Total = mCONCEPTO("30").Cap1
                ElseIf mCONCEPTO("30").Cap2 <> 0 Then
                    mCONCEPTO("30").Total = mCONCEPTO("30").Cap2
                ElseIf mCONCEPTO("30").Cap3 <> 0 Then
                    mCONCEPTO("30").Total = mCONCEPTO("30").Cap3
                Else
                    mCONCEPTO("30").Total = 0
                End If
            Else

                ' Counting starts on 1 January of the leave date's year, or on the hire date
                ' if that is later.
                FechaRefer = New Date(TRABAJADOR.FechaBaja.Year, 1, 1)
                If TRABAJADOR.FechaIngreso >= FechaRefer Then
                    FechaRefer = mTRABAJADOR.FechaIngreso
                End If


                ' Absences of type F or S between the reference date and the leave date reduce the
                ' days. When there is no absence table, Faltas stays 0.
                dtAusentismos = TRABAJADOR.GetAusentismos
                If Not (dtAusentismos Is Nothing) Then
                    ' The DataTable filter uses #MM/dd/yyyy# literals, which DataTable.Select
                    ' reads as invariant-culture dates whatever the machine locale is.
                    SQL = "(fecha_ausentismo>=#" & Format(FechaRefer, "MM/dd/yyyy") & _
                            "#) AND " & _
                            "(fecha_ausentismo<=#" & Format(TRABAJADOR.FechaBaja, "MM/dd/yyyy") & _
                            "#) AND " & _
                            "(tipo_ausentismo IN ('F','S'))"

                    rAusentismos = dtAusentismos.Select(SQL)
                    Faltas = rAusentismos.Length
                End If

                ' Example: a leave date 89 days after the reference date with 2 absences gives 89
                ' − 2 + 1 = 88 days. With an entitlement of 15 that is 15/365×88 ≈ 3.62 days, and
                ' the amount is that times the daily salary.
                DiasTrab = DateDiff(DateInterval.Day, FechaRefer, TRABAJADOR.FechaBaja)
                DiasTrab = DiasTrab - Faltas

                ' A leave date before the reference date (leave before hire) gives zero days
                ' rather than a negative count.
                If TRABAJADOR.FechaBaja >= FechaRefer Then
                    DiasTrab = DiasTrab + 1
                Else
                    DiasTrab = 0
                End If


                Dim PagoXDia As Double = TRABAJADOR.PrestacionAguinaldo / 365
                Dim Dias As Integer = DiasTrab
                Monto = PagoXDia * Dias * TRABAJADOR.SueldoDiario

                ' Cap1 stores the accrued bonus days, and Total stores their money value.
                mCONCEPTO("30").Cap1 = PagoXDia * Dias
                mCONCEPTO("30").Total = Monto


            End If

            ' The remaining exemption is 30 daily minimum wages less the EX30 already used this
            ' year, floored at zero. Example: minimum 200 gives 6000. With 1000 already used, 5000
            ' is left. A bonus of 7000 then gives 5000 exempt, and 2000 is added to PGR2.
            SalMin = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 30
            SalMin = SalMin - mANUALES("EX30").AcumuladoAnual
            SalMin = IIf(SalMin < 0, 0, SalMin)

            If mCONCEPTO("30").Total > SalMin Then
                mCONCEPTO("EX30").Total = SalMin
                mCONCEPTO("PGR2").Total += (mCONCEPTO("30").Total - mCONCEPTO("EX30").Total)
                mCONCEPTO("30").Exento = SalMin
                mCONCEPTO("30").Gravado = mCONCEPTO("30").Total - mCONCEPTO("30").Exento
            Else
                ' Within the limit, the whole bonus is exempt, and the PGR2 increment works out to
                ' zero.
                mCONCEPTO("EX30").Total = mCONCEPTO("30").Total
                mCONCEPTO("PGR2").Total += (mCONCEPTO("30").Total - mCONCEPTO("EX30").Total)
                mCONCEPTO("30").Exento = mCONCEPTO("30").Total
                mCONCEPTO("30").Gravado = mCONCEPTO("30").Total - mCONCEPTO("30").Exento
            End If
        Catch ex As Exception

            MessageBox.Show("CLS_VELNENEX_fin.p_30_AGUINALDO_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Retirement payment (32). When captured, Cap1 is a number of days at the daily salary and
    ''' Cap2 is an amount. Otherwise the settlement record is used in priority order: amount, then
    ''' months × 30 days, then days. Cap1 always holds the equivalent in days. If every source is
    ''' zero the concept is left as it was. Its exempt part is set later by
    ''' c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            If mCONCEPTOS("32").Capturado = True Then
                If mCONCEPTOS("32").Cap1 <> 0 Then
                    mCONCEPTOS("32").Total = mCONCEPTOS("32").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("32").Cap2 <> 0 Then
                    mCONCEPTOS("32").Total = mCONCEPTOS("32").Cap2
                Else
                    mCONCEPTOS("32").Total = 0
                End If
            Else
                ' Example: an amount of 9000 at a daily salary of 300 records Cap1 = 30 days.
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTOS("32").Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTOS("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_VELNENEX_fin.p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Compensation concept 32A. It follows the same rules as 32, but uses the settlement record's
    ''' Antiguedad amount, months or days. Its exempt part is also set later by
    ''' c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO)

        Try


            If mCONCEPTOS("32A").Capturado = True Then
                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("32A").Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                    mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    mCONCEPTOS("32A").Total = (mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTOS("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_VELNENEX_fin.p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Seniority premium (33). The salary used is capped at twice the minimum wage. When captured,
    ''' Cap1 days are priced at that capped salary and Cap2 is a direct amount. Otherwise Total =
    ''' salary × PrimaAntiguedad days × Antiguedad. Example: minimum 200 caps the rate at 400. A
    ''' salary of 500 with 12 days and 3 years of seniority gives 400 × 12 × 3 = 14400.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim TRABAJADOR As CLS_TRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim mFIN As CLS_FINIQUITO
            Dim mSM As Double

            mCONCEPTO = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            mFIN = mFINIQUITO

            mSM = GetSalarioMinimo_(TRABAJADOR, PERIODO)

            If mCONCEPTO("33").Capturado = True Then
                If mCONCEPTO("33").Cap1 <> 0 Then
                    If TRABAJADOR.SueldoDiario > (mSM * 2) Then
                        mCONCEPTO("33").Total = mCONCEPTO("33").Cap1 * (mSM * 2)
                    Else
                        mCONCEPTO("33").Total = mCONCEPTO("33").Cap1 * TRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTO("33").Cap2 <> 0 Then
                    mCONCEPTO("33").Total = mCONCEPTO("33").Cap2
                Else
                    mCONCEPTO("33").Total = 0
                End If
            Else
                ' In the automatic path Cap1 records the days per year from the settlement record,
                ' not the total days.
                If TRABAJADOR.SueldoDiario > (mSM * 2) Then
                    mCONCEPTO("33").Cap1 = mFIN.PrimaAntiguedad
                    mCONCEPTO("33").Total = (mSM * 2) * mFIN.PrimaAntiguedad * TRABAJADOR.Antiguedad
                Else
                    mCONCEPTO("33").Cap1 = mFIN.PrimaAntiguedad
                    mCONCEPTO("33").Total = TRABAJADOR.SueldoDiario * mFIN.PrimaAntiguedad * TRABAJADOR.Antiguedad
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_VELNENEX_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Grocery vouchers (45) for the settlement. The amount comes from the first nonzero captured
    ''' Cap, or from a per-day rate × paid days (DVIG + DVAC + DPEND). The per-day rate depends on
    ''' whether the worker type starts with "S". The automatic amount is limited to minimum wage ×
    ''' 15.2, rounded to whole units.
    ''' </summary>
    Public Overrides Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim DiasApagar As Double
            Dim valTopeLegal As Double
            Dim valLimite14SM As Double
            Dim DiasPagar As Double
            Dim ValesXDia As Double
            Dim ValExento As Double
            Dim PERIODO As CLS_PERIODO

            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            mCONCEPTO = mCONCEPTOS

            DiasApagar = mCONCEPTO("DVIG").Total + mCONCEPTO("DVAC").Total + mCONCEPTO("DPEND").Total

            valLimite14SM = GetSalarioMinimo_(TRABAJADOR, PERIODO)
            valTopeLegal = valLimite14SM * (15.2)
            valTopeLegal = Math.Round(valTopeLegal, 0)

            If mCONCEPTO("45").Capturado = True Then
                If mCONCEPTO("45").Cap1 <> 0 Then
                    DiasPagar = mCONCEPTO("45").Cap1
                ElseIf mCONCEPTO("45").Cap2 <> 0 Then
                    DiasPagar = mCONCEPTO("45").Cap2
                ElseIf mCONCEPTO("45").Cap3 <> 0 Then
                    DiasPagar = mCONCEPTO("45").Cap3
                Else
                    DiasPagar = 0
                End If
            Else
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ValesXDia = gPARAMS02.ValesDespensaSc
                Else
                    ValesXDia = gPARAMS02.ValesDespensaCc
                End If
                DiasPagar = (ValesXDia * DiasApagar)

                If DiasPagar > valTopeLegal Then
                    DiasPagar = valTopeLegal
                End If
            End If

            ' The amount is rounded to a whole number, but only a fraction above .5 rounds up. For
            ' example 123.6 becomes 124, while 123.5 and 123.4 become 123. The captured amount is
            ' rounded too.
            If (DiasPagar - Decimal.Truncate(DiasPagar)) > 0.5 Then
                DiasPagar = Decimal.Add(Decimal.Truncate(DiasPagar), 1)
            Else
                DiasPagar = Decimal.Truncate(DiasPagar)
            End If

            mCONCEPTO("45").Total = DiasPagar


            ' The exempt limit is reused here as minimum wage × paid days. Any amount above it
            ' becomes taxable and is added to PGR1.
            valTopeLegal = valLimite14SM * DiasApagar
            ValExento = IIf(mCONCEPTO("45").Total <= valTopeLegal, mCONCEPTO("45").Total, valTopeLegal)
            mCONCEPTO("EX49").Total = ValExento


            mCONCEPTO("EXEN").Total += mCONCEPTO("EX49").Total
            mCONCEPTO("PGR1").Total += (mCONCEPTO("45").Total - mCONCEPTO("EX49").Total)

            mCONCEPTO("45").Exento = ValExento
            mCONCEPTO("45").Gravado = mCONCEPTO("45").Total - mCONCEPTO("45").Exento

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Exchange-rate difference (70). A captured Cap1 replaces the total. Whatever total the
    ''' concept then holds is added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS

            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO("70").Capturado = True Then mCONCEPTO("70").Total = mCONCEPTO("70").Cap1

            mCONCEPTO("PGR1").Total += mCONCEPTO("70").Total
            mCONCEPTO("70").Exento = 0
            mCONCEPTO("70").Gravado = mCONCEPTO("70").Total - mCONCEPTO("70").Exento

        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Income tax withholding (51) for the settlement. The taxable income PGR1 is averaged per paid
    ''' day and scaled by 30.4166. The result is looked up in the 113 and 115 tables to get the tax
    ''' (IMP1) and the credit (CRED). Both are then scaled back by days/30.4166. If the tax exceeds
    ''' the credit, the difference goes to 51. A captured 51 or 51A skips the whole calculation, and
    ''' a captured IMP1 replaces IMP1 at the end in every path.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc

        Try

            Dim PERIODO As CLS_PERIODO
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim mACUMS As CLS_COLLECTION_CONCEPTOS


            Dim mTABLA113 As CLS_TABLAS_IMPUESTOS
            Dim mTABLA115 As CLS_TABLAS_IMPUESTOS

            Dim Dias As Double
            Dim DiasMes As Double
            Dim Suma As Double
            Dim dtRangos As System.Data.DataTable
            Dim Impuesto As Double
            Dim Subsidio As Double
            Dim ISR As Double
            Dim ISPTxDiasXMes As Double

            Dim AcumISR As Double

            Dim Temp As Double
            Dim Fin_LimInf As Double
            Dim Fin_CuoFij As Double
            Dim Fin_FacExc As Double

            Dim CRED_CuoFij As Double

            Dim TEMPSUELDO As Double
            Dim TEMPIMPUE1 As Double

            TRABAJADOR = mTRABAJADOR
            mCONCEPTO = mCONCEPTOS
            PERIODO = mPERIODO
            mACUMS = mANUALES

            If mCONCEPTO("51").Capturado = True Then
                'El calculo es manual
                If mCONCEPTO("51").Cap1 <> 0 Then mCONCEPTO("51").Total = mCONCEPTO("51").Cap1
            Else

                If mCONCEPTO("51A").Capturado = True Then

                    If mCONCEPTO("51A").Cap1 <> 0 Then mCONCEPTO("51A").Total = mCONCEPTO("51A").Cap1

                Else

                    Dias = mCONCEPTO("DVIG").Total + mCONCEPTO("DVAC").Total + mCONCEPTO("DPEND").Total
                    DiasMes = mACUMS("DVIG").AcumuladoMensual + mACUMS("DPEND").AcumuladoMensual + mACUMS("DVAC").AcumuladoMensual

                    ' In the first period of the month only this calculation's days and income are
                    ' used. Later periods add the month's accumulated days and PGR1 to the
                    ' average.
                    If PERIODO.IsMesInicio = True Then
                        If Dias > 0 Then
                            TEMPSUELDO = (mCONCEPTO("PGR1").Total / Dias) * 30.4166
                        Else
                            TEMPSUELDO = mCONCEPTO("PGR1").Total
                        End If
                    Else

                        ' When there are no days, the income is used unscaled so that there is no
                        ' division by zero.
                        If (Dias + DiasMes) > 0 Then
                            TEMPSUELDO = ((mCONCEPTO("PGR1").Total + mACUMS("PGR1").AcumuladoMensual) / (Dias + DiasMes)) * 30.4166
                        Else
                            TEMPSUELDO = mCONCEPTO("PGR1").Total + mACUMS("PGR1").AcumuladoMensual
                        End If

                    End If

                    ' A captured PGR1 replaces the taxable base. The average is then recomputed
                    ' from this calculation's days only, ignoring the month's accumulations.
                    If mCONCEPTO("PGR1").Cap1 <> 0 Then
                        mCONCEPTO("PGR1").Total = mCONCEPTO("PGR1").Cap1
                        TEMPSUELDO = IIf(Dias > 0, (mCONCEPTO("PGR1").Total / Dias) * (30.4166), mCONCEPTO("PGR1").Total)
                    ElseIf mCONCEPTO("PGR1").Cap2 <> 0 Then
                        mCONCEPTO("PGR1").Total = mCONCEPTO("PGR1").Cap2
                        TEMPSUELDO = IIf(Dias > 0, (mCONCEPTO("PGR1").Total / Dias) * (30.4166), mCONCEPTO("PGR1").Total)
                    ElseIf mCONCEPTO("PGR1").Cap3 <> 0 Then
                        mCONCEPTO("PGR1").Total = mCONCEPTO("PGR1").Cap3
                        TEMPSUELDO = IIf(Dias > 0, (mCONCEPTO("PGR1").Total / Dias) * (30.4166), mCONCEPTO("PGR1").Total)
                    End If


                    mTABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TEMPSUELDO)
                    mTABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TEMPSUELDO)


                    Fin_LimInf = mTABLA113.LimiteInferior
                    Fin_CuoFij = mTABLA113.CuotaFija
                    Fin_FacExc = mTABLA113.Excedente / 100

                    ' Tax = (income − lower limit) × marginal rate + fixed fee, where the rate is
                    ' stored as a percentage.
                    TEMPIMPUE1 = (TEMPSUELDO - Fin_LimInf) * (Fin_FacExc) + Fin_CuoFij

                    ' Dividing by 30.4166 and multiplying by the days undoes the earlier scaling.
                    ' In later periods of the month, the IMP1 already withheld this month is
                    ' subtracted, so only the difference is charged now.
                    If PERIODO.IsMesInicio = True Then
                        If Dias > 0 Then
                            TEMPIMPUE1 = (TEMPIMPUE1 / 30.4166) * (Dias)
                        End If
                        mCONCEPTO("IMP1").Total = TEMPIMPUE1
                    Else
                        If (Dias + DiasMes) > 0 Then
                            TEMPIMPUE1 = (TEMPIMPUE1 / 30.4166) * (Dias + DiasMes)
                        End If

                        mCONCEPTO("IMP1").Total = (TEMPIMPUE1 - mACUMS("IMP1").AcumuladoMensual)
                    End If

                    ' The credit is the fixed fee from the 115 table, prorated and offset against
                    ' the month's accumulated CRED in the same way as the tax.
                    CRED_CuoFij = mTABLA115.CuotaFija

                    If PERIODO.IsMesInicio = True Then

                        If Dias > 0 Then CRED_CuoFij = (CRED_CuoFij / 30.4166) * (Dias)
                        mCONCEPTO("CRED").Total = CRED_CuoFij
                    Else

                        If (Dias + DiasMes) > 0 Then CRED_CuoFij = (CRED_CuoFij / 30.4166) * (Dias + DiasMes)

                        mCONCEPTO("CRED").Total = CRED_CuoFij - mACUMS("CRED").AcumuladoMensual

                    End If

                    ' A captured nonzero CRED value replaces the computed credit before it is
                    ' netted against the tax.
                    If mCONCEPTO("CRED").Cap1 <> 0 Then
                        mCONCEPTO("CRED").Total = mCONCEPTO("CRED").Cap1
                    ElseIf mCONCEPTO("CRED").Cap2 <> 0 Then
                        mCONCEPTO("CRED").Total = mCONCEPTO("CRED").Cap2
                    ElseIf mCONCEPTO("CRED").Cap3 <> 0 Then
                        mCONCEPTO("CRED").Total = mCONCEPTO("CRED").Cap3
                    End If

                    Temp = mCONCEPTO("IMP1").Total - mCONCEPTO("CRED").Total

                    ' Only a positive net becomes 51. 51A is zeroed in both outcomes.
                    If Temp > 0 Then

                        mCONCEPTO("51").Total = Temp
                        mCONCEPTO("51A").Total = 0
                    Else
                        mCONCEPTO("51").Total = 0
                        mCONCEPTO("51A").Total = 0
                    End If

                End If

            End If
            'Cantidades Capturadas
            If mCONCEPTO("IMP1").Capturado = True Then
                If mCONCEPTO("IMP1").Cap1 <> 0 Then
                    mCONCEPTO("IMP1").Total = mCONCEPTO("IMP1").Cap1
                ElseIf mCONCEPTO("IMP1").Cap2 <> 0 Then
                    mCONCEPTO("IMP1").Total = mCONCEPTO("IMP1").Cap2
                ElseIf mCONCEPTO("IMP1").Cap3 <> 0 Then
                    mCONCEPTO("IMP1").Total = mCONCEPTO("IMP1").Cap3
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Extra tax (51B) on the taxable parts of the bonus (30) and the vacation premium (21), for
    ''' concepts whose Reglamento is 86. A monthly base of daily salary × days in the start month is
    ''' taxed. The taxable part is spread as amount/365 × 30.4 and added on top of that base. The
    ''' rate of the resulting tax increase is then applied to the whole taxable amount.
    ''' </summary>
    Public Overrides Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim IMPresult As New CLS_IMPUESTOS
        Dim IMP30 As New CLS_IMPUESTOS
        Dim IMPVAC As New CLS_IMPUESTOS

        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim DiasMes As Integer ''28, 29, 30, 31
            Dim Base As Double
            Dim Itemp As Double
            Dim ItempVac As Double
            Dim Fact As Double
            Dim PercTot As Double
            Dim PercTotVac As Double
            Dim Dif As Double
            Dim ISPT30 As Double
            Dim ISPTVac As Double

            Dim RegTre As Double ''Regla de tres 30.42
            Dim RegTre2 As Double ''Regla de tres 30.42


            mCONCEPTO = mCONCEPTOS


            ' The month of the period's start date decides the days, for example 28 or 31.
            DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Base = mTRABAJADOR.SueldoDiario * DiasMes ''DiasMes
            IMPresult.CalculoReglamento113_(Base)

            If mCONCEPTO("30").Reglamento = 86 Then

                PercTot = mCONCEPTO("30").Total - mCONCEPTO("EX30").Total
                ' Example: taxable 3650 gives a spread of 304. If taxing base + 304 raises the tax
                ' by 60.8, the factor is 0.2 and ISPT30 = 3650 × 0.2 = 730.
                RegTre = (PercTot / 365) * 30.4
                Itemp = Base + RegTre
                IMP30.CalculoReglamento113_(Itemp)
                Dif = IMP30.ISPT - IMPresult.ISPT

                ' A zero spread (nothing taxable) gives zero tax instead of dividing by zero.
                If RegTre <> 0 Then
                    Fact = Dif / RegTre
                    ISPT30 = PercTot * Fact
                Else
                    ISPT30 = 0
                End If
            Else
                ISPT30 = 0
            End If

            If mCONCEPTO("21").Reglamento = 86 Then

                PercTotVac = mCONCEPTO("21").Total - mCONCEPTO("EX21").Total
                RegTre2 = (PercTotVac / 365) * 30.4
                ItempVac = Base + RegTre2

                IMPVAC.CalculoReglamento113_(ItempVac)
                Dif = IMPVAC.ISPT - IMPresult.ISPT

                If RegTre2 <> 0 Then
                    Fact = Dif / RegTre2
                    ISPTVac = PercTotVac * Fact
                Else
                    ISPTVac = 0
                End If
            Else
                ISPTVac = 0
            End If

            ' 51B is overwritten with the sum of both parts. If neither concept has Reglamento 86,
            ' it becomes 0.
            mCONCEPTO("51B").Total = ISPT30 + ISPTVac

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Tax on PGR3 (51C), using the effective rate of the monthly base salary: tax on (daily salary
    ''' × days in the start month) divided by that base. Example: base 9000 taxed at 900 gives a
    ''' factor of 0.1, so a PGR3 of 2000 yields 200. A captured 51C replaces this, and captured with
    ''' every Cap zero forces 0.
    ''' </summary>
    Public Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Fact As Double = 0
        Dim IMPresult As New CLS_IMPUESTOS

        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim DiasMes As Integer ''28, 29, 30, 31
            Dim Base As Double
            Dim ISPT30 As Double

            Dim BasePGR3 As Double

            mCONCEPTO = mCONCEPTOS

            ''obtener la base del mes
            ''obtenemos el factor
            DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Base = mTRABAJADOR.SueldoDiario * DiasMes ''DiasMes
            IMPresult.CalculoReglamento113_(Base)
            Fact = IMPresult.ISPT / Base

            ''base del 51C
            BasePGR3 = mCONCEPTO("PGR3").Total
            ISPT30 = BasePGR3 * Fact
            mCONCEPTO("51C").Total = ISPT30

            ''verifica si esta manual
            If mCONCEPTO("51C").Capturado = True Then
                If mCONCEPTO("51C").Cap1 <> 0 Then
                    mCONCEPTO("51C").Total = mCONCEPTO("51C").Cap1
                ElseIf mCONCEPTO("51C").Cap2 <> 0 Then
                    mCONCEPTO("51C").Total = mCONCEPTO("51C").Cap2
                ElseIf mCONCEPTO("51C").Cap3 <> 0 Then
                    mCONCEPTO("51C").Total = mCONCEPTO("51C").Cap3
                Else
                    mCONCEPTO("51C").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union fee (58). It is only set when captured: Cap1 if nonzero, otherwise 0. When it is not
    ''' captured, the total is left as it arrived.
    ''' </summary>
    Public Overrides Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS

            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO("58").Capturado = True Then
                If mCONCEPTO("58").Cap1 <> 0 Then
                    mCONCEPTO("58").Total = mCONCEPTO("58").Cap1
                Else
                    mCONCEPTO("58").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Insurance deduction (60). When captured, the first nonzero Cap sets the total. When captured
    ''' with every Cap zero, or not captured at all, the total is left unchanged.
    ''' </summary>
    Public Overrides Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc

            mCONCEPTO = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            If mCONCEPTO("60").Capturado = True Then

                If mCONCEPTO("60").Cap1 <> 0 Then
                    mCONCEPTO("60").Total = mCONCEPTO("60").Cap1
                ElseIf mCONCEPTO("60").Cap2 <> 0 Then
                    mCONCEPTO("60").Total = mCONCEPTO("60").Cap2
                ElseIf mCONCEPTO("60").Cap3 <> 0 Then
                    mCONCEPTO("60").Total = mCONCEPTO("60").Cap3
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund return (71). A nonzero Cap1, or any capture at all, uses Cap1 (so a capture
    ''' with Cap1 of 0 gives 0). Cap2 and Cap3 are tried next. Otherwise the return is twice the
    ''' year's accumulated 42, less the 71 already returned, less the year's 44 and 44A, plus twice
    ''' this calculation's 54. The result is copied to EX44. ProcesarCalculoFiniquito calls it after
    ''' d_54 so that the 54 total is current.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR
            Dim mACUMS As CLS_COLLECTION_CONCEPTOS
            Dim ValAuxiliar As Double

            TRABAJADOR = mTRABAJADOR
            mCONCEPTO = mCONCEPTOS
            mACUMS = mACUMULADOS



            If mCONCEPTO("71").Cap1 <> 0 Or mCONCEPTO("71").Capturado = True Then

                mCONCEPTO("71").Total = mCONCEPTO("71").Cap1

            ElseIf mCONCEPTO("71").Cap2 <> 0 Then

                mCONCEPTO("71").Total = mCONCEPTO("71").Cap2

            ElseIf mCONCEPTO("71").Cap3 <> 0 Then

                mCONCEPTO("71").Total = mCONCEPTO("71").Cap3

            Else

                ValAuxiliar = (mACUMULADOS("42").AcumuladoAnual * 2)
                mCONCEPTO("71").Total = ValAuxiliar - mACUMS("71").AcumuladoAnual

                ''' resta las caja de ahorro en el mes
                mCONCEPTO("71").Total -= (mACUMS("44").AcumuladoAnual + mACUMS("44A").AcumuladoAnual)

                ''' se suma el periodo
                mCONCEPTO("71").Total += (mCONCEPTO("54").Total * 2)

                mCONCEPTOS("EX44").Total = mCONCEPTO("71").Total

            End If

        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Absence days (DAUS) within the period, read from the global absence table by worker key and
    ''' date range. Types F, S and P count as absences, and O and R count as incapacity. Each
    ''' absence also takes 0.1666 off DVIG, and that amount is added to DAUS. Example: 3 absences
    ''' and 1 incapacity reduce DVIG by 0.4998 and give DAUS = 4.4998. Nothing is computed when the
    ''' worker has no days worked.
    ''' </summary>
    Public Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS

            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc

            Dim Faltas As Integer
            Dim Incap As Integer

            Dim SQL As String
            Dim rowAusentismos() As DataRow
            Dim resVig As Double

            TRABAJADOR = mTRABAJADOR
            mCONCEPTO = mCONCEPTOS
            PERIODO = mPERIODO

            Faltas = 0
            Incap = 0


            If TRABAJADOR.DiasTrabajados > 0 Then

                ' Quotes in the worker key are doubled so that the filter expression stays
                ' well-formed.
                SQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(PERIODO.FechaInicial, "dd/MM/yyyy") & _
                                    "' and fha194<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & _
                                    "') and (tipo='F' or tipo='S' or tipo='P')"

                rowAusentismos = gdtFALTAS.Select(SQL)
                Faltas = rowAusentismos.Length

                SQL = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(PERIODO.FechaInicial, "dd/MM/yyyy") & _
                                    "' and fha194<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & _
                                    "') and (tipo='O' or tipo='R')"

                rowAusentismos = gdtFALTAS.Select(SQL)
                Incap = rowAusentismos.Length


                ' With no absences, DVIG is left untouched and DAUS is only the incapacity count.
                If Faltas >= 1 Then

                    resVig = Faltas * (0.1666)
                    mCONCEPTO("DVIG").Total -= resVig
                    mCONCEPTO("DAUS").Total = Faltas + Incap + resVig

                Else

                    mCONCEPTO("DAUS").Total = Faltas + Incap

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits one shared exemption limit across 32, 32A and 33, in that order. The limit is minimum
    ''' wage × 90 × years of seniority, rounded with banker's rounding, so 2.5 years counts as 2.
    ''' Each concept gets the exempt amount it is given, and Gravado is the rest. It must run after
    ''' those three concepts have their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Ant32 As Double
            Dim Ant32A As Double
            Dim Ant33 As Double
            Dim exe32 As Double
            Dim exe32A As Double
            Dim exe33 As Double

            Dim Antig As Integer
            Dim SM As Double
            Dim Limit As Double
            Dim Tot_IND As Double

            ''''''''''''''''''''''''''''
            '''''' Calcula Antiguedad
            ''''''''''''''''''''''''''''
            Antig = Math.Round(mTRABAJADOR.Antiguedad, 0) '' en años
            SM = gPARAMS02.SalarioMinimoDf
            Limit = SM * 90 * Antig

            Tot_IND = mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total
            Ant32 = mCONCEPTOS("32").Total
            Ant32A = mCONCEPTOS("32A").Total
            Ant33 = mCONCEPTOS("33").Total
            exe32 = 0 : exe32A = 0 : exe33 = 0

            If Tot_IND > 0 Then

                ' If the combined total fits under the limit, everything is exempt. Otherwise the
                ' limit is filled in order. Example: limit 54000 with 32 = 40000, 32A = 20000 and
                ' 33 = 5000 gives 40000, 14000 and 0.
                If Tot_IND <= Limit Then
                    exe32 = Ant32
                    exe32A = Ant32A
                    exe33 = Ant33
                Else
                    ' When 32 alone reaches the limit, 32A and 33 keep their initial zero
                    ' exemption.
                    If Ant32 >= Limit Then
                        exe32 = Limit
                    Else
                        exe32 = Ant32
                        If Ant32A >= (Limit - exe32) Then
                            exe32A = Limit - exe32
                        Else
                            exe32A = Ant32A
                            If Ant33 >= (Limit - exe32 - exe32A) Then
                                exe33 = Limit - exe32 - exe32A
                            Else
                                exe33 = Ant33
                            End If
                        End If
                    End If
                End If

            Else
                exe32 = 0
                exe32A = 0
                exe33 = 0
            End If


            mCONCEPTOS("EX32").Total = exe32
            mCONCEPTOS("EX32A").Total = exe32A
            mCONCEPTOS("EX33").Total = exe33

            mCONCEPTOS("32").Exento = exe32
            mCONCEPTOS("32A").Exento = exe32A
            mCONCEPTOS("33").Exento = exe33
            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento


        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the settlement net FINI to PERC − DEDU, but only for cash payment. The payment type is
    ''' compared trimmed and case-insensitively. It reads PERC and DEDU, so those totals must
    ''' already be final.
    ''' </summary>
    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("FINI").Total = CDbl(.Item("PERC").Total) - CDbl(.Item("DEDU").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The same PERC − DEDU net, for the card or cheque payment types. The two methods together
    ''' cover three payment types, and any other type leaves FINI unchanged.
    ''' </summary>
    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("FINI").Total = CDbl(.Item("PERC").Total) - CDbl(.Item("DEDU").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "MOTOR CALCULO FINIQUITO"

    ''' <summary>
    ''' Returns the hire-date anniversary most recently reached on or before today, not the leave
    ''' date. Callers adjust for the leave date.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        ' For a 29 February hire date in a year that is not a leap year, the date is built one day
        ' earlier, on 28 February, so that the Date constructor does not throw.
        Dim Dia As Integer = FechaIngreso.Month
        Dim Mes As Integer = FechaIngreso.Day
        Dim isBis As Integer
        Dim FechaUBase As Date
        Dim DayToBase As Integer


        If Dia = 2 And Mes = 29 And Date.IsLeapYear(Date.Now.Year) = False Then

            isBis = 1
        Else
            isBis = 0
        End If

        If isBis <> 0 Then
            ' The date is built from its parts (Dia holds the month, Mes the day), so no
            ' culture is involved.
            FechaUBase = New Date(Date.Now.Year, Dia, Mes - 1)
        Else
            FechaUBase = New Date(Date.Now.Year, Dia, Mes)
        End If

        ' A negative difference means this year's anniversary has not yet arrived.
        DayToBase = DateDiff(DateInterval.Day, FechaUBase, Date.Now)

        ' On the anniversary itself DateDiff gives 0, and this year's date is returned.
        If DayToBase >= 0 Then
            Return FechaUBase
        Else

            ' When falling back to last year, the 29 February adjustment is checked again against
            ' that year.
            If Dia = 2 And Mes = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    isBis = 1
                Else
                    isBis = 0
                End If
            Else
                isBis = 0
            End If

            If isBis <> 0 Then
                Return New Date(Date.Now.Year - 1, Dia, Mes - 1)
            Else
                Return New Date(Date.Now.Year - 1, Dia, Mes)
            End If
        End If
    End Function


    ''' <summary>
    ''' Runs the whole settlement in a fixed order, and later steps read what earlier ones wrote.
    ''' DVIG must exist before DAUS subtracts from it. Earnings fill PGR1 before tax reads it. 32,
    ''' 32A and 33 must be priced before their shared exemption is split. 30 and 21 must be final
    ''' before the Reglamento 86 tax. 54 must be final before the savings fund return. PERC and DEDU
    ''' are totalled again at the end, after every deduction.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, _
                                        ByVal LiqPrestamos As Boolean)

        ' The shown formulas catch their own errors. This outer handler only stops the sequence
        ' for exceptions that escape a step.
        Try
            With Me

                ''dias vacaciones
                .c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''dias vigentes
                .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''ausentismos
                .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''dias descanso
                .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''dias con incapacidad
                .c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''''''''''''''''''''''''''''''''''''''''
                'Percepciones
                ''''''''''''''''''''''''''''''''''''''''

                ''p_01_SUELDO_
                .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_03_COMISIONES_
                .p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_04_CUARTOS_EXTRAS_
                .p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_04a_binificacion_anual_
                .p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_05_DIAS_PENDIENTES_
                .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_10_HORAS_EXTRAS_
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                ''p_12_ANTICIPO_SUELDO_
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_13_GRATIFICACIONES_
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_14_RETROACTIVO_
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_15_TURNOS_DOBLES_
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_16_COMPENSACIONES_
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''prima_dominical
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''vacaciones proporcionales
                .p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''vacaciones pendientes
                .p_20B_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''prima vacacional proporcional
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ''p_22_PREMIOxPRODUCTIVIDAD_
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_23_OTRAS_PERCEPCIONES_F_
                .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_27_AYUDA_RENTA_
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_29_OTRAS_PERCEPCIONES_
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_30_AGUINALDO_
                .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ''p_32_GRATIFICACION_RETIRO_
                .p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                ''p_32A_INDEMNIZACION_
                .p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                ''p_32B_GRATIF_RETIRO_
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_33_PRIMA_ANTIGUEDAD_
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                ''exentos de indemnizacion; 32, 32A, 33
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_40_PREMIO_PUNTUALIDAD_
                .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_41_PREMIO_ASISTENCIA_
                .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_42_FONDO_AHORRO_
                .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_45_VALES_DESPENSA_
                .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_46_SUBSIDIO_POR_INCAP_
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_50_AJUSTE_SUELDOS_NETOS_
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''p_70_Diferencia_TipoCambio_ caja ahorro
                .p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''Importe Percepciones ( Percepciones )
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                ''Totales por percepcion
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' Exentos de Nomina
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' exentos de Nomina Deducibles()
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' Percepcion Gravada ()
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''Calculo Saldos y Deducciones ordinarias()
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ''ISPT Calculos()
                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ''reglamento 86()
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''reglamento 79()
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''Diferencia del CRED vs Anterior()
                .d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''Diferencia del CRED vs Anterior()
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ''calculo guotas de IMSS()
                .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''descuento de vales de despensa()
                .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' DESCUENTO DE FONDO DE AHORRO
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                ''DEVOLUCION DEL FONDA  DE AHORRO
                .d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                ''Fondo de Ahorro Reintegro en Diciembre
                .d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                '' DESCUENTO DE PENSION ALIMENTICIA CALCULO NORMAL
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '' DESCUENTO INCREMENTO INFONAVIT
                .d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' DESCUENTO INCREMENTO INFONAVIT
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' PRESTAMO PERSONAL
                .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                '' CUOTA SINDICAL ANUAL
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' CUOTA INSCRIPCION MENSUAL
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                '' DESCUENTO PENSION ALIMENTICIA
                .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' SEGURO DE VIDA CROC -EMPLEADOS-
                .d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' SEGURO DE VIDA CONFI -AGENTE-
                .d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' PAGO POR CHEQUE
                .d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' prestamo de fondo de ahorro
                .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                '' PRESTAMO CAJA DE AHORRO
                .d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                '' Deposito Caja de Ahorro
                .d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                '' Habitacion
                .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' Cuenta por Cobrar Empleados
                .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                '' Gafetes
                .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''dias pagados en exceso()
                .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''aportes traductor()
                .d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''aportes tarjeta de salud()
                .d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '' el trabajador tiene fondo de ahorro?
                .d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                ''ajuste sueldo neto()
                .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ''devolucion fondo de ahorro
                .d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ''provision de vacaciones
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''total de percepciones
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''total de deducciones
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' calculo para aplicar de nomina electronica-normal()-
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''ajustes()
                .d_AJUS_AJUSTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''neto contable()
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With

        Catch ex As Exception
            ' The error message identifies the settlement driver, so it can be told apart from
            ' messages raised by the individual formulas.
            MessageBox.Show("CLS_VELNENEX_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

#End Region

End Class
