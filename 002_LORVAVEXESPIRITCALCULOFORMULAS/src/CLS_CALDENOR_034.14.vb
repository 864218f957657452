' Runs the payroll calculation for the special run types (savings-fund refund, profit sharing, and
' special periods) by calling concept routines in a fixed order for one worker. Every routine
' receives the same concept collection and writes into it, so each step works from what the
' earlier ones left there. Each run goes through perceptions, then exempt and taxable amounts,
' then tax or deductions, and ends with the net electronic-payroll concept. An exception stops the
' remaining steps for that worker and is shown in a message box instead of reaching the caller.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.RUTINAS

Partial Public Class CLS_CALDENOR_034
    Implements I_FORMULARIO


#Region " F O N D O  A H O R R O    R E G L A M E N T O  26 ,    2 6 A  (D E V O L U C I O N )"
    '====================================================================
    ' FONDO DE AHORRO
    ' REGLAMENTO 26
    '====================================================================
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, _
                               mPERIODO As CLS_PERIODO, _
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               mSALDOS As CLS_SALDOS_COLLECTION, _
                               mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                               mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try

            ' A worker whose CalcularNomina flag is false gets no savings-fund concepts in this
            ' run, and nothing is recorded for them here.
            If mTRABAJADOR.CalcularNomina Then
                ' The worker's refund is calculated before the company's refund, and both come
                ' before any totals so that the totals include them.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The perceptions total is calculated twice, before and after the exempt and
                ' taxable amounts. No tax routine runs in this path, so the next step after the
                ' taxable amount is the deductions total.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch Ex As Exception
            ' This catch also covers every step above it. Anything the earlier steps already wrote
            ' to mCONCEPTOS stays as it is, because nothing here undoes it.
            MessageBox.Show("CLS_CALDENOR_034.ProcesarCalculoFondoAhorro : " & Ex.Message)
        End Try

    End Sub
#End Region

#Region " P A R T I C I P A C I O N   D E   U T I L I D A D E S   (P T U)"

    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, _
                      mPERIODO As CLS_PERIODO, _
                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      mSALDOS As CLS_SALDOS_COLLECTION, _
                      mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                      mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            'SI ES TRABAJADOR NUEVO CALCULAR SU DIAS DE PTU  (DPTU)
            'SI TIENE INCAPACIDADES NO SE CALCULA SU PTU Y SE PASA AL SIGUIENTE PERIODO
            If mTRABAJADOR.CalcularNomina Then

                ' The PTU days concept is calculated first, ahead of the PTU payment and the CCT
                ' compensation.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The regulation-86 tax on PTU runs only after the perceptions and exempt totals
                ' exist. Alimony is calculated after tax and before the deductions total, so the
                ' net step sees all three.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This step runs after the net concept in both the PTU path and the special-period
                ' path. The savings-fund path does not call it.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch Ex As Exception
            MessageBox.Show("CLS_CALDENOR_034.ProcesarCalculoPTU : " & Ex.Message)
        End Try

    End Sub
#End Region

#Region " P E R I O D O   E S P E C I A L "
    '====================================================================
    ' PERIODO ESPECIAL
    ' LOS CONCEPTOS APLICADOS AQUI NO SON PROYECTABLES, POR LO QUE SE 
    ' MANDAN LLAMAR LAS FUNCIONES PARA NO PROYECTAR..
    '====================================================================
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, _
                                             mPERIODO As CLS_PERIODO, _
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             mSALDOS As CLS_SALDOS_COLLECTION, _
                                             mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                             mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina Then

                ' The fees and bonus concepts are posted first, so the perceptions, exempt and
                ' taxable totals below include them.
                p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' The Reglamento value of concept "29" chooses the tax method. A value of 80 uses
                ' the ISPT routines, 86 uses the regulation-86 routine, and any other value skips
                ' tax completely and goes straight to alimony and deductions.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then

                    ' A trimmed table code of "99" hands the choice to the global setting
                    ' ISPTProyectaPeriodo. With that setting at 1 the plain routine runs, at 2 the
                    ' projecting routine runs, and at 3 the projecting routine runs with "N". Any
                    ' other setting calculates no tax.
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
                        ' When the period's table code is not "99", the tax comes from the routine
                        ' for the table named on the period.
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch Ex As Exception
            ' The message here carries no class prefix, unlike the messages in the savings-fund
            ' and PTU handlers.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & Ex.Message)
        End Try

    End Sub
#End Region

#Region " C O N T I N G E N C I A "

    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, _
                      mPERIODO As CLS_PERIODO, _
                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      mSALDOS As CLS_SALDOS_COLLECTION, _
                      mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                      mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try

            If mTRABAJADOR.CalcularNomina Then
            End If

        Catch Ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & Ex.Message)
        End Try

    End Sub

#End Region

#Region " E S P E C I A L E S "


    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, _
                      mPERIODO As CLS_PERIODO, _
                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      mSALDOS As CLS_SALDOS_COLLECTION, _
                      mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                      mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            If mTRABAJADOR.CalcularNomina Then
            End If

        Catch Ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & Ex.Message)
        End Try

    End Sub

#End Region

End Class
