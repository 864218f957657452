' Runs four special payroll calculations for one worker as I_FORMULARIO entry points: aguinaldo,
' savings fund, PTU and a special bonus period. Each routine first checks
' mTRABAJADOR.CalcularNomina. It then fills its own perception concept, totals perceptions with
' their exempt and taxable parts, applies tax and deductions, and ends with the net and electronic
' payroll totals. Every step reads and writes the shared mCONCEPTOS collection, so later calls see
' what earlier ones wrote and the order of calls matters. Tax variants are picked from a concept's
' Reglamento value and from gPARAMS02.ISPTProyectaPeriodo, and any exception is shown in a message
' box rather than rethrown.
#Region " Imports "

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.EspiritTools

#End Region

Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO


#Region "  C_ CALCULOS CON PRefijo "

    ''' <summary>
    ''' Concepts 16A and 30 are computed first, because the totals, the balance step and the tax
    ''' step that follow read them from mCONCEPTOS.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                        Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        ' A failure in any step skips the rest of the sequence. Steps that already ran are not
        ' undone here, and the caller carries on as if the call had returned normally.
        Try

            ' When the flag is False no formulas run, and c_NO_CALCULADO_INCAPACITADO handles the
            ' worker instead.
            If mTRABAJADOR.CalcularNomina Then
                With Me

                    .p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    ' Perceptions, exempt amounts, the deductible part and the taxable base are
                    ' built in this order, all before any tax method runs.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Runs after the taxable base is built and before any tax method. It receives
                    ' all six inputs of this routine plus two fixed arguments.
                    Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, _
                                                  mPERIODO, _
                                                  mCONCEPTOS, _
                                                  mANUALES, _
                                                  mSALDOS, mHORAsEXTRAS, _
                                                  True, "N")

                    'AGUINALDO_________________________________________________________
                    If mCONCEPTOS.Item("30").Reglamento = 80 _
                    Or mCONCEPTOS.Item("16A").Reglamento = 80 _
                    Then
                        ' Reached when either concept 30 or concept 16A has Reglamento 80. Because
                        ' Or evaluates both sides, both lookups always happen. Only the values 1,
                        ' 2 and 3 select a tax method; with no Case Else, a setting such as 0
                        ' computes no tax here.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select

                    End If
                    ' This check is independent of the 80 test above. For example, with 30 at
                    ' Reglamento 86 and 16A at 80, both the selected tax method and
                    ' d_51x_REGLAMENTO_86_ run.
                    If mCONCEPTOS.Item("30").Reglamento = 86 Then .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The annual adjustment runs on every calculated aguinaldo, whatever the
                    ' Reglamento values, and it also receives the balances and overtime
                    ' collections.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' These three deductions run after all tax steps, so the tax concept is
                    ' already in mCONCEPTOS when they run.
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Perceptions are totalled a second time, after the deduction steps. The
                    ' deduction total and the net then follow this second total.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Last step, run after the net has been computed.
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SFO.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try

    End Sub

    '----------------------------------------------------
    ' F.Ahorro

    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                        Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        ' Same handling as the aguinaldo run: the message text is prefixed with the class and
        ' method name.
        Try
            ' There is no Else branch here, so a worker with CalcularNomina False gets no call at
            ' all, not even c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' Both refund methods receive the full input set. 44Z runs after both of them,
                    ' with only the worker, period and concepts.
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This run has no tax step. After the exempt and taxable totals, perceptions
                    ' are totalled again, and then come deductions and the net.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SFO.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub
    '----------------------------------------------------
    ' PTU 
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                               Implements I_FORMULARIO.ProcesarCalculoPTU

        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me

                    ' Only concept 31 is computed. There is no taxable-base step (c_PGR1_) and no
                    ' choice based on ISPTProyectaPeriodo.
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The PTU variant of the reglamento-86 method runs without checking any
                    ' Reglamento value.
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Unlike the aguinaldo run, perceptions are not totalled again before the
                    ' deduction total.
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SFO.ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub


#End Region


#Region "  D_ CONCEPTOS PARA PERIODO ESPECIAL de bono impl-event "


    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                            Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            ' There is no Else branch here either, so a worker with CalcularNomina False is
            ' skipped without any call.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' Concept 29 must be computed before the checks on its Reglamento value below.
                    .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'res_86-----------------------------------
                    If mCONCEPTOS.Item("29").Reglamento = 80 Then

                        ' Tabla_Ispt is trimmed, so " 99 " also matches. The value "99" uses the
                        ' period-projection setting; any other value uses d_51_ISPT_SegunTabla,
                        ' which gets no annual concepts.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then

                            ' Same setting as in the aguinaldo run: only 1, 2 or 3 runs a tax
                            ' method.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else
                            .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                    ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                        ' When Reglamento is neither 80 nor 86, no tax method runs for the bonus.
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            End If

        Catch ex As Exception
            ' Unlike the other three routines, this message has no class prefix.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try

    End Sub


#End Region


End Class
