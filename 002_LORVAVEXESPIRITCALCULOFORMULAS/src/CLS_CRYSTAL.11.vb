' Three special payroll runs for one worker: savings fund, profit sharing (PTU) and special
' period. Each is an I_FORMULARIO entry point. Each run calls its specific concept routines (p_
' and d_ prefixes) first, then the general criteria (c_ prefix) in a fixed order. Every call
' receives the same worker, period and concept collection. Exceptions are shown in a message box
' and are not rethrown, so callers always see a normal return.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_ESPIRIT_COMMON
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_AYUDAS
Imports System.Math

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_DETALLE_CONCEPTO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_SALDOS

Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO

#Region "CALCULOS ESPECIALES"


#Region "FONDO DE AHORRO"
    ''' <summary>
    ''' Passes all five collections to the two refund routines, but only the concept collection to
    ''' the later steps.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try

            ' Workers with CalcularNomina false leave with no routine called; PTU handles this
            ' case differently.
            If Not mTRABAJADOR.CalcularNomina Then
                Exit Sub
            End If
            With Me

                'CALCULOS NORMALES
                .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Runs after the worker refund and before the p_44Z step, which takes only worker,
                ' period and concepts.
                .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'CRITERIOS GENERALES
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Exemption steps run before the taxable-perception step.
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ is called a second time in this run, after the exemption
                ' and taxable steps.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Deductions follow every perception-side step.
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The electronic payroll step runs last in this sequence.
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With

        Catch ex As Exception
            ' Steps that finished before the failure have already run against the collections, and
            ' processing for this worker stops here.
            MessageBox.Show("CLS_CRYSTAL.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "REPARTO DE UTILIDADES"
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             ) Implements I_FORMULARIO.ProcesarCalculoPTU


        Try
            ' Only this branch runs the PTU payment and the general criteria.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    'CALCULOS NORMALES
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Receives the full set of collections, like the savings-fund refund routines.
                    .p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    'CRITERIOS GENERALES
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' CALCULO MENSUALIZADO****************************************************************************************
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' There is no c_PGR1 step in this run; the d_51x deduction follows the
                    ' exemptions directly.
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' CALCULO MENSUALIZADO****************************************************************************************
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The pension step runs before the deduction totals, unlike the other two
                    ' runs, which have no d_ steps.
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This step runs only in the PTU run, after the electronic payroll step.
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            Else

                ' Workers with CalcularNomina false go through this routine instead of being
                ' skipped.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If



        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "PERIODO ESPECIAL"
    ''' <summary>
    ''' Calls no concept-specific routine, only the general criteria.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                            Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            ' Same early exit as the savings-fund run.
            If Not mTRABAJADOR.CalcularNomina Then
                Exit Sub
            End If

            With Me

                'CRITERIOS GENERALES********************************

                ' NORMAL ********************************
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Exemptions are computed before the taxable perception.
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' OPCIONALES

                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Deductions come before the final electronic payroll step.
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With

        Catch ex As Exception
            ' The message has no class-name prefix, unlike the other two handlers.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub
#End Region

#End Region

End Class
