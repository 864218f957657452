' Runs the payroll calculation for one worker by calling this class's concept routines in a fixed
' order, once for each kind of run: savings fund, profit sharing (PTU) and special period. Each
' routine passes the same worker, period and mCONCEPTOS collection instance to every step, so each
' step works on the collection as the earlier steps left it. Work happens only when the worker's
' CalcularNomina flag is True. In that branch the last fixed calls are the totals: percepciones,
' exentos, deducciones and the electronic payroll cheque. Any exception stops the rest of the
' sequence and is shown in a message box instead of reaching the caller.
Imports Core.Consotools.Auxiliares
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_SOLTANEX_AUXILIAR
Imports LORVAVEX.RECURSOS_HUMANOS.TABLAS

Partial Public Class CLS_SOLTANEX : Implements I_FORMULARIO
#Region "INTEGRACION-NETO"
    ''' <summary>
    ''' Savings fund run: interest, fund refunds 44 and 44A, the combined 44Z step, then totals and
    ''' the cheque. Only the 44 and 44A steps receive mANUALES, mSALDOS and mHORAsEXTRAS.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try


            ' When CalcularNomina is False the method does nothing, so concepts already in
            ' mCONCEPTOS stay as they were.
            If mTRABAJADOR.CalcularNomina = True Then

                'CALCULAR LOS INTERESES
                p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAR EL CONCEPTO 44
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'CALCULAR EL CONCEPTO 44A
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'CALCULAR EL CONCEPTO 44Z
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAR LAS PERCEPCIONES
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAR EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAR EL CONCEPTO PGR1
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Percepciones runs a second time here, after the exentos and PGR1 steps, so it
                ' sees the collection as those steps leave it. Deducciones then follows.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAR EL CHEQUE DE NOMINA ELECTRONICA
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The exception is caught and shown, and the method returns normally. A caller looping
            ' over workers therefore continues with the next one, and the steps after the failing
            ' call are skipped for this worker.
            MessageBox.Show("CLS_SOLTANEX.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Profit-sharing run: PTU days, PTU payment 31 and compensation 31A, then totals. The 51X and
    ''' 55 deductions run between exentos and deducciones. Unlike the other runs, this one has an
    ''' Else branch.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU


        Try
            If mTRABAJADOR.CalcularNomina = True Then

                'CALCULAR LOS DIAS DE PTU
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAR EL CONCEPTO 31
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAR EL CONCEPTO 31A
                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Percepciones runs after 31 and 31A, so the PTU concepts computed just above are
                ' already in the collection. No PGR1 step is called in this run.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAR EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAR EL CONCEPTO 51X
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAR EL CONCEPTO 55
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAR LAS DEDUCCIONES
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAR EL CHEQUE DE NOMINA ELECTRONICA
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The dos por ciento step runs after the cheque, so it sees the collection as the
                ' cheque step leaves it.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Workers with CalcularNomina False still get a call, to the incapacitado routine,
                ' with the same arguments. The other runs skip such workers entirely.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_SOLTANEX.ProcesarCalculoPTU : " & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Special-period run: only the total steps, with percepciones, exentos, PGR1, deducciones and
    ''' cheque in that order. No concept-specific routine runs first.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina = True Then

                'CALCULAR LAS PERCEPCIONES
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAR LOS EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAR EL CONCEPTO PGR1
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'CALCULAR DEDUCCIONES
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'CALCULAR EL CHEQUE DE NOMINA ELECTRONICA
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' The message omits the class prefix that the first two runs include.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' The Implements clause sits in a comment, so this method is not bound to I_FORMULARIO. It can
    ''' be reached only through a CLS_SOLTANEX reference.
    ''' </summary>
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

    ''' <summary>
    ''' As with the contingency run, the Implements clause is commented out, so this is a plain
    ''' public method of the class.
    ''' </summary>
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
#End Region
End Class
