' Runs the special-period payroll pass for one worker by calling a fixed sequence of calculation
' steps on this class, each given the same worker, period and concept collection. Any exception
' stops the sequence and is shown in a message box instead of reaching the caller.
Imports LORVAVEX.ESPIRIT.Datos
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.Library_Nomina

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO

#Region " PROCESO "

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' Workers with this flag off are skipped entirely, so nothing is calculated for them.
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    'Calculo de las percepciones del trabajador
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'PERCEPCION EXENTA 
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'Calculo de las deducciones del trabajador
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            ' Steps after the failing one are not run, and the caller receives no error.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

#End Region


End Class
