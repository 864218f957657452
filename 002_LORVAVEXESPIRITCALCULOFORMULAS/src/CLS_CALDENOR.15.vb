' Runs three special payroll calculations for one worker: a savings-fund refund, a PTU payment and
' a special-period payment. Each entry point acts only when the worker's CalcularNomina flag is
' true. It then calls a fixed sequence of concept routines on the same mCONCEPTOS collection, so
' later calls can read values that earlier ones left there. Any exception is shown in a message
' box and swallowed, so the caller carries on with whatever concepts were already written.
Partial Public Class CLS_CALDENOR
    Implements I_FORMULARIO

    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try

            ' When CalcularNomina is false, this run does nothing at all for the worker; there is
            ' no Else branch here as there is in the PTU run.
            If mTRABAJADOR.CalcularNomina Then

                With Me

                    ' The worker refund runs before the company refund, and both run before any of
                    ' the c_ total routines, so those totals can see both refund concepts.
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_PERC_PERCEPCIONES_ runs a second time after the exempt, deducible and PGR1
                    ' steps, so it sees anything those steps changed in mCONCEPTOS.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            End If

        Catch ex As Exception

            ' The exception is not rethrown, so the worker may be left with only part of the
            ' concepts calculated.
            MessageBox.Show("CLS_CALDENOR.ProcesarCalculoFondoAhorro : " & ex.Message)

        End Try

    End Sub

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me

                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This run has no ISPT branch; d_51x_REGLAMENTO_86_PTU_ is the only tax-named
                    ' step, and it runs before the pension step.
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            Else
                ' When CalcularNomina is false, only the PTU run records anything, through
                ' c_NO_CALCULADO_INCAPACITADO.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception

            MessageBox.Show("CLS_CALDENOR.ProcesarCalculoPTU : " & ex.Message)

        End Try

    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me

                    .p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The tax routine is picked from concept "29" after the totals are built. With
                    ' Reglamento 80 and Tabla_Ispt "99", the routine depends on
                    ' ISPTProyectaPeriodo. With Reglamento 80 and any other table,
                    ' d_51_ISPT_SegunTabla runs. With Reglamento 86, d_51x_REGLAMENTO_86_ runs.
                    ' With any other Reglamento, no tax routine runs.
                    If mCONCEPTOS.Item("29").Reglamento = 80 Then
                        ' Trim lets a padded value such as " 99 " match.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' If ISPTProyectaPeriodo matches none of the three cases, no ISPT
                            ' routine runs for Reglamento 80.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case modCALCULO.mdlTipodeCalculosNomina.SUELDOYESPECIAL
                                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case modCALCULO.mdlTipodeCalculosNomina.ESPECIAL_PROYECTANDO_SUELDO
                                    .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case modCALCULO.mdlTipodeCalculosNomina.SUELDO_MAS_SUBSIDIO
                                    .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else
                            .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                    ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' The pension step and the closing totals run whichever tax branch was taken,
                    ' including when none was.
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With

            End If

        Catch ex As Exception

            ' The exception is swallowed here too, so the calculation stops at the failing step.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)

        End Try

    End Sub

End Class
