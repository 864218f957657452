' Runs the per-worker payroll formulas for a PTU period and for special periods by calling
' calculation routines, in a fixed order, on the shared concept collection for one worker and
' period. Each entry point does work only when the worker's CalcularNomina flag is true. The PTU
' path first computes days and the PTU payment, then withholding and alimony, and then the totals
' blocks. The special-period path computes a bonus and the taxable base, then chooses a
' withholding routine from concept 29's Reglamento. Any exception stops the remaining steps, is
' shown in a message box, and is not passed on to the caller.
Imports System.Windows.Forms

Partial Public Class CLS_TORLERA : Implements I_FORMULARIO

#Region "CALCULO DE NOMINA PTU"

    Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' When the worker is not flagged for calculation, the else branch calls
            ' c_NO_CALCULADO_INCAPACITADO instead of leaving the concepts untouched.
            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The PTU withholding always uses the regulation-86 routine here, whatever concept
                ' 29's Reglamento holds, unlike the special-period path.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'NUEVOS BLOQUES REGLAMENTO31
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The totals blocks run after the withholding and alimony steps, in the order
                ' perceptions, exempt amounts, deductions, electronic payroll check, then the
                ' two-percent step.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The message is prefixed with the class and method name, and execution then returns
            ' normally, so the caller proceeds with the next worker or step unaware of the
            ' failure.
            MessageBox.Show("CLS_TORLERA.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "CALCULO DE OTROS PERIODOS"

    Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then 'No se esta calculado debe salir de este modulo
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'NUEVOS BLOQUES REGLAMENTO31
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The taxable perception is computed before the withholding branch below.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'requiere tomar en cuenta otros ingresos ya que se necesita sumar al total de percepcione grables para calular el ispt 

                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' With Reglamento 80, table code "99" (compared after trimming spaces) picks a
                    ' projection mode from gPARAMS02, and any other table code uses
                    ' d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' An ISPTProyectaPeriodo value other than 1, 2 or 3 matches no case, so no
                        ' ISPT is calculated for the period.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 'suma a la tabla las percepciones fijas del mes ordinario  
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 'proyectando los gLIMITE_INFERIOR_ mensual
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 'proyectando las percepciones fijas a los subsidios 
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    ' A Reglamento other than 80 or 86 skips withholding entirely, and the flow
                    ' continues with alimony and deductions.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "CALCULO DE CONTIGENCIA"
    ''' <summary>
    ''' With the Implements clause commented out, this method is reached only by a direct call on
    ''' CLS_TORLERA, not through I_FORMULARIO.
    ''' </summary>
    Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' As with the contingency method, no Implements clause is active, so I_FORMULARIO callers
    ''' cannot reach this method.
    ''' </summary>
    Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
