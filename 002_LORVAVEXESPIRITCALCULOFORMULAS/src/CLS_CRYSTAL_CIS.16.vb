' Runs the savings-fund, PTU and special-period payroll passes for one worker, each as an
' implementation of an I_FORMULARIO method. Each pass first checks the worker's CalcularNomina
' flag. It then calls a fixed series of concept methods on the same mCONCEPTOS collection, so
' every step sees the values that earlier steps left there. First come the payment concepts, then
' the perception, exempt and taxable totals, then the tax and deduction steps, and last the check
' and electronic-payroll step. Any exception stops the rest of the series and is shown in a
' message box instead of reaching the caller.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.MODELO.CLASES

Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.INTERFASE.CONSOFT

Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO

#Region " PROPIEDADES "
#End Region
#Region " METODOS "

#Region " S T A N D A R D "

#Region " Horas Ordinarias y Extras "


    ''' <summary>
    ''' mSALDOS and mHORAsEXTRAS are used only by the two p_44 calls. Every other step works from
    ''' the worker, the period and mCONCEPTOS alone.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    '+++++++++++++++++++++++++++++++++++++++
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The company refund runs after the worker refund, and both run before
                    ' p_44Z_LIQFAEMPTRAB_ and the totals. This way the combined step and the sums
                    ' all see both refund amounts.
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '===========================================================================
                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The exempt, deductible and taxable steps come after this first perception
                    ' total, so they run against totals that already include the refunds.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '===========================================================================
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '===========================================================================
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              ' 30 03 2011
                    '===========================================================================
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This is last in the series, after the deductions total, so it reads the
                    ' final state of the concepts.
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '===========================================================================
                End With
            End If
        Catch ex As Exception
            ' The exception is not rethrown. The caller gets no sign of the failure beyond this
            ' message, and any steps after the one that threw are left unrun.
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' mSALDOS, mHORAsEXTRAS and mANUALES are accepted to match the interface but are not passed to
    ''' any step here.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '===========================================================================
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '+++++++++++++++++++++++++ 25 08 2011
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '===========================================================================
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '===========================================================================
                    '' 15 08 2012 
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '===========================================================================
                End With
            Else
                ' This pass is the only one of the three with an else branch. Here a worker with
                ' CalcularNomina off still gets c_NO_CALCULADO_INCAPACITADO, while the other two
                ' passes do nothing for such a worker.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Honorarios and bonus concepts are set first. Then the totals are built, the tax rule of
    ''' concept "29" picks the tax step, and pension, deductions, check and the two-percent step
    ''' follow.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    '+++++++++++++++++++++++++++++++++++++++
                    .p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '+++++++++++++++++++++++++++++++++++++++
                    .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '===========================================================================
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The Reglamento value on concept "29" chooses the tax method. A value of 80
                    ' uses the ISPT table logic and 86 uses d_51x_REGLAMENTO_86_. Any other value
                    ' runs no tax step at all, and the pass goes straight on to
                    ' d_55_PENSION_ALIMENTICIA_.
                    If mCONCEPTOS("29").Reglamento = 80 Then
                        'TABLA ESPECIAL PARA CALCULAR EL ISPT
                        Dim HayTablaEspecialISPT As Boolean = mPERIODO.Tabla_Ispt.Trim = "99"
                        ' Tabla_Ispt is trimmed before comparing, so a stored value of "99 " still
                        ' counts as the special table.
                        If HayTablaEspecialISPT Then
                            ' The projection mode is read from the shared gPARAMS02 settings, not
                            ' from the worker or the period. The Select has no Case Else, so a
                            ' mode other than these three leaves ISPT uncalculated.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case EnumTipoProyeccionISPT.Siempre_a_53_semanas
                                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                                Case EnumTipoProyeccionISPT.Si_NO_completo_el_mes
                                    .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                                Case EnumTipoProyeccionISPT.Si_NO_completo_el_mes_y_SUBSIDIO
                                    .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else
                            ' With any table code other than "99", the tax is computed from the
                            ' period's own table, and the projection setting is ignored.
                            .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                    ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    '+++++++++++++++++++++++++ 25 08 2011
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '===========================================================================
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The tax step above runs before c_DEDU_DEDUCCIONES_, so whatever it writes is
                    ' already in the concepts when deductions are totalled and this step reads
                    ' them.
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '===========================================================================
                    '' 15 08 2012
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '===========================================================================
                End With
            End If
        Catch ex As Exception
            ' Unlike the other two passes, this message has no class-name prefix.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

#End Region

#End Region

#End Region

End Class
