' Runs the special payroll calculations of I_FORMULARIO for one worker: a bonus run (concept
' "30"), a savings-fund refund, a profit-sharing run and a special-period bonus (concept "29").
' Each routine first checks CalcularNomina and then calls this class's own formula methods in a
' fixed order: the income concept, then the totals of perceptions, exempt, deductible and taxable
' amounts, then the tax, then other deductions, then net pay. All steps get the same worker,
' period and concept collection, so later steps see what earlier ones left there, and moving a
' call changes the results. Errors are caught per routine and shown in a message box.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ' Exceptions are not rethrown. The routine returns normally, and the concepts keep
        ' whatever values the steps before the failure set.
        Try
            ' A worker with CalcularNomina false skips every formula and is handled by
            ' c_NO_CALCULADO_INCAPACITADO instead.
            If mTRABAJADOR.CalcularNomina Then
                ' FORMULAS is only another reference to Me. Setting it to Nothing at the end
                ' clears just this local variable.
                Dim FORMULAS As LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_VTA = Me
                ' The bonus is calculated first because every total and tax step below works from
                ' it. mANUALES is passed to this step and to the tax steps.
                FORMULAS.p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' These four steps run in this order before the tax, so the tax branch starts from
                ' totals that include the bonus.
                FORMULAS.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The Reglamento of concept "30" chooses the tax method. R80_QNAL uses one of the
                ' d_51 variants, and R86_bimestral uses d_51x_REGLAMENTO_86_. With any other value
                ' this routine calculates no tax at this point.
                If mCONCEPTOS("30").Reglamento = TR_AY_ST.R80_QNAL Then

                    ' The global parameter picks the variant. For example, SINO.SI runs
                    ' d_51_ISPT_Proyecta. A value outside these three cases runs no tax method.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case SINO.NO
                            FORMULAS.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case SINO.SI
                            FORMULAS.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case SINO.SI_MenSubs
                            FORMULAS.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select

                ElseIf mCONCEPTOS("30").Reglamento = TR_AY_ST.R86_bimestral Then
                    FORMULAS.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' The annual adjustment runs after whichever tax branch was taken. It is the only
                ' step here that also receives the balances and the overtime collection.
                FORMULAS.d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Deductions are applied after the tax, in this order: pension, savings loan, then
                ' payroll advance.
                FORMULAS.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                FORMULAS.d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The perception total runs again so the totals used below are taken after the tax
                ' and deduction steps have run.
                FORMULAS.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The net-pay step comes after both totals, and c_DOS_POR_CIENTO_SN_ runs last of
                ' all.
                FORMULAS.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                FORMULAS = Nothing
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other routines, this one has no tax step and no Else branch. A worker with
    ''' CalcularNomina false gets no calculation call here at all.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                Dim FORMULAS As LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_VTA = Me
                ' The worker's refund is calculated before the company's refund. Both get the full
                ' set of collections.
                FORMULAS.p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                FORMULAS.p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                FORMULAS.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ runs a second time, after the taxable total, and before the
                ' deduction total and net pay.
                FORMULAS.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                FORMULAS.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS = Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                Dim FORMULAS As LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_VTA = Me

                ' The profit-sharing payment and the compensation concept are calculated before
                ' any total, so both are included in the perception and exempt sums.
                FORMULAS.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                FORMULAS.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax here always uses d_51x_REGLAMENTO_86_PTU_. No Reglamento or parameter
                ' check is made, and the taxable total c_PGR1_PERCEPCION_GRAVADA_ is not called in
                ' this routine.
                FORMULAS.d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The pension deduction follows the tax, and the deduction total follows both.
                FORMULAS.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                FORMULAS.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS = Nothing

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA.ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                Dim FORMULAS As LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_VTA = Me
                ' The special-period bonus comes first, and the four totals then run in the same
                ' order as in the bonus run.
                FORMULAS.p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                FORMULAS.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Concept "29" decides the branch here in the same way concept "30" does in the
                ' bonus run.
                If mCONCEPTOS("29").Reglamento = TR_AY_ST.R80_QNAL Then
                    ' The period's ISPT table code is trimmed before the comparison, so " 99 "
                    ' also takes the parameter-driven variants. Any other code calls
                    ' d_51_ISPT_SegunTabla, which gets no mANUALES.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case SINO.NO
                                FORMULAS.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case SINO.SI
                                FORMULAS.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case SINO.SI_MenSubs
                                FORMULAS.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        FORMULAS.d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                ElseIf mCONCEPTOS("29").Reglamento = TR_AY_ST.R86_bimestral Then
                    FORMULAS.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' This routine has no annual adjustment, savings loan or advance step. Only the
                ' pension deduction runs before the deduction total.
                FORMULAS.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                FORMULAS.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                FORMULAS = Nothing
            End If
        Catch ex As Exception
            ' The message here has no class-name prefix, unlike the other three routines.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try

    End Sub

End Class
