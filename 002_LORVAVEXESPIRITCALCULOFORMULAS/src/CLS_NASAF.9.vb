' Runs the savings-fund, PTU and special-period payroll calculations for one worker through the
' I_FORMULARIO entry points. Each entry point acts only when the worker's CalcularNomina is True.
' It then calls a fixed sequence of concept routines on the same worker, period and mCONCEPTOS
' collection, and that sequence ends with the deductions and electronic-payroll steps. A Try block
' around each sequence turns any exception into a message box naming the method, which stops the
' remaining steps for that worker without raising to the caller.
Imports MINETRA.CORE
Imports MINETRA.LOGIC
Imports System.Windows.Forms

Partial Public Class CLS_NASAF
    Implements I_FORMULARIO

    ''' <summary>
    ''' When CalcularNomina is not True, nothing is calculated or shown for this worker. Only the
    ''' three p_44 steps also receive the annual, balance and overtime collections. The c_ steps
    ''' work from worker, period and concepts alone.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        ' An exception in any step skips every later step in this list. The message is prefixed
        ' with class and method name so the failing entry point can be told apart.
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                Call p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ runs a second time here, after the exempt and
                ' taxable-perception steps have run against mCONCEPTOS.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_NASAF.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' This is the only entry point with an Else branch, so a worker whose CalcularNomina is not
    ''' True still gets a call on the concepts.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            If mTRABAJADOR.CalcularNomina = True Then
                Call c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The tax step for this run comes after perceptions and exempt amounts and before
                ' the pension and deduction totals.
                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Reached whenever CalcularNomina is not True.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_NASAF.ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' The tax routine is chosen from the Reglamento of concept "29", after
    ''' p_29_OTRAS_PERCEPCIONES_ and the perception, exempt and taxable steps have run.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            If mTRABAJADOR.CalcularNomina = True Then
                Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' If Reglamento is neither 80 nor 86, no tax step runs and flow goes straight to
                ' d_55_PENSION_ALIMENTICIA_. mCONCEPTOS("29") is looked up by key on each test.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    'ISPT
                    If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                        ' Tabla_Ispt is trimmed first, so " 99 " also matches. ISPTProyectaPeriodo
                        ' 1, 2 or 3 selects the plain, projected or projected-SUBSMen routine, the
                        ' last with "N". Any other value has no Case Else, so no tax is computed.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 : Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 : Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 : Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        ' Any table code other than "99" uses d_51_ISPT_SegunTabla, which does not
                        ' receive mANUALES.
                        Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    'DETERMINACION 86 ISR X AÑO
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                ' This tail runs for every Reglamento value once the branch above finishes.
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The Implements clause is commented out, so calls through I_FORMULARIO do not reach this
    ''' method. It is callable only on CLS_NASAF directly, with the same parameter list as the other
    ''' entry points.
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
    ''' Like ProcesarCalculoContingencia, this method carries no active Implements clause and is
    ''' reached only by a direct call on the class.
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
            ' The message names only the method, without the class prefix used by the first two
            ' entry points.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
