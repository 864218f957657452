' Computes the vacation premium and several other payroll concepts for one worker and period,
' writing Total, Exento and Gravado into concept objects that callers share through a collection
' keyed by concept code. p_21_PRIMA_VACACIONAL_ picks a premium variant from the company key, the
' worker category and gPARAMS02.TipoPrimaVacacional. Each variant computes concept 21 and splits
' it against an exempt cap of 15 times GetSalarioMinimo_, storing the exempt part in EX21. The
' variants add to the PGR1 and EXEN accumulators with +=, so running a method twice for the same
' calculation counts its amounts twice. The remaining methods mostly copy a captured amount, treat
' all of it as taxed and add it to PGR1; every method catches its own exceptions and shows them in
' a message box.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONSOFT

Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Entry point for concept 21. A captured value is resolved here directly. Otherwise the call
    ''' is routed to the proportional, anniversary or captured variant, and that variant writes its
    ''' results into the same concept collection.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                          ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                          As Object
        Try

            With mCONCEPTOS
                With mTRABAJADOR

                    Dim mPERIODO1 = mPERIODO
                    Dim mTRABAJADOR1 = mTRABAJADOR
                    Dim mCONCEPTOSANUALES1 As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                    ' Exempt cap is 15 times the value returned by GetSalarioMinimo_; for example
                    ' a return of 100 gives a cap of 1500.
                    Dim NUM_SALARIOS_MINIMOS# = GetSalarioMinimo_(mTRABAJADOR1, mPERIODO1) * 15

                    ' A captured concept 21 is priced here. The first non-zero of Cap1 and Cap2
                    ' wins: Cap1 is a day count priced at the daily wage times the worker's
                    ' premium percentage, and Cap2 is a fixed amount. With Cap1 = 6, SueldoDiario
                    ' = 300 and f_pvaca = 25, the total is 6 * 300 * 0.25 = 450.
                    If mCONCEPTOS("21").Capturado = True Then


                        If mCONCEPTOS("21").Cap1 <> ZERO Then
                            mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap1 * mTRABAJADOR1.SueldoDiario * (mTRABAJADOR1.f_pvaca / 100)
                        Else
                            If mCONCEPTOS("21").Cap2 <> ZERO Then
                                mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap2
                            Else
                                mCONCEPTOS("21").Total = ZERO
                            End If
                        End If

                        ' A zero total leaves EX21, Exento and Gravado untouched. A non-zero total
                        ' is split against the cap: with a cap of 1500, a total of 450 is fully
                        ' exempt (Gravado 0), while a total of 2000 gives Exento 1500 and Gravado
                        ' 500.
                        If mCONCEPTOS("21").Total <> 0 Then
                            If NUM_SALARIOS_MINIMOS > mCONCEPTOS("21").Total Then
                                mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - NUM_SALARIOS_MINIMOS
                                mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                            Else
                                mCONCEPTOS("EX21").Total = NUM_SALARIOS_MINIMOS
                                mCONCEPTOS("21").Exento = NUM_SALARIOS_MINIMOS
                                mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                            End If

                        End If

                    Else
                        ' Company 003 takes the anniversary variant only for category C. Company
                        ' 003 with any other category gets no call from this branch, so concept 21
                        ' keeps whatever it already held.
                        If mTRABAJADOR1.ClaveCompania.Trim = "003" And mTRABAJADOR1.CategoriaFactor.Trim = "C" Then
                            Me.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR1, mPERIODO1, mCONCEPTOS, mCONCEPTOSANUALES1)
                        End If

                        ' For other companies the parameter letter selects the variant: P
                        ' proportional, A anniversary, C captured. Any other letter leaves concept
                        ' 21 uncalculated.
                        If mTRABAJADOR1.ClaveCompania.Trim <> "003" Then
                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                Me.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR1, mPERIODO1, mCONCEPTOS, mCONCEPTOSANUALES1)

                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                Me.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR1, mPERIODO1, mCONCEPTOS, mCONCEPTOSANUALES1)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                Me.p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR1, mPERIODO1, mCONCEPTOS, mCONCEPTOSANUALES1)
                            End If
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional variant. The premium is a percentage of the vacation amounts already in
    ''' concepts 20 and 20A, so those must be computed before this runs. The exempt part is limited
    ''' by what remains of the yearly cap after earlier periods.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mCONCEPTOSANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                       As Object
        Try


            With mCONCEPTOS
                With mTRABAJADOR

                    Dim mPERIODO1 = mPERIODO
                    Dim mTRABAJADOR1 = mTRABAJADOR
                    Dim mCONCEPTOSANUALES1 As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                    Dim NUM_SALARIOS_MINIMOS# = GetSalarioMinimo_(mTRABAJADOR1, mPERIODO1) * 15
                    Dim PRIMO_VACAC# = 0


                    ' Captured values are tried in order Cap1, Cap2, Cap3. Cap1 is days priced at
                    ' the daily wage and premium percentage, Cap2 is a fixed amount, and Cap3 is a
                    ' percentage applied to 20 plus 20A. If all three are zero, the total is zero.
                    If mCONCEPTOS("21").Capturado = True Then

                        If mCONCEPTOS("21").Cap1 <> ZERO Then
                            mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap1 * mTRABAJADOR1.SueldoDiario * (mTRABAJADOR1.f_pvaca / 100)
                        Else
                            If mCONCEPTOS("21").Cap2 <> ZERO Then
                                mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap2
                            Else
                                If mCONCEPTOS("21").Cap3 <> ZERO Then
                                    mCONCEPTOS("21").Total = (mCONCEPTOS("20").Total + mCONCEPTOS("20A").Total) * (mCONCEPTOS("21").Cap3 / 100)
                                Else
                                    mCONCEPTOS("21").Total = ZERO
                                End If

                            End If
                        End If

                    Else

                        ' When not captured, the premium is f_pvaca percent of 20 plus 20A. For
                        ' example, 20 = 3000, 20A = 0 and f_pvaca = 25 give 750. Cap1 is filled
                        ' with the combined Cap1 of 20 and 20A so the day count travels with the
                        ' result.
                        mCONCEPTOS("21").Total = (mCONCEPTOS("20").Total + mCONCEPTOS("20A").Total) * (mTRABAJADOR1.f_pvaca / 100)
                        mCONCEPTOS("21").Cap1 = mCONCEPTOS("20").Cap1 + mCONCEPTOS("20A").Cap1

                    End If

                    Dim PVP As CLS_CONCEPTO

                    ' With annual accumulations available, the exemption still open this year is
                    ' the cap minus what EX21 has accumulated so far. In the first period of the
                    ' year the whole cap is open.
                    If mCONCEPTOSANUALES1 IsNot Nothing Then

                        PVP = mCONCEPTOSANUALES1("EX21")

                        If mPERIODO1.IsAnioInicio = True Then
                            PRIMO_VACAC = NUM_SALARIOS_MINIMOS
                        Else
                            ' The cap and the accumulated amount are compared by their text forms;
                            ' when they print the same, nothing is left to exempt. Otherwise the
                            ' difference is used, for example 1500 - 1200 = 300.
                            If NUM_SALARIOS_MINIMOS.ToString = PVP.AcumuladoAnual.ToString Then
                                PRIMO_VACAC = ZERO
                            Else
                                PRIMO_VACAC = NUM_SALARIOS_MINIMOS - PVP.AcumuladoAnual
                            End If
                        End If

                        ' An accumulation above the cap would give a negative remainder, so it is
                        ' clamped to zero.
                        If PRIMO_VACAC < 0 Then PRIMO_VACAC = ZERO

                        ' Open exemption larger than the premium means the whole premium is
                        ' exempt. Otherwise the open amount is exempt and the rest is taxed: with
                        ' 300 open and a total of 750, Exento is 300, Gravado is 450 and PGR1
                        ' grows by 450.
                        If PRIMO_VACAC > mCONCEPTOS("21").Total Then
                            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento

                        Else

                            If PRIMO_VACAC > ZERO Then
                                mCONCEPTOS("EX21").Total = PRIMO_VACAC
                                mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - PRIMO_VACAC
                                mCONCEPTOS("21").Exento = PRIMO_VACAC
                                mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                            Else
                                ' With no exemption left, a fixed 0.01 is recorded as exempt and
                                ' the rest of the total becomes taxed.
                                mCONCEPTOS("EX21").Total = 0.01
                                mCONCEPTOS("21").Exento = 0.01
                                mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                            End If

                        End If

                    Else
                        ' Without annual data the split uses the full cap for this period alone. A
                        ' negative total falls to the else branch and gets the full cap as exempt.
                        If NUM_SALARIOS_MINIMOS > mCONCEPTOS("21").Total And mCONCEPTOS("21").Total >= ZERO Then
                            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                            mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - NUM_SALARIOS_MINIMOS
                            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        Else
                            mCONCEPTOS("EX21").Total = NUM_SALARIOS_MINIMOS
                            mCONCEPTOS("21").Exento = NUM_SALARIOS_MINIMOS
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        End If
                    End If

                    ' Whatever ended up in EX21 is added to the EXEN accumulator. This happens on
                    ' every path through the method, including a zero premium.
                    PVP = mCONCEPTOS("EXEN")
                    PVP.Total += mCONCEPTOS("EX21").Total


                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary variant. The premium is paid only in the period window that contains the
    ''' worker's anniversary in the exercise year, and it is priced as f_vaca days at the daily wage
    ''' times f_pvaca percent.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mCONCEPTOSANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                      As Object
        Try

            Dim vNUM_MESES = 0
            With mCONCEPTOS
                With mTRABAJADOR

                    Dim mPERIODO1 = mPERIODO
                    Dim mTRABAJADOR1 = mTRABAJADOR
                    Dim mCONCEPTOSANUALES1 As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                    ' Company 003 with category S is handed to the proportional variant, which
                    ' adds to EXEN itself. Exit Function then skips the EXEN step at the end of
                    ' this method, so it is not added twice.
                    If mTRABAJADOR1.ClaveCompania.Trim = "003" And mTRABAJADOR1.CategoriaFactor = "S" Then
                        Me.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR1, mPERIODO1, mCONCEPTOS, mCONCEPTOSANUALES1)
                        Exit Function
                    End If

                    Dim PRIMO_VACAC# = 0


                    Dim NUM_SALARIOS_MINIMOS# = GetSalarioMinimo_(mTRABAJADOR1, mPERIODO1) * 15

                    ' A FechaIngreso left at Date.MinValue means no entry date was set, so
                    ' FechaAlta is used instead.
                    Dim FECHA_INGRESO As Date = IIf(mTRABAJADOR1.FechaIngreso = Date.MinValue, mTRABAJADOR1.FechaAlta, mTRABAJADOR1.FechaIngreso)

                    ' A 29 February entry moves to the 28th when the period is not in a leap year,
                    ' so the anniversary text built below still converts to a real date.
                    If mPERIODO1.IsBisiesto = False And FECHA_INGRESO.Day.ToString = "29" And FECHA_INGRESO.Month.ToString = "2" Then
                        FECHA_INGRESO = FECHA_INGRESO.AddDays(-1)
                    End If

                    ' Anniversary in the exercise year, built as day/month/year text and converted
                    ' to a date with CDate where it is compared.
                    Dim P_FECHA_INGRESO = FECHA_INGRESO.Day.ToString _
                                          & "/" & FECHA_INGRESO.Month.ToString _
                                          & "/" & mPERIODO1.Ejercicio.ToString.Trim

                    Dim FECHA_INICIAL_QNAL As Date
                    Dim FECHA_FINAL_QNAL As Date
                    Dim ES_QNAL_VALIDO As Boolean = False

                    ' PA uses the period's own dates as the window and always qualifies.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then

                        FECHA_INICIAL_QNAL = mPERIODO1.FechaInicial
                        FECHA_FINAL_QNAL = mPERIODO1.FechaFinal
                        ES_QNAL_VALIDO = True

                    End If

                    ' IM and FM use the whole accumulation month, from day 1 to Dias_Mes. IM
                    ' qualifies only in the month's first period and FM only in its last. Any
                    ' other parameter value leaves ES_QNAL_VALIDO false, so no premium is
                    ' calculated.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then


                        FECHA_INICIAL_QNAL = "1/" & mPERIODO1.MesAcumula & "/" & mPERIODO1.Ejercicio
                        FECHA_FINAL_QNAL = mPERIODO1.Dias_Mes & "/" & mPERIODO1.MesAcumula & "/" & mPERIODO1.Ejercicio

                        If mPERIODO1.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then ES_QNAL_VALIDO = True
                        If mPERIODO1.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then ES_QNAL_VALIDO = True

                    End If

                    vNUM_MESES = mTRABAJADOR1.f_vaca
                    Dim vPORC_PRIMO_VACAC = mTRABAJADOR1.f_pvaca

                    ' Pays only if the worker entered before the window start and the anniversary
                    ' falls inside the window. For example, an entry on the 10th of March of an
                    ' earlier year, with a window covering March of the exercise year, qualifies.
                    ' If the test fails, concept 21 and EX21 keep their prior values, but EX21 is
                    ' still added to EXEN below.
                    If ES_QNAL_VALIDO = True And FECHA_INGRESO < FECHA_INICIAL_QNAL And FECHA_INICIAL_QNAL <= CDate(P_FECHA_INGRESO) And FECHA_FINAL_QNAL >= CDate(P_FECHA_INGRESO) Then


                        Dim NUM_ANIOS# = DateDiff(DateInterval.Day, FECHA_INGRESO, mPERIODO1.FechaInicial.AddMonths(-2)) / 365
                        NUM_ANIOS = Fix(NUM_ANIOS)
                        NUM_ANIOS += 1

                        ' With f_vaca = 12, SueldoDiario = 300 and f_pvaca = 25, the total is 12 *
                        ' 300 * 0.25 = 900, and Cap1 records the 12 days.
                        mCONCEPTOS("21").Total = vNUM_MESES * mTRABAJADOR1.SueldoDiario * (vPORC_PRIMO_VACAC / 100)
                        mCONCEPTOS("21").Cap1 = vNUM_MESES

                        ' For company 009, Cap3 keeps the yearly premium divided by 365. The total
                        ' is then rescaled by a day count measured up to this year's anniversary
                        ' and limited by whether the period has reached it.
                        If mTRABAJADOR1.ClaveCompania.Trim = "009" Then

                            mCONCEPTOS("21").Cap3 = mCONCEPTOS("21").Total / 365
                            Dim FECHA_ANIV As Date = New Date(mPERIODO1.Ejercicio, FECHA_INGRESO.Month, FECHA_INGRESO.Day)
                            Dim NUM_DIAS& = DateDiff(DateInterval.Day, New Date(2014, 1, 16), FECHA_ANIV)

                            Dim NUM_DIAS_CORTE% = NUM_DIAS And (mPERIODO1.FechaFinal >= FECHA_ANIV)

                            mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap3 * NUM_DIAS_CORTE
                        End If


                        Dim PVP As CLS_CONCEPTO

                        ' Same yearly-cap split as the proportional variant, except that the taxed
                        ' remainder is not added to PGR1 on this path.
                        If mCONCEPTOSANUALES1 IsNot Nothing Then

                            PVP = mCONCEPTOSANUALES1("EX21")

                            If mPERIODO1.IsAnioInicio = True Then
                                PRIMO_VACAC = NUM_SALARIOS_MINIMOS
                            Else
                                If NUM_SALARIOS_MINIMOS.ToString.Trim = PVP.AcumuladoAnual.ToString.Trim Then
                                    PRIMO_VACAC = ZERO
                                Else
                                    PRIMO_VACAC = NUM_SALARIOS_MINIMOS - PVP.AcumuladoAnual
                                End If
                            End If

                            If PRIMO_VACAC < 0 Then PRIMO_VACAC = ZERO

                            If PRIMO_VACAC > mCONCEPTOS("21").Total Then
                                mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento

                            Else

                                ' With no exemption left, a fixed 0.01 is recorded as exempt.
                                If PRIMO_VACAC > ZERO Then
                                    mCONCEPTOS("EX21").Total = PRIMO_VACAC
                                    mCONCEPTOS("21").Exento = PRIMO_VACAC
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento

                                ElseIf PRIMO_VACAC = ZERO Then

                                    mCONCEPTOS("EX21").Total = 0.01
                                    mCONCEPTOS("21").Exento = 0.01
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento

                                End If

                            End If
                        Else
                            ' Without annual data, the full cap applies to this period alone, and
                            ' the taxed difference goes to PGR1 through a local reference to that
                            ' concept.
                            If NUM_SALARIOS_MINIMOS > mCONCEPTOS("21").Total And mCONCEPTOS("21").Total >= ZERO Then
                                mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                Dim PGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
                                PGR1.Total += mCONCEPTOS("21").Total - NUM_SALARIOS_MINIMOS
                                mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento

                            Else

                                mCONCEPTOS("EX21").Total = NUM_SALARIOS_MINIMOS
                                mCONCEPTOS("21").Exento = NUM_SALARIOS_MINIMOS
                                mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento

                            End If

                        End If

                    End If

                    ' Adds EX21 to EXEN on every path that reaches here.
                    Dim XP21 As CLS_CONCEPTO = mCONCEPTOS("EXEN")
                    XP21.Total += mCONCEPTOS("EX21").Total

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured variant. The premium comes only from captured values, and the exemption follows the
    ''' same yearly-cap logic as the other variants.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mCONCEPTOSANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                    As Object
        Try

            With mCONCEPTOS
                With mTRABAJADOR

                    Dim mPERIODO1 = mPERIODO
                    Dim mTRABAJADOR1 = mTRABAJADOR
                    Dim mCONCEPTOSANUALES1 As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                    Dim NUM_SALARIOS_MINIMOS# = GetSalarioMinimo_(mTRABAJADOR1, mPERIODO1) * 15
                    Dim PRIMO_VACAC# = 0

                    ' Cap1 is a day count. In that case Cap2 is overwritten with the worker's
                    ' percentage before pricing. Without Cap1 the total is taken from Cap3. A
                    ' concept that is not captured keeps its existing total.
                    If mCONCEPTOS("21").Capturado = True Then
                        If mCONCEPTOS("21").Cap1 <> ZERO Then
                            mCONCEPTOS("21").Cap2 = mTRABAJADOR1.f_pvaca
                            mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap1 * mTRABAJADOR1.SueldoDiario * (mCONCEPTOS("21").Cap2 / 100)
                        Else
                            mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap3
                        End If
                    End If

                    Dim PVP As CLS_CONCEPTO

                    If mCONCEPTOSANUALES1 IsNot Nothing Then

                        PVP = mCONCEPTOSANUALES1("EX21")

                        ' First period of the year opens the whole cap; later periods open the cap
                        ' minus the EX21 accumulation, clamped at zero.
                        If mPERIODO1.IsAnioInicio = True Then
                            PRIMO_VACAC = NUM_SALARIOS_MINIMOS
                        Else
                            PRIMO_VACAC = NUM_SALARIOS_MINIMOS - PVP.AcumuladoAnual
                        End If

                        If PRIMO_VACAC < 0 Then PRIMO_VACAC = ZERO

                        ' Unlike the other variants, there is no 0.01 case here. With nothing left
                        ' open, EX21 is zero and the whole premium is added to PGR1 as taxed.
                        If PRIMO_VACAC > mCONCEPTOS("21").Total Then
                            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        Else
                            mCONCEPTOS("EX21").Total = PRIMO_VACAC
                            PVP = mCONCEPTOS("PGR1")
                            PVP.Total += mCONCEPTOS("21").Total - PRIMO_VACAC
                            mCONCEPTOS("21").Exento = PRIMO_VACAC
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        End If

                    Else
                        If NUM_SALARIOS_MINIMOS > mCONCEPTOS("21").Total And mCONCEPTOS("21").Total >= ZERO Then
                            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                            PVP = mCONCEPTOS("PGR1")
                            PVP.Total += mCONCEPTOS("21").Total - NUM_SALARIOS_MINIMOS
                            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        Else
                            mCONCEPTOS("EX21").Total = NUM_SALARIOS_MINIMOS
                            mCONCEPTOS("21").Exento = NUM_SALARIOS_MINIMOS
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        End If
                    End If

                    ' Adds the final EX21 amount to EXEN.
                    PVP = mCONCEPTOS("EXEN")
                    PVP.Total += mCONCEPTOS("EX21").Total

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium from a previous exercise: the captured Cap1 becomes the total, all of it is taxed,
    ''' and it is added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                          ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                          As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("21A").Capturado = True Then
                    mCONCEPTOS("21A").Total = mCONCEPTOS("21A").Cap1
                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("21A").Total
                mCONCEPTOS("21A").Exento = ZERO
                mCONCEPTOS("21A").Gravado = mCONCEPTOS("21A").Total - mCONCEPTOS("21A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero of Cap1, Cap2 and Cap3 becomes the total. If all three are zero, Total
    ''' keeps whatever it already held. The amount is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                      ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                      As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("22").Cap1 <> ZERO Then
                    mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap1
                Else
                    If mCONCEPTOS("22").Cap2 <> ZERO Then
                        mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap2
                    Else
                        If mCONCEPTOS("22").Cap3 <> ZERO Then
                            mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap3
                        End If
                    End If
                End If

                mCONCEPTOS("PGR1").Total += mCONCEPTOS("22").Total
                mCONCEPTOS("22").Exento = ZERO
                mCONCEPTOS("22").Gravado = mCONCEPTOS("22").Total - mCONCEPTOS("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the total. The amount is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                           ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                           As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("23").Capturado = True Then
                    mCONCEPTOS("23").Total = mCONCEPTOS("23").Cap1
                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("23").Total
                mCONCEPTOS("23").Exento = ZERO
                mCONCEPTOS("23").Gravado = mCONCEPTOS("23").Total - mCONCEPTOS("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Discount concept: a captured Cap1 is stored as a negative total, so 500 becomes -500.
    ''' Gravado mirrors that negative amount, and unlike the other concepts it is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                     As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("24").Capturado = True Then
                    mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap1 * -1
                End If

                mCONCEPTOS("24").Exento = ZERO
                mCONCEPTOS("24").Gravado = mCONCEPTOS("24").Total - mCONCEPTOS("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero rule as concept 22: Cap1, then Cap2, then Cap3. The result is fully
    ''' taxed and added to PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                          ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                          As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("25").Cap1 <> ZERO Then
                    mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap1
                Else
                    If mCONCEPTOS("25").Cap2 <> ZERO Then
                        mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap2
                    Else
                        If mCONCEPTOS("25").Cap3 <> ZERO Then
                            mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap3
                        End If
                    End If
                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("25").Total
                mCONCEPTOS("25").Exento = ZERO
                mCONCEPTOS("25").Gravado = mCONCEPTOS("25").Total - mCONCEPTOS("25").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates a captured amount by the days actually paid in the period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                          ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                          As Object
        Try
            With mCONCEPTOS

                With mPERIODO

                    Dim mPERIODO1 = mPERIODO
                    Dim mTRABAJADOR1 = mTRABAJADOR

                    ' Calendar length of the month that contains the period's start date.
                    Dim NUM_DIAS_MES% = Date.DaysInMonth(DateAndTime.Year(mPERIODO1.FechaInicial), DateAndTime.Month(mPERIODO1.FechaInicial))
                    ' Paid days are DVIG + DVAC + SEPD + DPEND minus DIASF + DIASP + DIASS, so
                    ' those day concepts must be computed before this method runs.
                    Dim NUM_DIAS_PAGADOS# = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total

                    NUM_DIAS_PAGADOS -= mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASP").Total + mCONCEPTOS("DIASS").Total

                    ' The divisor depends on the case: 30 for company 008, 15 for category C,
                    ' otherwise the month's length. For example, Cap1 = 3000 with 15 paid days in
                    ' a 30-day month gives 1500, while category C gives 3000 / 15 * 15 = 3000.
                    If mCONCEPTOS("27").Capturado = True Then
                        If mTRABAJADOR1.ClaveCompania.Trim = "008" Then
                            mCONCEPTOS("27").Total = mCONCEPTOS("27").Cap1 / 30 * NUM_DIAS_PAGADOS

                        ElseIf mTRABAJADOR1.CategoriaFactor.Trim = "C" Then
                            mCONCEPTOS("27").Total = mCONCEPTOS("27").Cap1 / 15 * NUM_DIAS_PAGADOS
                        Else
                            mCONCEPTOS("27").Total = mCONCEPTOS("27").Cap1 / NUM_DIAS_MES * NUM_DIAS_PAGADOS
                        End If
                    End If

                    ' Added to PGR1 as fully taxed, even when the concept is not captured and
                    ' keeps an earlier total.
                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("27").Total
                    mCONCEPTOS("27").Exento = ZERO
                    mCONCEPTOS("27").Gravado = mCONCEPTOS("27").Total - mCONCEPTOS("27").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the total. The amount is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                          ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                          As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("27B").Capturado = True Then
                    mCONCEPTOS("27B").Total = mCONCEPTOS("27B").Cap1
                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("27B").Total
                mCONCEPTOS("27B").Exento = ZERO
                mCONCEPTOS("27B").Gravado = mCONCEPTOS("27B").Total - mCONCEPTOS("27B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                  ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                   As Object
        Try
            With mCONCEPTOS

                Dim mPERIODO1 = mPERIODO


                ' Total is reset first, so a concept that is not captured contributes zero instead
                ' of an earlier value.
                mCONCEPTOS("27D").Total = ZERO
                If mCONCEPTOS("27D").Capturado = True Then
                    mCONCEPTOS("27D").Total = mCONCEPTOS("27D").Cap1
                End If

                mCONCEPTOS("PGR1").Total += mCONCEPTOS("27D").Total
                mCONCEPTOS("27D").Exento = ZERO
                mCONCEPTOS("27D").Gravado = mCONCEPTOS("27D").Total - mCONCEPTOS("27D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function


End Class
