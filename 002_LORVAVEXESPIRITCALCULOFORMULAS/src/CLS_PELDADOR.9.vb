' Runs the three special payroll calculations for one worker: savings fund, PTU payment and
' special periods. Each entry point implements an I_FORMULARIO member and takes the same worker,
' period, concept, balance, overtime and annual-concept arguments. It checks the worker's
' CalcularNomina flag and then calls a fixed sequence of concept methods on this instance, all
' sharing the same mCONCEPTOS collection. Any exception is caught and shown to the user in a
' message box rather than passed to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_FUNCIONES



Partial Public Class CLS_PELDADOR : Implements I_FORMULARIO

    ''' <summary>
    ''' Procesa el calculo del fondo de ahorro de los trabajadores.
    ''' </summary>
    Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                  Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        ' If a call in the sequence throws, none of the later calls run for this worker, and the
        ' method still returns normally.
        Try

            ' Only the savings fund concept is called with just the worker, period and concepts;
            ' the worker and company settlement calls also receive the annual concepts, balances
            ' and overtime.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_42A_INT_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' This is the only call here that receives the balances collection without the
                    ' annual concepts or overtime.
                    .d_60_PRESTAMO_FA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' When CalcularNomina is false, the sequence is skipped entirely and only this
                ' method is called for the worker.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The error is displayed but not rethrown.
            MessageBox.Show("CLS_GARDAZO.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Procesa el calculo del Pago de PTU
    ''' </summary>
    Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU


        Try

            ' The PTU payment is the only call in this sequence that also receives the annual
            ' concepts.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' These two deductions run after the perceptions call and before the
                    ' deductions call, unlike in the savings fund sequence.
                    .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_56_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                ' This handles workers with CalcularNomina false, as in the savings fund method.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Procesa el calculo de Periodo especiales
    ''' </summary>
    Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            ' There is no Else branch here, so a worker with CalcularNomina false gets no call at
            ' all.
            If mTRABAJADOR.CalcularNomina Then

                With Me
                    ' In this sequence the perceptions call comes first, ahead of the exempt and
                    ' deductible calls, which is the reverse of the order used in the other two
                    ' methods.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End With
            End If

        Catch ex As Exception
            ' The message names this method, so the user can tell which of the three calculations
            ' failed.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub
End Class
