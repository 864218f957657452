' Computes payroll concept values for one worker and period by reading and writing entries of a
' concept collection keyed by short codes. The p_ methods copy a captured Cap1 into Total when the
' concept is flagged as captured, add the amount into an accumulator (PGR1, EX46 or NOGR) and
' split it into Exento and Gravado. The d_ methods then read PGR1, day-count concepts and
' month-to-date accumulations to set IMP1, CRED, 51, 51A or 51B, so they expect the p_ methods to
' have already added into PGR1. Each method wraps its formulas in Try and reports failures through
' a MessageBox instead of rethrowing, so values written before the failure stay in the collection.
' PGR1 and EX46 are only ever incremented here, so calling a p_ method twice in one calculation
' adds its amount twice.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Only the first statement depends on Capturado: when it is False, Total keeps whatever it
    ''' already held and the split still runs. The whole amount is treated as exempt and goes into
    ''' EX46 rather than PGR1, so it never reaches the taxable base used by the d_51 methods.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Inicializacion de variables
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'FORMULAS
            If CONCEPTOS("46E").Capturado = True Then CONCEPTOS("46E").Total = CONCEPTOS("46E").Cap1
            CONCEPTOS("46E").Exento = CONCEPTOS("46E").Total
            CONCEPTOS("46E").Gravado = 0
            ' This is an increment, so EX46 must start from its own value for the period; nothing
            ' in this method resets it.
            CONCEPTOS("EX46").Total += CONCEPTOS("46E").Exento


        Catch ex As Exception
            MessageBox.Show("p_46E_INC_IMSS_60_N : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 replaces Total, then the full Total is added to PGR1 before the split, so the
    ''' amount counts toward the base taxed by d_51_ISPT_SegunTabla, d_51_ISPT_ and
    ''' d_51_ISPT_Proyecta.
    ''' </summary>
    Public Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Inicializacion de variables
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'FORMULAS
            If CONCEPTOS("47").Capturado = True Then CONCEPTOS("47").Total = CONCEPTOS("47").Cap1
            ' PGR1 is incremented and never reset here; running this method twice for the same
            ' worker doubles its contribution.
            CONCEPTOS("PGR1").Total += CONCEPTOS("47").Total
            CONCEPTOS("47").Exento = 0 'criterio masivo. Modif 25/ago/08
            ' With Exento fixed at 0, Gravado equals Total, e.g. Total 500 gives Exento 0 and
            ' Gravado 500; keeping the subtraction means any nonzero Exento set above would lower
            ' Gravado.
            CONCEPTOS("47").Gravado = CONCEPTOS("47").Total - CONCEPTOS("47").Exento
        Catch ex As Exception
            MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture, PGR1 accumulation and fully taxable split as p_47_REMBOLSO_GAS_MEDI, applied
    ''' to concept 48.
    ''' </summary>
    Public Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Inicializacion de variables
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'FORMULAS
            If CONCEPTOS("48").Capturado = True Then CONCEPTOS("48").Total = CONCEPTOS("48").Cap1
            CONCEPTOS("PGR1").Total += CONCEPTOS("48").Total
            CONCEPTOS("48").Exento = 0 'criterio masivo. Modif 25/ago/08
            CONCEPTOS("48").Gravado = CONCEPTOS("48").Total - CONCEPTOS("48").Exento

        Catch ex As Exception
            MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_47_REMBOLSO_GAS_MEDI for concept 49Y: captured Cap1 becomes Total, Total
    ''' is added to PGR1, and Gravado ends equal to Total.
    ''' </summary>
    Public Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Inicializacion de variables
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'FORMULAS
            If CONCEPTOS("49Y").Capturado = True Then CONCEPTOS("49Y").Total = CONCEPTOS("49Y").Cap1
            CONCEPTOS("PGR1").Total += CONCEPTOS("49Y").Total
            CONCEPTOS("49Y").Exento = 0 'criterio masivo. Modif 25/ago/08
            CONCEPTOS("49Y").Gravado = CONCEPTOS("49Y").Total - CONCEPTOS("49Y").Exento

        Catch ex As Exception
            MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_47_REMBOLSO_GAS_MEDI for concept 49Z.
    ''' </summary>
    Public Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Inicializacion de variables
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'FORMULAS
            If CONCEPTOS("49Z").Capturado = True Then CONCEPTOS("49Z").Total = CONCEPTOS("49Z").Cap1
            CONCEPTOS("PGR1").Total += CONCEPTOS("49Z").Total
            CONCEPTOS("49Z").Exento = 0 'criterio masivo. Modif 25/ago/08
            CONCEPTOS("49Z").Gravado = CONCEPTOS("49Z").Total - CONCEPTOS("49Z").Exento

        Catch ex As Exception
            MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes only three parameters and ignores Capturado: Total becomes the first nonzero of Cap1,
    ''' Cap2, Cap3, e.g. Cap1 0, Cap2 120, Cap3 80 gives 120. If all three are zero, Total keeps its
    ''' previous value before being added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Inicializacion de variables
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'FORMULAS
            If CONCEPTOS("50").Cap1 <> 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap1
            ElseIf CONCEPTOS("50").Cap2 <> 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap2
            ElseIf CONCEPTOS("50").Cap3 <> 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap3
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("50").Total
            CONCEPTOS("50").Exento = 0 'criterio masivo. Modif 25/ago/08
            CONCEPTOS("50").Gravado = CONCEPTOS("50").Total - CONCEPTOS("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_47_REMBOLSO_GAS_MEDI for concept 50B; the full Total enters PGR1 and is
    ''' taxable.
    ''' </summary>
    Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Inicializacion de variables
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'FORMULAS
            If CONCEPTOS("50B").Capturado = True Then CONCEPTOS("50B").Total = CONCEPTOS("50B").Cap1
            CONCEPTOS("PGR1").Total += CONCEPTOS("50B").Total
            CONCEPTOS("50B").Exento = 0 'criterio masivo. Modif 25/ago/08
            CONCEPTOS("50B").Gravado = CONCEPTOS("50B").Total - CONCEPTOS("50B").Exento

        Catch ex As Exception
            MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other p_ methods this one does not touch PGR1, so the amount is never taxed by
    ''' the d_51 methods.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Inicializacion de variables
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'FORMULAS

            If CONCEPTOS("56B").Capturado = True Then CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap1
            ' Plain assignment, not +=: NOGR ends holding only this concept's Total, replacing any
            ' earlier value.
            CONCEPTOS("NOGR").Total = CONCEPTOS("56B").Total 'Transferirle a NOGR para checar neto a pagar
            CONCEPTOS("56B").Exento = 0 'dato generico , se debe de modificar en base a calculos particulares
            CONCEPTOS("56B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Stores in 51B the extra tax on concepts 31 and 31A when their Reglamento is 86. For each,
    ''' the amount is spread as a monthly proportion (amount / 365 * 30.4), taxed on top of a month
    ''' of daily salary, and the tax increase per unit of that proportion is applied back to the
    ''' whole amount. Example: basePactado 3650 gives a proportion of 304; if ISPT rises by 30.4,
    ''' the rate is 0.1 and 365 is added.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Created before Try, so a failure constructing CLS_IMPUESTOS is not caught by this
        ' method's handler.
        Dim impuesto_pasado As New CLS_IMPUESTOS
        Dim impuesto_actual As New CLS_IMPUESTOS
        Dim impuesto_por_reglamento_86 As New CLS_IMPUESTOS

        Try
            Dim SDReglamento86 As Double _
                , DiasMes As Integer _
                , BASE_GRAVABLE_REGLAMENTO86 As Double _
                , CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' DaysInMonth uses the year and month of FechaInicial, so the monthly salary varies
            ' with the month, e.g. 29 days in a leap February.
            DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            SDReglamento86 = mTRABAJADOR.SueldoDiario * DiasMes

            Dim basePactado As Double
            Dim impuesto_por_dia As Double
            Dim impuesto_por_porcentaje As Double
            Dim totalReglamento86 As Double = 0


            ' Tax on salary alone is computed once and serves as the baseline subtracted for both
            ' 31 and 31A.
            impuesto_pasado.CalculoReglamento113_(SDReglamento86)

            If CONCEPTOS("31").Reglamento = 86 Then
                ' For 31 the exempt amount held in EX31 is removed first; 31A below uses its full
                ' Total.
                basePactado = CONCEPTOS("31").Total - CONCEPTOS("EX31").Total
                Dim diasProporcionales As Double = (basePactado / 365) * 30.4
                Dim sueldoMasDiasProporcionales As Double = SDReglamento86 + diasProporcionales
                impuesto_por_reglamento_86.CalculoReglamento113_(sueldoMasDiasProporcionales)
                impuesto_por_dia = impuesto_por_reglamento_86.ISPT - impuesto_pasado.ISPT
                ' Guards the division: a zero amount gives a zero proportion and contributes
                ' nothing instead of dividing by zero.
                If diasProporcionales <> 0 Then
                    impuesto_por_porcentaje = impuesto_por_dia / diasProporcionales
                    totalReglamento86 += basePactado * impuesto_por_porcentaje
                Else
                    totalReglamento86 += 0
                End If
            Else
                totalReglamento86 += 0
            End If

            If CONCEPTOS("31A").Reglamento = 86 Then
                basePactado = CONCEPTOS("31A").Total
                Dim diasProporcionales As Double = (basePactado / 365) * 30.4
                Dim sueldoMasDiasProporcionales As Double = SDReglamento86 + diasProporcionales
                ' The same CLS_IMPUESTOS instance used for 31 is recalculated here, so ISPT now
                ' reflects 31A only.
                impuesto_por_reglamento_86.CalculoReglamento113_(sueldoMasDiasProporcionales)
                impuesto_por_dia = impuesto_por_reglamento_86.ISPT - impuesto_pasado.ISPT
                If diasProporcionales <> 0 Then
                    impuesto_por_porcentaje = impuesto_por_dia / diasProporcionales
                    totalReglamento86 += basePactado * impuesto_por_porcentaje
                Else
                    totalReglamento86 += 0
                End If
            Else
                totalReglamento86 += 0
            End If

            ' Assigned rather than added, so 51B becomes 0 when neither concept has Reglamento 86.
            CONCEPTOS("51B").Total = totalReglamento86
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " + ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Taxes the PGR1 total directly with the table named in Tabla_Ispt, without day counts or
    ''' month-to-date accumulations, then puts the net into 51 when positive or 51A when negative.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim BASE_GRAVABLE As Double _
            , CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS _
            , PERIODO As CLS_PERIODO = mPERIODO

        Try
            Dim mTotalImpuestoMensual As Double
            Dim mTotalCreditoMensual As Double

            BASE_GRAVABLE = CONCEPTOS("PGR1").Total

            mTotalImpuestoMensual = 0
            mTotalCreditoMensual = 0

            ' A base of zero or less leaves both amounts at 0, which makes the difference below 0
            ' and leaves 51 and 51A untouched.
            If BASE_GRAVABLE > 0 Then

                ' Trim matters because the table name is passed as text; surrounding spaces would
                ' name a different table.
                mTotalImpuestoMensual = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, BASE_GRAVABLE)
                mTotalCreditoMensual = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, BASE_GRAVABLE)

            End If

            CONCEPTOS("IMP1").Total = mTotalImpuestoMensual
            CONCEPTOS("CRED").Total = mTotalCreditoMensual

            Dim Chequeo_ISR As Double _
                        = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
            ' Example: IMP1 900 and CRED 200 give 51 = 700, 51A = 0; IMP1 100 and CRED 250 give 51
            ' = 0, 51A = -150, stored as a negative value. A difference of exactly 0 assigns
            ' neither, so both keep earlier values.
            If Chequeo_ISR > 0 Then
                CONCEPTOS("51").Total = Chequeo_ISR
                CONCEPTOS("51A").Total = 0
            ElseIf Chequeo_ISR < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = Chequeo_ISR
            End If

            ' A captured 51 zeroes 51A and takes the first nonzero of Cap1, Cap2, Cap3; if all are
            ' zero, 51 keeps the computed value.
            If CONCEPTOS("51").Capturado Then
                Dim Chequeo_Devolucion_ISR As Double = 0

                CONCEPTOS("51A").Total = Chequeo_Devolucion_ISR
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            End If

            ' Checked after the 51 block, so if both concepts are captured, 51A's capture wins and
            ' 51 ends at 0.
            If CONCEPTOS("51A").Capturado Then
                Dim Chequeo_Devolucion_ISR As Double = 0

                CONCEPTOS("51").Total = Chequeo_Devolucion_ISR
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the monthly tax through the 113 and 115 tables on a monthly base. The base is built
    ''' from month-to-date accumulations in mANUALES when the month is closing or the day cap is
    ''' exceeded; otherwise it projects the current period to DiasProyecta days and scales the
    ''' result back to the days worked.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS _
                , PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasImpuesto As Double _
                             , BaseDiasImpuesto As Double _
                             , BaseMensualImpuesto As Double _
                             , DiasTotalesMes As Integer _
                             , ManualesAcumuladoMensual As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' DiasProyecta, read from gPARAMS02, is the day count used both to project the period
            ' to a month and to prorate the monthly tax back.
            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta

            Dim DiasTrabajadosMes As Integer = PERIODO.Dias
            ' Categories whose first letter is S count 7 days per sequence, all others 15, e.g.
            ' four weekly sequences give 28 and two of 15 give 30; this cap decides whether the
            ' month-to-date route is used.
            Dim diasTrabajadosQuincena As Integer = CInt(IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 7 * PERIODO.SecuenciasMes, 15 * PERIODO.SecuenciasMes))
            If Mid(PERIODO.Categoria, 1, 1) = "S" Then DiasTrabajadosMes += 1

            Dim DiasTrabajadosActual As Double = 0
            ' Current days are the sum of the paid-day concepts minus DAUS and DINCAP; the same
            ' formula is applied below to the month-to-date accumulations.
            DiasTrabajadosActual = CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DFXV").Total + CONCEPTOS("DIASX").Total
            DiasTrabajadosActual -= CONCEPTOS("DAUS").Total
            DiasTrabajadosActual -= CONCEPTOS("DINCAP").Total


            Dim DiasPagadosAcumuladoPrevio As Double = 0
            DiasPagadosAcumuladoPrevio = ManualesAcumuladoMensual("DVIG").AcumuladoMensual + ManualesAcumuladoMensual("DPEND").AcumuladoMensual + ManualesAcumuladoMensual("DVAC").AcumuladoMensual + ManualesAcumuladoMensual("DIASC").AcumuladoMensual + ManualesAcumuladoMensual("SEPD").AcumuladoMensual + ManualesAcumuladoMensual("DFXV").AcumuladoMensual + ManualesAcumuladoMensual("DIASX").AcumuladoMensual
            DiasPagadosAcumuladoPrevio -= ManualesAcumuladoMensual("DAUS").AcumuladoMensual
            DiasPagadosAcumuladoPrevio -= ManualesAcumuladoMensual("DINCAP").AcumuladoMensual


            ' Los dias calculados se pueden trabajar como double para lograr la 
            ' liquidacion del ultimo dia a la mitad.
            BaseDiasImpuesto = DiasTrabajadosActual + DiasPagadosAcumuladoPrevio


            If BaseDiasImpuesto > diasTrabajadosQuincena Then BaseDiasImpuesto = diasTrabajadosQuincena

            ' Resetting all five first means 51 and 51A end at 0 when the net tax is exactly zero,
            ' since the sign test below assigns neither in that case.
            CONCEPTOS("IMP1").Total = 0
            CONCEPTOS("SUBS").Total = 0
            CONCEPTOS("CRED").Total = 0
            CONCEPTOS("51").Total = 0
            CONCEPTOS("51A").Total = 0

            ' Both a positive PGR1 and positive current days are required; otherwise IMP1, SUBS
            ' and CRED stay 0.
            If CONCEPTOS("PGR1").Total > 0 And DiasTrabajadosActual > 0 Then


                ' At month end the base is the real monthly income: accumulated PGR1 plus this
                ' period. Inside this branch current days are already positive, so the first Case
                ' applies.
                If (PERIODO.IsMesFin = True) Then
                    Select Case True
                        Case DiasTrabajadosActual > 0
                            BaseMensualImpuesto = ManualesAcumuladoMensual("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total
                        Case Else
                            BaseMensualImpuesto = 0
                    End Select
                Else
                    If DiasTrabajadosActual + DiasPagadosAcumuladoPrevio > diasTrabajadosQuincena Then
                        BaseMensualImpuesto = CONCEPTOS("PGR1").Total + ManualesAcumuladoMensual("PGR1").AcumuladoMensual
                    Else
                        ' Projects the period to a month, e.g. PGR1 3000 over 15 days with
                        ' DiasProyecta 30.4 gives a base of 6080.
                        BaseMensualImpuesto = IIf(DiasTrabajadosActual > 0, CONCEPTOS("PGR1").Total / DiasTrabajadosActual * DiasProyecta, 0)
                    End If
                End If


                ' A captured PGR1 replaces both the Total and the monthly base, discarding any
                ' projection; PGR1.Total itself is changed for later readers.
                If CONCEPTOS("PGR1").Cap1 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1 : BaseMensualImpuesto = CONCEPTOS("PGR1").Total
                ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2 : BaseMensualImpuesto = CONCEPTOS("PGR1").Total
                ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3 : BaseMensualImpuesto = CONCEPTOS("PGR1").Total
                End If

                Dim _
                    LimiteMensual As Double

                Dim _
                    Tabla113 As CLS_TABLAS_IMPUESTOS _
                                = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseMensualImpuesto) _
                    , Tabla114 As CLS_TABLAS_IMPUESTOS _
                                = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseMensualImpuesto) _
                    , Tabla115 As CLS_TABLAS_IMPUESTOS _
                                = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseMensualImpuesto)

                Dim LimiteInferior As Double = Tabla113.LimiteInferior, CuotaFija As Double = Tabla113.CuotaFija, ImpuestoMensual As Double, ImporteMarginal As Double


                ImporteMarginal = Tabla113.Excedente / 100
                ' Tax = (base - LimiteInferior) * Excedente / 100 + CuotaFija, e.g. base 6080,
                ' lower limit 5000, 10 percent and fixed fee 300 give 1080 * 0.1 + 300 = 408.
                ImpuestoMensual = (BaseMensualImpuesto - LimiteInferior) * ImporteMarginal + CuotaFija
                LimiteMensual = ImpuestoMensual


                'Validacion de primera quincena
                If (mPERIODO.IsMesFin = True) Then
                    ' Subtracting tax already accumulated this month leaves only the remainder
                    ' owed for the month.
                    ImpuestoMensual -= ManualesAcumuladoMensual("IMP1").AcumuladoMensual
                Else
                    If DiasTrabajadosActual + DiasPagadosAcumuladoPrevio > diasTrabajadosQuincena Then
                        ImpuestoMensual -= ManualesAcumuladoMensual("IMP1").AcumuladoMensual
                    Else
                        ' Scales the projected monthly tax back to this period, e.g. 408 / 30.4 *
                        ' 15 ≈ 201.32.
                        ImpuestoMensual = ImpuestoMensual / DiasProyecta * DiasTrabajadosActual
                    End If
                End If

                CONCEPTOS("IMP1").Total = ImpuestoMensual


                ' Only Cap1 is used for a captured IMP1, unlike the Cap1-to-Cap3 chain used for 51
                ' and 51A.
                If CONCEPTOS("IMP1").Capturado = True Then CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                CONCEPTOS("SUBS").Total = 0
                Dim CreditoMensual As Double
                ' The credit is the CuotaFija of the 115 bracket and follows the same month-end,
                ' accumulation or proration rule as the tax.
                CreditoMensual = Tabla115.CuotaFija
                Dim AUXCreditoMensual As Double = CreditoMensual

                'Validacion de la segunda quincena
                If (mPERIODO.IsMesFin = True) Then
                    CreditoMensual -= ManualesAcumuladoMensual("CRED").AcumuladoMensual
                Else
                    If DiasTrabajadosActual + DiasPagadosAcumuladoPrevio > diasTrabajadosQuincena Then
                        CreditoMensual -= ManualesAcumuladoMensual("CRED").AcumuladoMensual
                    Else
                        CreditoMensual = CreditoMensual / DiasProyecta * DiasTrabajadosActual
                    End If
                End If

                CONCEPTOS("CRED").Total = CreditoMensual


                If CONCEPTOS("CRED").Capturado = True Then CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("SUBS").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If
            ' Same sign split as in d_51_ISPT_SegunTabla; a zero difference leaves both at the 0
            ' set earlier.
            Dim AUXISR As Double _
                             = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total


            If AUXISR > 0 Then
                CONCEPTOS("51").Total = AUXISR
                CONCEPTOS("51A").Total = 0
            ElseIf AUXISR < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = AUXISR
            End If

            If CONCEPTOS("51").Capturado Then
                Dim Chequeo_Devolucion_ISR As Double = 0

                CONCEPTOS("51A").Total = Chequeo_Devolucion_ISR

                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            End If

            ' Runs after the 51 block, so when both are captured 51 ends at 0 and 51A keeps its
            ' captured value.
            If CONCEPTOS("51A").Capturado Then
                Dim Chequeo_Devolucion_ISR As Double = 0

                CONCEPTOS("51").Total = Chequeo_Devolucion_ISR

                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Projects the monthly base by adding SueldoDiario for the days left in the month to this
    ''' period's PGR1 and the month-to-date PGR1, taxes it with the 113 and 115 tables, removes
    ''' amounts already accumulated in MANUALES, and at month end prorates the net by days actually
    ''' paid.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO _
                , CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ', MANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim _
                mBaseProyectada As Double _
                , mSubsidio As Double _
                , Chequeo_ISR As Double

            Dim _
                cuotaFijaMensual As Double _
                , importeMarginalMensual As Double _
                , ImpuestoMensual As Double

            Dim _
                TablaImpuestos113 As CLS_TABLAS_IMPUESTOS _
                , TablaImpuestos114 As CLS_TABLAS_IMPUESTOS _
                , TablaImpuestos115 As CLS_TABLAS_IMPUESTOS


            ' Counts the current sequence too, e.g. SecuenciasMes 2 and SecuenciaActual 1 give 2;
            ' values of 0 or less are raised to 1 below.
            Dim SecuenciasRestantes As Integer = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1

            ' CInt rounds half-values to the nearest even integer, so 2.5 days become 2.
            Dim mDVIGACTUAL As Integer = CInt(CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total)

            Dim mDiasePDados As Integer = CInt(mDVIGACTUAL + MANUALES("DVIG").AcumuladoMensual + MANUALES("SEPD").AcumuladoMensual + MANUALES("DVAC").AcumuladoMensual)


            If SecuenciasRestantes <= 0 Then SecuenciasRestantes = 1

            Dim _
                mDiasProyectados As Integer _
                , mDiasSecuencia As Integer

            ' Payroll type 6 uses the current paid days as the sequence length; other types need
            ' Categoria to equal SEMANAL exactly to get 7, otherwise 15.
            If PERIODO.TipoNomina.ToString.Trim <> "6" Then
                mDiasSecuencia = CInt(IIf(PERIODO.Categoria = "SEMANAL", 7, 15))
            Else
                mDiasSecuencia = mDVIGACTUAL
            End If

            ' At month end nothing is projected; otherwise one sequence is removed because it is
            ' the current period already in PGR1, e.g. 2 remaining 15-day sequences give 30 - 15 =
            ' 15 projected days.
            mDiasProyectados = CInt(IIf(PERIODO.IsMesFin, 0, (SecuenciasRestantes * mDiasSecuencia)))
            If mDiasProyectados > 0 Then mDiasProyectados -= mDiasSecuencia

            Dim mDiasTrabajadosMes As Integer = CInt(PERIODO.SecuenciasMes * IIf(PERIODO.Categoria = "SEMANAL", 7, 15))

            ' A captured PGR1 Cap1 becomes the whole monthly base, with no accumulation or
            ' projection added.
            If CONCEPTOS("PGR1").Capturado Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                mBaseProyectada = CONCEPTOS("PGR1").Total
            Else
                ' Example: PGR1 3000, nothing accumulated, SueldoDiario 200 and 15 projected days
                ' give a base of 6000.
                mBaseProyectada = CONCEPTOS("PGR1").Total + MANUALES("PGR1").AcumuladoMensual + mTRABAJADOR.SueldoDiario * mDiasProyectados
            End If

            ' The test is on this period's PGR1, not on the projected base.
            If CONCEPTOS("PGR1").Total > 0 Then

                TablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseProyectada)
                TablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseProyectada)
                TablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseProyectada)

                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    Dim _
                    limiteInferiorMensual As Double = TablaImpuestos113.LimiteInferior _
                    , cuotaFijaMensualtp As Double = TablaImpuestos113.CuotaFija _
                    , limiteSuperiorMensual As Double = TablaImpuestos113.Excedente / 100


                    ' The third table value holds Excedente / 100, the marginal rate applied to
                    ' the amount above the lower limit.
                    importeMarginalMensual = (mBaseProyectada - limiteInferiorMensual) * limiteSuperiorMensual

                    ImpuestoMensual = importeMarginalMensual + cuotaFijaMensualtp
                    ' Unlike d_51_ISPT_, the monthly tax is not prorated here; only tax already
                    ' accumulated this month is removed.
                    CONCEPTOS("IMP1").Total = ImpuestoMensual - MANUALES("IMP1").AcumuladoMensual
                End If

                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else
                    cuotaFijaMensual = TablaImpuestos115.CuotaFija

                    CONCEPTOS("CRED").Total = cuotaFijaMensual - MANUALES("CRED").AcumuladoMensual
                End If

            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
                CONCEPTOS("SUBS").Total = 0
            End If

            Chequeo_ISR = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            ' Before month end, 51 is the net minus the month-to-date 51A. At month end, the net
            ' minus accumulated 51A is prorated by days paid less DAUS over the month's days, e.g.
            ' 600 / 30 * (30 - 2) = 560.
            If Chequeo_ISR > 0 Then
                If PERIODO.IsMesFin = False Then
                    CONCEPTOS("51").Total = Chequeo_ISR - MANUALES("51A").AcumuladoMensual
                Else
                    CONCEPTOS("51").Total = ((Chequeo_ISR - MANUALES("51A").AcumuladoMensual) / mDiasTrabajadosMes * (mDiasePDados - CONCEPTOS("DAUS").Total))
                End If
                CONCEPTOS("51A").Total = 0
            ElseIf Chequeo_ISR < 0 Then
                If PERIODO.IsMesFin = False Then
                    Select Case PERIODO.TipoNomina.ToString.Trim
                        Case Is = "6"
                            ' For payroll type 6, the negative net is scaled by (current days -
                            ' DAUS) / current days, with zero current days giving 0 instead of
                            ' dividing by zero.
                            CONCEPTOS("51A").Total = If(mDVIGACTUAL <> 0, (Chequeo_ISR / mDVIGACTUAL * (mDVIGACTUAL - CONCEPTOS("DAUS").Total)), 0.0)
                        Case Else
                            CONCEPTOS("51A").Total = Chequeo_ISR
                    End Select
                Else
                    CONCEPTOS("51A").Total = ((Chequeo_ISR) / mDiasTrabajadosMes * (mDiasePDados - CONCEPTOS("DAUS").Total))
                End If

                CONCEPTOS("51").Total = 0
            End If


            ' A captured 51 takes the first nonzero Cap and then zeroes 51A; the 51A check runs
            ' after, so when both are captured 51A wins and 51 ends at 0.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
                CONCEPTOS("51A").Total = 0
            End If

            If CONCEPTOS("51A").Capturado Then
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
                CONCEPTOS("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
End Class
