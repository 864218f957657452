' Runs the special payroll calculations for one worker: a savings-fund refund run, a
' profit-sharing (PTU) run, a special-period run, and two entry points that do nothing past their
' guard. Each entry point tests mTRABAJADOR.CalcularNomina, then calls a fixed sequence of concept
' methods that all receive the same mCONCEPTOS collection. The summary steps (c_PERC, c_EXEN,
' c_DEDU, c_CHEQ and similar) come after the individual concepts. Any exception is caught, shown
' in a message box tagged with the method name, and not rethrown, so the caller carries on.
#Region "Imports"

#End Region

Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO

#Region "Nomina Especial 1"

    ''' <summary>
    ''' The three 44-series concept methods run first, before the summary steps.
    ''' c_PERC_PERCEPCIONES_ is called twice: once before and once after c_EXEN_EXENTOS_NOMINA_ and
    ''' c_PGR1_PERCEPCION_GRAVADA_.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try

            If mTRABAJADOR.CalcularNomina Then

                Me.p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' Because the exception is not rethrown, a failure partway leaves the concepts
            ' computed before it in place and the later ones not run. The caller gets no signal
            ' beyond this message box.
            Windows.Forms.MessageBox.Show("CLS_CRYSTAL_CIS_506.ProcesarCalculoFondoAhorro : " + ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            ' Only this run has an Else branch. A worker with CalcularNomina False still gets
            ' c_NO_CALCULADO_INCAPACITADO run against the same collections.
            If mTRABAJADOR.CalcularNomina Then
                Me.c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Here the 51-series step is always d_51x_REGLAMENTO_86_PTU_. Unlike
                ' ProcesarCalculoPeriodoEspecial, nothing is chosen by concept 29's Reglamento.
                Me.d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_CRYSTAL_CIS_506.ProcesarCalculoPTU : " + ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina Then
                Me.p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Me.p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' Concept 29's Reglamento picks the 51-series step. If it is 80 and the trimmed
                ' Tabla_Ispt is "99", gPARAMS02.ISPTProyectaPeriodo chooses among three methods.
                ' For example, Tabla_Ispt " 99 " trims to "99", and a setting of 2 runs
                ' d_51_ISPT_Proyecta. Any other table runs d_51_ISPT_SegunTabla. If Reglamento is
                ' 86, d_51x_REGLAMENTO_86_ runs, and any other Reglamento runs no 51-series step.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' Case 3 passes "N" as an extra argument. A setting other than 1, 2 or 3
                        ' matches no case, so no 51-series step runs.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 : Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 : Me.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 : Me.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        Me.d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' The pension step runs after whichever 51-series step was chosen, or after none.
                Call Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only tests CalcularNomina and changes nothing. Its Implements clause is commented out, so it
    ''' is not bound to I_FORMULARIO.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try

            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same as ProcesarCalculoContingencia: an empty guarded body, not bound to I_FORMULARIO.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            If mTRABAJADOR.CalcularNomina Then
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
        End Try
    End Sub

#End Region

End Class
