' Two payroll entry points of the I_FORMULARIO contract run a fixed chain of calculation steps for
' one worker and period, all sharing the same mCONCEPTOS collection. One handles the PTU
' profit-sharing and annual compensation run, the other a special period. Both act only when the
' worker's CalcularNomina flag is set. Any exception is shown in a message box and swallowed, so
' the caller carries on with the next worker.
Imports System.Data.OleDb

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.ODBC.BASEDATOS
Imports LORVAVEX.ESPIRIT.CALCULO.PROC.PROCEDIMIENTOS
Imports LORVAVEX.ESPIRIT.CALCULO.PROC.TABLAS

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO
#Region "PERCEPCIONES"
#Region "PROCESAR CALCULO PARA PTU, COMPENSACION ANUAL"
    ''' <summary>
    ''' PTU run: payment concepts first, then totals of perceptions, exemptions and deductions, then
    ''' the deduction steps, the electronic payroll step and the two-percent step.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements [I_FORMULARIO].ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' The PTU payment and its compensation run before the perception and exemption
                    ' totals, so those totals are computed after both steps.
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                ' A worker not flagged for calculation still goes through
                ' c_NO_CALCULADO_INCAPACITADO instead of being skipped.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_JALDETRO.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub
#End Region
#Region "PROCESAR CALCULO PARA PERIODOS ESPECIALES"
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements [I_FORMULARIO].ProcesarCalculoPeriodoEspecial
        Try
            ' There is no Else here, so an unflagged worker gets no step called at all in a
            ' special period.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Only this path runs the taxable-perception step, between the exemption steps
                    ' and the deduction total.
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

#End Region

End Class
