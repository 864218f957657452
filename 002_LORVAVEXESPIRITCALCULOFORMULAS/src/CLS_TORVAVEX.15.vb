' Runs, for one worker, a fixed ordered list of concept calculations, either for a PTU period or
' for a special period, as the two I_FORMULARIO entry points. Every step is given the same worker,
' period and concept collection. Any exception is caught and shown in a message box instead of
' reaching the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO


    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoPTU
        Try
            With Me
                ' Workers with CalcularNomina off skip every PTU step and go to
                ' c_NO_CALCULADO_INCAPACITADO instead.
                If mTRABAJADOR.CalcularNomina Then

                    ' The PTU payment and its compensation run before the percepcion, exemption
                    ' and deduction steps, in this fixed order.
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' c_DOS_POR_CIENTO_SN_ runs last, and only on the PTU path.
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Else
                    Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
            End With

        Catch ex As Exception
            ' The error is only shown, not rethrown, so the call returns normally.
            MessageBox.Show("CLS_TORVAVEX.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            With Me
                ' With CalcularNomina off, no step runs and this method leaves the concept
                ' collection untouched.
                If mTRABAJADOR.CalcularNomina Then

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' c_PGR1_PERCEPCION_GRAVADA_ runs between the exemption and deduction steps;
                    ' the PTU path never calls it.
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

End Class
