' Calculates the amounts for a set of payroll concepts from a worker, a pay period and a
' collection of concepts keyed by code strings such as "20", "21", "30" and "EX21". Each method
' writes Total, Exento and Gravado into its concept, and several also write an exemption concept
' ("EX21", "EX30", "EX31") and add into "PGR1", "PGR2" or "EXEN". p_21_PRIMA_VACACIONAL_ hands off
' to one of three variants chosen by gPARAMS02.TipoPrimaVacacional, and some variants read the
' totals of "20" and "20A", so those must be computed first. Exceptions are caught and shown in a
' message box, and whatever was written before the failure is kept.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.Calculos.VARIABLES
Imports LORVAVEX.ZALBENO.MOD_STRING
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_CYVEVIK
        Implements I_FORMULARIO

        ''' <summary>
        ''' Works out vacation pay in concept "20", either from captured values or from the day
        ''' count already held in concept "DVAC". If neither source applies, the existing Total is
        ''' left as it is. The result is always fully taxed.
        ''' </summary>
        Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mTRABAJADOR
                    With mCONCEPTOS

                        If .Item("20").Capturado Then
                            ' A captured day count in Cap1 takes precedence: 6 days at a
                            ' SueldoDiario of 400 gives 2400. The days are copied into DVAC.Cap1
                            ' so the two concepts agree. With Cap1 at 0, Cap2 is taken as a ready
                            ' amount.
                            If .Item("20").Cap1 <> 0 Then
                                .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                                .Item("DVAC").Cap1 = .Item("20").Cap1

                            Else
                                .Item("20").Total = .Item("20").Cap2

                            End If

                        Else

                            ' When nothing is captured, DVAC.Total is read as the number of
                            ' vacation days. Cap1 records those days for later use, for example by
                            ' the proportional premium.
                            If .Item("DVAC").Total > 0 Then
                                .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                                .Item("20").Cap1 = .Item("DVAC").Total

                            End If

                        End If

                        ' Gravado is derived only after Total is final, so it equals the full
                        ' Total.
                        .Item("20").Exento = 0
                        .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                    End With
                End With
            Catch ex As Exception
                ' The error is only displayed. The caller carries on with any values already
                ' written to the collection.
                MessageBox.Show("p_20_VACACIONES_: " & ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Entry point for the vacation premium, concept "21". Captured values are handled here
        ''' against a per-call exemption cap. Otherwise the period start is moved to the first of
        ''' the month, and the calculation is passed to the variant named by
        ''' gPARAMS02.TipoPrimaVacacional: "P", "A" or "C". Any other value leaves concept "21"
        ''' untouched.
        ''' </summary>
        Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' The exemption ceiling is 15 times the minimum wage returned for this
                        ' worker and period. For a minimum wage of 100 the ceiling is 1500.
                        Dim mSALARIOMINIMO As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        If .Item("21").Capturado Then

                            If .Item("21").Cap1 <> 0 Then
                                ' Cap1 is a day count, valued at the daily wage and the worker's
                                ' premium percentage: 10 days × 400 × (25 / 100) = 1000. Cap2 is a
                                ' fixed amount. If both are 0, the Total is 0.
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            Else
                                .Item("21").Total = 0
                            End If

                            ' This captured path does not look at annual accumulations or update
                            ' "EXEN". Each call is capped at the full 15-minimum-wage ceiling.
                            ' With a ceiling of 1500, a Total of 1000 is fully exempt, while a
                            ' Total of 2000 splits into 1500 exempt and 500 taxed.
                            If .Item("21").Total <> 0 Then
                                If mSALARIOMINIMO > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = mSALARIOMINIMO
                                    .Item("21").Exento = mSALARIOMINIMO
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If


                            End If

                        Else
                            ' When nothing is captured and the period is flagged as the start of a
                            ' month, no premium is computed in that period.
                            If mPERIODO.IsMesInicio Then
                                Exit Function
                            End If
                            ' Subtracting (Day − 1) days moves the start date back to day 1 of its
                            ' month, so the 17th becomes the 1st. The variant called next receives
                            ' this shifted date on mPERIODO.
                            mPERIODO.FechaInicial = mPERIODO.FechaInicial.AddDays(0 - (mPERIODO.FechaInicial.Day - 1))

                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If


                        End If

                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Computes the premium as a percentage of the vacation pay in "20" plus "20A". The
        ''' exemption is then limited by what remains of the annual 15-minimum-wage ceiling, as
        ''' recorded in the annual "EX21" accumulation. The exempt part is added into "EXEN", so
        ''' this should run once per calculation.
        ''' </summary>
        Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Dim mEXENCION As Double
            Dim mSALARIOMINIMO As Double

            Try
                With mTRABAJADOR
                    With mCONCEPTOS

                        mSALARIOMINIMO = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ' Cap2 and Cap3 are tested as plain values, so any nonzero amount
                            ' counts as true.
                            ElseIf .Item("21").Cap2 Then
                                .Item("21").Total = .Item("21").Cap2
                            ElseIf .Item("21").Cap3 Then
                                ' Cap3 is a percentage of the vacation pay. With "20" at 2400,
                                ' "20A" at 0 and Cap3 at 25, the Total is 600.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If

                        Else
                            ' Without captured values, the worker's f_pvaca percentage is applied
                            ' to the combined vacation pay. Cap1 stores the combined day count of
                            ' the two vacation concepts.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1

                        End If

                        If Not mCONCEPTOSANUALES Is Nothing Then

                            With mCONCEPTOSANUALES.Item("EX21")
                                ' In the first period of the year, the whole ceiling is available.
                                ' Otherwise, the year's accumulated exemption is subtracted: a
                                ' ceiling of 1500 with 1000 already used leaves 500. Values whose
                                ' text forms match exactly are treated as fully used.
                                If mPERIODO.IsAnioInicio Then
                                    mEXENCION = mSALARIOMINIMO
                                ElseIf mSALARIOMINIMO.ToString = .AcumuladoAnual.ToString Then
                                    mEXENCION = 0
                                Else
                                    mEXENCION = mSALARIOMINIMO - .AcumuladoAnual
                                End If

                                ' The remaining exemption is clamped at 0, so an accumulation
                                ' above the ceiling cannot produce a negative exemption.
                                If mEXENCION < 0 Then
                                    mEXENCION = 0
                                End If

                                ' Three cases. If the remaining exemption exceeds the premium, the
                                ' whole premium is exempt. If part remains, that part is exempt:
                                ' 500 remaining on a premium of 800 gives 500 exempt and 300
                                ' taxed, and the 300 is added to "PGR1". If none remains, the
                                ' premium is fully taxed.
                                If mEXENCION > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                ElseIf mEXENCION > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = mEXENCION
                                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - mEXENCION)
                                    mCONCEPTOS.Item("21").Exento = mEXENCION
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                Else
                                    ' With no exemption left, 0.01 is written as the exempt amount
                                    ' while Gravado keeps the full Total. The two fields then add
                                    ' up to 0.01 more than Total.
                                    mCONCEPTOS.Item("EX21").Total = 0.01
                                    mCONCEPTOS.Item("21").Exento = 0.01
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total

                                End If
                            End With
                        Else

                            ' Without an annual collection, the per-call ceiling is applied
                            ' directly, as in the captured path of p_21_PRIMA_VACACIONAL_.
                            If mSALARIOMINIMO > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - mSALARIOMINIMO)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            Else
                                .Item("EX21").Total = mSALARIOMINIMO
                                .Item("21").Exento = mSALARIOMINIMO
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            End If
                        End If

                        ' The exempt amount is added to the running "EXEN" total rather than
                        ' assigned, so repeated calls accumulate.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With


            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Pays the premium only when the worker's service anniversary, placed in the period's
        ''' year, falls inside the payment window. The window and the pay flag depend on
        ''' gPARAMS02.Frecuencia_PrimaVac. The amount is f_vaca days at the daily wage and f_pvaca
        ''' percent. This variant does not add into "EXEN".
        ''' </summary>
        Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

            Dim mFECHAFINAL As Date
            Dim mFECHAINICIAL As Date

            Dim mAPLICA_PAGO As Boolean = False
            Dim mSUELDODIARIO As String
            Dim mFECHAANIVERSARIO As Date
            Dim mVACACIONESANIVERSARIO As Integer = 0
            Dim mPORCENTAJEANIVERSARIO As Integer = 0
            Dim mEXENCION As Double
            Dim mSALARIOMINIMO As Double

            Try
                With mTRABAJADOR
                    With mCONCEPTOS

                        mSALARIOMINIMO = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        ' The ingress date is used unless it is the default value, in which case
                        ' the registration date FechaAlta is used.
                        mFECHAANIVERSARIO = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                        ' A 29 February anniversary is moved to 28 February when the period is not
                        ' flagged as a leap year. Building 29/2 in a non-leap year would otherwise
                        ' fail to parse.
                        If mPERIODO.IsBisiesto = False And mFECHAANIVERSARIO.Day.ToString = "29" And mFECHAANIVERSARIO.Month.ToString = "2" Then
                            mFECHAANIVERSARIO = mFECHAANIVERSARIO.AddDays(-1)
                        End If

                        ' Holds the anniversary as "day/month/Ejercicio" text; for example, an
                        ' ingress on 15/3/2010 with Ejercicio 2024 gives "15/3/2024". It is later
                        ' parsed with CDate, which reads day and month order from the current
                        ' culture.
                        mSUELDODIARIO = mFECHAANIVERSARIO.Day.ToString & "/" & mFECHAANIVERSARIO.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                        '---------------------------------------------------------------------------------------------------------------------------
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                            ' "PA" uses the period's own dates as the window and always allows
                            ' payment.
                            mFECHAINICIAL = mPERIODO.FechaInicial
                            mFECHAFINAL = mPERIODO.FechaFinal
                            mAPLICA_PAGO = True
                        End If

                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            ' "IM" and "FM" use the whole accumulation month, from day 1 to
                            ' Dias_Mes. Payment is allowed only in the month's first period for
                            ' "IM", or its last period for "FM". With any other setting,
                            ' mAPLICA_PAGO stays False and nothing is paid.
                            mFECHAINICIAL = CDate("1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                            mFECHAFINAL = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                            If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                mAPLICA_PAGO = True
                            End If

                            If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                mAPLICA_PAGO = True
                            End If

                        End If

                        ' These values are stored in Integer variables, so a fractional day count
                        ' or percentage is rounded before use.
                        mVACACIONESANIVERSARIO = mTRABAJADOR.f_vaca
                        mPORCENTAJEANIVERSARIO = mTRABAJADOR.f_pvaca

                        ' Four conditions must all hold: payment is allowed, the worker started
                        ' before the window, and the anniversary falls within the window. For
                        ' example, an ingress on 15/3/2010 with an "FM" window of 1/3/2024 to
                        ' 31/3/2024 qualifies in March's last period. When the test fails, concept
                        ' "21" is not written at all.
                        If mAPLICA_PAGO And mFECHAANIVERSARIO < mFECHAINICIAL And mFECHAINICIAL <= CDate(mSUELDODIARIO) And mFECHAFINAL >= CDate(mSUELDODIARIO) Then
                            Dim _AÑOS As Double = DateDiff(DateInterval.Day, mFECHAANIVERSARIO, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                            _AÑOS = Convert.ToDouble(Decimal.Truncate(_AÑOS))
                            _AÑOS += 1

                            ' The result is, for example, 12 days × 500 × (25 / 100) = 1500. Cap1
                            ' records the day count used.
                            .Item("21").Total = mVACACIONESANIVERSARIO * mTRABAJADOR.SueldoDiario * (mPORCENTAJEANIVERSARIO / 100)
                            .Item("21").Cap1 = mVACACIONESANIVERSARIO

                            ' The exemption follows the same annual-remainder rule as the
                            ' proportional variant, except that nothing is added to "PGR1".
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                With mCONCEPTOSANUALES.Item("EX21")

                                    If mPERIODO.IsAnioInicio Then
                                        mEXENCION = mSALARIOMINIMO
                                    ElseIf mSALARIOMINIMO.ToString.Trim = .AcumuladoAnual.ToString().Trim Then
                                        mEXENCION = 0
                                    Else
                                        mEXENCION = mSALARIOMINIMO - .AcumuladoAnual
                                    End If

                                    If mEXENCION < 0 Then mEXENCION = 0

                                    If mEXENCION > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    ElseIf mEXENCION > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = mEXENCION
                                        mCONCEPTOS.Item("21").Exento = mEXENCION
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    ElseIf mEXENCION = 0 Then
                                        ' With no exemption left, the 0.01 marker is subtracted
                                        ' here, so Gravado is Total − 0.01.
                                        mCONCEPTOS.Item("EX21").Total = 0.01
                                        mCONCEPTOS.Item("21").Exento = 0.01
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    End If
                                End With
                            Else
                                ' Without annual data, the premium is capped by the single-period
                                ' ceiling.
                                If mSALARIOMINIMO > .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                Else
                                    .Item("EX21").Total = mSALARIOMINIMO
                                    .Item("21").Exento = mSALARIOMINIMO
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                End If
                            End If

                        End If

                        '---------------------------------------------------------------------------------------------------------------------------------

                    End With
                End With


            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Uses captured inputs only. With Cap1 and Cap2 both nonzero, the premium is Cap1 days at
        ''' the daily wage and Cap2 percent. Otherwise Cap3 is taken as the amount. If the concept
        ''' is neither captured nor has a Cap3, the existing Total is kept and only the exemption
        ''' split is redone.
        ''' </summary>
        Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

            Dim mEXENCION As Double
            Dim mSALARIOMINIMO As Double

            Try
                With mTRABAJADOR
                    With mCONCEPTOS

                        mSALARIOMINIMO = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15


                        ' Example: Cap1 10, Cap2 25 and SueldoDiario 400 give 1000. If either Cap1
                        ' or Cap2 is 0, Cap3 is used instead, even when it is 0.
                        If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                            If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            Else
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        End If

                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    mEXENCION = mSALARIOMINIMO
                                Else
                                    ' No text-equality test is made here, so the remaining
                                    ' exemption is the ceiling minus the annual accumulation,
                                    ' clamped at 0 on the next line.
                                    mEXENCION = mSALARIOMINIMO - .AcumuladoAnual
                                End If

                                If mEXENCION < 0 Then mEXENCION = 0

                                ' When the remainder is 0, the else branch writes an exemption of
                                ' 0, leaving the whole Total taxed. This differs from the 0.01
                                ' marker used by the other two variants.
                                If mEXENCION > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                Else
                                    mCONCEPTOS.Item("EX21").Total = mEXENCION
                                    mCONCEPTOS.Item("21").Exento = mEXENCION
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                End If
                            End With
                        Else
                            If mSALARIOMINIMO > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            Else
                                .Item("EX21").Total = mSALARIOMINIMO
                                .Item("21").Exento = mSALARIOMINIMO
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            End If
                        End If

                        ' The exempt amount is added into "EXEN", as in the proportional variant.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' When captured, Cap1 becomes the Total. Otherwise the existing Total is kept. The concept
        ''' is always fully taxed.
        ''' </summary>
        Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("22").Capturado Then
                        .Item("22").Total = .Item("22").Cap1
                    End If
                    .Item("22").Exento = 0
                    .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

                End With
            Catch ex As Exception
                MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Same scheme as concept "22": a captured Cap1 sets the Total, and the whole amount is
        ''' taxed.
        ''' </summary>
        Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("29").Capturado Then
                        .Item("29").Total = .Item("29").Cap1
                    End If
                    .Item("29").Exento = 0
                    .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

                End With
            Catch ex As Exception
                MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Computes concept "30" from a day count or an amount, then splits it against an annual
        ''' exemption of 30 zone minimum wages, less the year's accumulated "EX30". The taxed part
        ''' is added to "PGR2". mANUALES is read without a Nothing check, so callers must supply it.
        ''' </summary>
        Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Dim mEXENCION As Double
            Try

                If mCONCEPTOS.Item("30").Capturado Then

                    If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2

                    Else
                        mCONCEPTOS.Item("30").Total = 0

                    End If
                Else
                    ' When not captured, Cap1 is still read as a day count; a Cap1 of 0 gives a
                    ' Total of 0.
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                End If

                ' Example: a zone minimum wage of 100 gives an annual exemption of 3000.
                mEXENCION = (gPARAMS02.SalarioMinimoZona * 30)

                ' When the accumulated amount matches the full exemption as text, nothing remains.
                ' Otherwise the accumulation is subtracted: 3000 − 2000 leaves 1000.
                If CStr(mEXENCION) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mEXENCION = 0
                Else
                    mEXENCION -= mANUALES.Item("EX30").AcumuladoAnual
                End If

                ' A zero or negative remainder becomes 0.01, so the comparison below always has a
                ' positive exemption.
                mEXENCION = IIf(mEXENCION <= 0, 0.01, mEXENCION)


                ' A Total of 1500 against 1000 remaining gives 1000 exempt and 500 taxed, and the
                ' 500 is added to "PGR2".
                If mCONCEPTOS.Item("30").Total > mEXENCION Then
                    mCONCEPTOS.Item("EX30").Total = mEXENCION
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                    mCONCEPTOS.Item("30").Exento = mEXENCION
                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

                Else
                    ' The whole Total is exempt here, so the amount added to "PGR2" is 0.
                    mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                    mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

                End If

            Catch ex As Exception
                MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Concept "31" takes the first nonzero of Cap1, Cap2 and Cap3 when captured; otherwise it
        ''' keeps its existing Total. The exemption is 15 minimum wages per call, with no annual
        ''' accumulation.
        ''' </summary>
        Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Dim mSALARIOMINIMO As Double


            Try
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS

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

                            mSALARIOMINIMO = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                            ' With a minimum wage of 100, the cap is 1500. A Total of 2000 gives
                            ' 1500 exempt and 500 taxed, and the 500 is added to "PGR2". A smaller
                            ' Total is fully exempt and adds 0.
                            If .Item("31").Total > mSALARIOMINIMO Then

                                .Item("EX31").Total = mSALARIOMINIMO
                                .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                                .Item("31").Exento = mSALARIOMINIMO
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

        'CALCULO DE PREMIO PUNTUALIDAD y ASISTENCIA 

        Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' The punctuality bonus in concept "40". A captured Cap1 is used as is. Workers listed
            ' in gPARAMS02.Trab_p_punt are skipped. Otherwise the bonus is computed per counted
            ' day from the parameter set that matches the worker's CategoriaFactor, then capped.
            Dim mSUELDODIARIO As Double
            Dim mFALTASINCAPACIDADES As Double
            Dim mDIASQUINCENA As Double
            Dim mSALARIOMINIMO As Double
            Dim mSALARIOMINIMODF As Double
            Dim mSALARIOCONEXCENCION As Double

            Try
                With mTRABAJADOR
                    mSALARIOMINIMODF = gPARAMS02.SalarioMinimoDf
                    mSALARIOMINIMO = gPARAMS02.SalarioMinimoZona
                    ' The total of concept "DNOM" is multiplied by SalarioMinimoDf to give the
                    ' ceiling. For example, 15 × 100 gives a ceiling of 1500.
                    mSUELDODIARIO = mCONCEPTOS.Item("DNOM").Total
                    mSALARIOCONEXCENCION = mSALARIOMINIMODF * mSUELDODIARIO
                    With mCONCEPTOS.Item("40")
                        ' A captured value bypasses the ceiling check entirely.
                        If .Capturado Then
                            .Total = .Cap1

                        ElseIf InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then
                            ' Trab_p_punt is searched for ",Clave,", so every key needs a comma on
                            ' both sides, as in ",12,45,". A listed worker jumps past the Exento
                            ' and Gravado assignments, leaving concept "40" as it was.
                            GoTo salir

                        Else

                            ' The counted days are DVIG + SEPD + DPEND. When PagoVigencia is "NO",
                            ' the DAUS days are subtracted.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                mFALTASINCAPACIDADES = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total

                            Else
                                mFALTASINCAPACIDADES = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            End If

                            ' The first letter of the period category sets the days in the period:
                            ' "Q" gives 15 and "S" gives 7. These are used to turn a fixed period
                            ' amount into a daily rate.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                                mDIASQUINCENA = 15

                            ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                mDIASQUINCENA = 7

                            End If


                            ' For each factor category, a percentage-of-wage parameter (Cp or Sp)
                            ' takes precedence over a fixed amount (Cc or Sc). For example, a Cc
                            ' of 300 over 15 days is 20 per day, and 14 counted days give 280. If
                            ' both parameters are 0, the Total is left unchanged.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                If gPARAMS02.PremioPuntualidadCp > 0 Then
                                    .Total = (mTRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadCp) * mFALTASINCAPACIDADES

                                ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                    .Total = (gPARAMS02.PremioPuntualidadCc / mDIASQUINCENA) * mFALTASINCAPACIDADES

                                End If
                            Else

                                If gPARAMS02.PremioPuntualidadSp > 0 Then
                                    .Total = (mTRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadSp) * mFALTASINCAPACIDADES

                                ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                    .Total = (gPARAMS02.PremioPuntualidadSc / mDIASQUINCENA) * mFALTASINCAPACIDADES
                                End If

                            End If

                            ' The computed bonus never exceeds the DNOM-based ceiling. A bonus
                            ' equal to the ceiling is also set to the ceiling.
                            If .Total >= mSALARIOCONEXCENCION Then
                                .Total = mSALARIOCONEXCENCION
                            End If
                        End If

                        ' The bonus is fully taxed.
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With

                End With
            Catch ex As Exception
                MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
            End Try
' Target of the skip for workers listed in Trab_p_punt, ending the method without touching concept
' "40".
salir:
        End Function

    End Class
End Namespace
