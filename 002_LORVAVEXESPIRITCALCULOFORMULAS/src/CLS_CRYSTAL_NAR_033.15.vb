' Payroll calculation entry points for a savings-fund return run, a PTU run and a special-period
' bonus run, called through I_FORMULARIO. Each entry point first checks the worker's
' CalcularNomina flag. It then calls a fixed sequence of concept routines against the same
' mCONCEPTOS collection: specific earnings first, then perception, exempt and taxable totals, then
' tax and deductions, and the net payment last. Exceptions are caught and shown in a message box
' instead of being passed back to the caller.
Imports LORVAVEX.ESPIRIT.CORE
Imports LORVAVEX.ESPIRIT.PROC
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

#Region "CLS_CRYSTAL_NAR_033 "


Partial Public Class CLS_CRYSTAL_NAR_033
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' When CalcularNomina is False this exits before any concept is touched. The worker and
    ''' company fund returns are posted before the totals passes, so those passes run after the
    ''' returns are set.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try
            If mTRABAJADOR.CalcularNomina = False Then Exit Sub
            p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Total perceptions are computed both before and after the exempt and taxable passes.
            ' The second call runs after those passes have finished.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The net electronic-payroll amount is computed last, after the deduction total.
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' The exception is not rethrown. Concepts updated before the failure keep their
            ' values, and the caller continues as if the call had returned normally.
            Windows.Forms.MessageBox.Show("CLS_CRYSTAL_NAR_033.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            ' A worker with CalcularNomina False is not skipped silently here.
            ' c_NO_CALCULADO_INCAPACITADO runs instead, unlike the fund-return run, which simply
            ' exits.
            If mTRABAJADOR.CalcularNomina Then

                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PTU tax comes from d_51x_REGLAMENTO_86_PTU_ right after the exempt pass. This
                ' run has no separate taxable-perception pass.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_DOS_POR_CIENTO_SN_ runs after the net payment has been computed.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_CRYSTAL_NAR_033.ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Special-period run driven by bonus concept 29. The tax routine depends on that concept's
    ''' Reglamento value. No calculation happens when CalcularNomina is False.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try

            If mTRABAJADOR.CalcularNomina Then
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '/*ISPT*/ 
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' Under Reglamento 80, a period tax table of "99" (compared after Trim, so "
                    ' 99 " also matches) selects by gPARAMS02.ISPTProyectaPeriodo. A value of 1
                    ' gives d_51_ISPT_, 2 gives d_51_ISPT_Proyecta, and 3 gives
                    ' d_51_ISPT_ProyectaSUBSMen. Any other value computes no tax. Example: table "
                    ' 99 " with the parameter at 2 calls d_51_ISPT_Proyecta. Any other table uses
                    ' d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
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
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    ' If Reglamento is neither 80 nor 86, no tax routine runs, and deductions are
                    ' totalled without tax.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Alimony is computed after tax and before the deduction total.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' The message here carries only the method name, not the class prefix used by the
            ' first two entry points.
            Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The Implements clause is a comment, so this is not called through I_FORMULARIO. When it is
    ''' called, it computes no concepts.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try

            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Like the contingency method, this is not bound to the interface and computes no concepts.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' Errors are reported with the method name only and are not rethrown.
            Windows.Forms.MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try

    End Sub


End Class

#End Region
