' Calculates four special payroll runs for one worker per call: year-end bonus, savings-fund
' return, profit sharing and a special period. Each entry point first checks the worker's
' CalcularNomina flag. It then calls routines of this class in a fixed order, and every routine
' receives the same mCONCEPTOS collection, so each later step runs after the earlier ones have
' processed it. Any exception is caught and shown in a message box instead of reaching the caller.
Imports LORVAVEX.ESPIRIT.CONSOFT
Imports LORVAVEX.ESPIRIT.CONSOFT_LOGIC
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TYPES
Imports System.Math
Imports System


Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO

#Region "PROCESAR LIQUIDACIONES, AGUINALDO, PTU"

    ''' <summary>
    ''' When CalcularNomina is False, the worker is not skipped; c_NO_CALCULADO_INCAPACITADO is
    ''' called instead. An exception stops the chain at the failing step, and the routines that
    ''' already ran keep their effect on mCONCEPTOS.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, _
                                           mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try

            With Me
                If mTRABAJADOR.CalcularNomina = True Then

                    ' p_30_AGUINALDO_ runs before the totals, exempt and taxable routines, so
                    ' those routines run after it has processed the collection.
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The Reglamento of concept "30" chooses how tax is calculated. Any value
                    ' other than 80 or 86 runs no tax routine here, and control goes straight to
                    ' the annual adjustment.
                    If mCONCEPTOS("30").Reglamento = 80 Then
                        ' Under Reglamento 80, the global setting picks one of three ISPT
                        ' variants. A value other than 1, 2 or 3 matches no Case, so no ISPT
                        ' routine runs.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' The annual adjustment runs for every calculated worker, whichever tax branch
                    ' ran. It is also the only call here that receives the balances and overtime
                    ' collections.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Perceptions are totalled a second time, so the totals that deductions and
                    ' the remaining steps follow come after the tax and pension routines.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Else
                    c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the bonus and profit-sharing runs, a worker with CalcularNomina False gets no call at
    ''' all here. This sequence calls no tax routine.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, _
                                           mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try

            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    'd_44_DevolucionFondoAhorro multifuncional transformado en subrutinas
                    .p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The employee and employer fund returns are separate routines run in that
                    ' order, and p_44Z_LIQFAEMPTRAB_ runs only after both.
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' c_PERC_PERCEPCIONES_ runs again after the exempt and taxable steps, so its
                    ' last pass comes after them and before deductions.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Profit sharing skips c_PGR1_PERCEPCION_GRAVADA_. It always takes its tax from
    ''' d_51x_REGLAMENTO_86_PTU_, without checking Reglamento or the projection setting the bonus
    ''' run uses.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, _
                                           mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try

            If mTRABAJADOR.CalcularNomina = True Then

                With Me

                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Here the exempt parts are computed before the tax routine and before
                    ' c_PERC_PERCEPCIONES_. In the bonus run, totals come first.
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' No concept-specific routine is called. Only the generic totals, exempt, taxable, deduction
    ''' and payment steps run over whatever mCONCEPTOS already holds. There is no fallback call for
    ''' a worker whose CalcularNomina is False, and no c_DOS_POR_CIENTO_SN_ step.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, _
                                              mPERIODO As CLS_PERIODO, _
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              mSALDOS As CLS_SALDOS_COLLECTION, _
                                              mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                              mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try

            If mTRABAJADOR.CalcularNomina = True Then

                With Me
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
