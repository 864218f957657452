' Runs three payroll calculation routes of the I_FORMULARIO contract for one worker and one
' period: savings-fund interest and refunds, PTU profit-sharing payment, and special periods. Each
' route first checks the worker's CalcularNomina flag. It then calls concept steps in a fixed
' order on the shared mCONCEPTOS collection. Specific concept amounts come first, then perception,
' exempt, deductible, taxable and deduction totals, and the net pay steps come last. Exceptions
' are caught and shown in a message box prefixed with the method name.
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_SYVILIA
    Implements I_FORMULARIO


#Region " FONDO AHORRO  "

    ''' <summary>
    ''' Only the interest and the worker and company refund steps receive mANUALES, mSALDOS and
    ''' mHORAsEXTRAS. The total steps after them get only the worker, the period and mCONCEPTOS.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try
            ' When CalcularNomina is False, nothing is calculated for this worker. The PTU route
            ' is different: it records a not-calculated result instead.
            If mTRABAJADOR.CalcularNomina Then

                With Me

                    'Calculos de Fondos de Ahorro

                    .p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '1
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '2
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_PERC_PERCEPCIONES_ runs a second time after the exempt, deductible and
                    ' taxable steps and before deductions are totaled.
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '3
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '4
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '------------------- PAGO CHEQUE O ELECTRONICA 
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '6
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End With
            End If


        Catch ex As Exception
            ' An exception stops the remaining steps for this worker and is not rethrown, so the
            ' caller is not told that the calculation failed.
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try


    End Sub

#End Region

#Region " PTU "

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            If mTRABAJADOR.CalcularNomina Then

                With Me

                    ' The PTU payment is calculated first, so the perception, exemption and
                    ' deductible steps that follow run after it.
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Income tax uses the annual concepts and runs before the PTU-specific d_51x
                    ' step and the alimony deduction. Deductions are totaled only after all three.
                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'Total de Deducciones 
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' After the net amounts, c_DOS_POR_CIENTO_SN_ runs as the last step; the code
                    ' marks it as being for asimilados.
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'Para asimilados
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            Else

                ' Workers not flagged for calculation get c_NO_CALCULADO_INCAPACITADO instead.
                ' Only the PTU route has this else branch.
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception

            MessageBox.Show("ProcesarCalculoPTU : " & ex.Message)

        End Try


    End Sub

#End Region

#Region " PERIODO ESPECIAL "

    ''' <summary>
    ''' Only aggregate steps run here, with no concept-specific calculation. mSALDOS, mHORAsEXTRAS
    ''' and mANUALES are not used.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' Unlike the other two routes, this sequence ends at c_CHEQ_NOMINA_ELECTRONICA_
                ' and does not call c_TOTA_NOMINA_EN_EFECTIVO_.
                With Me

                    'Percepciones 
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'EXCEMPCIONES
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'Percepciones Gravadas
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'Total de Deducciones 
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'Netos de Nomina
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub


#End Region

#Region "PARIDAD"


#End Region

End Class
