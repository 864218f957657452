' Runs three special payroll calculations for one worker: savings fund refunds, profit sharing
' (PTU) and a special period bonus. Each public routine first checks the worker's CalcularNomina
' flag, then calls a fixed sequence of helper steps. All steps receive the same worker, period and
' concepts collection. The specific payment line (44/44A, 31 or 29) comes first, then the
' percepciones, exento and gravada summaries, tax or withholding, pension, deductions and finally
' the electronic cheque line. Any exception stops the remaining steps and is reported only through
' a message box.
Imports System.Windows.Forms
Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the worker and company savings fund refunds, then the summary lines. It is the only
    ''' entry here that passes the balances and overtime collections to its first steps. It has no
    ''' tax or pension step, and no branch for workers whose flag is off.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                        Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' When CalcularNomina is False, nothing is computed and the concepts are left as they
            ' were.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    'Lineas Auxiliares
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '01 percepcion
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 1 exento
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 1.5 dec
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '4 PGR1 Percepcion Grabada 
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 01 percep
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'DEDU_deducciones 
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 72 Cheque por Nomina Electronica 
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            ' The exception is swallowed after the message, so the caller continues as if the
            ' worker finished. Steps after the failing one are not run.
            MessageBox.Show("CLS_LORROREN.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Pays concept 31 first, then builds the summaries. Withholding uses the PTU-specific
    ''' regulation 86 routine rather than the general tax table. Pension is applied after that
    ''' withholding and before the deduction total, cheque and two-percent lines.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                        Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' 31 PTU
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '01 percepcion
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 1 exento
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 1.5 dec
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 51.x
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 55.x
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ''DEDU_deducciones 
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 72 Cheque por Nomina Electronica 
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '1.x dos por ciento
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' Workers not flagged for calculation still get an explicit "not calculated"
                ' treatment here, unlike the other two entry points.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_LORROREN.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Computes the one-time incentive (concept 29), its summaries and then tax. The tax routine is
    ''' chosen from concept 29's own Reglamento and from the period's tax table code.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                        Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' 29 - INCENTIVOS EN UNA SOLA EXHIBICION
                    .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 01 percepcion
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 1 exento
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 1.5 dec
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 4 PGR1 Percepcion Grabada 
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'ISPT
                    If (mCONCEPTOS("29").Reglamento = 80) Then
                        ' Only regulation 80 reaches this test. The table code is trimmed before
                        ' comparing, so " 99 " also counts as "99" and goes to the configurable
                        ' procedures. Any other code, such as "01", uses d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                            ' Setting 1 uses the normal procedure, 2 projects the period and 3
                            ' projects against the monthly subsidy. Any other value matches no
                            ' Case, so no tax step runs and processing goes straight on to
                            ' pension.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1 ' 'Procedimiento normal
                                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2 'Proyeccion
                                    .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3 'Proyeccion con respecto a subs en mensual
                                    .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else
                            .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                    ElseIf (mCONCEPTOS("29").Reglamento = 86) Then
                        ' Regulation 86 uses its own withholding routine. A Reglamento other than
                        ' 80 or 86 skips tax entirely, but pension, deductions and cheque still
                        ' run.
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' 55.x  PENSION ALIMENTICIA
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'DEDU_deducciones 
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' 72 Cheque por Nomina Electronica 
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '1.x dos por ciento
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            ' As in the other entry points, the error is shown and then swallowed, so the later
            ' steps are not run for this worker.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub


End Class
