' Runs one worker's payroll for a special period by calling a fixed chain of concept routines that
' share the same mCONCEPTOS collection. The first routines build perceptions and the exempt and
' gravada amounts. A concept 51 routine is then chosen from concept 29's Reglamento, followed by
' the remaining deduction routines. Later routines read what earlier ones stored, so the call
' order matters.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports LORVAVEX.ESPIRIT.MODELO_DE_DATOS.Tablas
Imports LORVAVEX.ESPIRIT.LOGICA_DE_NEGOCIO.Interfaces
Imports LORVAVEX.ESPIRIT.MODELO_DE_DATOS.ConstantesGlobales
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL_conceptos
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL_NOMINAS


Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' Workers with CalcularNomina False are skipped entirely.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Only Reglamento 80 or 86 runs a concept 51 routine; any other value skips
                    ' it, and the later steps still run.
                    If mCONCEPTOS("29").Reglamento = 0080 Then

                        ' Trim lets a padded code such as " 99 " match "99".
                        If mPERIODO.Tabla_Ispt.Trim = CStr(99) Then
                            ' A global setting; any value other than 1, 2 or 3 runs no concept 51
                            ' routine.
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

                    ElseIf mCONCEPTOS("29").Reglamento = 0086 Then
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If


                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            End If

        Catch ex As Exception
            ' An exception ends the remaining steps for this worker, and its message is shown
            ' instead of rethrown.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)

        End Try

    End Sub
End Class
