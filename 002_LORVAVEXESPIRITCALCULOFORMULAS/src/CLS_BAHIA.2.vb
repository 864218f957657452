' Fills in the Total, Exento and Gravado of earning concepts held in a CLS_COLLECTION_CONCEPTOS,
' each keyed by a code such as "08", "17" or "19", from the worker's SueldoDiario and the captured
' values Cap1 and Cap2. Most functions handle one concept on its own and set Gravado as Total
' minus Exento as their last step, so Exento must be final before that line. p_10_HORAS_EXTRAS_
' differs: it merges overtime records by week and passes each week through the private SUB_
' helpers. Those helpers return a pay amount, an exempt part, a taxed part and a running exempt
' sum, which the caller carries from one call to the next in a single accumulator. Exempt amounts
' are also written to companion concepts prefixed "EX", and some are summed into "EXEN". Every
' function catches its own exceptions and shows them in a MessageBox without rethrowing, so a
' failure can leave concepts partly updated.
Imports LORVAVEX.ESPIRIT
Imports System.Math
Partial Public Class CLS_BAHIA
    Implements I_FORMULARIO

#Region "FUNCIONES DE PERCEPCION"


#Region "FUNCION P_08_DESPENSA"
    ''' <summary>
    ''' Prices the Cap1 units at double the daily wage and adds Cap2. For example, Cap1 = 2,
    ''' SueldoDiario = 300 and Cap2 = 50 give 2 × 600 + 50 = 1250, all of it taxed.
    ''' </summary>
    Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' When the concept is not captured, Total keeps whatever it held on entry, and the
                ' exempt/taxed split below is still applied to that value.
                If .Item("08").Capturado Then
                    .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + .Item("08").Cap2

                End If

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function


