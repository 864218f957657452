' Runs payroll calculation sequences for one worker and period by calling routines of the partial
' class in a fixed order. All of these routines share the same mCONCEPTOS collection, so each step
' works with whatever earlier steps left there. In the special-period sequence, the tax routine is
' chosen from concept "29"'s Reglamento, the period's Tabla_Ispt and
' gPARAMS02.ISPTProyectaPeriodo. An exception stops the sequence and is shown in a MessageBox
' without being rethrown, so the caller carries on with any partial results.
Imports System.Windows.Forms

Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

    ''' <summary>
    ''' The concept steps run before the PERC and EXEN steps, and the pension and deduction steps
    ''' run before CHEQ and the two percent step; reordering them changes what each later step finds
    ''' in mCONCEPTOS.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina Then

                ' DPTU - "DIAS LABORADOS DEL PTU 
                Me.c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PTU - PTU 
                Me.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC - PERCEPCIONES
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' EXEN - EXENTOS_NOMINA 
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' REGLAMENTO 86 PTU
                Me.d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PENSION ALIMENTICIA
                Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' DEDU - DEDUCCIONES_ 
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' CHEQ - CHEQUE NOMINA ELECTRONICA
                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' *** DOS POR CIENTO *** SIN SUBSIDIO 
                Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else

                ' Workers with CalcularNomina false still get this one routine here, whereas
                ' ProcesarCalculoPeriodoEspecial calls nothing for them.
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception

            ' The message carries the class and method name, which identifies the failing
            ' sequence; steps after the one that threw are skipped.
            MessageBox.Show("CLS_RENBERO_031.ProcesarCalculoPTU : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Only the CCT compensation step also receives mANUALES, mSALDOS and mHORAsEXTRAS; the other
    ''' steps before the tax branch take just the worker, period and concepts.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then

                ' CCTP  Compensacion CCT para Despensa 
                Me.p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' BONO - BONO
                Me.p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC - PERCEPCIONES
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' EXEN - EXENTOS_NOMINA 
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PGR1 - PERCEPCION GRAVADA PERIODO 
                Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-----------------------------------------------------------------------------------------------------
                ' *********** ISPT ******************
                '-----------------------------------------------------------------------------------------------------

                ' ISPT - IMPUESTO SOBRE PRODUCTOS Y SALARIOS
                If mCONCEPTOS.Item("29").Reglamento = 80 Then

                    'Tabla 99 Prov Hipotetico de Aguinaldo
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' Reached only when concept "29" has Reglamento 80 and Tabla_Ispt,
                        ' trimmed, equals "99", so " 99 " also qualifies. An ISPTProyectaPeriodo
                        ' value outside 1 to 3 matches no Case, and then no tax routine runs.
                        Select Case gPARAMS02.ISPTProyectaPeriodo

                            Case 1
                                Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                Me.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                Me.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                        End Select

                    Else

                        ' Reglamento 80 with any other table goes to the table-based routine,
                        ' which does not receive mANUALES.
                        Me.d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    ' REGLAMENTO 86
                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                    ' If Reglamento is neither 80 nor 86, no tax step runs and the sequence goes
                    ' straight on to the pension step.
                    Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                '-----------------------------------------------------------------------------------------------------

                ' PENSION ALIMENTICIA
                Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' DEDU - DEDUCCIONES_ 
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' CHEQ - CHEQUE NOMINA ELECTRONICA
                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' *** DOS POR CIENTO *** SIN SUBSIDIO 
                Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception

            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Has the same parameters and error handling as the other entry points but no Implements
    ''' clause, so it is reached through the class and not through I_FORMULARIO.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same shape as ProcesarCalculoContingencia, with its own name in the error message.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try

    End Sub


End Class
