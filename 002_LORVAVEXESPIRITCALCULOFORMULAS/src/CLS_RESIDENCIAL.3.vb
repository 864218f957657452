' Computes a run of payroll earning concepts for one worker and period; each method reads its
' concept's captured inputs (Cap1, Cap2, Cap3, Capturado) from the shared concept collection and
' writes that concept's Total, Exento and Gravado. Taxable amounts are added to the running PGR1
' total and exempt amounts to EXEN, so these methods change shared accumulators and calling one
' twice counts it twice. Some concepts rely on others already being filled: vacation days come
' from DVAC, the proportional vacation premium reads concepts 20 and 20A, and concept 23 reads
' DNOM. The Sunday and vacation premiums cap their exempt share by multiples of the minimum wage
' from GetSalarioMinimo_, and the vacation premium can spread its cap over the year using the
' annual EX21 accumulation. Errors are shown in a message box and swallowed, leaving any partial
' updates in place.
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms


Partial Public Class CLS_RESIDENCIAL : Implements I_FORMULARIO

#Region "FORMULARIO"

    ''' <summary>
    ''' Sunday premium: days times daily wage times the PrimaDominical parameter, with the exempt
    ''' share capped at one minimum wage per day. Cap2 takes precedence over Cap1, and only the Cap1
    ''' path applies the worker-type, department, position and rest-day exclusions, so a Cap2 entry
    ''' is paid even for a worker those checks would exclude.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mPERIODO

                    With mCONCEPTOS

                        ' The block is entered when either count is nonzero or the concept was
                        ' captured; a capture with both counts zero computes nothing here but
                        ' still reaches the EXEN step at the end.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then

                            If .Item("19").Cap2 <> 0 Then

                                ' Example: Cap2 = 2, daily wage 500 and a PrimaDominical factor of
                                ' 0.25 give Total 250; with a minimum wage of 100 the cap is 200,
                                ' so EX19 and Exento are 200, PGR1 grows by 50 and Gravado is 50.
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                                Dim mSalarioMinimo As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                ' The comparison is strict, so a total exactly equal to the cap
                                ' takes the else branch and is entirely exempt, which yields the
                                ' same split.
                                If .Item("19").Total > (mSalarioMinimo * .Item("19").Cap2) Then

                                    .Item("EX19").Total = mSalarioMinimo * .Item("19").Cap2

                                    .Item("PGR1").Total += (.Item("19").Total - (mSalarioMinimo * .Item("19").Cap2))

                                    .Item("19").Exento = mSalarioMinimo * .Item("19").Cap2

                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                                Else

                                    ' Under the cap the whole amount is exempt, Gravado comes out
                                    ' zero and PGR1 is left unchanged.
                                    .Item("EX19").Total = .Item("19").Total

                                    .Item("19").Exento = .Item("19").Total

                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                                End If


                            Else

                                ' Exit Try in the checks below leaves the whole Try block, so an
                                ' excluded worker skips both the Total calculation and the EXEN
                                ' accumulation at the end, and concept 19 keeps whatever values it
                                ' already had.
                                If .Item("19").Cap1 <> 0 Then

                                    'SI EL TIPO DE NO PAGA PRIMA D. LA ENCUENTRA EN PARAMETROS

                                    If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then

                                        'SALGASE

                                        Exit Try

                                    End If

                                    ' A blank key matches nothing, and a key is excluded only
                                    ' as a whole entry of the comma-separated parameter list.
                                    ' The same applies to the worker-type and position checks.
                                    If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then

                                        'SALGASE

                                        Exit Try

                                    End If

                                    If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then

                                        'SALGASE

                                        Exit Try

                                    End If

                                    '---SI TIENE DOS DESCANSOS SEMANALES Y UNO ES DOMINGO
                                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then

                                        'SALGASE

                                        Exit Try

                                    End If

                                    ' Same formula and cap as the Cap2 path, with Cap1 as the day
                                    ' count; the minimum wage is fetched again inside this branch.
                                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical


                                    Dim mSalarioMinimo As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                    If .Item("19").Total > (mSalarioMinimo * .Item("19").Cap1) Then

                                        .Item("EX19").Total = mSalarioMinimo * .Item("19").Cap1

                                        .Item("PGR1").Total += (.Item("19").Total - (mSalarioMinimo * .Item("19").Cap1))

                                        .Item("19").Exento = mSalarioMinimo * .Item("19").Cap1

                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                                    Else

                                        .Item("EX19").Total = .Item("19").Total

                                        .Item("19").Exento = .Item("19").Total

                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                                    End If

                                End If

                            End If

                        End If

                        ' Reached on every path that does not exit early, including when the block
                        ' above was skipped, so it adds whatever EX19 currently holds to EXEN.
                        .Item("EXEN").Total += .Item("EX19").Total

                    End With

                End With

            End With

        Catch ex As Exception
            ' Errors are only reported; the function returns nothing, and any amounts already
            ' added to PGR1 or EXEN stay in place.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay: days times daily wage, fully taxable. The first nonzero of Cap1, Cap2 and Cap3
    ''' is used; with none of them, the day count falls back to DVAC.Total, which must already be
    ''' filled.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    If .Item("20").Cap1 <> 0 Then

                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario

                        ' Only a Cap1 entry is copied back to DVAC.Cap1; Cap2 and Cap3 leave DVAC
                        ' as it is.
                        .Item("DVAC").Cap1 = .Item("20").Cap1

                    ElseIf .Item("20").Cap2 <> 0 Then

                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario

                    ElseIf .Item("20").Cap3 <> 0 Then

                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario

                    Else

                        ' With no capture and a DVAC.Total of zero or less, Total keeps its prior
                        ' value, and that value is still added to PGR1 below.
                        If .Item("DVAC").Total > 0 Then

                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            ' Cap1 is set here so that later steps reading 20.Cap1, such as the
                            ' proportional vacation premium, see the day count that was used.
                            .Item("20").Cap1 = .Item("DVAC").Total

                        End If

                    End If

                    ' The full amount counts as taxable because Exento is fixed at zero just
                    ' below.
                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0

                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With


            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unused vacation pay, fully taxable. A capture drives it by Cap1 days; without a capture the
    ''' day count is taken from DVAC.Total.
    ''' </summary>
    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                If .Item("20A").Capturado Then

                    ' CBool is true for any nonzero Cap1; a captured zero forces Total to zero and
                    ' still writes that zero into DVAC.Cap1.
                    If CBool(.Item("20A").Cap1) Then

                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario

                        .Item("DVAC").Cap1 = .Item("20A").Cap1

                    Else

                        .Item("20A").Total = 0

                        .Item("DVAC").Cap1 = .Item("20A").Cap1

                    End If


                Else

                    ' Example: DVAC.Total 6 and daily wage 300 give Total 1800 and Cap1 6. A DVAC
                    ' total of zero yields zero here, whereas concept 20 keeps its old value in
                    ' that case.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total

                End If

                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

                .Item("PGR1").Total += .Item("20A").Total

                .Item("20A").Exento = 0

                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for the vacation premium. A capture is priced directly as days times daily wage
    ''' times the f_pvaca percentage and treated as all exempt. Otherwise the TipoPrimaVacacional
    ''' parameter picks the proportional (P), anniversary (A) or captured (C) method, and any other
    ''' value leaves concept 21 untouched.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("21").Capturado Then

                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                    .Item("EX21").Total = .Item("21").Total

                Else

                    If gPARAMS02.TipoPrimaVacacional = "P" Then

                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then

                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then

                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation premium: the f_pvaca percentage of what concepts 20 and 20A paid, so
    ''' both must run first. The exempt cap is 15 minimum wages a year. With the annual collection
    ''' that cap is reduced by the EX21 already exempted this year; without it, the full cap applies
    ''' to this period alone.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Example: a minimum wage of 100 gives an annual exempt cap of 1500.
                Dim mEXENTO As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                Dim mPRIMA As Double
                Dim pc As CLS_CONCEPTO

                If .Item("21").Capturado Then

                    ' Captured inputs in order of precedence: Cap1 as days priced with f_pvaca,
                    ' Cap2 as a fixed amount, and Cap3 as a percentage of the two vacation totals;
                    ' with all three zero the premium is zero.
                    If .Item("21").Cap1 <> 0 Then

                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                    ElseIf .Item("21").Cap2 <> 0 Then

                        .Item("21").Total = .Item("21").Cap2

                    ElseIf .Item("21").Cap3 <> 0 Then

                        .Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (.Item("21").Cap3 / 100)

                    Else
                        .Item("21").Total = 0

                    End If
                Else
                    ' Example: vacation totals of 1800 and 600 with f_pvaca 25 give Total 600, and
                    ' Cap1 records the combined days of both concepts.
                    .Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
                End If


                If Not IsNothing(mCONCEPTOSANUALES) Then


                    Dim mex21 = mCONCEPTOSANUALES("EX21")


                    ' In the first period of the year the full cap is available; later periods
                    ' subtract the EX21 amount accumulated so far this year.
                    If (mPERIODO.IsAnioInicio) Then
                        mPRIMA = mEXENTO
                    Else
                        mPRIMA = mEXENTO - mex21.AcumuladoAnual

                    End If

                    ' Worked case: a cap of 1500 with 1200 already exempt leaves 300, so a Total
                    ' of 500 gives EX21 300, adds 200 to PGR1 and sets Gravado to 200. Once the
                    ' year's cap is used up, the remainder clamps to zero and the whole premium is
                    ' taxable.
                    If mPRIMA < 0 Then mPRIMA = 0
                    If mPRIMA > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mPRIMA
                        pc = .Item("PGR1")
                        pc.Total += (.Item("21").Total - mPRIMA)
                        .Item("21").Exento = mPRIMA
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual data the full 15-minimum-wage cap applies to this period
                    ' only; a Total of zero or less falls to the else branch and is treated as
                    ' fully exempt.
                    If mEXENTO < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = mEXENTO
                        pc = .Item("PGR1")
                        pc.Total += (.Item("21").Total - mEXENTO)
                        .Item("21").Exento = mEXENTO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' Runs after either branch, adding the exempt portion set above to the EXEN
                ' running total.
                pc = .Item("EXEN")
                pc.Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary vacation premium: paid only in the period that contains the worker's hire
    ''' anniversary, as f_vaca days times daily wage times the f_pvaca percentage, and split against
    ''' the same 15-minimum-wage exempt cap as the proportional method.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(
                            ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mAÑOS As Double
        Try
            With mCONCEPTOS

                Dim mEXENTO As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                Dim mPRIMA As Double

                Dim vACA_ANT As Integer = 0
                ' The hire date is FechaIngreso unless that field holds the default date, in which
                ' case FechaAlta is used.
                Dim fACA_ANT As DateTime = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                Dim mPIP As Integer = 0
                Dim ROWS_NOMINA() As DataRow

                vACA_ANT = mTRABAJADOR.f_vaca
                ' f_pvaca is converted to Integer on assignment, so the percentage used below is a
                ' whole number.
                mPIP = mTRABAJADOR.f_pvaca

                Dim pc As CLS_CONCEPTO

                ' The anniversary date is built from the hire day and month in the current
                ' system-clock year and parsed by CDate. The period must start after the hire date
                ' and cover that anniversary, FechaInicial to FechaFinal inclusive. Outside such a
                ' period nothing is computed, but EX21 is still added to EXEN below.
                If (fACA_ANT < mPERIODO.FechaInicial) And (mPERIODO.FechaInicial <= CDate(fACA_ANT.Day.ToString & "/" & fACA_ANT.Month.ToString & "/" & DateTime.Now.Year)) And (mPERIODO.FechaFinal >= CDate(fACA_ANT.Day.ToString & "/" & fACA_ANT.Month.ToString & "/" & DateTime.Now.Year)) Then
                    ' Years of service are counted in days up to two months before the period
                    ' start, divided by 365, truncated and increased by one; for example, 800 days
                    ' gives 2 + 1 = 3.
                    mAÑOS = DateDiff(DateInterval.Day, fACA_ANT, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    mAÑOS = Decimal.Truncate(mAÑOS)
                    mAÑOS += 1

                    ' Example: 12 days, a daily wage of 300 and 25 percent give Total 900.
                    .Item("21").Total = (vACA_ANT * mTRABAJADOR.SueldoDiario) * (mPIP / 100)

                    .Item("21").Cap1 = vACA_ANT

                    'SI EXISTE EN EXENTO ANUAL VALIDA PARA EL RESTO DE PERIODOS
                    If Not IsNothing(mCONCEPTOSANUALES) Then

                        Dim mex21 = mCONCEPTOSANUALES("EX21")

                        If (mPERIODO.IsAnioInicio) Then
                            mPRIMA = mEXENTO
                        Else
                            mPRIMA = mEXENTO - mex21.AcumuladoAnual

                        End If


                        If mPRIMA < 0 Then mPRIMA = 0
                        If mPRIMA > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mPRIMA
                            pc = .Item("PGR1")
                            pc.Total += (.Item("21").Total - mPRIMA)
                            .Item("21").Exento = mPRIMA
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                        'SI NO EXISTE EN EXENTO ANUAL VALIDA SOLO PARA UN PERIODO
                    Else

                        ' Same split as the proportional method when no annual data exists: the
                        ' excess over the full cap goes to PGR1 and Gravado.
                        If mEXENTO < .Item("21").Total And .Item("21").Total > 0 Then

                            .Item("EX21").Total = mEXENTO

                            pc = .Item("PGR1")
                            pc.Total += (.Item("21").Total - mEXENTO)
                            .Item("21").Exento = mEXENTO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If


                    End If
                End If

                ' EX21 is added to EXEN even when no anniversary falls in the period, so it
                ' contributes whatever value EX21 already holds.
                pc = .Item("EXEN")
                pc.Total += .Item("EX21").Total


            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured vacation premium: Cap1 days priced at the Cap2 percentage, or a fixed Cap3 amount,
    ''' then split against the same annual exempt cap as the other methods.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mEXENTO As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                Dim mPRIMA As Double
                Dim pc As CLS_CONCEPTO

                ' Without a capture, or when neither the Cap1/Cap2 pair nor Cap3 is set, Total
                ' keeps its prior value and is still split below.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                ' The remaining annual cap is worked out as in the proportional method; for
                ' example, a cap of 1500 with 1500 already exempt leaves zero, so the whole Total
                ' goes to PGR1 and Gravado.
                If Not IsNothing(mCONCEPTOSANUALES) Then

                    Dim mex21 = mCONCEPTOSANUALES("EX21")

                    If (mPERIODO.IsAnioInicio) Then
                        mPRIMA = mEXENTO
                    Else
                        mPRIMA = mEXENTO - mex21.AcumuladoAnual

                    End If


                    If mPRIMA < 0 Then mPRIMA = 0
                    If mPRIMA > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mPRIMA
                        pc = .Item("PGR1")
                        pc.Total += (.Item("21").Total - mPRIMA)
                        .Item("21").Exento = mPRIMA
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else

                    If mEXENTO < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = mEXENTO
                        pc = .Item("PGR1")
                        pc.Total += (.Item("21").Total - mEXENTO)
                        .Item("21").Exento = mEXENTO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If

                ' Runs after either branch, adding the exempt portion to EXEN.
                pc = .Item("EXEN")
                pc.Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prior-year vacation premium, fully taxable. A capture sets Total to Cap1 as an amount;
    ''' without one, Total keeps its previous value, which is still added to PGR1.
    ''' </summary>
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("21A").Capturado Then

                    .Item("21A").Total = .Item("21A").Cap1

                End If

                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0

                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity award: the first nonzero of Cap1, Cap2 and Cap3 is taken as the amount. If all
    ''' three are zero, Total is not reset and its current value is added to PGR1. The whole amount
    ''' is taxable.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("22").Cap1 <> 0 Then

                    .Item("22").Total = .Item("22").Cap1

                ElseIf .Item("22").Cap2 <> 0 Then

                    .Item("22").Total = .Item("22").Cap2

                ElseIf .Item("22").Cap3 <> 0 Then

                    .Item("22").Total = .Item("22").Cap3

                End If

                .Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0

                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compensation: Cap1 is a direct amount, and Cap2 is a 30-day figure prorated by DNOM.Total,
    ''' which must be computed beforehand. Example: Cap2 3000 with DNOM 15 gives 1500.
    ''' </summary>
    Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("23").Cap1 <> 0 Then

                    .Item("23").Total = .Item("23").Cap1

                ElseIf .Item("23").Cap2 <> 0 Then

                    .Item("23").Total = .Item("23").Cap2 / 30 * .Item("DNOM").Total

                End If


                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0

                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule as concept 22 and is fully taxable; Total is left
    ''' as it was when nothing is captured.
    ''' </summary>
    Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("24").Cap1 <> 0 Then

                    .Item("24").Total = .Item("24").Cap1

                ElseIf .Item("24").Cap2 <> 0 Then

                    .Item("24").Total = .Item("24").Cap2

                ElseIf .Item("24").Cap3 <> 0 Then

                    .Item("24").Total = .Item("24").Cap3

                End If


                .Item("PGR1").Total += .Item("24").Total

                .Item("24").Exento = 0

                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive: the first nonzero capture becomes the amount, all of it taxable, with no reset
    ''' when all three inputs are zero.
    ''' </summary>
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then

                    .Item("25").Total = .Item("25").Cap1

                ElseIf .Item("25").Cap2 <> 0 Then

                    .Item("25").Total = .Item("25").Cap2

                ElseIf .Item("25").Cap3 <> 0 Then

                    .Item("25").Total = .Item("25").Cap3

                End If


                .Item("PGR1").Total += .Item("25").Total

                .Item("25").Exento = 0

                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent aid is paid only in a period flagged IsMesFin; Total is cleared first, so other periods
    ''' add zero to PGR1 rather than a stale amount.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("27").Total = 0

                If mPERIODO.IsMesFin Then
                    If .Item("27").Cap1 <> 0 Then

                        .Item("27").Total = .Item("27").Cap1

                    ElseIf .Item("27").Cap2 <> 0 Then

                        .Item("27").Total = .Item("27").Cap2

                    ElseIf .Item("27").Cap3 <> 0 Then

                        .Item("27").Total = .Item("27").Cap3

                    End If

                End If

                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0

                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Interest takes the first nonzero capture as the amount, all taxable; like concepts 22, 24
    ''' and 25, it does not clear Total when nothing is captured.
    ''' </summary>
    Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("28").Cap1 <> 0 Then

                    .Item("28").Total = .Item("28").Cap1

                ElseIf .Item("28").Cap2 <> 0 Then

                    .Item("28").Total = .Item("28").Cap2

                ElseIf .Item("28").Cap3 <> 0 Then

                    .Item("28").Total = .Item("28").Cap3

                End If


                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0

                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
