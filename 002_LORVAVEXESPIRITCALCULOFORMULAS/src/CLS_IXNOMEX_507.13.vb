' Drives the PTU and special-period payroll runs for one worker through the I_FORMULARIO
' interface. Each run calls a fixed sequence of concept routines, and each routine receives the
' same worker, period and concept collection. The PTU and special-period runs end with the same
' pension, deduction, electronic-payroll and two-percent steps. The special-period run also picks
' an income-tax routine from the regulation of concept 29, the period's tax table and a global
' parameter. Each entry point catches any exception, shows it in a message box and returns, so a
' failing step skips every later step for that worker.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports LORVAVEX.DATOS

Partial Public Class CLS_IXNOMEX_507
    Implements I_FORMULARIO

#Region "PTU"
    ''' <summary>
    ''' Runs the PTU sequence when the worker's CalcularNomina flag is set. Otherwise it hands the
    ''' worker to c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            If mTRABAJADOR.CalcularNomina Then

                ' The PTU days step runs before the PTU payment step, and the regulation 86 PTU
                ' step runs after the perception and exempt steps. The shared mCONCEPTOS
                ' collection is the only argument that passes from one step to the next.
                Call c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' --- CALCULO DE PERCEPCIONES y DEDUCCIONES ---
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Only this branch handles workers whose CalcularNomina flag is False. The
                ' special-period run has no matching branch.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The exception is not rethrown, so control returns to the caller normally. The
            ' message carries the class name to show where the failure came from.
            MessageBox.Show("CLS_IXNOMEX_507.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub
#End Region


#Region "PERIODO ESPECIAL"
    ''' <summary>
    ''' There is no Else branch here, so no routine is called for a worker whose CalcularNomina is
    ''' False. Among the steps, only the ISPT routines selected below receive mANUALES.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The Reglamento of concept 29 chooses the tax method: 80 leads to an ISPT
                ' routine, and 86 leads to the regulation 86 routine. Any other value runs no tax
                ' step before the deductions. For example, Reglamento 80 with a Tabla_Ispt of " 99
                ' " trims to "99" and then uses the ISPTProyectaPeriodo setting.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                        ' Only the settings 1, 2 and 3 call a routine. Any other value leaves out
                        ' the tax step without raising an error.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 : Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 : Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 : Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        ' Any table other than "99" uses the table-based routine, which does not
                        ' receive mANUALES.
                        Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' These four closing steps run in the same order as in the PTU run.
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "PERIODO CONTINGENCIA"
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try

            If mTRABAJADOR.CalcularNomina Then


            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "PERIODO ESPECIAL 2"
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
#End Region


End Class
