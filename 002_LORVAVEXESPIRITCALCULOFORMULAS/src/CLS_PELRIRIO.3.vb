' Computes Mexican payroll earnings for one worker in one period: Sunday premium, vacation pay,
' advance vacation, seventh-day vacation, vacation premium, productivity bonus, other earnings and
' the year-end bonus. Each method reads the captured inputs (Capturado, Cap1 to Cap3) from the
' concept collection keyed by concept code, sets Total, then splits it into Exento and Gravado.
' Exempt limits are a number of days of gPARAMS02.UMA_Diario or SalarioMinimoDf. Exempt amounts
' are mirrored into companion "EX" concepts and summed into "EXEN", and some taxable excess into
' "PGR1"/"PGR2". The vacation-premium variants subtract the exemption already used this year,
' taken from the annual collection, and the proportional one needs concepts 20 and 20A computed
' first. Errors are shown in a message box, leaving any values already written in place.
Imports MinetraLogic

Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO

#Region "PERCEPCIONES MEXICO"

    ''' <summary>
    ''' Sunday premium is days × SueldoDiario × gPARAMS02.PrimaDominical, with up to one day of UMA
    ''' or minimum wage exempt per Sunday. Example: Cap2 = 2, salary 300, factor 0.25 gives Total
    ''' 150; with a daily limit of 100 the exempt cap is 200, so all 150 is exempt and Gravado is 0.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oWrk = mTRABAJADOR
            Dim oPerido = mPERIODO
            Dim oCpto = mCONCEPTOS

            With oCpto
                ' If Capturado is set but both Cap1 and Cap2 are zero, neither inner branch runs
                ' and the concept keeps whatever Total it already had.
                If .item("19").Cap1 <> 0 Or .item("19").Cap2 <> 0 Or .item("19").Capturado Then
                    ' Cap2 is checked first, so when both are filled Cap1 is ignored and none of
                    ' the exclusion rules below are applied.
                    If .item("19").Cap2 <> 0 Then
                        .item("19").Total = .item("19").Cap2 * oWrk.SueldoDiario * gPARAMS02.PrimaDominical
                        ' IIf evaluates both arguments and returns Object; the chosen daily limit
                        ' is converted to Double here.
                        Dim mExentoPorPrimaDominical_Vac As Double = IIf(.item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The exempt limit grows with the number of Sundays, so the comparison is
                        ' against limit × days rather than a single day.
                        If .item("19").Total > mExentoPorPrimaDominical_Vac * .item("19").Cap2 Then
                            .item("EX19").Total = mExentoPorPrimaDominical_Vac * .item("19").Cap2
                            .item("19").Exento = mExentoPorPrimaDominical_Vac * .item("19").Cap2
                            .item("19").Gravado = .item("19").Total - .item("19").Exento
                        Else
                            .item("EX19").Total = .item("19").Total
                            .item("19").Exento = .item("19").Total
                            .item("19").Gravado = .item("19").Total - .item("19").Exento
                        End If
                    ' On the Cap1 path the premium can be refused by worker type, department, job
                    ' key or a Sunday rest day. The lists are searched for the trimmed key wrapped
                    ' in commas, so a key only matches a whole comma-delimited entry: ",A,B,"
                    ' matches "A" but "A,B" does not.
                    ElseIf .item("19").Cap1 <> 0 Then
                        'AVERIGUAR SI EMPLEADO O DEPARTAMENTO O PUESTO O DESCANSOS SE LES DEBE PAGAR LA PRIMA DOMINICAL O NO
                        '1.- NO EMPLEADO
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & oWrk.TipoTrabajador.Trim & ",") <> 0 Then .item("19").Capturado = False : Exit Function
                        '2.- EL DEPARTAMENTO
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & oWrk.ClaveDepartamento.Trim & ",") <> 0 Then .item("19").Capturado = False : Exit Function
                        '3.- EL PUESTO
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & oWrk.ClavePuesto.Trim & ",") <> 0 Then .item("19").Capturado = False : Exit Function
                        '4.- DESCANSO EN DOMINGO
                        If oWrk.Descanso1.Trim = "DOMINGO" Or oWrk.Descanso2.Trim = "DOMINGO" Then .item("19").Capturado = False : Exit Function
                        ' Reached only when no exclusion applied; each exclusion clears Capturado
                        ' and leaves the function without touching Total, Exento or EX19.
                        .item("19").Total = .item("19").Cap1 * oWrk.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim mExentoPorPrimaDominical_Vac As Double = IIf(.item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Same exempt split as the Cap2 branch, with Cap1 as the number of
                        ' Sundays.
                        If .item("19").Total > mExentoPorPrimaDominical_Vac * .item("19").Cap1 Then
                            .item("EX19").Total = mExentoPorPrimaDominical_Vac * .item("19").Cap1
                            .item("19").Exento = mExentoPorPrimaDominical_Vac * .item("19").Cap1
                            .item("19").Gravado = .item("19").Total - .item("19").Exento
                        Else
                            .item("EX19").Total = .item("19").Total
                            .item("19").Exento = .item("19").Total
                            .item("19").Gravado = .item("19").Total - .item("19").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' The exception is swallowed after the message, so the caller continues with partially
            ' updated concepts.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay. A captured entry is either days in Cap1 (multiplied by SueldoDiario) or an
    ''' amount in Cap2. Otherwise the days come from DVAC.Total, e.g. 6 days × 300 = 1800 with Cap1
    ''' set to 6. The whole amount is taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oWrk = mTRABAJADOR
            Dim oCpto = mCONCEPTOS
            With oCpto
                If .item("20").Capturado Then
                    If .item("20").Cap1 <> 0 Then
                        .item("20").Total = .item("20").Cap1 * oWrk.SueldoDiario
                        ' The captured days are copied into DVAC.Cap1, so the two concepts carry
                        ' the same day count.
                        .item("DVAC").Cap1 = .item("20").Cap1
                    Else
                        .item("20").Total = .item("20").Cap2
                    End If
                Else
                    ' When nothing is captured and DVAC.Total is zero or negative, Total and Cap1
                    ' keep their previous values.
                    If .item("DVAC").Total > 0 Then
                        .item("20").Total = oWrk.SueldoDiario * .item("DVAC").Total
                        .item("20").Cap1 = .item("DVAC").Total
                    End If
                End If
                ' No exemption applies, so Gravado always equals Total.
                .item("20").Exento = 0
                .item("20").Gravado = .item("20").Total - .item("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as p_20_VACACIONES_ for advance vacation, with DVAA in place of DVAC.
    ''' </summary>
    Public Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oWrk = mTRABAJADOR
            Dim oCpto = mCONCEPTOS
            With oCpto
                ' A captured Cap1 is days, a captured Cap2 is an amount; without capture the days
                ' come from DVAA.Total when it is positive.
                If .item("20F").Capturado Then
                    If .item("20F").Cap1 <> 0 Then
                        .item("20F").Total = .item("20F").Cap1 * oWrk.SueldoDiario
                        .item("DVAA").Cap1 = .item("20F").Cap1
                    Else
                        .item("20F").Total = .item("20F").Cap2
                    End If
                Else
                    If .item("DVAA").Total > 0 Then
                        .item("20F").Total = oWrk.SueldoDiario * .item("DVAA").Total
                        .item("20F").Cap1 = .item("DVAA").Total
                    End If
                End If
                ' Fully taxable, like regular vacation pay.
                .item("20F").Exento = 0
                .item("20F").Gravado = .item("20F").Total - .item("20F").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day vacation pay. When captured, Cap1 is taken as the amount itself. Otherwise the
    ''' day count in SEPVA.Total is stored in Cap1 and multiplied by SueldoDiario, so Cap1 holds an
    ''' amount in one case and days in the other.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                 , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.item("20C").Capturado Then
                    mCONCEPTOS.item("20C").Total = mCONCEPTOS.item("20C").Cap1
                Else
                    Dim mCantidad_Dias_ISR As Double = mCONCEPTOS.item("SEPVA").Total
                    mCONCEPTOS.item("20C").Cap1 = mCantidad_Dias_ISR
                    mCONCEPTOS.item("20C").Total = mCantidad_Dias_ISR * mTRABAJADOR.SueldoDiario
                End If
                ' Always fully taxable.
                .item("20C").Exento = 0.0
                .item("20C").Gravado = .item("20C").Total - .item("20C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium entry point. A captured premium is computed and split here against a flat
    ''' 15-day exempt limit, without looking at the yearly accumulation. Otherwise the work goes to
    ''' the variant named by gPARAMS02.TipoPrimaVacacional. Example: Cap1 = 10 days, salary 300,
    ''' f_pvaca 25 gives 750; against a 1500 limit it is all exempt.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCpto = mCONCEPTOS
            Dim oWrk = mTRABAJADOR
            Dim oPer = mPERIODO
            Dim mCptoAnual As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


            ' Fifteen days of UMA or minimum wage, e.g. 100 × 15 = 1500.
            Dim mExentoPorPrimaVac As Double = IIf(oCpto.item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15.0, gPARAMS02.SalarioMinimoDf * 15.0)
            If oCpto.item("21").Capturado Then
                If oCpto.item("21").Cap1 <> 0 Then
                    oCpto.item("21").Total = oCpto.item("21").Cap1 * oWrk.SueldoDiario * (oWrk.f_pvaca / 100)
                ElseIf oCpto.item("21").Cap2 <> 0 Then
                    oCpto.item("21").Total = oCpto.item("21").Cap2
                Else
                    ' With neither Cap1 nor Cap2, the premium is forced to zero and the split
                    ' below is skipped.
                    oCpto.item("21").Total = 0
                End If
                ' A zero Total leaves EX21, Exento and Gravado as they were.
                If oCpto.item("21").Total <> 0 Then
                    If mExentoPorPrimaVac > oCpto.item("21").Total Then
                        oCpto.item("EX21").Total = oCpto.item("21").Total
                        oCpto.item("21").Exento = oCpto.item("21").Total
                        oCpto.item("21").Gravado = oCpto.item("21").Total - oCpto.item("21").Exento
                    Else
                        oCpto.item("EX21").Total = mExentoPorPrimaVac
                        oCpto.item("21").Exento = mExentoPorPrimaVac
                        oCpto.item("21").Gravado = oCpto.item("21").Total - oCpto.item("21").Exento
                    End If
                End If
            Else
                ' "P" proportional, "A" anniversary, "C" captured; any other value computes
                ' nothing and leaves concept 21 untouched.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oWrk, oPer, oCpto, mCptoAnual)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oWrk, oPer, oCpto, mCptoAnual)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(oWrk, oPer, oCpto, mCptoAnual)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium: a percentage of this period's vacation pay (20 + 20A), so both must
    ''' already hold their Totals. Example: 20.Total 1800, 20A 0, f_pvaca 25 gives 450. The exempt
    ''' part is what remains of the 15-day yearly limit after the annual EX21 accumulation.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                        , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oWrk = mTRABAJADOR
                Dim oPer = mPERIODO
                Dim mCptoAnual As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim mConceptoAnual As CLS_CONCEPTO
                Dim mExentoPorPrimaVac_Acumulado As Double
                Dim mExentoPorPrimaVac As Double = IIf(.item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15.0, gPARAMS02.SalarioMinimoDf * 15.0)
                If .item("21").Capturado Then
                    If .item("21").Cap1 <> 0 Then
                        .item("21").Total = .item("21").Cap1 * oWrk.SueldoDiario * (oWrk.f_pvaca / 100)
                    ElseIf .item("21").Cap2 <> 0 Then
                        .item("21").Total = .item("21").Cap2
                    ' Cap3 is read as a percentage override applied to the same vacation base.
                    ElseIf .item("21").Cap3 <> 0 Then
                        .item("21").Total = (.item("20").Total + .item("20A").Total) * (.item("21").Cap3 / 100)
                    Else
                        .item("21").Total = 0
                    End If
                Else
                    .item("21").Total = (.item("20").Total + .item("20A").Total) * (oWrk.f_pvaca / 100)
                    ' The premium's day count is the sum of the vacation day counts it was based
                    ' on.
                    .item("21").Cap1 = .item("20").Cap1 + .item("20A").Cap1
                End If

                ' With an annual collection, the exemption is reduced by the EX21 already
                ' accumulated this year; without it, the full 15-day limit is used.
                If Not mCptoAnual Is Nothing Then
                    mConceptoAnual = mCptoAnual.item("EX21")
                    With mConceptoAnual

                        ' FIRST DAY OF THE YEAR PAYROLL
                        If oPer.IsAnioInicio() Then
                            ' In the first payroll of the year the accumulated amount is ignored
                            ' and the full limit is available.
                            mExentoPorPrimaVac_Acumulado = mExentoPorPrimaVac
                        Else
                            ' The limit and the accumulation are compared as text, so only an
                            ' exact textual match yields zero; any other pair goes through the
                            ' subtraction and the clamp below.
                            If mExentoPorPrimaVac.ToString = .AcumuladoAnual.ToString Then
                                mExentoPorPrimaVac_Acumulado = 0.0
                            Else
                                mExentoPorPrimaVac_Acumulado = mExentoPorPrimaVac - .AcumuladoAnual
                            End If
                        End If
                    End With

                    ' Example: limit 1500, accumulated 1200 leaves 300; with Total 450, Exento is
                    ' 300 and the 150 excess is added to PGR1.
                    If mExentoPorPrimaVac_Acumulado < 0 Then mExentoPorPrimaVac_Acumulado = 0.0
                    If mExentoPorPrimaVac_Acumulado > .item("21").Total Then
                        .item("EX21").Total = .item("21").Total
                        .item("21").Exento = .item("21").Total
                        .item("21").Gravado = .item("21").Total - .item("21").Exento
                    Else
                        ' Partial exemption: the taxable excess is added to the PGR1 running
                        ' total, which other concepts may also feed.
                        If mExentoPorPrimaVac_Acumulado > 0 Then
                            .item("EX21").Total = mExentoPorPrimaVac_Acumulado
                            .item("PGR1").Total = .item("PGR1").Total + (.item("21").Total - mExentoPorPrimaVac_Acumulado)
                            .item("21").Exento = mExentoPorPrimaVac_Acumulado
                            .item("21").Gravado = .item("21").Total - .item("21").Exento
                        Else    ' mExentoPorPrimaVac_Acumulado = 0.0
                            ' EXPLICACION PARA +0.01
                            ' EN PERIODOS CONSECUTIVOS, SI SE PAGO TODO EL EXENTO DE PRIMA VAC
                            ' EN EL PERIODO ANTERIOR, EN EL PERIODO ACTUAL SE GENERA PARA QUE SE GENERE QUE HA PAGADO
                            ' PRIMA VACACIONAL
                            .item("EX21").Total = 0.01
                            .item("21").Exento = 0.01
                            ' In this branch Gravado is set to the full Total rather than Total
                            ' minus Exento.
                            .item("21").Gravado = .item("21").Total
                        End If
                    End If

                Else
                    ' Without annual data a strictly greater limit exempts the whole premium. The
                    ' PGR1 addition is then Total − EX21, which is zero.
                    If mExentoPorPrimaVac > .item("21").Total Then
                        .item("EX21").Total = .item("21").Total
                        .item("PGR1").Total = .item("PGR1").Total + (.item("21").Total - .item("EX21").Total)
                        .item("21").Exento = .item("21").Total
                        .item("21").Gravado = .item("21").Total - .item("21").Exento
                    Else
                        .item("EX21").Total = mExentoPorPrimaVac
                        .item("21").Exento = mExentoPorPrimaVac
                        .item("21").Gravado = .item("21").Total - .item("21").Exento
                    End If
                End If
                ' EXEN is a running sum, so each call adds EX21 again, including an EX21 value
                ' left over from before when this call did not set it.
                .item("EXEN").Total = .item("EXEN").Total + .item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary premium: pays f_vaca days at f_pvaca percent only when the hire anniversary of
    ''' the fiscal year falls inside the payment window and the worker was hired before that window
    ''' starts. Frecuencia_PrimaVac "PA" uses the period's own dates. "IM"/"FM" use the whole
    ''' accumulation month and pay only in its first or last period.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oWrk = mTRABAJADOR
                Dim oPer = mPERIODO
                Dim mCptoAnual As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                Dim mConceptoAnual As CLS_CONCEPTO
                Dim mMeses_Trab As Double
                Dim mExentoPorPrimaVac_Acumulado As Double
                ' Both are Integer, so a fractional f_vaca or f_pvaca is rounded when assigned at
                ' 291–292.
                Dim mDias_Vaca As Integer = 0
                Dim mPorcentaje_PVaca As Integer = 0
                Dim mExentoPorPrimaVac As Double = IIf(.item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15.0, gPARAMS02.SalarioMinimoDf * 15.0)
                ' FechaIngreso is used unless it is Date.MinValue, in which case FechaAlta stands
                ' in for the hire date.
                Dim mFecha_Ingreso As Date = IIf(oWrk.FechaIngreso = Date.MinValue, oWrk.FechaAlta, oWrk.FechaIngreso)
                ' A 29 February hire date becomes 28 February when the period's year is not a leap
                ' year, so the anniversary string built next is a valid date.
                If Not oPer.IsBisiesto And mFecha_Ingreso.Day.ToString = "29" And mFecha_Ingreso.Month.ToString = "2" Then
                    mFecha_Ingreso = mFecha_Ingreso.AddDays(-1)
                End If
                ' Built as day/month/year text and later parsed with CDate, whose reading of the
                ' order follows the current culture. Example: hired 15 March 2010, Ejercicio 2024
                ' gives "15/3/2024".
                Dim mFecha_Anual As String = mFecha_Ingreso.Day.ToString & "/" & mFecha_Ingreso.Month.ToString & "/" & oPer.Ejercicio.ToString.Trim
                Dim mFecha_Inicio, mFecha_Fin As Date
                Dim mOK_PAGOPRIMAVAC As Boolean = False
                ' For any frequency other than "PA", "IM" or "FM" the flag stays False and the
                ' premium is not computed.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    mFecha_Inicio = mPERIODO.FechaInicial
                    mFecha_Fin = mPERIODO.FechaFinal
                    mOK_PAGOPRIMAVAC = True
                End If
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ' The window runs from day 1 to Dias_Mes of MesAcumula, also parsed from
                    ' day/month/year text.
                    mFecha_Inicio = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    mFecha_Fin = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        mOK_PAGOPRIMAVAC = True
                    End If
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        mOK_PAGOPRIMAVAC = True
                    End If
                End If
                mDias_Vaca = oWrk.f_vaca
                mPorcentaje_PVaca = oWrk.f_pvaca
                ' Example: hired 15/3/2010, a "PA" period 11/3/2024–25/3/2024 contains "15/3/2024"
                ' and starts after the hire date, so the premium is paid. Otherwise concept 21
                ' keeps its prior values, but EXEN is still updated at the end.
                If mOK_PAGOPRIMAVAC And mFecha_Ingreso < mFecha_Inicio And (mFecha_Inicio <= CDate(mFecha_Anual) And mFecha_Fin >= CDate(mFecha_Anual)) Then
                    mMeses_Trab = DateDiff(DateInterval.Day, mFecha_Ingreso, oPer.FechaInicial.AddMonths(-2)) / 365.0
                    mMeses_Trab = Decimal.Truncate(mMeses_Trab)
                    mMeses_Trab += 1  'Se suma el año lo inicio el trabajador 

                    ' Example: 12 days × 300 × 25/100 = 900, with Cap1 recording the 12 days.
                    .item("21").Total = mDias_Vaca * oWrk.SueldoDiario * (mPorcentaje_PVaca / 100)
                    .item("21").Cap1 = mDias_Vaca

                    If Not mCptoAnual Is Nothing Then
                        mConceptoAnual = mCptoAnual.item("EX21")
                        With mConceptoAnual

                            ' FIRST DAY OF THE YEAR PAYROLL
                            If oPer.IsAnioInicio() Then
                                mExentoPorPrimaVac_Acumulado = mExentoPorPrimaVac
                            Else
                                ' Same text comparison as the proportional variant, here with
                                ' trimmed strings.
                                If mExentoPorPrimaVac.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                    mExentoPorPrimaVac_Acumulado = 0.0
                                Else
                                    mExentoPorPrimaVac_Acumulado = mExentoPorPrimaVac - .AcumuladoAnual
                                End If
                            End If
                        End With
                        ' Negative remainders, from an accumulation above the limit, are treated
                        ' as zero.
                        If mExentoPorPrimaVac_Acumulado < 0 Then mExentoPorPrimaVac_Acumulado = 0.0
                        If mExentoPorPrimaVac_Acumulado > .item("21").Total Then
                            .item("EX21").Total = .item("21").Total
                            .item("21").Exento = .item("21").Total
                            .item("21").Gravado = .item("21").Total - .item("21").Exento
                        Else
                            ' Unlike the proportional variant, this partial-exemption branch does
                            ' not add the excess to PGR1.
                            If mExentoPorPrimaVac_Acumulado > 0 Then
                                .item("EX21").Total = mExentoPorPrimaVac_Acumulado
                                .item("21").Exento = mExentoPorPrimaVac_Acumulado
                                .item("21").Gravado = .item("21").Total - .item("21").Exento
                            ElseIf mExentoPorPrimaVac_Acumulado = 0.0 Then
                                ' EXPLICACION PARA +0.01
                                ' EN PERIODOS CONSECUTIVOS, SI SE PAGO TODO EL EXENTO DE PRIMA VAC
                                ' EN EL PERIODO ANTERIOR, EN EL PERIODO ACTUAL SE GENERA PARA QUE SE GENERE QUE HA PAGADO
                                ' PRIMA VACACIONAL
                                .item("EX21").Total = 0.01
                                .item("21").Exento = 0.01

                                ' Here Gravado is Total minus the 0.01, so Exento and Gravado
                                ' still add up to Total.
                                .item("21").Gravado = .item("21").Total - .item("21").Exento
                            End If
                        End If
                    Else
                        ' Without annual data the full 15-day limit applies, and any excess is
                        ' added to PGR1.
                        If .item("21").Total > mExentoPorPrimaVac Then
                            .item("EX21").Total = mExentoPorPrimaVac
                            .item("PGR1").Total = .item("PGR1").Total + (.item("21").Total - mExentoPorPrimaVac)
                            .item("21").Exento = mExentoPorPrimaVac
                            .item("21").Gravado = .item("21").Total - .item("21").Exento
                        Else
                            .item("EX21").Total = .item("21").Total
                            .item("21").Exento = .item("21").Total
                            .item("21").Gravado = .item("21").Total - .item("21").Exento
                        End If
                    End If
                End If
                ' Runs even when no premium was paid this period, adding whatever EX21 currently
                ' holds.
                .item("EXEN").Total = .item("EXEN").Total + .item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured premium: days in Cap1 times a percentage in Cap2, or a flat amount in Cap3. The
    ''' exemption is the yearly remainder of the 15-day limit, or the full limit without annual
    ''' data.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oWrk = mTRABAJADOR
                Dim oPer = mPERIODO
                Dim mCptoAnual As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim mConceptoAnual As CLS_CONCEPTO
                Dim mExentoPorPrimaVac As Double = IIf(.item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15.0, gPARAMS02.SalarioMinimoDf * 15.0)
                ' When neither Capturado nor Cap3 is set, Total is not recalculated and the
                ' existing Total is split below.
                If .item("21").Capturado Or .item("21").Cap3 <> 0 Then
                    ' Both Cap1 and Cap2 must be non-zero to use the days × percentage formula;
                    ' otherwise Cap3 is taken as the amount, even if it is zero.
                    If .item("21").Cap1 <> 0 AndAlso .item("21").Cap2 <> 0 Then
                        .item("21").Total = .item("21").Cap1 * oWrk.SueldoDiario * (.item("21").Cap2 / 100)
                    Else
                        .item("21").Total = .item("21").Cap3
                    End If
                End If
                Dim mExentoPorPrimaVac_Acumulado As Double
                If Not mCptoAnual Is Nothing Then
                    mConceptoAnual = mCptoAnual.item("EX21")
                    With mConceptoAnual
                        ' FIRST DAY OF THE YEAR PAYROLL
                        If oPer.IsAnioInicio() Then
                            mExentoPorPrimaVac_Acumulado = mExentoPorPrimaVac
                        Else
                            ' No text comparison here; the difference is used directly and clamped
                            ' at zero next.
                            mExentoPorPrimaVac_Acumulado = mExentoPorPrimaVac - .AcumuladoAnual
                        End If
                    End With
                    If mExentoPorPrimaVac_Acumulado < 0 Then mExentoPorPrimaVac_Acumulado = 0.0
                    ' Example: limit 1500, accumulated 600 leaves 900; a Total of 1000 gives
                    ' Exento 900 and Gravado 100.
                    If mExentoPorPrimaVac_Acumulado > .item("21").Total Then
                        .item("EX21").Total = .item("21").Total
                        .item("21").Exento = .item("21").Total
                        .item("21").Gravado = .item("21").Total - .item("21").Exento
                    Else
                        .item("EX21").Total = mExentoPorPrimaVac_Acumulado
                        .item("21").Exento = mExentoPorPrimaVac_Acumulado
                        .item("21").Gravado = .item("21").Total - .item("21").Exento
                    End If
                Else
                    If mExentoPorPrimaVac > .item("21").Total Then
                        .item("EX21").Total = .item("21").Total
                        .item("21").Exento = .item("21").Total
                        .item("21").Gravado = .item("21").Total - .item("21").Exento
                    Else
                        .item("EX21").Total = mExentoPorPrimaVac
                        .item("21").Exento = mExentoPorPrimaVac
                        .item("21").Gravado = .item("21").Total - .item("21").Exento
                    End If
                End If
                ' Adds this call's EX21 to the running EXEN total.
                .item("EXEN").Total = .item("EXEN").Total + .item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus: a captured Cap1 is the amount; otherwise the existing Total is kept. It
    ''' is always fully taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("22").Capturado Then
                    .item("22").Total = .item("22").Cap1
                End If
                .item("22").Exento = 0.0
                .item("22").Gravado = .item("22").Total - .item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Other earnings follow the same rule: a captured Cap1 amount, fully taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("29").Capturado Then
                    .item("29").Total = .item("29").Cap1
                End If
                .item("29").Exento = 0.0
                .item("29").Gravado = .item("29").Total - .item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Year-end bonus as days × SueldoDiario. The exempt part is the remainder of a 30-day UMA or
    ''' minimum-wage limit after the EX30 already accumulated this year in mANUALES. The taxable
    ''' excess is added to PGR2. Example: limit 3000, accumulated 2000 leaves 1000; Total 4500 gives
    ''' Exento 1000 and 3500 taxable.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("30").Capturado Then
                    If .item("30").Cap1 <> 0 Then
                        .item("30").Total = .item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .item("30").Cap2 <> 0 Then
                        .item("30").Total = .item("30").Cap2
                    Else
                        .item("30").Total = 0
                    End If
                Else
                    ' Without capture, Cap1 is still read as the day count, whatever set it.
                    .item("30").Total = .item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                Dim mAguinaldoExento As Double = IIf(.item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30.0, gPARAMS02.SalarioMinimoDf * 30.0)

                ' mANUALES is dereferenced without a Nothing check; an exact textual match with
                ' the accumulation leaves no exemption.
                If CStr(mAguinaldoExento) = CStr(mANUALES.item("EX30").AcumuladoAnual) Then
                    mAguinaldoExento = 0.0
                Else
                    mAguinaldoExento = mAguinaldoExento - mANUALES.item("EX30").AcumuladoAnual
                End If
                ' An exhausted or negative remainder becomes 0.01, so a paid bonus always records
                ' a small exempt amount.
                mAguinaldoExento = IIf(mAguinaldoExento <= 0.0, 0.01, mAguinaldoExento)

                If .item("30").Total > mAguinaldoExento Then
                    .item("EX30").Total = mAguinaldoExento
                    ' Adds the taxable excess to the running PGR2 total.
                    .item("PGR2").Total = .item("PGR2").Total + (.item("30").Total - .item("EX30").Total)
                    .item("30").Exento = mAguinaldoExento
                    .item("30").Gravado = .item("30").Total - .item("30").Exento
                Else
                    .item("EX30").Total = .item("30").Total
                    ' Total is fully exempt here, so this adds zero to PGR2.
                    .item("PGR2").Total = .item("PGR2").Total + (.item("30").Total - .item("EX30").Total)
                    .item("30").Exento = .item("30").Total
                    .item("30").Gravado = .item("30").Total - .item("30").Exento
                End If
            End With
        Catch ex As Exception
            ' The exception is swallowed after the message, so the caller continues with partially
            ' updated concepts.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
