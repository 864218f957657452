' Computes concept amounts for one worker and period in a concept collection keyed by code strings
' such as "43", "45" or "46A", writing each concept's Total, Exento and Gravado and adding into
' shared accumulator concepts such as PGR1, PSGR, EX46 and EX49. Captured values win over computed
' ones: a concept marked Capturado, or one with a nonzero Cap1, Cap2 or Cap3, usually takes that
' value as its Total. Some functions depend on call order. p_46A_INCAPACIDAD_AL_40 fills the
' totals of 46B, 46C and 46D before their own functions mark them exempt, and p_44Z_LIQFAEMPTRAB_
' consumes and then zeroes 44, 44A and 28. Every function catches its own exceptions and shows
' them in a message box with the function name. None assigns a return value, so each returns
' Nothing and reports its results only through the collections it changes.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports System.Windows.Forms
Imports System.Data
Imports System.Math
Imports LORVAVEX.ESPIRIT.RHP.[IS].CLASES
Imports LORVAVEX.ESPIRIT.MINETRA.CORE

Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Uses the first nonzero of Cap1, Cap2 and Cap3 as the concept 43 total, adds it to PGR1, and
    ''' treats the whole amount as taxable. There is no Capturado check here, unlike most functions
    ''' below.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,  _
                            ByVal mPERIODO As CLS_PERIODO,  _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' The captures are tried in order Cap1, Cap2, Cap3. If all three are zero, Total
                ' is not reset and keeps whatever value concept 43 already held.
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                ' PGR1 accumulates with +=, so calling this function twice in one calculation adds
                ' the same total to PGR1 twice.
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0R
                ' With Exento forced to zero, Gravado always equals Total, e.g. Total 1200 gives
                ' Gravado 1200.
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets the concept 44 total either from a capture or from the saldo stored under key "54",
    ''' then marks the amount as neither exempt nor taxable. Nothing is added to an accumulator
    ''' here; p_44Z_LIQFAEMPTRAB_ later folds this total into 44Z.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,  _
                            ByVal mPERIODO As CLS_PERIODO,  _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Dim mVariables As CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mVariables = mANUALES
            mCONCEPTO = mCONCEPTOS.Item("44")
            With mCONCEPTO
                ' When captured but all three captures are zero, the total is explicitly set to 0
                ' rather than left as it was.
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
                Else
                    ' A missing saldo entry leaves Total untouched instead of raising an error, so
                    ' concept 44 then keeps any earlier value.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If
                .Exento = 0.0R
                .Gravado = 0.0R
            End With


        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_DevolucionFondoAhorroTrabajador for concept 44A, taking the uncaptured total
    ''' from the saldo under key "54A" and zeroing Exento and Gravado.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,  _
                    ByVal mPERIODO As CLS_PERIODO,  _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mVariables As CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mVariables = mANUALES
            mCONCEPTO = mCONCEPTOS.Item("44A")
            With mCONCEPTO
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
                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If
                End If
                .Exento = 0.0R
                .Gravado = 0.0R
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes to concept 43, the same concept p_43_ValesGasolina_ fills, so whichever of the two
    ''' runs later decides its Total. Only Total is set; Exento and Gravado keep their prior values,
    ''' and nothing is added to PGR1.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,  _
                            ByVal mPERIODO As CLS_PERIODO,  _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Dim mVariables As CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            mCONCEPTO = mCONCEPTOS.Item("43")
            With mCONCEPTO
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
                Else

                    ' The uncaptured total is the annual accumulation of concept 54 minus half of
                    ' the current total of concept 71. For example, AcumuladoAnual 10000 and a 71
                    ' total of 3000 give 10000 - 1500 = 8500. Concept 71 must already be computed
                    ' for this to use the current period's value.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_43_LiquidacionFondoAhorroTrabajador, applied to concept 43A. The uncaptured
    ''' total uses the same 54 and 71 figures, so 43 and 43A compute to equal amounts unless one of
    ''' them is captured.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,  _
                    ByVal mPERIODO As CLS_PERIODO,  _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mCONCEPTO As CLS_CONCEPTO


        Try

            mCONCEPTO = mCONCEPTOS.Item("43A")
            With mCONCEPTO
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
                Else

                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Merges concepts 44, 44A and 28 into 44Z. It must run after the functions that set those
    ''' three totals, because it reads them and then clears them.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,  _
                            ByVal mPERIODO As CLS_PERIODO,  _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Uncaptured, 44Z is the plain sum, e.g. 44 = 3000, 44A = 3000 and 28 = 450
                    ' give 6450. When captured with all captures zero, 44Z keeps its previous
                    ' total.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The three source totals are zeroed even when 44Z was captured, so the amount
                ' appears only once, under 44Z, and is not counted a second time through the
                ' source concepts.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0.0R
                .Item("44Z").Gravado = 0.0R
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 45 from day counts in the current collection. The amount is capped by a
    ''' monthly limit built from a daily factor, and only part of it, up to a remaining monthly
    ''' exempt allowance, is exempt. The exempt part goes to EX49 and the taxable part is added to
    ''' PSGR.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,  _
                            ByVal mPERIODO As CLS_PERIODO,  _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,  _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,  _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCollectionConceptos_ANUAL As CLS_COLLECTION_CONCEPTOS
        Dim mManuales As CLS_COLLECTION_CONCEPTOS
        Dim mTrabajadorCalc As CLS_TRABAJADORc = Nothing
        Try
            Dim mPeriodoCalc As CLS_PERIODO
            Dim mPeriodoPago As CLS_PERIODO_ANUAL
            mPeriodoCalc = mPERIODO
            mTrabajadorCalc = mTRABAJADOR
            mCollectionConceptos_ANUAL = mCONCEPTOS
            mManuales = mANUALES
            Dim mFactorDiario As Double
            Dim mExento_Diario As Double
            Dim mMensualExento_Acum As Double
            Dim mMensualAcumulado As Double
            Dim mMensual As Double
            Dim mExento As Double
            Dim mFactorUMA As Double = 1.16
            Dim mAcumuladoMensual As Double
            Dim mDiasPago As Integer
            ' The pay-day divisor is the number of days in the month of the period's start date,
            ' e.g. 28, 30 or 31.
            mDiasPago = Date.DaysInMonth(Year(mPeriodoCalc.FechaInicial), Month(mPeriodoCalc.FechaInicial))
            ' Sums the day counts stored as totals of these concepts to get the days that count
            ' toward the monthly figure.
            mAcumuladoMensual = mCollectionConceptos_ANUAL("DNOM").Total + mCollectionConceptos_ANUAL("DVAC").Total + mCollectionConceptos_ANUAL("DFXV").Total + mCollectionConceptos_ANUAL("DPEND").Total + mCollectionConceptos_ANUAL("DIASC").Total + mCollectionConceptos_ANUAL("DIASZ").Total + mCollectionConceptos_ANUAL("SEPD").Total
            ' For workers whose type does not start with "S", the whole sum of DINCAP, DIASM and
            ' DIAST is subtracted at once. The right side is added up before -= applies.
            If Mid(mTrabajadorCalc.TipoTrabajador.Trim, 1, 1) <> "S" Then mAcumuladoMensual -= mCollectionConceptos_ANUAL("DINCAP").Total + mCollectionConceptos_ANUAL("DIASM").Total + mCollectionConceptos_ANUAL("DIAST").Total

            mAcumuladoMensual -= mCollectionConceptos_ANUAL("DIASF").Total 'Faltas al trabajo
            mAcumuladoMensual -= mCollectionConceptos_ANUAL("DIASJ").Total 'Faltas justificadas al trabajo
            mAcumuladoMensual -= mCollectionConceptos_ANUAL("DIASP").Total 'Permisos sin goce
            mAcumuladoMensual -= mCollectionConceptos_ANUAL("DIASR").Total 'Dias sin goce
            mAcumuladoMensual -= mCollectionConceptos_ANUAL("DIASS").Total 'Servicio militar
            mAcumuladoMensual -= mCollectionConceptos_ANUAL("DIASX").Total 'Otras faltas
            ' AplicaUma must equal the exact string "SI" to choose UMA_Diario. The exempt daily
            ' base uses the separate Exento_UMA flag, so the limit and the exemption can use
            ' different bases.
            mFactorDiario = IIf(mCollectionConceptos_ANUAL("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mExento_Diario = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The monthly limit is the daily factor times 30.4, prorated by days counted over days
            ' in the month. For example, factor 100 in a 31-day month with 28 counted days gives
            ' 3040 / 31 * 28 ≈ 2745.81. Zero counted days make the limit zero.
            mMensualAcumulado = mFactorDiario * 30.4
            mMensualAcumulado = mMensualAcumulado / mDiasPago * mAcumuladoMensual
            ' The exempt allowance is the exempt daily base times 30.4, less what EX49 has already
            ' accumulated this month in the second collection, floored at 0. For example, 3040 -
            ' 1000 = 2040, while 3040 - 3500 becomes 0.
            mMensualExento_Acum = mExento_Diario * 30.4
            mMensualExento_Acum -= mManuales("EX49").AcumuladoMensual
            mMensualExento_Acum = IIf(mMensualExento_Acum <= 0, 0, mMensualExento_Acum)
            ' A captured amount comes from Cap1 only and skips the monthly limit. It is still
            ' split so that at most the remaining allowance is exempt.
            If mCollectionConceptos_ANUAL("45").Capturado Then
                mMensual = mCollectionConceptos_ANUAL("45").Cap1
                If mMensual > mMensualExento_Acum Then
                    mExento = mMensualExento_Acum
                Else
                    mExento = mMensual
                End If
            Else
                ' The uncaptured path clears Total first and stores the counted days in Cap3,
                ' overwriting any value there.
                mMensual = 0
                mCollectionConceptos_ANUAL("45").Total = 0
                mCollectionConceptos_ANUAL("45").Cap3 = mAcumuladoMensual
                Dim mImporte As Double = 0
                ' Type "S" workers get a fixed amount prorated by days, e.g. 1000 / 30 * 30 =
                ' 1000. Other workers get daily salary times days times ValesDespensaCp, which is
                ' used here as a multiplier, e.g. 400 * 30 * 0.1 = 1200.
                If Mid(mTrabajadorCalc.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mImporte = gPARAMS02.ValesDespensaSc
                    mMensual = mImporte / mDiasPago * mAcumuladoMensual
                Else
                    mImporte = gPARAMS02.ValesDespensaCp
                    mMensual = mTrabajadorCalc.SueldoDiario * mAcumuladoMensual * mImporte
                End If
                ' The computed amount never exceeds the monthly limit from above. The exempt part
                ' is then the smaller of the amount and the allowance.
                If mMensual > mMensualAcumulado Then
                    mMensual = mMensualAcumulado
                End If
                If mMensual > mMensualExento_Acum Then
                    mExento = mMensualExento_Acum
                Else
                    mExento = mMensual
                End If
            End If
            ' Nothing is written when the amount is zero or negative. A captured concept then
            ' keeps its old Total, while an uncaptured one stays at the 0 set above.
            If mMensual > 0 Then

                mCollectionConceptos_ANUAL("45").Total = mMensual
                mCollectionConceptos_ANUAL("EX49").Total = mExento 'Tope de exento
                mCollectionConceptos_ANUAL("45").Exento = mExento
                ' Only the taxable part goes to PSGR. For example, amount 2500 with allowance 2040
                ' gives Exento 2040 and adds 460.
                mCollectionConceptos_ANUAL("PSGR").Total += mCollectionConceptos_ANUAL("45").Total - mCollectionConceptos_ANUAL("45").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTrabajadorCalc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing unless Subsidio_Incap is nonzero. The value of that parameter also chooses
    ''' whether the total is fully taxable or fully exempt.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,  _
                            ByVal mPERIODO As CLS_PERIODO,  _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mTrabajadorCalc As CLS_TRABAJADORc = mTRABAJADOR
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If .Item("46").Cap1 <> 0 Then
                        ' Cap1 is treated as days at 40% of daily salary, e.g. salary 500 and Cap1
                        ' 3 give 600. Cap2 is treated as days at full daily salary, and Cap3 as a
                        ' direct amount. If all three are zero, the total is left unchanged.
                        .Item("46").Total = mTrabajadorCalc.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTrabajadorCalc.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' Mode 1 makes everything taxable and mode 2 makes everything exempt. Any
                    ' other nonzero mode sets the total but leaves Exento and Gravado as they
                    ' were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills the totals of 46A, 46B, 46C and 46D from the worker's first row in
    ''' gdtINCAPACIDADESANTI, then marks 46A as exempt. It must run before p_46B, p_46C and p_46D,
    ''' which only mark the totals this function leaves.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc,  _
                        ByVal mPERIODO As CLS_PERIODO,  _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mConceptosCalc As CLS_COLLECTION_CONCEPTOS
        Dim mTrabajadorCalc As CLS_TRABAJADORc
        Try
            mConceptosCalc = mCONCEPTOS
            mTrabajadorCalc = mTRABAJADOR
            Dim mINCAP_40 As Double
            Dim mINCAP_60 As Double
            Dim mINCAP_RT As Double
            Dim mINCAP_MAT As Double

            ' A captured 46A takes Cap1, and 46B through 46D are not touched on this path.
            If mConceptosCalc("46A").Capturado Then
                mConceptosCalc("46A").Total = mConceptosCalc("46A").Cap1
            Else
                Dim dr As DataRow
                Dim drOut() As DataRow
                Dim mFiltro As String
                Dim Dias As Integer
                Dim tipo As String
                Dim clasificacion As String
                ' Single quotes in the worker key are doubled so the key stays inside the quoted
                ' literal of the DataTable.Select filter expression.
                mFiltro = "(CLAVE_TRABAJADOR = '" & mTrabajadorCalc.Clave.Trim.Replace("'", "''") & "')"
                drOut = gdtINCAPACIDADESANTI.Select(mFiltro)
                ' Only the first matching row is used. With no row, the four locals keep their
                ' default of 0, so all four totals are set to 0 below.
                If drOut.Length > 0 Then
                    dr = drOut(0)
                    Dias = dr("duracion")
                    tipo = dr("tipo")
                    clasificacion = dr("clasificacion")
                    mINCAP_40 = 0
                    mINCAP_60 = 0
                    mINCAP_RT = 0
                    mINCAP_MAT = 0

                    ' For type EG with a classification starting with "2", three days are removed
                    ' only when the duration exceeds 3, e.g. 7 becomes 4 while 3 stays 3.
                    If tipo.Trim = "EG" Then
                        If Mid(clasificacion, 1, 1) = "2" Then
                            If Dias > 3 Then
                                Dias -= 3
                            End If
                        End If
                    End If
                    ' Wrapping both the list and the factor in commas makes InStr match whole
                    ' codes only, so "CB" matches but "C" does not. A nonzero position converts to
                    ' True.
                    If InStr(",CB,CC,CD,CE,SA,", "," & mTrabajadorCalc.TipoFactor.Trim & ",") Then
                        If tipo.Trim = "EG" Then
                            ' EG splits daily salary times days into 40% and 60% parts, e.g.
                            ' salary 400 for 4 days gives 640 for 46A and 960 for 46B. AT and RT
                            ' go to 46C at integrated salary, and POS, ENL, PRE and MAT go to 46D.
                            ' Any other type leaves all four at 0.
                            mINCAP_40 = mTrabajadorCalc.SueldoDiario * Dias * 0.4
                            mINCAP_60 = mTrabajadorCalc.SueldoDiario * Dias * 0.6
                            mINCAP_RT = 0.0R
                            mINCAP_MAT = 0.0R
                        Else
                            If tipo.Trim = "AT" Or tipo.Trim = "RT" Then
                                mINCAP_40 = 0.0R
                                mINCAP_60 = 0.0R
                                mINCAP_RT = mTrabajadorCalc.SueldoIntegrado * Dias
                                mINCAP_MAT = 0.0R
                            End If
                            If tipo.Trim = "POS" Or tipo.Trim = "ENL" Or tipo.Trim = "PRE" Or tipo.Trim = "MAT" Then
                                mINCAP_40 = 0.0R
                                mINCAP_60 = 0.0R
                                mINCAP_RT = 0.0R
                                mINCAP_MAT = mTrabajadorCalc.SueldoIntegrado * Dias
                            End If
                        End If
                    Else
                        ' Outside the factor list, EG gives only the 60% part, and it is based on
                        ' integrated salary instead of daily salary. 46A stays 0 in this case.
                        If tipo.Trim = "EG" Then
                            mINCAP_40 = 0.0R
                            mINCAP_60 = mTrabajadorCalc.SueldoIntegrado * Dias * 0.6
                            mINCAP_RT = 0.0R
                            mINCAP_MAT = 0.0R
                        Else
                            If tipo.Trim = "AT" Or tipo.Trim = "RT" Then
                                mINCAP_40 = 0.0R
                                mINCAP_60 = 0.0R
                                mINCAP_RT = mTrabajadorCalc.SueldoIntegrado * Dias
                                mINCAP_MAT = 0.0R
                            End If
                            If tipo.Trim = "POS" Or tipo.Trim = "ENL" Or tipo.Trim = "PRE" Or tipo.Trim = "MAT" Then
                                mINCAP_40 = 0.0R
                                mINCAP_60 = 0.0R
                                mINCAP_RT = 0.0R
                                mINCAP_MAT = mTrabajadorCalc.SueldoIntegrado * Dias
                            End If
                        End If
                    End If
                End If
                ' Each of the four totals is overwritten, so values from an earlier run of this
                ' function do not carry over.
                mConceptosCalc("46A").Total = mINCAP_40
                mConceptosCalc("46B").Total = mINCAP_60
                mConceptosCalc("46C").Total = mINCAP_RT
                mConceptosCalc("46D").Total = mINCAP_MAT
            End If
            ' 46A is fully exempt and added into EX46. EX46 is only ever increased in these
            ' functions, so each incapacity function called once adds its share once.
            mConceptosCalc("46A").Exento = mConceptosCalc("46A").Total
            mConceptosCalc("46A").Gravado = 0
            mConceptosCalc("EX46").Total += mConceptosCalc("46A").Exento
        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overrides 46B with Cap1 when captured, otherwise keeps the total set by
    ''' p_46A_INCAPACIDAD_AL_40. The whole amount is exempt and added into EX46.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("46B").Capturado Then .Item("46B").Total = .Item("46B").Cap1
                .Item("46B").Exento = .Item("46B").Total
                .Item("46B").Gravado = 0
                .Item("EX46").Total += .Item("46B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same handling as 46B for concept 46C: Cap1 when captured, otherwise the total from
    ''' p_46A_INCAPACIDAD_AL_40, fully exempt and added into EX46.
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("46C").Capturado Then .Item("46C").Total = .Item("46C").Cap1
                .Item("46C").Exento = .Item("46C").Total
                .Item("46C").Gravado = 0
                .Item("EX46").Total += .Item("46C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same handling for concept 46D, whose uncaptured total also comes from
    ''' p_46A_INCAPACIDAD_AL_40.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("46D").Capturado Then .Item("46D").Total = .Item("46D").Cap1
                .Item("46D").Exento = .Item("46D").Total
                .Item("46D").Gravado = 0
                .Item("EX46").Total += .Item("46D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same handling for concept 46E. No function here computes an uncaptured 46E total, so without
    ''' a capture the existing Total is used as it stands.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("46E").Capturado Then .Item("46E").Total = .Item("46E").Cap1
                .Item("46E").Exento = .Item("46E").Total
                .Item("46E").Gravado = 0
                .Item("EX46").Total += .Item("46E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46E_INC_IMSS_60_N : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 47 takes Cap1, otherwise the existing total is kept. The total is added to PGR1
    ''' and is fully taxable.
    ''' </summary>
    Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("47").Capturado Then .Item("47").Total = .Item("47").Cap1
                .Item("PGR1").Total += .Item("47").Total
                .Item("47").Exento = 0
                .Item("47").Gravado = (.Item("47").Total - .Item("47").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_47_REMBOLSO_GAS_MEDI for concept 48: Cap1 when captured, added to PGR1,
    ''' Gravado equal to Total.
    ''' </summary>
    Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("48").Capturado Then .Item("48").Total = .Item("48").Cap1
                .Item("PGR1").Total += .Item("48").Total
                .Item("48").Exento = 0
                .Item("48").Gravado = (.Item("48").Total - .Item("48").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Same pattern for concept 49Y: Cap1 when captured, otherwise the existing total, added to
    ''' PGR1 and fully taxable.
    ''' </summary>
    Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("49Y").Capturado Then .Item("49Y").Total = .Item("49Y").Cap1
                .Item("PGR1").Total += .Item("49Y").Total
                .Item("49Y").Exento = 0
                .Item("49Y").Gravado = (.Item("49Y").Total - .Item("49Y").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 49Z, again adding its total to PGR1 with Exento zero.
    ''' </summary>
    Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("49Z").Capturado Then .Item("49Z").Total = .Item("49Z").Cap1
                .Item("PGR1").Total += .Item("49Z").Total
                .Item("49Z").Exento = 0
                .Item("49Z").Gravado = (.Item("49Z").Total - .Item("49Z").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero capture of concept 50 as its total, with no Capturado check, adds it
    ''' to PGR1 and makes it fully taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTOSQUIN As CLS_COLLECTION_CONCEPTOS
        Dim mSUELDO As Double
        Dim mSEMANAL As Double
        Dim mDias As Integer
        Dim MQuincena As Double
        Dim mSalario As Double
        Try
            mCONCEPTOSQUIN = mCONCEPTOS
            ' If Cap1, Cap2 and Cap3 are all zero, the previous total is kept and is still added
            ' to PGR1 below.
            If mCONCEPTOSQUIN("50").Cap1 <> 0 Then
                mCONCEPTOSQUIN("50").Total = mCONCEPTOSQUIN("50").Cap1
            ElseIf mCONCEPTOSQUIN("50").Cap2 <> 0 Then
                mCONCEPTOSQUIN("50").Total = mCONCEPTOSQUIN("50").Cap2
            ElseIf mCONCEPTOSQUIN("50").Cap3 <> 0 Then
                mCONCEPTOSQUIN("50").Total = mCONCEPTOSQUIN("50").Cap3
            End If
            mCONCEPTOSQUIN("PGR1").Total += mCONCEPTOSQUIN("50").Total
            mCONCEPTOSQUIN("50").Exento = 0
            mCONCEPTOSQUIN("50").Gravado = (mCONCEPTOSQUIN("50").Total - mCONCEPTOSQUIN("50").Exento)
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
