' Runs a special-period payroll calculation for one worker by calling six concept calculations in
' a fixed sequence, each given the same worker, period and concept collection.
Imports Consoft.AccesoLogica
Imports LORVAVEX.ESPIRIT.MANEJADOR

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO

#Region " Calculos : "
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' When the worker's CalcularNomina flag is False, no calculation runs and the method
            ' returns without changing anything.
            If mTRABAJADOR.CalcularNomina = True Then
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
            ' An exception in any step skips the steps after it; the error is shown to the user
            ' with the method name as a prefix and is not rethrown.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
