' Computes a special-period payroll for one worker by running a fixed sequence of calculation
' routines, in the order written, over a shared concept collection, which is passed to every step.
' Any failure is reported in a message box.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MINETRA.LOGIC
Imports LORVAVEX.ZALBENO.CALCULO.LOGICA
Imports LORVAVEX.ZALBENO.CALCULO.LOGICA.CALCULOS
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS.FUNCIONES

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_RALMEDOR
    Implements I_FORMULARIO

#Region "CALCULO interface 2012 "


    ''' <summary>
    ''' The balances, overtime and manual-concept collections are accepted but never passed to any
    ''' step.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' When the worker is not flagged for payroll, nothing is calculated.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            End If

        Catch ex As Exception
            ' The exception is not rethrown, so the caller continues as if the calculation had
            ' finished.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub


#End Region

End Class
End Namespace
