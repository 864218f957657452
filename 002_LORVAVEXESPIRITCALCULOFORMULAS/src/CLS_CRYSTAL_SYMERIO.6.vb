' Computes payroll deduction concepts by reading and writing entries of a concept collection keyed
' by code strings such as "51B", "51C", "52" or "01A". Most methods first honour manually captured
' values (Capturado with Cap1, Cap2, Cap3) and otherwise compute a Total from other concepts, the
' worker's wages or rate rows in dbPORCIMSS. None of the functions assigns a return value: every
' result is left in the Total, Saldo, Exento or Gravado of a shared concept object. Call order
' matters, because 51F reads the 51J total and several formulas read 01A, 30, 21, 29 or the day
' concepts, which must already hold this period's values. Any exception is shown in a message box
' tagged with a method label, and the method stops.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_SYMERIO
    Implements I_FORMULARIO


#Region "Isr Prima Dominical"
    ''' <summary>
    ''' Builds the 51B total from up to three parts, for concepts 30, 21 and 29, each counted only
    ''' when that concept's Reglamento is 86. Each part spreads the yearly amount over a 30-day
    ''' month and adds it to the monthly wage. The tax difference over the wage-only tax, divided by
    ''' that monthly share, gives a rate, which is applied to the full amount. Example: daily wage
    ''' 100 gives 3000; SdoMes 3650 gives PImporte 300 and ImportePD 3300; if the tax rises by 30,
    ''' the rate is 0.1 and the part is 365.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A failure, such as a missing key in Item, ends the method through the message box.
        ' Totals already written before the failure stay as they are.
        Try

            '==================================================================================================================
            'CUANDO HAYA ISR DE PRIMA DOMINICAL:
            'CUANDO SE TRATE DE PRIMERO O ULTIMO CATORCENA DEL MES:
            'DIARIOS ISR = ((ISPT DE SUELDO MENSUAL +(ISPT DE PRIMA DOMINICAL/PRIMA_DOMINICAL*30/360)) -  (ISPT DE SUELDO_MENSUAL))/(PRIMA_DOMINICAL/360)
            'DIARIOS ISR = (4,123.71 ) - (2,926.33)/(360/360)= $1,197.38 DIARIO DE ISR
            '==================================================================================================================
            '
            'CUANDO HAY AGUINALDO
            'AGUINALDO ISR = ((ISPT DE SUELDO_DIARIO *30)+((ISPT DE SUELDO_DIARIO *30)+( AGUINALDO *30)) -  (ISPT DE SUELDO_DIARIO *30))/ (AGUINALDO *30) * (AGUINALDO)
            'AGUINALDO ISR = (6,633.30 ) - (5,353.98)/(1500) * (1500) = $1,281.32 DIARIO DE ISR
            '==================================================================================================================



            With mCONCEPTOS
                Dim SueldoMensual As Double
                Dim mImpuestos1 As New CLS_IMPUESTOS
                Dim mImpuestos2 As New CLS_IMPUESTOS
                Dim mImpuestos3 As New CLS_IMPUESTOS
                Dim mMes As Integer
                Dim SdoMes As Double

                Dim ISR_51, ISR_29, ISR_21 As Double

                ISR_29 = 0
                ISR_51 = 0
                ISR_21 = 0
                ' The month length is fixed at 30 days here, unlike d_51xx_REGLAMENTO_79_, which
                ' uses the real number of days in the period's month.
                mMes = 30
                SueldoMensual = mTRABAJADOR.SueldoDiario * mMes


                ' mImpuestos1 holds the tax on the wage alone and is the baseline subtracted in
                ' all three parts. It must be computed before any of them.
                mImpuestos1.CalculoReglamento113_(SueldoMensual)

                If .Item("30").Reglamento = 86 Then
                    ' A captured 51B wins outright. A captured 51D feeds ISR_51 only when its Cap3
                    ' is 1. A captured 51D with any other Cap3 leaves ISR_51 at 0, and concept
                    ' 30's own formula is skipped.
                    If .Item("51B").Capturado Then
                        ISR_51 = .Item("51B").Cap1
                    ElseIf .Item("51D").Capturado Then
                        If .Item("51D").Cap3 = 1 Then
                            ISR_51 = .Item("51D").Cap1
                        End If
                    Else
                        ' Only the part of concept 30 above the EX30 total is taxed. The same
                        ' pattern with EX21 is used for concept 21 below.
                        SdoMes = .Item("30").Total - .Item("EX30").Total
                        Dim PImporte, ImportePD As Double
                        Dim ImporteISR, Isrpd As Double
                        ' Converts the yearly amount to one 30-day month. Example: 7300 / 365 * 30
                        ' = 600.
                        PImporte = SdoMes / 365 * mMes

                        ImportePD = SueldoMensual + PImporte

                        mImpuestos2.CalculoReglamento113_(ImportePD)


                        ' The extra tax caused only by adding the monthly share to the wage.
                        ImporteISR = mImpuestos2.ISPT - mImpuestos1.ISPT
                        ' PImporte is 0 exactly when SdoMes is 0. The guard keeps the rate from
                        ' becoming NaN or Infinity, which Double division would return instead of
                        ' raising.
                        If Not PImporte = 0 Then
                            Isrpd = ImporteISR / PImporte
                            ISR_51 = SdoMes * Isrpd
                        Else
                            ISR_51 = 0
                        End If

                    End If
                Else
                    ISR_51 = 0
                End If

                If .Item("21").Reglamento = 86 Then
                    ' Same marginal-rate procedure as concept 30, but it uses its own tax object,
                    ' mImpuestos3, so the baseline in mImpuestos1 is left untouched.
                    SdoMes = .Item("21").Total - .Item("EX21").Total
                    Dim PImporte, ImportePD As Double
                    Dim ImporteISR, Isrpd As Double
                    PImporte = SdoMes / 365 * mMes

                    ImportePD = SueldoMensual + PImporte

                    mImpuestos3.CalculoReglamento113_(ImportePD)


                    ImporteISR = mImpuestos3.ISPT - mImpuestos1.ISPT
                    If Not PImporte = 0 Then
                        Isrpd = ImporteISR / PImporte
                        ISR_21 = SdoMes * Isrpd
                    Else
                        ISR_21 = 0
                    End If

                Else
                    ISR_21 = 0
                End If

                If .Item("29").Reglamento = 86 Then
                    ' Unlike 30 and 21, concept 29 is taxed on its whole total, with no exempt
                    ' concept subtracted.
                    SdoMes = .Item("29").Total
                    Dim PImporte, ImportePD As Double
                    Dim ImporteISR, Isrpd As Double
                    PImporte = SdoMes / 365 * mMes

                    ImportePD = SueldoMensual + PImporte

                    mImpuestos3.CalculoReglamento113_(ImportePD)


                    ImporteISR = mImpuestos3.ISPT - mImpuestos1.ISPT
                    If Not PImporte = 0 Then
                        Isrpd = ImporteISR / PImporte
                        ISR_29 = SdoMes * Isrpd
                    Else
                        ISR_29 = 0
                    End If

                Else
                    ISR_29 = 0
                End If

                ' A captured 51B keeps Cap1 and discards the three computed parts. Otherwise the
                ' sum is floored at 0, since a part can turn negative when the combined tax comes
                ' out below the baseline.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = ISR_51 + ISR_21 + ISR_29
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If

                ' For periods flagged IsEspecial but not IsEspecial2, the regular tax concepts
                ' 51A, 51, IMP1 and CRED are zeroed. This happens after 51B is set, whatever path
                ' produced it.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 51C either from the first non-zero captured value or as PGR3 times an effective tax
    ''' rate. That rate is the tax on one month's wage divided by that wage. Example: daily wage 200
    ''' in a 28-day month gives 5600; a tax of 560 gives rate 0.1; PGR3 of 1000 gives 51C = 100.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim mConceptof As CLS_CONCEPTO
            Dim mDiasPeriodo As Integer
            Dim ImpuestoDiario As Double = 0
            Dim SueldoMensual As Double
            Dim mImpuestos As New CLS_IMPUESTOS

            mConceptof = mCONCEPTOS.Item("51C")

            ' The captured cascade checks Cap1, then Cap2, then Cap3. When all three are 0, the
            ' total is forced to 0 rather than left unchanged.
            If mConceptof.Capturado Then
                If mConceptof.Cap1 <> 0 Then
                    mConceptof.Total = mConceptof.Cap1
                Else
                    If mConceptof.Cap2 <> 0 Then
                        mConceptof.Total = mConceptof.Cap2
                    Else
                        If mConceptof.Cap3 <> 0 Then
                            mConceptof.Total = mConceptof.Cap3
                        Else
                            mConceptof.Total = 0
                        End If
                    End If
                End If

            Else
                ' Days in the calendar month of the period's start date, from 28 to 31, so the
                ' monthly wage follows the real month length.
                mDiasPeriodo = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SueldoMensual = mTRABAJADOR.SueldoDiario * mDiasPeriodo
                mImpuestos.CalculoReglamento113_(SueldoMensual)
                ' A zero daily wage makes the divisor zero; Double division then returns NaN or
                ' Infinity instead of raising, so a zero divisor leaves the rate at 0.
                If Not SueldoMensual = 0 Then
                    ImpuestoDiario = mImpuestos.ISPT / SueldoMensual
                End If

                Dim Pimporte As Double
                Dim mConceptoAuxiliar79 As Double

                ' mCONCEPTOS("PGR3") uses the collection's default Item property, the same lookup
                ' as .Item("PGR3").
                Pimporte = mCONCEPTOS("PGR3").Total
                mConceptoAuxiliar79 = Pimporte * ImpuestoDiario
                mConceptof.Total = mConceptoAuxiliar79

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "ISR Aguinaldo"

    ''' <summary>
    ''' Acts only when 51D is captured. With Cap3 at 0 the total is Cap1; with any other Cap3 it is
    ''' 0.01. d_51x_REGLAMENTO_86_ separately reads 51D's Cap1 when Cap3 is 1, so that value is used
    ''' there rather than here. When 51D is not captured, nothing is written.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("51D")


                If .Capturado Then
                    If .Cap3 = 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0.01
                    End If

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Otras Formulas"

#Region "Ajuste ISPT"

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the 51B total, without checking
    ''' Capturado. When all three are 0, the existing total is left as it was, unlike the 51C
    ''' cascades, which force 0.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("51B").Cap2 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap2
                    Else
                        If .Item("51B").Cap3 <> 0 Then
                            .Item("51B").Total = .Item("51B").Cap3
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Ajuste de Crédito al Salario"
    ''' <summary>
    ''' A captured 51C uses Cap1, or 0. Otherwise each balance row keyed "51C" adds one installment
    ''' to the 51C total, and the remaining balance is stored in Saldo. Example: Saldo 500 with
    ''' Descuento 200 leaves 300, so 200 is added and Saldo becomes 300. Saldo 150 with Descuento
    ''' 200 leaves -50, so the whole 150 is added and Saldo becomes 0.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim mSdoP As Double 'Para Guardar el Saldo Acumulado
            Dim mSaldo As CLS_SALDOS
            Dim mConceptof As CLS_CONCEPTO

            If mCONCEPTOS.Item("51C").Capturado Then
                If Not mCONCEPTOS.Item("51C").Cap1 = 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If

            Else
                ' With no balance collection, 51C keeps whatever total it already had.
                If Not mSALDOS Is Nothing Then
                    For Each mSaldo In mSALDOS
                        If mSaldo.ClaveConcepto = "51C" Then
                            mSdoP = mSaldo.Saldo - mSaldo.Descuento
                            mConceptof = mCONCEPTOS.Item("51C")
                            ' += adds to the current total instead of replacing it. Several
                            ' matching rows therefore accumulate, while Saldo keeps only the last
                            ' row's remainder.
                            mConceptof.Total += IIf(mSdoP > 0, mSaldo.Descuento, mSaldo.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(mSdoP > 0, mSdoP, 0)
                        End If
                    Next
                End If


            End If


        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "Calculo Complemento Subsidio al Empleo"

    ''' <summary>
    ''' Same first non-zero cascade as 51B, applied to 51E. It ignores Capturado and leaves the
    ''' total unchanged when Cap1, Cap2 and Cap3 are all 0.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                Else
                    If .Item("51E").Cap2 <> 0 Then
                        .Item("51E").Total = .Item("51E").Cap2
                    Else
                        If .Item("51E").Cap3 <> 0 Then
                            .Item("51E").Total = .Item("51E").Cap3
                        End If
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region "Conceptos Especiales"


#Region "ISR_RLISR_ART_148142_"

    ''' <summary>
    ''' A captured 51B keeps Cap1; otherwise its total is left as computed elsewhere. Exento and
    ''' Gravado are zeroed in every case.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0


            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "ISR_INDEM_"
    ''' <summary>
    ''' Same pattern for 51C: Cap1 when captured, and Exento and Gravado always cleared.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0


            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "ISR_AJUSTE_ANUAL_"
    ''' <summary>
    ''' Same pattern for 51D. d_51D_AjusteAnualIspt also writes 51D's total, so whichever of the two
    ''' runs last decides it.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0


            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "AJUSTE_MES_ANT_SUBS_EMPLEO"

    ''' <summary>
    ''' Same pattern for 51E: the captured Cap1 overrides the total, and both Exento and Gravado are
    ''' reset to 0.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0


            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "ISR_HONORARIOS_"
    ''' <summary>
    ''' Always recomputes 51G as 0.1 of the 01A total, with no capture override. Example: 01A of
    ''' 5000 gives 500.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim mImporte, mPorcentaje, mImpuesto As Double
                With mCONCEPTOS

                    mImporte = .Item("01A").Total
                    mPorcentaje = 0.1
                    mImpuesto = mImporte * mPorcentaje

                    .Item("51G").Total = mImpuesto
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "ISR_RET_HON_ASIMILABL_"

    ''' <summary>
    ''' Same pattern for 51H: Cap1 when captured, and Exento and Gravado cleared on every call.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0


            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "AJUSTE_MENSUAL_SUBSIDIO_E_"

    ''' <summary>
    ''' Same pattern for 51I: Cap1 when captured, and Exento and Gravado cleared on every call.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0


            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "IVA_CAUSADO_HONORARIOS"
    ''' <summary>
    ''' Unless captured, 51J is the 01A total times 0.16, stored as a negative number. Example: 01A
    ''' of 5000 gives -800.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    'Cambio a peticion 11-NOV-2011
                    'Se agrego el * -1 a la formula
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If

                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0


            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "IVA_RETENIDO"
    ''' <summary>
    ''' Unless captured, 51F is two thirds of the 51J total with the sign flipped, so 51J must be
    ''' computed first. Example: 51J of -800 gives -800 / 3 * 2 = -533.33, then * -1 = 533.33. A
    ''' positive 51J gives a negative 51F.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    'Cambio a peticion 11-NOV-2011
                    'Se agrego el * -1 a la formula
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0


            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try

    End Function

#End Region

#End Region

#Region "Conceptos 52 xx"


#Region "Concepto IMSS Variable Textil"


    '==================================================================================='
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Computes concept 52 from day counts for the period, the worker's SueldoIntegrado and the
        ' newest dated rate row in dbPORCIMSS. The result is the sum of five parts, and the two
        ' capped parts are also stored in 52A. Captured values bypass the calculation, and a daily
        ' wage under the threshold yields 0.
        Try
            'Vairibles
            '=======================================================================
            Dim i, mDiasi, mDiasLAV As Integer

            With mCONCEPTOS
                Dim FactorIntegracion As Double
                Dim mDiasMesTrabajador As Integer
                Dim mDiasMes As Integer
                Dim mvig As Double
                Dim mpend As Double
                Dim mPorcImss As Double
                Dim IMSSEnfMat, IMSSCesV As Double
                Dim mDiasMov, mDiasMovTrabajador2, mDiasMovTrabajador3, mDiasMovTrabajador4, mDiasMovTrabajador5, mDiasMovTrabajador6 As Integer
                Dim IMSSPatIVSinMayor As Integer
                Dim IMSSEnfermMaep As Integer
                Dim mCpt52 As CLS_CONCEPTO
                Dim SueldoDiarioRegistrado As Double

                Dim msFiltroSDRegistrado As DataRow()
                Dim mdrFiltroSDRegistrado As DataRow

                ' mvig, the UMA_Diario parameter, is the unit for every threshold below: three
                ' times it for the worker share, and the ivst and cvst multiples for the caps.
                mvig = gPARAMS02.UMA_Diario
                mpend = gPARAMS02.UMA_Diario
                ' Calendar length of the period's starting month, from 28 to 31. It is used for
                ' the extra-day rule below.
                mDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                mDiasi = mANUALES.Item("DAUS").AcumuladoMensual
                mDiasi -= mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual

                If i >= 7 Then
                    mDiasi = mDiasi - 7
                Else
                    mDiasi = 0
                End If

                ' Working days in this period: DAUS minus the DINCAP, DIASM and DIAST totals. A
                ' negative combined count is clamped to 0 below.
                mDiasLAV = .Item("DAUS").Total

                mDiasLAV -= .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total
                mDiasMesTrabajador = mDiasi + mDiasLAV
                mDiasMesTrabajador = IIf(mDiasMesTrabajador < 0, 0, mDiasMesTrabajador)


                ' Days the contributions are charged for: DVIG plus DPEND, with one extra day
                ' added in the case tested next.
                mDiasMov = .Item("DVIG").Total + .Item("DPEND").Total

                Dim sFaltas18 As Integer

                sFaltas18 = 0

                ' Adds one day only when all of these hold: the month has 31 days, the category
                ' starts with "Q" or "M", the period closes the month, the worker's
                ' CategoriaFactor is "C" and PagoConfianza is on. Example: 15 + 15 charged days
                ' become 31.
                If mDiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    sFaltas18 = 1
                End If

                mCpt52 = mCONCEPTOS.Item("52")

                mDiasMov = mDiasMov + sFaltas18

                ' Counts 2 to 4 subtract the absence concepts from mDiasMov; counts 5 and 6 also
                ' subtract mDiasLAV. Each is floored at 0. Example: mDiasMov 31, absences 2 and
                ' mDiasLAV 10 give 29 for counts 2 to 4 and 19 for counts 5 and 6.
                mDiasMovTrabajador2 = mDiasMov - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                mDiasMovTrabajador3 = mDiasMov - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                mDiasMovTrabajador4 = mDiasMov - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                mDiasMovTrabajador5 = mDiasMov - mDiasLAV - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                mDiasMovTrabajador6 = mDiasMov - mDiasLAV - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                mDiasMovTrabajador2 = IIf(mDiasMovTrabajador2 < 0, 0, mDiasMovTrabajador2)
                mDiasMovTrabajador3 = IIf(mDiasMovTrabajador3 < 0, 0, mDiasMovTrabajador3)
                mDiasMovTrabajador4 = IIf(mDiasMovTrabajador4 < 0, 0, mDiasMovTrabajador4)
                mDiasMovTrabajador5 = IIf(mDiasMovTrabajador5 < 0, 0, mDiasMovTrabajador5)
                mDiasMovTrabajador6 = IIf(mDiasMovTrabajador6 < 0, 0, mDiasMovTrabajador6)

                '==================================================================================='
                'NUEVO CONCEPTO 052: IMSS VARIABLE
                'SE BUSCARA EXISTA
                '==================================================================================='

                If mCpt52.Capturado Then
                    ' Captured values use the first non-zero of Cap1, Cap2 and Cap3, or 0. Only
                    ' the Cap1 path also adds its amount to the DNOM total, so recalculating with
                    ' the same capture adds it again.
                    If mCpt52.Cap1 <> 0 Then
                        mCpt52.Total = mCpt52.Cap1
                        'Se suma al concepto D(Dias Nominales) el cap1 del conc.52
                        mCONCEPTOS.Item("DNOM").Total += mCpt52.Cap1
                    Else
                        If mCpt52.Cap2 <> 0 Then
                            mCpt52.Total = mCpt52.Cap2
                        Else
                            If mCpt52.Cap3 <> 0 Then
                                mCpt52.Total = mCpt52.Cap3
                            Else
                                mCpt52.Total = 0
                            End If
                        End If
                    End If

                    'Si no esta Capturado Se caluclara
                    'SE CALCULARA
                Else

                    'Se verifica salario minimo, si no llega no se le descuenta el Imss
                    If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                        ' A daily wage below SalarioMinimoDf times 1.0452 gets no deduction.
                        ' Example: a SalarioMinimoDf of 100 sets the threshold at 104.52. 52A is
                        ' not written on this path.
                        mCONCEPTOS.Item("52").Total = 0
                    Else

                        Dim SueldoDiario, CuotaObrera, mRiesgoSinMayor19, mRiesgoMayorUma19, mEnfermedadMaternidad20, mEnfermedadMaternidad21 As Double
                        Dim m1, m2 As Double

                        '==================================================================================='
                        'CALCULO DE LA CUOTA OBRERA
                        '==================================================================================='
                        SueldoDiario = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                        FactorIntegracion = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / mDiasMov

                        ' Every part below is based on the worker's SueldoIntegrado, not on the
                        ' daily figure computed just above.
                        SueldoDiarioRegistrado = mTRABAJADOR.SueldoIntegrado

                        '==================================================================================='
                        'SE VERIFICA EL SUELDO REGISTRADO HISTORICAMENTE AL IMSS PARA CALCULAR LAS PORCENTAJES
                        '==================================================================================='

                        msFiltroSDRegistrado = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                        ' Uses the most recent rate row dated up to the period's start. With no row,
                        ' every rate stays 0 and 52 comes out 0.
                        If msFiltroSDRegistrado.Length > 0 Then

                            ' Rows are sorted by FECHA descending, so index 0 is the latest row on
                            ' or before the period start. The date is written in the MM/dd/yyyy
                            ' form with the invariant culture so that the DataTable filter reads
                            ' it the same way on any machine.
                            mdrFiltroSDRegistrado = msFiltroSDRegistrado(0)


                            ' Null columns become 0. cvst and ivst are stored in Integer
                            ' variables, so fractional values in those columns are rounded to
                            ' whole UMA multiples.
                            mPorcImss = IIf(Not IsDBNull(mdrFiltroSDRegistrado("cpt")), mdrFiltroSDRegistrado("cpt"), 0)
                            mRiesgoSinMayor19 = IIf(Not IsDBNull(mdrFiltroSDRegistrado("pdt")), mdrFiltroSDRegistrado("pdt"), 0)
                            mRiesgoMayorUma19 = IIf(Not IsDBNull(mdrFiltroSDRegistrado("crpt")), mdrFiltroSDRegistrado("crpt"), 0)
                            mEnfermedadMaternidad21 = IIf(Not IsDBNull(mdrFiltroSDRegistrado("ivt")), mdrFiltroSDRegistrado("ivt"), 0)
                            mEnfermedadMaternidad20 = IIf(Not IsDBNull(mdrFiltroSDRegistrado("cvt")), mdrFiltroSDRegistrado("cvt"), 0)

                            IMSSPatIVSinMayor = IIf(Not IsDBNull(mdrFiltroSDRegistrado("cvst")), mdrFiltroSDRegistrado("cvst"), 0)
                            IMSSEnfermMaep = IIf(Not IsDBNull(mdrFiltroSDRegistrado("ivst")), mdrFiltroSDRegistrado("ivst"), 0)

                        End If


                        ' The worker share applies only to the part of the registered wage above
                        ' three times mvig. Example: 400 - 300 = 100, times 0.4% times 30 days =
                        ' 12. A wage below the threshold gives a negative value, which is clamped
                        ' to 0.
                        CuotaObrera = (SueldoDiarioRegistrado - (mvig * 3)) * (mPorcImss / 100) * mDiasMovTrabajador2
                        If CuotaObrera < 0 Then CuotaObrera = 0

                        '===================================================================================
                        'CALCULO DE CESANTIA Y VEJEZ 
                        '=================================================================================== 

                        IMSSCesV = (SueldoDiarioRegistrado * (mRiesgoSinMayor19 / 100) * mDiasMovTrabajador3)

                        '===================================================================================
                        'CALCULO DE CESANTIA Y VEJEZ NO SUJETO A TOPES
                        '=================================================================================== 

                        IMSSEnfMat = (SueldoDiarioRegistrado * (mRiesgoMayorUma19 / 100) * mDiasMovTrabajador4)

                        ' The base is capped at IMSSEnfermMaep times mvig. Example: ivst 25 with
                        ' mvig 100 caps it at 2500, so a SueldoIntegrado of 3000 is charged on
                        ' 2500. A SueldoIntegrado of 2000 is charged in full. This part uses day
                        ' count 5, which excludes worked days.
                        If mTRABAJADOR.SueldoIntegrado >= IMSSEnfermMaep * mvig Then
                            m1 = mvig * IMSSEnfermMaep * (mEnfermedadMaternidad21 / 100) * mDiasMovTrabajador5
                        Else
                            m1 = mTRABAJADOR.SueldoIntegrado * (mEnfermedadMaternidad21 / 100) * mDiasMovTrabajador5
                        End If


                        ' Same capping as above, using cvst for the cap, cvt for the rate and day
                        ' count 6.
                        If mTRABAJADOR.SueldoIntegrado >= IMSSPatIVSinMayor * mvig Then
                            m2 = mvig * IMSSPatIVSinMayor * (mEnfermedadMaternidad20 / 100) * mDiasMovTrabajador6
                        Else
                            m2 = mTRABAJADOR.SueldoIntegrado * (mEnfermedadMaternidad20 / 100) * mDiasMovTrabajador6
                        End If

                        If CuotaObrera < 0 Then
                            CuotaObrera = 0
                        End If

                        ' 52 includes m1 and m2, so 52A is a portion of 52 rather than an addition
                        ' to it.
                        mCONCEPTOS("52").Total = CuotaObrera + IMSSCesV + IMSSEnfMat + m1 + m2

                        mCONCEPTOS("52A").Total = m1 + m2

                    End If

                End If

            End With

        Catch ex As Exception
            ' The message label here differs from the method's declared name, so a search for the
            ' method name will not find this message text.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

#End Region


#End Region


End Class
