' Runs the payroll calculation for one worker in two cases: a profit-sharing (PTU) payment and a
' special period. Each entry point passes the same worker, period and concepts collection to a
' fixed sequence of concept routines, so any routine that reads results left in the concepts by an
' earlier one relies on this order. The special-period path also picks a tax withholding method
' from concept "29" and the global parameters. The balances and overtime arguments are accepted
' but not used here.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.LOGIC
Imports LORVAVEX.DATA
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO
    'LORVAVEX MIGRACION PTU
    '===========================================================================
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        ' An exception in any step stops the remaining steps and is only shown in a message box,
        ' not rethrown. Values already set by earlier steps stay in the concepts.
        Try
            ' When CalcularNomina is false, the PTU steps are skipped and
            ' c_NO_CALCULADO_INCAPACITADO runs instead.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' PTU always applies its own rule-86 withholding routine, with no ISPT table
                    ' branch.
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_LORVAVEX.ProcesarCalculoPTU : " + ex.Message)
        End Try

    End Sub
    '===========================================================================
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' Unlike the PTU path, this If has no Else, so a worker with CalcularNomina false gets
            ' no calculation at all.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The withholding depends on concept "29": Reglamento 80 uses ISPT, 86 uses
                    ' the rule-86 routine, and any other value skips tax withholding entirely.
                    If mCONCEPTOS.Item("29").Reglamento = 80 Then       '80=ISPT
                        ' Trim lets a table code such as "99 " with padding still match.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then     'TABLA 99
                            ' Only values 1, 2 and 3 compute ISPT. Any other value leaves table 99
                            ' without withholding.
                            Select Case (gPARAMS02.ISPTProyectaPeriodo)
                                Case 1
                                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else                                'TABLAS < 99 = CALCULO NORMAL.
                            ' Only this path omits the annual concepts.
                            .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                    ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then   '86=ISPT PARA OTRAS PERCEPCIONES
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' From here on, the steps match the end of the PTU sequence.
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
        End Try
    End Sub

End Class
