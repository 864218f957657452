' Computes the perception concepts of a payroll run for CLS_PELDADOR. Each method reads a worker,
' a period and a collection of concepts keyed by string codes, then writes Total, Exento and
' Gravado on its concept. When Capturado is set, the values in Cap1 to Cap3 override the computed
' amount. For capped items, the exempt share is limited by a multiple of GetSalarioMinimo_; that
' share goes to an EX-prefixed concept and the excess is added to PGR1 or PGR2. Those accumulators
' are updated with +=, so running a method twice on one collection adds twice. Every method
' catches its own exceptions, shows them in a MessageBox and returns Nothing.
Imports Minetra_Logic
Imports System.Data


Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Works out an anniversary-based amount for concept 21 and splits it into exempt (EX21) and
    ''' taxable parts. It only computes when the frequency rule allows this period and the worker's
    ''' hire anniversary in the period's year falls inside the chosen date window.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' These start from the worker's own f_vaca and f_pvaca, and are replaced only if a
            ' matching row is found in dbTIPOSINTEGRACION.
            Dim _DIAS_VACA As Integer = 0
            Dim _PORCENT_PRIMAVACA As Integer = 0

            Dim mCollectionCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO

            Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' The exempt cap is 15 times the value from GetSalarioMinimo_; for example, 200 gives
            ' 3000.
            Dim mTopeExento As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_) * 15
            Dim mMaxExento As Double


            ' A FechaIngreso equal to the default Date value (midnight of 1/1/0001) counts as
            ' unset, so FechaAlta is used instead.
            Dim mFechaIngreso As Date = IIf(mTRABAJADOR_.FechaIngreso = #12:00:00 AM#, mTRABAJADOR_.FechaAlta, mTRABAJADOR_.FechaIngreso)

            ' A 29 February hire date is moved to 28 February when the period's year is not a leap
            ' year, so the anniversary string built next is a valid date.
            If mPERIODO_.IsBisiesto = False And mFechaIngreso.Day.ToString = "29" And mFechaIngreso.Month.ToString = "2" Then
                mFechaIngreso = mFechaIngreso.AddDays(-1)
            End If

            ' The anniversary is placed in the period's year as a day/month/year string and read
            ' back with CDate in the comparisons below.
            Dim mFechaAntes As String = mFechaIngreso.Day.ToString & "/" & mFechaIngreso.Month.ToString & "/" & mPERIODO_.Ejercicio.ToString.Trim
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            Dim mVef As Boolean = False


            ' With "PA" the window is the period itself and every period qualifies. With "IM" or
            ' "FM" the window is the whole MesAcumula month, but only the first ("IM") or last
            ' ("FM") period of that month qualifies. Any other value leaves mVef False, so nothing
            ' is computed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                mFechaInicial = mPERIODO_.FechaInicial
                mFechaFinal = mPERIODO_.FechaFinal
                mVef = True
            Else
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ' Dias_Mes is used as the last day, so the string is built from day 1 to the
                    ' month's final day in day/month/year order.
                    mFechaInicial = "1/" & CStr(mPERIODO_.MesAcumula) & "/" & CStr(mPERIODO_.Ejercicio)
                    mFechaFinal = CStr(mPERIODO_.Dias_Mes) & "/" & CStr(mPERIODO_.MesAcumula) & "/" & CStr(mPERIODO_.Ejercicio)
                    If mPERIODO_.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then mVef = True
                    If mPERIODO_.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then mVef = True
                End If
            End If

            _DIAS_VACA = mTRABAJADOR_.f_vaca
            _PORCENT_PRIMAVACA = mTRABAJADOR_.f_pvaca


            ' The worker must have been hired before the window starts, and the anniversary must
            ' fall on or between the window's first and last dates. Example: hired 15/3/2018, "PA"
            ' period 11/3/2024 to 24/3/2024, anniversary 15/3/2024, so the amount is computed.
            If mVef = True And mFechaIngreso < mFechaInicial And mFechaInicial <= CDate(mFechaAntes) And CDate(mFechaFinal) >= CDate(mFechaAntes) Then
                ' Here mMaxExento holds years of service, counted up to two months before the
                ' period start. For the example: 15/3/2018 to 11/1/2024 is 2128 days, /365 = 5.83,
                ' truncated to 5, plus 1 = 6.
                mMaxExento = DateDiff(DateInterval.Day, mFechaIngreso, mPERIODO_.FechaInicial.AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365

                mMaxExento = Decimal.Truncate(CDec(mMaxExento))
                mMaxExento += 1

                ' The years of service are matched as text against the antiguedad column; a Double
                ' of 6 becomes "6". When no row matches, the worker's own defaults are kept.
                Dim mRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(mMaxExento) & "'")
                If mRows.Length > 0 Then
                    _DIAS_VACA = mRows(0)("dias_vacaciones")
                    _PORCENT_PRIMAVACA = mRows(0)("porcentaje_prima")
                End If

                ' Days times daily salary times percentage; for example, 12 days at 400 with 25
                ' gives 1200.
                mCollectionCONCEPTOS.Item("21").Total = (_DIAS_VACA * mTRABAJADOR_.SueldoDiario) * (_PORCENT_PRIMAVACA / 100)


                ' With annual accumulations available, the cap is reduced by what EX21 already
                ' accumulated this year. At the start of the year the full cap applies.
                If Not (mCONCEPTOSANUALES_ Is Nothing) Then
                    Dim mCONCEP As CLS_CONCEPTO = mCONCEPTOSANUALES_.Item("EX21")

                    Dim mExento As Double

                    If mPERIODO_.IsAnioInicio = True Then
                        mExento = mTopeExento
                    Else
                        ' The cap and the accumulation are compared as trimmed strings; when they
                        ' match, the remaining exempt amount is zero.
                        If mTopeExento.ToString.Trim = mCONCEP.AcumuladoAnual.ToString.Trim Then
                            mExento = 0
                        Else
                            mExento = mTopeExento - mCONCEP.AcumuladoAnual
                        End If
                    End If

                    ' The remainder is clamped at zero, so an accumulation above the cap cannot
                    ' make the exempt part negative.
                    If mExento < 0 Then mExento = 0

                    ' A remainder larger than the total makes the whole amount exempt. A positive
                    ' remainder no larger than the total becomes the exempt part. A zero remainder
                    ' still books 0.01 as exempt. PGR1 is not touched on this path.
                    If mExento > mCollectionCONCEPTOS.Item("21").Total Then
                        mCollectionCONCEPTOS.Item("EX21").Total = mCollectionCONCEPTOS.Item("21").Total
                        mCollectionCONCEPTOS.Item("21").Exento = mCollectionCONCEPTOS.Item("21").Total
                        mCollectionCONCEPTOS.Item("21").Gravado = mCollectionCONCEPTOS.Item("21").Total - mCollectionCONCEPTOS.Item("21").Exento

                    ElseIf mExento > 0 Then

                        mCollectionCONCEPTOS.Item("EX21").Total = mExento
                        mCollectionCONCEPTOS.Item("21").Exento = mExento
                        mCollectionCONCEPTOS.Item("21").Gravado = mCollectionCONCEPTOS.Item("21").Total - mCollectionCONCEPTOS.Item("21").Exento

                    ElseIf mExento = 0 Then
                        mCollectionCONCEPTOS.Item("EX21").Total = 0.01
                        mCollectionCONCEPTOS.Item("21").Exento = 0.01
                        mCollectionCONCEPTOS.Item("21").Gravado = mCollectionCONCEPTOS.Item("21").Total - mCollectionCONCEPTOS.Item("21").Exento
                    End If

                Else

                    ' Without annual data, the full 15x cap applies. Example: total 3500 against a
                    ' cap of 3000 gives 3000 exempt and 500 taxable, and the 500 is added to PGR1.
                    If mCollectionCONCEPTOS.Item("21").Total > mTopeExento And mCollectionCONCEPTOS.Item("21").Total > 0 Then

                        mCollectionCONCEPTOS.Item("EX21").Total = mTopeExento

                        mCollectionCONCEPTOS.Item("PGR1").Total += (mCollectionCONCEPTOS.Item("21").Total - mTopeExento)

                        mCollectionCONCEPTOS.Item("21").Exento = mTopeExento
                        mCollectionCONCEPTOS.Item("21").Gravado = mCollectionCONCEPTOS.Item("21").Total - mCollectionCONCEPTOS.Item("21").Exento
                    Else

                        mCollectionCONCEPTOS.Item("EX21").Total = mCollectionCONCEPTOS.Item("21").Total
                        mCollectionCONCEPTOS.Item("21").Exento = mCollectionCONCEPTOS.Item("21").Total
                        mCollectionCONCEPTOS.Item("21").Gravado = mCollectionCONCEPTOS.Item("21").Total - mCollectionCONCEPTOS.Item("21").Exento

                    End If

                End If
            End If

            ' This runs even when nothing was computed above, so whatever EX21 already holds is
            ' added to EXEN.
            mCollectionCONCEPTOS.Item("EXEN").Total += mCollectionCONCEPTOS.Item("EX21").Total

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
        Exit Function
    End Function


    ''' <summary>
    ''' Computes concept 21A only from captured values; the whole amount is taxable and is added to
    ''' PGR1.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO

            With mCONCEPTOS_
                ' When Cap1 and Cap2 are both nonzero, they act as days and percentage (6 days at
                ' 300 with 25 gives 450). Otherwise a nonzero Cap3 is taken as a fixed amount.
                ' With none of these, Total keeps its previous value.
                If .Item("21A").Capturado = True Then
                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = (.Item("21A").Cap1) * (mTRABAJADOR_.SueldoDiario) * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                ' The addition to PGR1 happens even when the concept is not captured, using
                ' whatever Total it already holds.
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With


            Exit Function


        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 22 from captures, or, on the first period of a month, from an incentive
    ''' spread over the days of the previous and current periods. It is limited to positions whose
    ''' key starts with one of the listed prefixes.
    ''' </summary>
    Public Overridable Function p_22_PremioProduccion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("22")

            ' The first nonzero of Cap1, Cap2 and Cap3 becomes the total; all three zero gives 0.
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' Every period other than the first of the month sets the concept to zero.
                If mPERIODO_.IsMesInicio = True Then

                    ' The previous period is found by subtracting 1 from the period key read as an
                    ' integer. A key that does not convert throws and ends in the Catch block.
                    Dim mDIAS_PA As Integer = CLS_TRABAJADORc.GetDiasPeriodoAnterior(mTRABAJADOR_.Clave, mPERIODO_.TipoNomina, CInt(mPERIODO_.Clave.Trim) - 1, mPERIODO_.Ejercicio) 'DIAS DEL PERIODO ANTERIOR

                    If mDIAS_PA > 0 Then
                        Dim mDIAS As Integer = 0
                        mDIAS = mDIAS_PA + mPERIODO_.Dias

                        ' The fixed 500 is divided over the combined days; for example, 7 + 7 days
                        ' gives 35.714 per unit.
                        Dim mINCENTIVO As Double = 500 / mDIAS

                        ' DNETO is the previous period's stored value plus the current run's DNETO
                        ' total. Continuing the example, 12 units give 428.57.
                        Dim mDNETO As Double = CLS_TRABAJADORc.GetConceptoConsulta(mTRABAJADOR_.Clave.Trim, "DNETO", "PAN", CInt(mPERIODO_.Clave.Trim) - 1, mPERIODO_.Ejercicio)
                        mDNETO += mCONCEPTOS_("DNETO").Total

                        Dim mTOTAL As Double = mINCENTIVO * (CDbl(mDNETO))

                        ' Only the first four characters of ClavePuesto are compared, and only
                        ' against these five codes.
                        If Mid(mTRABAJADOR_.ClavePuesto, 1, 4) = "0204" Or _
                           Mid(mTRABAJADOR_.ClavePuesto, 1, 4) = "0319" Or _
                           Mid(mTRABAJADOR_.ClavePuesto, 1, 4) = "1102" Or _
                           Mid(mTRABAJADOR_.ClavePuesto, 1, 4) = "1103" Or _
                           Mid(mTRABAJADOR_.ClavePuesto, 1, 4) = "1104" Then
                            ' The month's accumulated amount for 22 is subtracted so earlier
                            ' payments in the same month are not counted twice.
                            mCONCEPTOS_("22").Total = mTOTAL - mANUALES("22").AcumuladoMensual

                        Else
                            mCONCEPTOS_("22").Total = 0
                        End If

                    Else

                        mCONCEPTOS_("22").Total = 0

                    End If
                Else

                    mCONCEPTOS_("22").Total = 0

                End If

            End If

            ' Exento and Gravado are set on the item fetched at the start, and the whole amount is
            ' taxable.
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento


        Catch ex As Exception
            MessageBox.Show("p_22_PremioProduccion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 27 from the first nonzero capture. When it is not captured, the existing Total
    ''' is kept. The whole amount is taxable.
    ''' </summary>
    Public Function p_27_Intereses(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("27")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_Intereses : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 29 the same way as concept 27: first nonzero capture, otherwise the existing
    ''' Total, and all of it taxable.
    ''' </summary>
    Public Function p_29_OtrasPercep(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("29")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OtrasPercep : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 and splits it between EX30 (exempt) and PGR2 (taxable excess), using a
    ''' cap of 30 times the value from GetSalarioMinimo_, less what EX30 already accumulated this
    ''' year.
    ''' </summary>
    Public Function p_30_Aguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS("30").Capturado = True Then
                ' Cap1 is a number of days multiplied by the daily salary, and Cap2 is a direct
                ' amount.
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = (mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If

            Else
                ' Without a capture, Cap1 is still used as days, so it must already hold the day
                ' count.
                mCONCEPTOS("30").Total = (mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario)
            End If

            ' Example: a minimum of 200 gives 6000, and an annual EX30 of 1000 leaves 5000. The
            ' result is clamped at zero.
            Dim mTopeExento As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            mTopeExento -= mANUALES("EX30").AcumuladoAnual
            mTopeExento = IIf(mTopeExento < 0, 0, mTopeExento)


            ' A total of 9000 against a remaining cap of 5000 gives 5000 exempt, and the 4000
            ' excess is added to PGR2.
            If mCONCEPTOS("30").Total > mTopeExento Then
                mCONCEPTOS("EX30").Total = mTopeExento
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)

                mCONCEPTOS("30").Exento = mTopeExento
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else

                ' Within the cap everything is exempt, and PGR2 receives an addition of zero.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 in proportion to the days from the year start (or hire date) to
    ''' FechaBaja, less counted absences, then applies the same EX30/PGR2 split as p_30_Aguinaldo.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                     ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim _DIAS_LABORADOS As Integer = 0


            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPERIODO_ As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO

            If mCONCEPTOS_("30").Capturado = True Then ''MODIFICADO
                ' Unlike p_30_Aguinaldo, Cap1 here is taken as an amount, not as days.
                If mCONCEPTOS_("30").Cap1 <> 0 Then
                    mCONCEPTOS_("30").Total = mCONCEPTOS_("30").Cap1
                ElseIf mCONCEPTOS_("30").Cap2 <> 0 Then
                    mCONCEPTOS_("30").Total = mCONCEPTOS_("30").Cap2
                Else
                    mCONCEPTOS_("30").Total = 0
                End If

            Else
                Dim mFecha01EnIngreso As Date

                ' Counting starts on 1 January of the leave date's year, or on the hire date if
                ' that is later. The 01/01 string parses the same whichever date order the culture
                ' uses.
                mFecha01EnIngreso = CDate("01/01/" & mTRABAJADOR_.FechaBaja.Year.ToString)

                If mTRABAJADOR_.FechaIngreso >= mFecha01EnIngreso Then

                    mFecha01EnIngreso = mTRABAJADOR_.FechaIngreso

                End If

                Dim mAUSENTISMOS As System.Data.DataTable
                Dim Filtro As String

                ' When GetAusentismos returns Nothing, n_faltas stays at its default of zero.
                mAUSENTISMOS = mTRABAJADOR_.GetAusentismos
                Dim n_faltas As Integer

                If Not mAUSENTISMOS Is Nothing Then

                    ' DataTable filter expressions read #-delimited dates in month/day/year order,
                    ' which is why the date is formatted MM/dd/yyyy. Only absence types F, P, X
                    ' and S within the range are counted.
                    Filtro = "(fecha_ausentismo>=#" & Format(mFecha01EnIngreso, "MM/dd/yyyy") & "#)" & _
                                 " AND (fecha_ausentismo<=#" & Format(mTRABAJADOR_.FechaBaja, "MM/dd/yyyy") & "#)" & _
                                 " AND (tipo_ausentismo IN ('F','P','X','S'))"

                    Dim mROWS() As DataRow = mAUSENTISMOS.Select(Filtro)
                    n_faltas = mROWS.Length

                End If

                ' DateDiff excludes the start day, so one day is added back below. Example:
                ' 1/1/2024 to 30/6/2024 is 181, plus 1 = 182, minus 2 absences = 180.
                Dim mDias As Integer = DateDiff(DateInterval.Day, mFecha01EnIngreso, mTRABAJADOR_.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

                ' Absences are subtracted before the date check below, which then either adds one
                ' day or replaces the result with zero.
                mDias = mDias - n_faltas

                If mTRABAJADOR_.FechaBaja >= mFecha01EnIngreso Then
                    mDias = mDias + 1
                Else
                    mDias = 0
                End If


                ' PrestacionAguinaldo is spread evenly over 365 days. Example: 15/365 times 180
                ' days is 7.397 days, and at a daily salary of 400 that is 2958.90.
                Dim mFACTOR_DIAS_ANO As Double = mTRABAJADOR_.PrestacionAguinaldo / 365
                _DIAS_LABORADOS = mDias

                Dim mIMPORTE_AGUINALDO_TRABAJADOR As Double

                mIMPORTE_AGUINALDO_TRABAJADOR = mFACTOR_DIAS_ANO * _DIAS_LABORADOS * mTRABAJADOR_.SueldoDiario

                ' Cap1 keeps the proportional number of days so it can be shown next to the
                ' amount.
                mCONCEPTOS_("30").Cap1 = mFACTOR_DIAS_ANO * _DIAS_LABORADOS
                mCONCEPTOS_("30").Total = mIMPORTE_AGUINALDO_TRABAJADOR


            End If

            ' The same cap rule as p_30_Aguinaldo: 30 times the minimum, less the annual EX30,
            ' clamped at zero.
            Dim mTopeExento As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            mTopeExento -= mANUALES("EX30").AcumuladoAnual
            mTopeExento = IIf(mTopeExento < 0, 0, mTopeExento)


            If mCONCEPTOS_("30").Total > mTopeExento Then
                mCONCEPTOS_("EX30").Total = mTopeExento
                mCONCEPTOS_("PGR2").Total += (mCONCEPTOS_("30").Total - mCONCEPTOS_("EX30").Total)

                mCONCEPTOS_("30").Exento = mTopeExento
                mCONCEPTOS_("30").Gravado = mCONCEPTOS_("30").Total - mCONCEPTOS_("30").Exento
            Else

                mCONCEPTOS_("EX30").Total = mCONCEPTOS_("30").Total
                mCONCEPTOS_("PGR2").Total += (mCONCEPTOS_("30").Total - mCONCEPTOS_("EX30").Total)
                mCONCEPTOS_("30").Exento = mCONCEPTOS_("30").Total
                mCONCEPTOS_("30").Gravado = mCONCEPTOS_("30").Total - mCONCEPTOS_("30").Exento

            End If


            Exit Function

        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 31 from captures and splits it into EX31 and a PGR2 excess, against a cap
    ''' of 15 times the minimum.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO

            With mCONCEPTOS_
                If .Item("31").Capturado = True Then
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

                Dim mTopeExento As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_) * 15

                ' The annual EX31 Total (not AcumuladoAnual) is subtracted, and there is no clamp.
                ' If it exceeds the cap, the cap becomes negative, the first branch is taken, and
                ' the taxable part is larger than the total.
                mTopeExento -= mCONCEPTOSANUALES_("EX31").Total

                ' Example: a minimum of 200 gives a 3000 cap. Less an annual 1000 that leaves
                ' 2000, so a total of 2500 gives 2000 exempt and 500 added to PGR2.
                If .Item("31").Total > mTopeExento Then
                    .Item("EX31").Total = mTopeExento
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = mTopeExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else

                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 31A from captures; all of it is taxable and added to PGR2.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mCONCEPTOS_
                If .Item("31A").Capturado = True Then
                    ' A nonzero Cap3 is a fixed amount. Otherwise Cap1 times Cap2 is used; for
                    ' example, 10 times 250 gives 2500.
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If

                End If
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 31B from the first nonzero capture without checking Capturado. If all three are
    ''' zero, the existing Total is kept. The whole amount is taxable and added to PGR1.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mCONCEPTOS_
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If


                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32 from captures or from the settlement record. It sets only Total and
    ''' Cap1, not Exento or Gravado.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try

            With mCONCEPTOS("32")

                If .Capturado = True Then
                    ' Cap1 is days multiplied by the daily salary; Cap2 and Cap3 are direct
                    ' amounts.
                    If .Cap1 <> 0 Then
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    ' Settlement fields are checked in a fixed order: AntiguedadMonto,
                    ' IndemnizacionMeses, IndeminizacionDias, then AntiguedadDias. The first
                    ' nonzero one decides. If all are zero, Total and Cap1 are left unchanged.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A direct amount is converted back into days by dividing it by the daily
                        ' salary, so Cap1 always holds days.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each; for example, 3 months gives 90 days, and
                        ' at 400 that is 36000.
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = (mFINIQUITO.IndeminizacionDias) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = (mFINIQUITO.AntiguedadDias) * mTRABAJADOR.SueldoDiario
                    End If

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A from captures or from the settlement's AntiguedadDias and the worker's
    ''' Antiguedad. It sets only Total and Cap1.
    ''' </summary>
    Public Function p_32A_Gratificacion20(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try

            With mCONCEPTOS("32A")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If


                Else
                    ' Dividing by 365 and multiplying by 365 cancel out, so Cap1 equals
                    ' AntiguedadDias times Antiguedad; for example, 20 times 5.5 gives 110 days.
                    mCONCEPTOS("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)

                    ' The total is those days times the daily salary; 110 days at 400 gives 44000.
                    mCONCEPTOS("32A").Total = (mTRABAJADOR.SueldoDiario) * ((mFINIQUITO.AntiguedadDias / 365)) * (mTRABAJADOR.Antiguedad * 365)
                End If


            End With


        Catch ex As Exception
            MessageBox.Show("p_32A_Gratificacion20 : " & ex.Message)
        End Try
    End Function
#End Region

End Class
