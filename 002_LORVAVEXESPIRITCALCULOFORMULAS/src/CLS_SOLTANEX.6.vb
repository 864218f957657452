' Computes single payroll concepts. Each method reads one keyed entry of the concepts collection
' (its Capturado flag and its Cap1, Cap2 and Cap3 inputs), sets its Total, and splits that Total
' into Exento and Gravado. Most methods also add an amount to running totals (PGR1, PGR2, PGR3 or
' PSGR) kept in the same collection. The aguinaldo, PTU and savings-fund methods also write their
' exempt share into the companion entries EX30, EX31 and EX42. Day-count entries such as DVIG,
' DNOM or DAUS, concept 14 and the gPARAMS02 rates are only read here, so they must be in place
' before these methods run; because the running totals only grow with +=, each method should run
' once per calculation.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_SOLTANEX
    'PAGO VACACIONES NO DISPONIBLES
    Function p_25_VACACIONES_NO_DISPONIBLES_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            ' When the entry is not captured nothing happens at all: Total keeps its earlier value
            ' and PGR1 is untouched. Cap1 is a number of days paid at SueldoDiario, and Cap2 is a
            ' fixed amount used only when Cap1 is zero. For example, Cap1 = 3 with SueldoDiario
            ' 400 gives 1200, and Cap2 is ignored.
            If CONCEPTOS("25").Capturado Then
                If CONCEPTOS("25").Cap1 <> 0 Then
                    CONCEPTOS("25").Total = CONCEPTOS("25").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf CONCEPTOS("25").Cap2 <> 0 Then
                    CONCEPTOS("25").Total = CONCEPTOS("25").Cap2
                End If
                ' If Cap1 and Cap2 are both zero, Total is left as it was, but it is still added
                ' to PGR1 and treated as fully taxable.
                CONCEPTOS("PGR1").Total += CONCEPTOS("25").Total
                CONCEPTOS("25").Exento = 0
                CONCEPTOS("25").Gravado = CONCEPTOS("25").Total - CONCEPTOS("25").Exento
            End If
        Catch ex As Exception
            ' Shared pattern: any exception stops the rest of the method and leaves earlier writes
            ' in place. It is only shown in a message box, and the caller carries on.
            MessageBox.Show("p_25_VACACIONES_NO_DISPONIBLES_ : " & ex.Message)
        End Try
    End Function

    '/*********************REMBOLSO DE PRIMA DE ANTIGUEDAD O CONTIN. SALARIO*************************************
    Function p_26_RembolsoResponsabilidad(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            ' An uncaptured entry keeps its previous Total rather than being reset, and that value
            ' is still marked wholly exempt below.
            If CONCEPTOS("26").Capturado Then
                CONCEPTOS("26").Total = CONCEPTOS("26").Cap1
            End If
            ' The whole amount is exempt, and this method adds nothing to any running total.
            CONCEPTOS("26").Exento = CONCEPTOS("26").Total
            CONCEPTOS("26").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_26_RembolsoResponsabilidad : " & ex.Message)
        End Try
    End Function

    Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            ' Resetting Total first makes an uncaptured entry end at 0 instead of carrying an
            ' earlier value; p_26 does not do this.
            CONCEPTOS("27").Total = 0.0#

            If CONCEPTOS("27").Capturado Then
                CONCEPTOS("27").Total = CONCEPTOS("27").Cap1
            End If

            ' The whole amount is exempt and it is not accumulated anywhere.
            CONCEPTOS("27").Exento = CONCEPTOS("27").Total
            CONCEPTOS("27").Gravado = 0.0#

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function


    Function p_28_INTERESES_(mTRABAJADOR As CLS_TRABAJADORc,
                            mPERIODO As CLS_PERIODO,
                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS

            ' Capturado is not checked: the first nonzero of Cap1, Cap2 and Cap3 wins. For
            ' example, Cap1 = 0, Cap2 = 250 and Cap3 = 900 give 250. With all three zero, Total
            ' keeps its previous value.
            If CONCEPTOS("28").Cap1 <> 0 Then
                CONCEPTOS("28").Total = CONCEPTOS("28").Cap1
            ElseIf CONCEPTOS("28").Cap2 <> 0 Then
                CONCEPTOS("28").Total = CONCEPTOS("28").Cap2
            ElseIf CONCEPTOS("28").Cap3 <> 0 Then
                CONCEPTOS("28").Total = CONCEPTOS("28").Cap3
            End If

            ' Exento and Gravado are both zero, so the amount counts as neither exempt nor taxable
            ' and feeds no running total.
            CONCEPTOS("28").Exento = 0.0#
            CONCEPTOS("28").Gravado = 0.0#

        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function


    Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            ' Uses the same first-nonzero choice as p_28, also without checking Capturado.
            If CONCEPTOS("29").Cap1 <> 0 Then
                CONCEPTOS("29").Total = CONCEPTOS("29").Cap1
            ElseIf CONCEPTOS("29").Cap2 <> 0 Then
                CONCEPTOS("29").Total = CONCEPTOS("29").Cap2
            ElseIf CONCEPTOS("29").Cap3 <> 0 Then
                CONCEPTOS("29").Total = CONCEPTOS("29").Cap3
            End If

            ' The whole Total is taxable and is added to PGR1.
            CONCEPTOS("PGR1").Total += CONCEPTOS("29").Total
            CONCEPTOS("29").Exento = 0
            CONCEPTOS("29").Gravado = CONCEPTOS("29").Total - CONCEPTOS("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function


    Function p_29A_DIF_DE_SALARIO(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            ' An uncaptured entry keeps its previous Total, which is still added to PGR1.
            If CONCEPTOS("29A").Capturado Then
                CONCEPTOS("29A").Total = CONCEPTOS("29A").Cap1
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("29A").Total
            CONCEPTOS("29A").Exento = 0
            CONCEPTOS("29A").Gravado = CONCEPTOS("29A").Total - CONCEPTOS("29A").Exento

        Catch ex As Exception
            MessageBox.Show("p_29A_DIF_DE_SALARIO : " & ex.Message)
        End Try
    End Function

    Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'SI CONCEPTO ESTA CAPTURADO
            If mCONCEPTOS("30").Capturado Then
                'SI VIENEN A CALCULAR FINIQUITO
                If mCONCEPTOS("30").Cap2 <> 0 Then
                    ' Cap2, a fixed amount, takes priority here over Cap1 (days at SueldoDiario),
                    ' which is the reverse of the order in p_25.
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                ElseIf mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    ' Both branches assign 0, so a captured entry with Cap1 and Cap2 at zero ends
                    ' with Total 0.
                    If mCONCEPTOS("30").Cap1 = 0 Then
                        mCONCEPTOS("30").Total = 0
                    Else
                        mCONCEPTOS("30").Total = 0
                    End If
                End If

            Else    'SI NO ESTA CAPTURADO
                'CALCULO SOBRE LOS DIAS
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The exempt limit is 30 times UMA_Diario or 30 times SalarioMinimoDf, chosen by
            ' Exento_UMA, less what EX30 has already exempted this year. For example, a base of
            ' 100 gives 3000, and 1200 already accumulated leaves 1800.
            Dim Limite As Double
            Limite = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Comparing the string forms treats values that print the same as equal. This way a
            ' tiny floating-point residue from the subtraction cannot leave a small positive
            ' limit.
            If CStr(Limite) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                Limite = 0
            Else
                Limite -= mANUALES("EX30").AcumuladoAnual
            End If
            ' When the annual accumulation exceeds the limit, the negative remainder is floored to
            ' 0 and no further exemption is granted.
            Limite = IIf(Limite <= 0, 0, Limite)
            ' Trace with a limit of 1800 and a Total of 2500: EX30 and Exento become 1800, Gravado
            ' becomes 700, and PGR2 gains 700. In the else branch the full Total is exempt and
            ' PGR2 gains 0.
            If mCONCEPTOS("30").Total > Limite Then
                mCONCEPTOS("EX30").Total = Limite
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = Limite
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    '*****************************************************************************************
    '14.- PARTICIPACION DE LOS TRABAJADORES EN LAS UTILIDADES TPU
    '*****************************************************************************************
    Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc,
                        mPERIODO As CLS_PERIODO,
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' An uncaptured entry keeps its previous Total. A captured one takes the first nonzero
            ' of Cap1, Cap2 and Cap3, or 0 if all are zero.
            If CONCEPTOS("31").Capturado Then
                If CONCEPTOS("31").Cap1 <> 0 Then
                    CONCEPTOS("31").Total = CONCEPTOS("31").Cap1

                ElseIf CONCEPTOS("31").Cap2 <> 0 Then
                    CONCEPTOS("31").Total = CONCEPTOS("31").Cap2

                ElseIf CONCEPTOS("31").Cap3 <> 0 Then
                    CONCEPTOS("31").Total = CONCEPTOS("31").Cap3
                Else
                    CONCEPTOS("31").Total = 0
                End If
            End If

            Dim Limite As Double
            ' The limit is 15 times the chosen base. Unlike in p_30, it is not reduced by any
            ' annual accumulation. With a base of 100 the limit is 1500, so a Total of 2000 puts
            ' 1500 into EX31 and Exento and adds 500 to PGR3.
            Limite = IIf(CONCEPTOS("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            If CONCEPTOS("31").Total > Limite Then
                CONCEPTOS("EX31").Total = Limite
                CONCEPTOS("PGR3").Total += CONCEPTOS("31").Total - CONCEPTOS("EX31").Total
                CONCEPTOS("31").Exento = Limite
                CONCEPTOS("31").Gravado = CONCEPTOS("31").Total - CONCEPTOS("31").Exento
            Else
                CONCEPTOS("EX31").Total = CONCEPTOS("31").Total
                CONCEPTOS("PGR3").Total += CONCEPTOS("31").Total - CONCEPTOS("EX31").Total
                CONCEPTOS("31").Exento = CONCEPTOS("31").Total
                CONCEPTOS("31").Gravado = CONCEPTOS("31").Total - CONCEPTOS("31").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    Function p_31A_COMPENSACION_PTU_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("31A").Capturado Then
                ' Cap3 is a fixed amount; otherwise Total is Cap1 times Cap2. For example, 10
                ' times 150 gives 1500, and either factor at zero gives 0.
                If CONCEPTOS("31A").Cap3 <> 0 Then
                    CONCEPTOS("31A").Total = CONCEPTOS("31A").Cap3
                Else
                    CONCEPTOS("31A").Total = CONCEPTOS("31A").Cap1 * CONCEPTOS("31A").Cap2
                End If
            End If

            ' The whole amount is taxable and accumulates in PGR2.
            CONCEPTOS("PGR2").Total += CONCEPTOS("31A").Total
            CONCEPTOS("31A").Exento = 0
            CONCEPTOS("31A").Gravado = CONCEPTOS("31A").Total - CONCEPTOS("31A").Exento

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            ' Writes the same 31A entry as p_31A_COMPENSACION_PTU_ but accumulates into PGR1
            ' rather than PGR2. The Exento and Gravado left on 31A come from whichever of the two
            ' ran last, and each run adds to its own running total.
            If CONCEPTOS("31A").Capturado Then
                CONCEPTOS("31A").Total = CONCEPTOS("31A").Cap1
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("31A").Total
            CONCEPTOS("31A").Exento = 0
            CONCEPTOS("31A").Gravado = CONCEPTOS("31A").Total - CONCEPTOS("31A").Exento

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " & ex.Message)
        End Try
    End Function


    Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS
            ' Cap1 and Cap2 are both fixed amounts, with Cap1 checked first; Cap3 is not
            ' consulted.
            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If
            ' Fully taxable and accumulated in PGR2, including an uncaptured entry's previous
            ' Total.
            CONCEPTOS("PGR2").Total += CONCEPTOS("32B").Total
            mCONCEPTOS("32B").Exento = 0.0#
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function


    Function p_35_PROPINAS_(mTRABAJADOR As CLS_TRABAJADORc,
                       mPERIODO As CLS_PERIODO,
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            ' An uncaptured entry keeps its previous Total, which is still added to PGR1 as fully
            ' taxable.
            If mCONCEPTOS("35").Capturado Then
                mCONCEPTOS("35").Total = mCONCEPTOS("35").Cap1
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("35").Total
            mCONCEPTOS("35").Exento = 0
            mCONCEPTOS("35").Gravado = mCONCEPTOS("35").Total - mCONCEPTOS("35").Exento

        Catch ex As Exception
            MessageBox.Show("p_35_PROPINAS_ : " & ex.Message)
        End Try
    End Function


    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim varIVA As Double = 1.16
            Dim varBaseSalario As Double
            Dim varDiasTrabajados As Double
            Dim varC As CLS_CONCEPTO
            Dim mMontoPT As Double
            Dim mMontoAn As Double
            Dim mMontoInc As Double
            Dim mDias As Double
            Dim mTopeExento As Double

            varBaseSalario = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            varC = mCONCEPTOS("40")
            mDias = mPERIODO.Dias
            ' The trimmed CategoriaFactor decides the rate: exactly C selects PremioPuntualidadCp,
            ' and any other value selects the Sp rate.
            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                mMontoPT = gPARAMS02.PremioPuntualidadCp
            Else
                mMontoPT = gPARAMS02.PremioPuntualidadSp
            End If
            ' A captured entry takes the first nonzero of Cap1, Cap2 and Cap3 as a fixed amount,
            ' or 0 if all are zero.
            If varC.Capturado Then
                If varC.Cap1 <> 0 Then
                    varC.Total = varC.Cap1
                ElseIf varC.Cap2 <> 0 Then
                    varC.Total = varC.Cap2
                ElseIf varC.Cap3 <> 0 Then
                    varC.Total = varC.Cap3
                Else
                    varC.Total = 0
                End If
            Else 'SI NO ESTA CAPTURADO
                ' Paid days are the sum of these day-count entries, capped at the period's Dias.
                ' DPEND is then added after the cap and the result is floored at 0. For example,
                ' Dias 15 and a sum of 16 give 15, and DPEND 1 makes it 16.
                mMontoAn = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total

                mMontoAn = IIf(mMontoAn > mDias, mDias, mMontoAn)

                mMontoAn = mMontoAn + mCONCEPTOS("DPEND").Total

                mMontoAn = IIf(mMontoAn < 0, 0, mMontoAn)

                ' Cap3 keeps the day count on the entry, as the basis of the computed premium.
                varC.Cap3 = mMontoAn

                mMontoInc = mTRABAJADOR.SueldoDiario * mMontoAn

                ' The premium is SueldoDiario times days times the rate; for example, 200 × 16 ×
                ' 0.1 = 320.
                varC.Total = mMontoInc * mMontoPT

                ' Any DIASF or DIASS days cancel the whole premium after it has been computed.
                If mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASS").Total > 0 Then
                    varC.Total = 0
                End If

            End If

            ' Fully taxable, but it is not added to any running total.
            varC.Exento = 0
            varC.Gravado = varC.Total - varC.Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    Function p_40A_DESPENSA_C_MONTO(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            ' An uncaptured entry keeps its previous Total, which is still added to PGR1.
            If CONCEPTOS("40A").Capturado Then
                CONCEPTOS("40A").Total = CONCEPTOS("40A").Cap1
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("40A").Total
            CONCEPTOS("40A").Exento = 0
            CONCEPTOS("40A").Gravado = CONCEPTOS("40A").Total - CONCEPTOS("40A").Exento

        Catch ex As Exception
            MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & ex.Message)
        End Try
    End Function


    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim varBaseSalario As Double
            Dim varDiasTrabajados As Double
            Dim varC As CLS_CONCEPTO
            Dim mMontoInc As Double
            Dim mMontoAn As Double
            Dim mDias As Double

            ' The base is UMA_Diario only when AplicaUma is exactly SI. Below, this base, not the
            ' worker's salary, is multiplied by the days.
            varBaseSalario = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            varC = mCONCEPTOS("41")
            mDias = mPERIODO.Dias

            If varC.Capturado Then 'SI ESTA CAPTURADO
                If varC.Cap1 <> 0 Then 'SI LAS DIAS A CALCULAR SON DIFERENTES DE 0
                    varC.Total = varC.Cap1 'REALIZALO SOBRE LOS DIAS DE CALCULO
                ElseIf varC.Cap2 <> 0 Then ' SI ESTA CAPTURADO CON UN DEVENGADO FIJO
                    varC.Total = varC.Cap2
                ElseIf varC.Cap3 <> 0 Then
                    varC.Total = varC.Cap3
                Else
                    varC.Total = 0
                End If
            Else 'SI NO ESTA CAPTURADO
                ' Same paid-days rule as p_40: the sum is capped at Dias, DPEND is added after the
                ' cap, and the result is floored at 0.
                mMontoAn = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total

                mMontoAn = IIf(mMontoAn > mDias, mDias, mMontoAn)

                mMontoAn = mMontoAn + mCONCEPTOS("DPEND").Total

                mMontoAn = IIf(mMontoAn < 0, 0, mMontoAn)

                ' With a base of 100, 16 days and a rate of 0.1 the premium is 160. Unlike in
                ' p_40, DIASF and DIASS do not cancel it.
                mMontoInc = varBaseSalario * mMontoAn

                varC.Cap3 = mMontoAn

                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    varC.Total = mMontoInc * gPARAMS02.PremioAsistenciaCp
                Else
                    varC.Total = mMontoInc * gPARAMS02.PremioAsistenciaSp
                End If
            End If

            ' Fully taxable and not accumulated in any running total.
            varC.Exento = 0
            varC.Gravado = varC.Total - varC.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                            mPERIODO As CLS_PERIODO,
                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                            mSALDOS As CLS_SALDOS_COLLECTION,
                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                            MOD_CALCULO As String)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim mDias As Integer
        Dim varBaseSalario As Double
        Dim varDiasTrabajados As Double
        Dim mPermisos As Double
        Dim mDiasPagados As Double
        Dim mDias_XV_A_DF As Double
        Dim mLimiteGobFed As Double
        Dim mLimiteExcLFI As Double
        Dim mFondoAhorroMen As Double
        Dim mExentoDF As Double
        Dim mFondoAhorro As Double
        Dim mPermisosGS As Double = 0
        Dim mAUS As Double = 0
        Try
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES
            ' AplicaUma sizes the general cap and Exento_UMA sizes the exempt cap, so the two
            ' flags can pick different bases.
            varBaseSalario = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim exentoDF As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' General cap: base × 30.4166 × 10 × 0.13, then halved. With a base of 100 this is
            ' 3954.158 / 2 = 1977.079. It is applied only on the uncaptured path.
            mLimiteGobFed = varBaseSalario * 30.4166 * 10 * 0.13
            mLimiteGobFed /= 2

            ' Exempt cap: base × 30 × 10 × 0.13, less the EX42 amount already accumulated this
            ' month, floored at 0. A base of 100 gives 3900, and 3500 accumulated leaves 400.
            mLimiteExcLFI = exentoDF * 30 * 10 * 0.13
            mLimiteExcLFI -= ANUALES("EX42").AcumuladoMensual
            mLimiteExcLFI = IIf(mLimiteExcLFI <= 0, 0, mLimiteExcLFI)
            mDias = PERIODO.Dias

            If mCONCEPTOS("42").Capturado Then
                ' A captured entry uses Cap1 as a fixed amount; Cap2 and Cap3 are ignored, and a
                ' zero Cap1 gives 0.
                If mCONCEPTOS("42").Cap1 <> 0 Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    mFondoAhorro = mCONCEPTOS("42").Total
                Else
                    mFondoAhorro = 0
                    mCONCEPTOS("42").Total = mFondoAhorro
                End If

                ' In mode F, an entry not flagged IsFiniquito is zeroed and marked not captured,
                ' so no fund amount is paid or exempted.
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then ' SI VIENEN A CALCULAR FINIQUITO Y NO  ES VACACION QUE SE PAGA EN FINIQUITO
                    mFondoAhorro = 0
                    mCONCEPTOS("42").Cap1 = mFondoAhorro
                    mCONCEPTOS("42").Cap2 = mFondoAhorro
                    mCONCEPTOS("42").Cap3 = mFondoAhorro
                    mCONCEPTOS("42").Total = mFondoAhorro
                    mCONCEPTOS("42").Capturado = False
                End If

                ' The exempt part is the smaller of the amount and the remaining exempt cap;
                ' captured amounts are not limited by the general cap.
                If mFondoAhorro > mLimiteExcLFI Then
                    CONCEPTOS("42").Exento = mLimiteExcLFI
                Else
                    CONCEPTOS("42").Exento = mFondoAhorro
                End If

            Else
                mPermisos = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DFXV").Total

                ' Paid days are DNOM plus these leave-type day entries, minus DAUS, floored at 0.
                ' For example, DNOM 15, leave days 2 and DAUS 1 give 16.
                mPermisosGS = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DDESC").Total + CONCEPTOS("SEPD").Total

                mAUS = CONCEPTOS("DAUS").Total

                mDiasPagados = CONCEPTOS("DNOM").Total + mPermisosGS - mAUS

                If mDiasPagados <= 0 Then
                    mDiasPagados = 0
                End If

                ' The first character of the trimmed TipoTrabajador picks the rate: S selects
                ' FondoAhorroSp, and any other character selects FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mFondoAhorroMen = gPARAMS02.FondoAhorroSp
                Else
                    mFondoAhorroMen = gPARAMS02.FondoAhorroCp
                End If

                ' The fund is daily salary times paid days, plus concept 14's Total, times the
                ' rate. For example, (300 × 15 + 500) × 0.13 = 650. Cap1 keeps the day count and
                ' Total keeps the uncapped amount for now.
                mFondoAhorro = (TRABAJADOR.SueldoDiario * mDiasPagados + CONCEPTOS("14").Total) * mFondoAhorroMen
                CONCEPTOS("42").Cap1 = mDiasPagados
                CONCEPTOS("42").Total = mFondoAhorro
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then ' SI VIENEN A CALCULAR FINIQUITO Y NO  ES VACACION QUE SE PAGA EN FINIQUITO
                    mFondoAhorro = 0
                    mCONCEPTOS("42").Cap1 = mFondoAhorro
                    mCONCEPTOS("42").Cap2 = mFondoAhorro
                    mCONCEPTOS("42").Cap3 = mFondoAhorro
                    mCONCEPTOS("42").Total = mFondoAhorro
                    mCONCEPTOS("42").Capturado = False
                End If

                ' The general cap lowers the amount after Total has been written. The assignment
                ' after the branches then replaces Total with the capped figure.
                If mFondoAhorro > mLimiteGobFed Then
                    mFondoAhorro = mLimiteGobFed
                End If

                If mFondoAhorro > mLimiteExcLFI Then
                    CONCEPTOS("42").Exento = mLimiteExcLFI
                Else
                    CONCEPTOS("42").Exento = mFondoAhorro
                End If
            End If

            ' EX42 mirrors the exempt part and only the remainder goes to PSGR. With 650 and an
            ' exempt cap of 400, PSGR gains 250. This method never sets Gravado on 42.
            CONCEPTOS("42").Total = mFondoAhorro
            CONCEPTOS("EX42").Total = CONCEPTOS("42").Exento
            CONCEPTOS("PSGR").Total += CONCEPTOS("42").Total - CONCEPTOS("EX42").Total

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                mSALDOS As CLS_SALDOS_COLLECTION,
                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mACTUAL As CLS_CONCEPTO
            mACTUAL = mCONCEPTOS("42A")
            ' A captured entry takes the first nonzero of Cap1, Cap2 and Cap3, or 0; an uncaptured
            ' entry keeps its Total.
            If mACTUAL.Capturado Then
                If mACTUAL.Cap1 <> 0 Then
                    mACTUAL.Total = mACTUAL.Cap1
                ElseIf mACTUAL.Cap2 <> 0 Then
                    mACTUAL.Total = mACTUAL.Cap2
                ElseIf mACTUAL.Cap3 <> 0 Then
                    mACTUAL.Total = mACTUAL.Cap3
                Else
                    mACTUAL.Total = 0
                End If
            End If
            ' Neither exempt nor taxable and not accumulated, the same treatment as p_28.
            mACTUAL.Exento = 0
            mACTUAL.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

End Class