#End Region
#Region "  FUNCION P_10_HORAS_EXTRA_DOBLES_01_ "
    ''' <summary>
    ''' Works through the period's overtime records in two passes. The first pass merges the records
    ''' week by week. The second splits each week's current overtime hours into double and triple
    ''' hours and prices them together with worked holidays and rest days, using one exempt
    ''' accumulator shared by all three kinds.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no records nothing is reset, so every concept keeps its prior values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Dim mTiempoExtra As CLS_TIEMPoEXTRA

        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Only these three Totals are cleared. The Cap1 of 10 and 11, the Exento of 10, and
            ' the fields of 17, 18, EX17, EX18 and EXEN are added to below, on top of whatever
            ' they hold on entry.
            mCON("10").Total = 0
            mCON("EX10").Total = 0
            mCON("11").Total = 0
            ' Running exempt sum, carried across weeks and across the double-hour, holiday and
            ' rest-day helpers. Each helper receives it as AcumEx and returns the updated sum in
            ' element 3.
            Dim mAcumExentosDobles As Double = 0
            ' Holds the previous record's week. It starts at 0, so a first record with a nonzero
            ' Semana opens a new group.
            Dim mSemanaIz As Integer
            Dim mAcumTiempoExtraTrunca As New CLS_TIEMPoEXTRA_COLLECTION
            Dim mTiempoExtraTrunca As CLS_TIEMPoEXTRA
            ' Merging only joins consecutive records. A week that reappears after a different week
            ' opens a fresh group object keyed by the same week string instead of rejoining the
            ' earlier group.
            For Each mTiempoExtra In mCONCEPTOSHrs
                If mTiempoExtra.Semana <> mSemanaIz Then
                    mTiempoExtraTrunca = New CLS_TIEMPoEXTRA
                    mTiempoExtraTrunca.ClaveConcepto = mTiempoExtra.Semana.ToString
                Else
                    ' Same week as the previous record, so the group built for it is fetched by
                    ' its week key and the sums continue into it.
                    mTiempoExtraTrunca = mAcumTiempoExtraTrunca(mTiempoExtra.Semana.ToString)
                End If

                ' Of these sums, only HorasExtraActuales, FestivoActual and DescansoActuales are
                ' priced in the second loop.
                With mTiempoExtraTrunca
                    .DescansoActuales += mTiempoExtra.DescansoActuales
                    .DescansoAnteriores += mTiempoExtra.DescansoAnteriores
                    .DescansoTotal += mTiempoExtra.DescansoTotal
                    .FestivoActual += mTiempoExtra.FestivoActual
                    .FestivoAnteriores += mTiempoExtra.FestivoAnteriores
                    .FestivoTotal += mTiempoExtra.FestivoTotal
                    .HorasExtraActuales += mTiempoExtra.HorasExtraActuales
                    .HorasExtraAnteriores += mTiempoExtra.HorasExtraAnteriores
                    .HorasExtraTotales += mTiempoExtra.HorasExtraTotales
                End With
                ' ClavePeriodo and Semana end up taken from the last record merged into the group.
                mTiempoExtraTrunca.ClavePeriodo = mTiempoExtra.ClavePeriodo
                mTiempoExtraTrunca.Semana = mTiempoExtra.Semana
                ' Add runs after every record, including records that merged into an already added
                ' group.
                mAcumTiempoExtraTrunca.Add(mTiempoExtraTrunca)
                mSemanaIz = mTiempoExtra.Semana
            Next

            For Each mTiempoExtra In mAcumTiempoExtraTrunca
                ' With mMaxExentos at 1, the weekly threshold is 9 hours, and the helpers' cap
                ' factor nExentos is 1.
                Dim mMaxExentos As Double = 1
                Dim mExentosSemanal As Integer = 9.0 * mMaxExentos
                With mTiempoExtra
                    ' The first 9 current hours of the week count as double and the rest as
                    ' triple. For example, 12 HorasExtraActuales give 9 double and 3 triple; 6
                    ' give 6 double and 0 triple.
                    .HorasExtraDobles += IIf(mTiempoExtra.HorasExtraActuales >= mExentosSemanal, mExentosSemanal, mTiempoExtra.HorasExtraActuales)
                    .HorasExtraTriples += IIf(mTiempoExtra.HorasExtraActuales >= mExentosSemanal, mTiempoExtra.HorasExtraActuales - mExentosSemanal, 0)
                End With
                ' All pricing and posting for the week below runs only when IsSemanaTrunca is
                ' false.
                If Not mTiempoExtraTrunca.IsSemanaTrunca Then
                    ' In the returned array, element 0 is the double-hour pay, element 1 the
                    ' exempt part and element 3 the running exempt sum. 0 is passed as
                    ' MontoAnterior.
                    Dim mDatos_He() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTiempoExtra.HorasExtraDobles, 0, mMaxExentos, mAcumExentosDobles)

                    With mCON("10")
                        ' Cap1 sums the priced double hours over all weeks, so the concept shows
                        ' the total hours next to the total pay.
                        .Cap1 += mTiempoExtra.HorasExtraDobles
                        .Total += mDatos_He(0)
                    End With

                    With mCON("EX10")
                        .Total += mDatos_He(1)
                    End With

                    With mCON("10")
                        .Exento += mDatos_He(1)
                    End With
                    ' Gravado is recomputed after each week from the running Total and Exento, so
                    ' it stays consistent with both sums.
                    mCON("10").Gravado = mCON("10").Total - mCON("10").Exento
                    ' A helper given zero hours or days returns all zeros, and Max then keeps the
                    ' earlier sum instead of resetting it to 0. Otherwise element 3 already
                    ' includes AcumEx, so it is simply taken.
                    mAcumExentosDobles = Max(mAcumExentosDobles, mDatos_He(3))


                    ' Triple hours are fully taxed: only element 0 of the result is used, and
                    ' Exento of 11 is forced to 0.
                    Dim mDatos_HeT() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTiempoExtra.HorasExtraTriples)

                    With mCON("11")
                        .Cap1 += mTiempoExtra.HorasExtraTriples
                        .Total += mDatos_HeT(0)
                    End With
                    mCON("11").Exento = 0
                    mCON("11").Gravado = mCON("11").Total - mCON("11").Exento

                    '************  FESTIVOSS *****************
                    Dim mDatosfe() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTiempoExtra.FestivoActual, 0, mMaxExentos, mAcumExentosDobles)
                    ' SUB_FESTIVO_ ignores the mMaxExentos passed in and derives its own cap from
                    ' the day count, while still sharing the same accumulator.
                    With mCON("17")
                        .Cap1 += mTiempoExtra.FestivoActual
                        .Total += mDatosfe(0)
                    End With
                    ' EX17 and EX18 receive only the exempt parts, and EXEN picks them up at the
                    ' end of this function.
                    With mCON("EX17")
                        .Total += mDatosfe(1)
                    End With
                    With mCON("17")
                        .Exento += mDatosfe(1)
                    End With
                    mCON("17").Gravado = mCON("17").Total - mCON("17").Exento
                    mAcumExentosDobles = Max(mAcumExentosDobles, mDatosfe(3))

                    '*********** DESCANSOSS *************
                    Dim mDatost() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTiempoExtra.DescansoActuales, 0, mMaxExentos, mAcumExentosDobles)
                    ' Rest days are capped at 5 minimum wages times mMaxExentos against the shared
                    ' accumulator. Exempt amounts already taken this period by double hours and
                    ' holidays therefore reduce what rest days can exempt.
                    With mCON("18")
                        .Cap1 += mTiempoExtra.DescansoActuales
                        .Total += mDatost(0)
                    End With
                    With mCON("EX18")
                        .Total += mDatost(1)
                    End With
                    With mCON("18")
                        .Exento += mDatost(1)
                    End With
                    mCON("18").Gravado = mCON("18").Total - mCON("18").Exento
                    mAcumExentosDobles = Max(mAcumExentosDobles, mDatost(3))

                End If
            Next

            ' EXEN receives the full EX10, EX17 and EX18 totals, including any values EX17 and
            ' EX18 held before this call.
            With mCON("EXEN")
                .Total += mCON("EX10").Total
            End With
            With mCON("EXEN")
                .Total += mCON("EX17").Total
            End With
            With mCON("EXEN")
                .Total += mCON("EX18").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns a 4-element array whose elements 0 and 2 hold the triple-hour pay, SueldoDiario / 8
    ''' × 3 per hour. For example, SueldoDiario 400 and 3 hours give 50 × 3 × 3 = 450. With zero or
    ''' negative hours every element stays 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mDatos(3) As Double
        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    mDatos(0) = ((.SueldoDiario / 8) * 3) * Horas
                    mDatos(2) = mDatos(0)
                    mDatos(2) = mDatos(0)

                End If
            End With
            ' After an exception, control falls past the Catch to the end of the function, which
            ' then returns Nothing.
            Return mDatos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices Horas at double the hourly rate (SueldoDiario / 8 × 2). Element 0 holds the pay,
    ''' element 1 the exempt part, element 2 the taxed part, and element 3 the running exempt sum
    ''' including AcumEx. With zero or negative hours every element stays 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim mDatos(4) As Double
        Try
            With mTRABAJADOR
                Dim mPe As CLS_PERIODO = mPERIODO
                If Horas > 0 Then
                    Dim mSalMin_ As Double = GetSalarioMinimo_(mTRABAJADOR, mPe)
                    ' The cap is 5 minimum wages per unit of nExentos. With nExentos 1 and a
                    ' minimum wage of 200, it is 1000.
                    Dim mSalTope As Double = mSalMin_ * 5 * nExentos
                    mDatos(0) = ((.SueldoDiario / 8) * 2) * Horas
                    ' For a worker earning no more than the minimum wage, the whole pay is exempt
                    ' before the cumulative cap check below.
                    If .SueldoDiario <= mSalMin_ Then
                        mDatos(1) = mDatos(0)
                        mDatos(3) = mDatos(0)
                    Else
                        ' Otherwise half the pay is exempt, up to the cap. For example,
                        ' SueldoDiario 400 and 9 hours give pay of 900; half is 450, which is at
                        ' most 1000, so 450 is exempt and 450 taxed.
                        If mDatos(0) / 2 <= mSalTope Then
                            mDatos(1) = mDatos(0) / 2
                            mDatos(2) = mDatos(0) / 2
                            mDatos(3) = mDatos(0) / 2
                        Else
                            mDatos(1) = mSalTope
                            mDatos(2) = mDatos(0) - mSalTope
                            mDatos(3) = mSalTope
                        End If
                    End If
                    ' Applies the cap to the running sum. If earlier weeks left AcumEx at 900,
                    ' then 900 + 450 > 1000, so only 100 is exempt and element 3 becomes 1000.
                    ' Once AcumEx reaches the cap, the exempt part is 0. Element 2 is not
                    ' recomputed here.
                    If AcumEx + mDatos(3) > mSalTope Then
                        mDatos(1) = mSalTope - AcumEx
                        If mDatos(1) < 0 Then mDatos(1) = 0
                        mDatos(3) = mSalTope
                    Else
                        mDatos(3) = AcumEx + mDatos(3)
                    End If
                End If
            End With

            Return mDatos

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same split as SUB_HORAS_EXTRAS_DOBLES_P_, but for whole days at double the daily
    ''' wage, and takes nExentos as a Double without rounding.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim mDatos(4) As Double
        Try
            With mTRABAJADOR
                Dim mPe As CLS_PERIODO = mPERIODO
                If Dias > 0 Then
                    Dim mSalMin_ As Double = GetSalarioMinimo_(mTRABAJADOR, mPe)
                    Dim mSalTope As Double = mSalMin_ * 5 * nExentos
                    ' For example, 1 day at SueldoDiario 400 pays 800, and half of it, 400, is
                    ' exempt when the cap and the accumulator allow.
                    mDatos(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= mSalMin_ Then
                        mDatos(1) = mDatos(0)
                        mDatos(3) = mDatos(0)
                    Else
                        If mDatos(0) / 2 <= mSalTope Then
                            mDatos(1) = mDatos(0) / 2
                            mDatos(2) = mDatos(0) / 2
                            mDatos(3) = mDatos(0) / 2
                        Else
                            mDatos(1) = mSalTope
                            mDatos(2) = mDatos(0) - mSalTope
                            mDatos(3) = mSalTope
                        End If
                    End If
                    If AcumEx + mDatos(3) > mSalTope Then
                        mDatos(1) = mSalTope - AcumEx
                        If mDatos(1) < 0 Then mDatos(1) = 0
                        mDatos(3) = mSalTope
                    Else
                        mDatos(3) = AcumEx + mDatos(3)
                    End If
                End If
            End With

            Return mDatos

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Holiday version of the same split; here the cap comes from the number of days instead of the
    ''' nExentos argument.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim mDatos(4) As Double
        Try
            With mTRABAJADOR
                Dim mPe As CLS_PERIODO = mPERIODO
                If Dias > 0 Then
                    Dim mSalMin_ As Double = GetSalarioMinimo_(mTRABAJADOR, mPe)
                    ' Rounds Dias up to a whole count: 1.5 days give 2 and 2 days give 2, so the
                    ' cap is 5 minimum wages per started day. With a minimum wage of 200 and 2
                    ' days, that is 2000.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    Dim mSalTope As Double = mSalMin_ * 5 * nExentos
                    mDatos(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= mSalMin_ Then
                        mDatos(1) = mDatos(0)
                        mDatos(3) = mDatos(0)
                    Else
                        If mDatos(0) / 2 <= mSalTope Then
                            mDatos(1) = mDatos(0) / 2
                            mDatos(2) = mDatos(0) / 2
                            mDatos(3) = mDatos(0) / 2
                        Else
                            mDatos(1) = mSalTope
                            mDatos(2) = mDatos(0) - mSalTope
                            mDatos(3) = mSalTope
                        End If
                    End If
                    If AcumEx + mDatos(3) > mSalTope Then
                        mDatos(1) = mSalTope - AcumEx
                        If mDatos(1) < 0 Then mDatos(1) = 0
                        mDatos(3) = mSalTope
                    Else
                        mDatos(3) = AcumEx + mDatos(3)
                    End If
                End If
            End With

            Return mDatos

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

#End Region
#Region "FUNCION P_10A_HorasDobles"
    ''' <summary>
    ''' Takes the captured Cap1 directly as the amount, fully taxed. When the concept is not
    ''' captured, Total keeps its entry value.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1

                End If

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCION P_12_ANTICIPO_SUELDO_"

    ''' <summary>
    ''' Total is Cap1 days at SueldoDiario plus Cap2. For example, Cap1 2, SueldoDiario 300 and Cap2
    ''' 100 give 700, all taxed.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' When Cap1 is 0, Total is not reset, so Cap2 is added onto whatever Total
                    ' held on entry.
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario

                    End If
                    .Item("12").Total += .Item("12").Cap2

                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCION P_13_GRATIFICACIONES"
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' Unlike p_12 and p_16, Total is cleared first, so calling this again gives
                    ' the same result.
                    .Item("13").Total = 0
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario

                    End If
                    .Item("13").Total += .Item("13").Cap2
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCION P_14_RETROACTIVO_"
    ''' <summary>
    ''' Cap1 is the taxed amount and Cap2 the exempt amount, taken as entered. For example, Cap1 500
    ''' and Cap2 200 give Total 700, Exento 200 and Gravado 500; a zero capture leaves its local at
    ''' 0.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim xIMPORTE As Double
                Dim xIMPORTE_E As Double
                If .Item("14").Cap1 <> 0 Then
                    xIMPORTE = .Item("14").Cap1

                End If
                If .Item("14").Cap2 <> 0 Then
                    xIMPORTE_E = .Item("14").Cap2

                End If
                .Item("14").Total = xIMPORTE + xIMPORTE_E
                .Item("14").Exento = xIMPORTE_E
                .Item("14").Gravado = xIMPORTE

            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCION P_15_TURNOS_DOBLES_"
    ''' <summary>
    ''' Both branches give Cap1 × 2 × SueldoDiario, which is 0 when Cap1 is 0, and Cap2 is then
    ''' added. For example, Cap1 1, SueldoDiario 300 and Cap2 0 give 600, all taxed.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then ' UNA CAPTURA
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Total += .Item("15").Cap2


                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCION P_16_COMPENSACIONES_"
    ''' <summary>
    ''' Same rule as p_12: Cap1 days at SueldoDiario plus Cap2, with Total left uncleared when Cap1
    ''' is 0.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario

                    End If
                    .Item("16").Total += .Item("16").Cap2

                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCION P_16A_EVENTOS"
    ''' <summary>
    ''' Cap1 is the amount itself, fully taxed, whether or not the concept is captured.
    ''' </summary>
    Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    .Item("16A").Total = .Item("16A").Cap1

                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCION P_16B_PMOMES"
    ''' <summary>
    ''' Cap1 is the amount itself, fully taxed, whether or not the concept is captured.
    ''' </summary>
    Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    .Item("16B").Total = .Item("16B").Cap1

                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCION P_17_FESTIVOTRABAJADO_"
    ''' <summary>
    ''' Total is Cap1 days at the plain daily wage plus Cap2. Half of it is exempt, capped at 5
    ''' minimum wages for fewer than 2 days and at 10 minimum wages for 2 or more.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Salmin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario + .Item("17").Cap2

                    .Item("17").Exento = 0
                    ' With a minimum wage of 100 and SueldoDiario 600: Cap1 1 gives 600, and half,
                    ' 300, is exempt. Cap1 3 gives 1800, and half, 900, is at most 1000, so 900 is
                    ' exempt. Cap1 5 gives 3000, and half, 1500, is capped at 1000.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > Salmin * 5 Then
                            .Item("17").Exento = Salmin * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > Salmin * 10 Then
                            .Item("17").Exento = Salmin * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is overwritten rather than added to, and this function does not add it
                    ' into EXEN.
                    .Item("EX17").Total = .Item("17").Exento

                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCION P_18_DESCANSOTRABAJADO_"
    ''' <summary>
    ''' Same rule as p_17 applied to concept 18: half of Total is exempt, capped at 5 or 10 minimum
    ''' wages depending on whether Cap1 is below 2.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Salmin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario + .Item("18").Cap2


                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > Salmin * 5 Then
                            .Item("18").Exento = Salmin * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > Salmin * 10 Then
                            .Item("18").Exento = Salmin * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' EX18 is overwritten rather than added to, and this function does not add it
                    ' into EXEN.
                    .Item("EX18").Total = .Item("18").Exento

                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FUNCION P_19_PRIMA_DOMINICAL_"
    ''' <summary>
    ''' The premium is days × SueldoDiario × the PrimaDominical factor in gPARAMS02, and the exempt
    ''' part is at most one minimum wage per day. Cap2 takes precedence over Cap1, and only the Cap1
    ''' path checks the exclusion lists.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                With mCONCEPTOS
                    ' Nothing is computed when Cap1 and Cap2 are both 0, even for a captured
                    ' concept, but the EXEN addition at the end still runs.
                    If Not .Item("19").Cap1 = 0 Or Not .Item("19").Cap2 = 0 Or .Item("19").Capturado Then

                        If Not .Item("19").Cap2 = 0 Then
                            ' For example, Cap2 1, SueldoDiario 500 and a factor of 0.25 give 125.
                            ' With a minimum wage of 200, 125 is at most 200, so all 125 is
                            ' exempt.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim Salmin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            If .Item("19").Total > Salmin * .Item("19").Cap2 Then
                                .Item("EX19").Total = Salmin * .Item("19").Cap2
                                .Item("19").Exento = Salmin * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            If Not .Item("19").Cap1 = 0 Then
                                ' Each exclusion list is a comma-separated string, and the key is
                                ' wrapped in commas so only whole entries match. The list
                                ' therefore also needs a comma before its first entry and after
                                ' its last. A nonzero InStr position counts as True. Exiting here
                                ' also skips adding EX19 into EXEN.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function
                                ' A worker whose Descanso1 or Descanso2 is DOMINGO gets no premium
                                ' from Cap1.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim Salmin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                If .Item("19").Total > Salmin * .Item("19").Cap1 Then
                                    .Item("EX19").Total = Salmin * .Item("19").Cap1
                                    .Item("19").Exento = Salmin * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
                    End If
                End With
            End With
            ' EX19 is added to EXEN even when no branch above set it, so any value it held on
            ' entry is added as well. An early Exit Function skips this line.
            mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
#End Region

#End Region


End Class
