' Runs three special payroll passes for one worker: a savings-fund refund, a profit-sharing (PTU)
' payment, and a special-period bonus. Each pass calls a fixed sequence of concept routines, all
' handed the same worker, period and concept collection. Each sequence computes its own earning
' concepts first, then the earnings, exempt and taxable totals, then tax or deductions and the
' net-pay concept. Any exception stops the sequence at that step and is shown in a message box
' instead of being passed to the caller.
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.DALC
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_MOS : Implements I_FORMULARIO


    ''' <summary>
    ''' When CalcularNomina is false, this pass does nothing at all, unlike the PTU pass, which
    ''' falls back to a not-calculated routine.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try

            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' The worker's refund and the company's refund are computed before the
                    ' combined liquidation step, which receives only the worker, period and
                    ' concepts.
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The earnings total runs a second time here, after the exempt and
                    ' taxable-earnings steps have run.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If


        Catch ex As Exception
            ' The exception is swallowed, so concepts filled by steps before the failing one stay
            ' in the collection.
            MessageBox.Show("CLS_CRYSTAL_MOS.ProcesarCalculoFondoAhorro : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the bonus pass, this pass has no tax-method choice; it always uses the reglamento-86
    ''' routine for PTU.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU


        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me

                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Tax on the PTU runs before the alimony deduction, and both run before the
                    ' deductions total that follows.
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            Else
                ' Workers not flagged for calculation are routed here rather than skipped.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_MOS.ProcesarCalculoPTU : " + ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                            , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me

                    .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The tax routine is chosen by the Reglamento of concept "29", the bonus
                    ' computed above. A value of 80 leads to the ordinary tax routines and 86 to
                    ' the reglamento-86 routine. Any other value runs no tax routine.
                    If mCONCEPTOS("29").Reglamento = 80 Then
                        ' Tabla_Ispt is trimmed, so " 99 " also matches. For table "99", the
                        ' global ISPTProyectaPeriodo picks the routine. For example, 2 selects
                        ' d_51_ISPT_Proyecta. A value other than 1, 2 or 3 computes no tax.
                        If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else
                            ' Any other table code calculates tax from the period's own table,
                            ' without the projection setting.
                            .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                    ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' Alimony and the totals run whichever tax branch was taken, including when
                    ' none was.
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)

        End Try

    End Sub

End Class
