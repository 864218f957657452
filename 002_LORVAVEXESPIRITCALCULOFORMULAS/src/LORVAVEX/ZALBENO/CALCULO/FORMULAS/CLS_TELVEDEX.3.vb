' Runs two payroll calculations for one worker by calling CLS_TELVEDEX step methods in a fixed
' sequence. Both entry points implement I_FORMULARIO and pass the same worker, period and concepts
' collection to every step, so the steps share those objects. Each checks the worker's
' CalcularNomina flag first and turns any exception into a message box instead of passing it to
' the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_TELVEDEX

        Implements I_FORMULARIO

#Region "   PTU"

        Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
            Try
                ' Only workers with CalcularNomina set get the PTU steps; all others go to the
                ' single call in the Else branch.
                If mTRABAJADOR.CalcularNomina Then
                    With Me
                        ' The steps run top to bottom with the same three arguments; if one
                        ' throws, the steps after it are skipped for this worker.
                        .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End With
                Else
                    ' ProcesarCalculoPeriodoEspecial does nothing for such a worker, but this path
                    ' still makes one call on the concepts.
                    c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
            Catch ex As Exception
                ' The error is shown and swallowed, so the caller returns normally and cannot tell
                ' that the calculation stopped part way.
                MessageBox.Show("CLS_TELVEDEX.ProcesarCalculoPTU : " & ex.Message)
            End Try

        End Sub
#End Region

        Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
            Try
                ' A worker without CalcularNomina is left untouched here, with no Else call.
                If mTRABAJADOR.CalcularNomina Then

                    With Me

                        'por asignacion de sueldos
                        .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End With

                End If
            Catch ex As Exception
                ' The exception is handled as in the PTU path: a message box and no rethrow.
                MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            End Try

        End Sub

    End Class

End Namespace
