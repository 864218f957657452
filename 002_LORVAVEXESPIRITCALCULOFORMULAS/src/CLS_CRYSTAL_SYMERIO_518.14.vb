' Runs the payroll formula sequences for profit-sharing (PTU) runs and special-period runs of one
' worker. Each entry point checks the worker's CalcularNomina flag and then calls concept routines
' in a fixed order, passing every routine the same worker, period and concepts collection. Any
' exception is caught and shown in a message box instead of being raised, so the steps after the
' failing one are skipped for that worker and the caller is not told.
Imports System.Math

Partial Public Class CLS_CRYSTAL_SYMERIO_518
    Implements I_FORMULARIO

#Region "FORMULARIO PRINCIPAL"
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' When CalcularNomina is false, the PTU run does not calculate. Instead it hands the
            ' worker to c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then

                '*********** ESPECIFICO CALCULO PTU ***************
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PTU days are computed first, then the PTU payment, and only after that the
                ' perception and exempt totals.
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'casos normales 
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PTU withholding always goes through the regulation-86 routine. Unlike the
                ' special-period run, it does not check concept 29's Reglamento.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' Concept 29 is computed before the totals. The withholding choice below also
                ' reads this concept's Reglamento.
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'casos normales
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Only Reglamento 80 or 86 produces a withholding step. Any other value skips
                ' straight to the pension deduction.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then
                    ' The table code is trimmed before it is compared, so " 99 " also selects the
                    ' projection modes. Any other table code uses the period's own table.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' ISPTProyectaPeriodo picks one of three withholding methods. Any value
                        ' other than 1, 2 or 3 matches no case, so no withholding is calculated.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' The pension deduction runs after withholding and before the deductions total.
                ' The same order is used in the PTU run.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' Reaching this handler means the later steps, down to c_DOS_POR_CIENTO_SN_, did not
            ' run for this worker.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
