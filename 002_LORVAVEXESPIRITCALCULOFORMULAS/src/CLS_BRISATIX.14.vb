' Runs fixed sequences of payroll calculation steps for one worker, one sequence per kind of run,
' as part of CLS_BRISATIX's I_FORMULARIO implementation. Each entry point checks the worker's
' CalcularNomina flag, then calls steps of the same class in order, passing every step the same
' worker, period and concept collection. The order of the calls therefore decides what a later
' step can read from earlier ones. Any exception stops the rest of the sequence and is shown in a
' message box, not passed to the caller.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.UTILIDADES
Imports LORVAVEX.ESPIRIT.CALCULO.DEFINICIONES

Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' The savings-fund run first calls the item steps, then the summary chain that begins with
    ''' c_PERC_PERCEPCIONES_. Only the two return steps also receive the annual concepts, balances
    ''' and overtime collections. When CalcularNomina is False nothing runs, and unlike the PTU run
    ''' no fallback step is called.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try
            If mTRABAJADOR.CalcularNomina = True Then

                p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Runs after both return steps, so it sees whatever they leave in the concept
                ' collection.
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ was already called before the exempt and taxed-income
                ' steps. This second call works on the collection as those steps leave it.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Comes after the deductions step, so it is the last step of this run.
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End If
        Catch ex As Exception
            ' The message names the class and method. Because the exception is swallowed, the
            ' caller carries on as if the run had finished, and every step after the failing call
            ' is skipped.
            MessageBox.Show("CLS_BRISATIX.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            ' CALCULA LA NÓMINA SI ES EL TIPO DE PERIODO
            If mTRABAJADOR.CalcularNomina = True Then
                ' Runs ahead of the payment step, which is passed the same collection.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' COMPENSACION SOBRE PTU
                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Both deduction items run after the exempt step and before c_DEDU_DEDUCCIONES_,
                ' so that step can include them.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs after c_CHEQ_NOMINA_ELECTRONICA_, making it the final step of the PTU run.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Workers not flagged for calculation get this step instead of the run, and Return
                ' ends the method without reaching any summary step.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Return
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_BRISATIX.ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub


    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            'DESPLIEGUE DE NETOS
            If mTRABAJADOR.CalcularNomina = True Then

                ' The special-period run calls only the summary chain, in the same order as the
                ' savings-fund run. c_PERC_PERCEPCIONES_ is called once here, so it does not see
                ' results from the exempt or taxed-income steps.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try

    End Sub


    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try
            If mTRABAJADOR.CalcularNomina = True Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try
            If mTRABAJADOR.CalcularNomina = True Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try

    End Sub

End Class
