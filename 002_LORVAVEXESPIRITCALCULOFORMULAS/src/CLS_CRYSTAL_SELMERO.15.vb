' Runs three special payroll calculations for one worker: a savings-fund refund, a profit-sharing
' (PTU) payment and a special-period bonus. Each entry point checks the worker's CalcularNomina
' flag and then calls this partial class's formula methods in a fixed order. First come the
' specific perception concepts, then the totals of perceptions, exempt and taxable amounts, then
' tax, deductions and the electronic payroll net. Every step receives the same mCONCEPTOS
' collection, so moving a call changes what the steps after it are given. Errors are caught per
' worker and shown in a message box instead of being rethrown.
Option Strict Off
Option Explicit On

Imports MINETRA.Tools
Imports LORVAVEX.ESPIRIT.ENTIDADES
Imports LORVAVEX.ESPIRIT.ENTIDADES.CLS_PERIODO.COL_PERIODOS
Imports LORVAVEX.ESPIRIT.ENTIDADES.CLS_SALDOS_COLLECTION
Imports LORVAVEX.ESPIRIT.ENTIDADES.CLS_TIEMPoEXTRA_COLLECTION
Imports LORVAVEX.ESPIRIT.ENTIDADES.CLS_COLLECTION_CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SELMERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Savings-fund run: only the worker and company refund steps receive the annual, balance and
    ''' overtime collections. Every later step gets just the worker, period and concepts.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' When CalcularNomina is False this run computes nothing for the worker, unlike the
            ' PTU run, which calls c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina = True Then

                With Me
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' c_PERC_PERCEPCIONES_ is called a second time here, after the exempt and
                    ' taxable steps. It therefore runs again on the collection as those steps left
                    ' it, before deductions are totalled.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                'NO SE TOMA EN CUENTA EL INCAPACITADO O FALTISTA
            End If

        Catch ex As Exception
            ' An exception skips every remaining step for this worker. It is only reported in a
            ' message box, so the caller carries on.
            MessageBox.Show("CLS_CRYSTAL_SELMERO.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' PTU run: there is no PGR1 taxable step. Tax is taken by d_51x_REGLAMENTO_86_PTU_ rather than
    ''' by the table or projection methods.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Tax and alimony come after the exempt steps and before c_DEDU_DEDUCCIONES_,
                    ' so the deduction total is computed after both have run.
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' CALCULA DOS_POR_CIENTO_SN_ 
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                ' Only this run calls a method for workers whose CalcularNomina is False; the
                ' other two runs do nothing for them.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SELMERO.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Special-period run built around the bonus concept "29". Its Reglamento decides how tax is
    ''' computed.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Proced80 uses the ISPT methods below, and Proced86 uses
                    ' d_51x_REGLAMENTO_86_. Any other regime computes no tax, but pension,
                    ' deductions and net still run.
                    If mCONCEPTOS.Item("29").Reglamento = TipoRegimen.Proced80 Then
                        ' Tabla_Ispt is trimmed first, so " 99" also matches. For "99" the global
                        ' gPARAMS02.ISPTProyectaPeriodo picks one of three projection methods; any
                        ' other table value uses d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' If ISPTProyectaPeriodo matches none of the three cases, no tax step
                            ' runs in this branch.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case ISPTProyecta.ISR_Proyecta
                                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case ISPTProyecta.ISR_ProyectaSubsidio
                                    .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case ISPTProyecta.ISR_ProyectaSubsidioMensual
                                    .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else
                            .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                    ElseIf mCONCEPTOS.Item("29").Reglamento = TipoRegimen.Proced86 Then
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                'NO SE TOMA EN CUENTA EL INCAPACITADO O FALTISTA
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try

    End Sub

End Class
