' Runs the fondo de ahorro, PTU and special-period payroll calculations for one worker and one
' period, as the I_FORMULARIO entry points of this class. Each Procesar method acts only when the
' worker's CalcularNomina flag is set. It then calls a fixed chain of concept routines on the
' shared mCONCEPTOS collection: the specific payment first, then the percepciones, exentos and
' gravada totals, then tax and pension deductions, the deductions total, and
' c_CHEQ_NOMINA_ELECTRONICA_ last. Any exception is caught and shown in a MessageBox, so it does
' not reach the caller.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

#Region "ProcesarCalculoFondoAhorro"
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                               mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' When CalcularNomina is false this method does nothing, unlike ProcesarCalculoPTU,
            ' which calls c_NO_CALCULADO_INCAPACITADO in that case.
            If mTRABAJADOR.CalcularNomina Then

                ' Both devolucion routines also receive mANUALES, mSALDOS and mHORAsEXTRAS, which
                ' the later total routines are not given. They run before those totals.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ runs a second time here, after the exempt and taxable
                ' totals and before c_DEDU_DEDUCCIONES_.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The exception is swallowed after the message, so the Sub returns normally and later
            ' steps in the chain are skipped.
            MessageBox.Show("CLS_CRYSTAL_SELMERO.ProcesarCalculoFondoAhorro : " + ex.Message)
        End Try
    End Sub

#End Region

#Region "ProcesarCalculoPTU"
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION,
                               mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then

                ' The PTU days are computed before p_31_PTU_PAGO_, which comes next in the same
                ' call chain.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The PTU tax runs after the percepciones and exentos totals and before the
                ' pension deduction. No c_PGR1_PERCEPCION_GRAVADA_ step precedes it in this
                ' method.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Para el calculo de I.S.N.Estatal
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' A worker not flagged for calculation still gets c_NO_CALCULADO_INCAPACITADO
                ' here, while the other methods skip such a worker entirely.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SELMERO.ProcesarCalculoPTU : " + ex.Message)
        End Try
    End Sub

#End Region

#Region "ProcesarCalculoPeriodoEspecial"
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION,
                               mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then

                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '12 Septiembre 2016
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' Tabla_Ispt is trimmed before the comparison, so a value such as " 99 " still
                    ' selects the ISPT routines chosen by the global parameter.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' ISPTProyectaPeriodo comes from gPARAMS02 in MOD_GLOBAL. It picks among
                        ' three ISPT routines, and any value other than 1, 2 or 3 runs none of
                        ' them. Case 3 also passes "N" to d_51_ISPT_ProyectaSUBSMen.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")                                                    '21 Agosto 2023
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    'Modalidad 1
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                ' The pension deduction runs after whichever tax routine was selected above.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DOS_POR_CIENTO_SN_ runs last, after the net-pay step, as in
                ' ProcesarCalculoPTU.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
        End Try
    End Sub

#End Region

#Region "ProcesarCalculoContingencia"
    ''' <summary>
    ''' The Implements clause is commented out, so this Sub is not bound to I_FORMULARIO. Its body
    ''' only reads CalcularNomina and computes nothing.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION,
                               mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
        End Try
    End Sub

#End Region

#Region "ProcesarCalculoEspecial2"

    ''' <summary>
    ''' Like ProcesarCalculoContingencia, this Sub has no Implements clause and computes nothing:
    ''' the If block is empty.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION,
                               mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
        End Try
    End Sub

#End Region

End Class
