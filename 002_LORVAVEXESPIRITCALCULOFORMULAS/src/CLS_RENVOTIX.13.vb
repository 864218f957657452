' Runs the payroll calculation for one worker in four special pay runs, each a public I_FORMULARIO
' entry point on the partial CLS_RENVOTIX class. Every entry point receives the same worker,
' period, concept collection, balances, overtime and annual-concepts arguments. When the worker's
' CalcularNomina flag is set, it calls a fixed sequence of p_, c_ and d_ routines, and every
' routine gets the same mCONCEPTOS. Each call therefore runs against whatever the earlier calls
' left there, so the order must be kept. Where a tax routine is called, a concept's Reglamento
' value picks which one runs. Exceptions are caught per worker and shown in a message box instead
' of being rethrown.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_CONSTS
Imports MinetraLogic
Imports MinetraCore.EDO_INFONAVIT
Imports LORVAVEX.ESPIRIT.CALCULO.Constantes

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO


#Region "01_FORMULAS_AGUINALDO"
    ''' <summary>
    ''' mANUALES is passed only to p_30_AGUINALDO_ and the d_51 variants, while mSALDOS and
    ''' mHORAsEXTRAS are not used in this run.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try


            ' When CalcularNomina is off, none of the routines run and the Else branch calls
            ' c_NO_CALCULADO_INCAPACITADO instead.
            If mTRABAJADOR.CalcularNomina Then

                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' Concept 30's Reglamento picks the tax routine: 80 leads to one of the d_51
                ' variants chosen by gPARAMS02.ISPTProyectaPeriodo, and 86 leads to
                ' d_51x_REGLAMENTO_86_. With any other value, no d_51 routine runs before the
                ' deduction routines.
                If mCONCEPTOS.Item("30").Reglamento = 80 Then 'REGLAMENTO VIGENTE 80
                    ' Only the values 1, 2 and 3 are handled, so any other value falls through the
                    ' Select with no routine called. Case 3 passes "N" as the fifth argument.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select

                ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then 'Reglamento 86%
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ runs a second time here, after the d_ routines above and
                ' just before c_DEDU_DEDUCCIONES_ and c_CHEQ_NOMINA_ELECTRONICA_.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' An exception from any routine stops the rest of the sequence for this worker, so
            ' mCONCEPTOS may keep only part of the results. The method then returns normally, and
            ' the caller goes on to the next step.
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)

        End Try

    End Sub
#End Region

#Region "02_FONDO_AHORRO"

    ''' <summary>
    ''' mANUALES, mSALDOS and mHORAsEXTRAS go only to the two p_44 routines, and this run calls no
    ''' d_ routine at all.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
            Implements I_FORMULARIO.ProcesarCalculoFondoAhorro



        Try
            ' This If has no Else branch, so a worker with CalcularNomina off gets no call to
            ' c_NO_CALCULADO_INCAPACITADO and mCONCEPTOS is left untouched.
            If mTRABAJADOR.CalcularNomina Then

                ' The worker return runs before the company return, and both take the full set of
                ' arguments.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' c_PERC_PERCEPCIONES_ is called both before and after c_EXEN_EXENTOS_NOMINA_ and
                ' c_PGR1_PERCEPCION_GRAVADA_.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_RENVOTIX.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub
#End Region

#Region "03_PTU"

    ''' <summary>
    ''' mSALDOS, mHORAsEXTRAS and mANUALES are used only by p_08A_CompensacionCCT.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
             Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            If mTRABAJADOR.CalcularNomina Then


                ' c_DPTU_DIAS_PTU_ runs before p_31_PTU_PAGO_, which follows the same pattern as
                ' c_DAGU_DIAS_AGUINALDO_ before p_30_AGUINALDO_ in the bonus run.
                Call c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' There is no Reglamento check here: this run always calls
                ' d_51x_REGLAMENTO_86_PTU_, and it never calls c_PGR1_PERCEPCION_GRAVADA_.
                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_RENVOTIX.ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub
#End Region

#Region "54_PERIODO_ESPECIAL"

    ''' <summary>
    ''' The sequence matches the bonus run, except that p_08A_CompensacionCCT and p_29_BONO_ come
    ''' first and the tax choice also depends on the period's Tabla_Ispt.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                              Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            ' When CalcularNomina is off, nothing is called, since this If also has no Else
            ' branch.
            If mTRABAJADOR.CalcularNomina Then

                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Concept 29 decides first, and concept 08A is checked only when 29's Reglamento
                ' is neither 80 nor 86. For example, 29 at 80 with 08A at 86 takes the 80 path and
                ' ignores 08A. With 29 at 0 and 08A at 86, d_51x_REGLAMENTO_86_ runs.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then 'REGLAMENTO VIGENTE 80
                    ' Trim lets a padded code such as " 99 " still match. Table 99 uses the
                    ' parameter-driven variants, and any other table goes to d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else 'Tratamiento correcto Para fin de mes por gratificacion del fondo de ahorro
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then 'Reglamento 86%
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ElseIf mCONCEPTOS.Item("08A").Reglamento = 86 Then 'Reglamento 86%
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)

        End Try


    End Sub

#End Region

#Region "55_CONTINGENCIA"
    ''' <summary>
    ''' This method has the same parameters as the interface entry points, but its Implements clause
    ''' is commented out. It is therefore reached only through a CLS_RENVOTIX reference, not through
    ''' I_FORMULARIO.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
                                           'Implements I_FORMULARIO.ProcesarCalculoContingencia


        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try

    End Sub
#End Region

#Region "56_ESPECIAL_2"
    ''' <summary>
    ''' As with ProcesarCalculoContingencia, this method is not bound to an I_FORMULARIO member and
    ''' is reached only through CLS_RENVOTIX.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
                                           'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try

    End Sub
#End Region

End Class
