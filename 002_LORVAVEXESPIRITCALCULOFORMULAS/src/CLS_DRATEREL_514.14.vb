' Runs a fixed sequence of payroll concept calculations for one worker, passing the same worker,
' period and concepts collection to every step in turn. The PTU path computes days and payment,
' totals perceptions and exempt income, then runs ISPT under rule 86, alimony, deductions, the
' electronic check and the 2% individual account. The special-period path starts from the concept
' 29 bonus and picks its ISPT routine from concept 29's Reglamento and the period's ISPT table.
' Exceptions are caught in each entry point and shown in a message box rather than passed to the
' caller.
Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

#Region "Procesar Calculos de Concepto"
    ''' <summary>
    ''' Of the collections received, only mCONCEPTOS is passed on to the steps; the balances,
    ''' overtime and annual arguments are there to match the I_FORMULARIO signature.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' Workers with CalcularNomina False go through c_NO_CALCULADO_INCAPACITADO instead of
            ' the PTU sequence, so they still get that step's handling here.
            If mTRABAJADOR.CalcularNomina Then
                'Dias PTU
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '31 PTU Pago
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Percepciones
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '058 Ingresos exentos Nomina
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '51x Reglamento 86 ( Art.174 ) ISPT PTU (Art. 142 Ley en Materia Federal del Trabajo )
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '055 Pension Alimenticia Art.118 N ley ISR Art.93-VIII  y Art. 123 de Cod.FISC.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Deducciones
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '075 Cheque Nomina Electronica
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '041 2% Cta. Individual SN ( Ley IMSS )
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                'No calcular nomina
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The message is shown and the exception is swallowed, so the caller carries on and
            ' concepts written before the failure keep whatever values they had at that point.
            MessageBox.Show("CLS_DRATEREL_514.ProcesarCalculoPTU : " + ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' Unlike the PTU path, workers with CalcularNomina False get no processing at all in
            ' this method.
            If mTRABAJADOR.CalcularNomina Then
                '029 Bono Retroactivo
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Percepciones
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '058 Ingresos exentos Nomina
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '028 Ingreso gravado PGR1
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '051 ISPT
                If mCONCEPTOS.Item("29").Reglamento = 80 Then
                    ' Trim lets a space-padded table code still match "99"; any other code uses
                    ' the period's own table through d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' Only the values 1, 2 and 3 pick a routine; any other setting leaves ISPT
                        ' uncalculated without raising an error.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                ' The three projection variants, unlike the table and rule 86
                                ' routines, also receive the annual concepts.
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

                '055 PENSION ALIMENTICIA
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Deducciones
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '075 Cheque Nomina Electronica
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '041 2% Cta. Individual SN ( Ley IMSS )
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The error is reported the same way as in the PTU path, so the remaining steps after
            ' the failing one are skipped for this worker.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the two methods above, this one has no Implements clause, so it is reachable only
    ''' through the class itself and not through I_FORMULARIO.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Like the contingency method, this one is not part of I_FORMULARIO.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            ' Errors are reported with the method name as prefix so the message identifies which
            ' entry point failed.
            MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
        End Try
    End Sub

#End Region

End Class
