' Runs three special payroll calculations for one worker: a savings-fund refund, a profit-sharing
' (PTU) payment and a special-period bonus. Each is gated by the worker's CalcularNomina flag and
' calls a fixed sequence of routines on this class, passing the same mCONCEPTOS collection to
' every step. Each sequence starts with the item steps (p_), then runs the c_ balance routines,
' then any d_ deduction steps, and finally the deduction and electronic-payroll c_ routines. Any
' exception is shown in a message box rather than rethrown, so the steps that already ran are not
' undone here.
Imports Crystal_NET
Imports System.text
Imports System.Windows.Forms
Imports ProcnasaV30.Data.Types
Imports ProcnasaV30.Data.DAO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO


#Region "MINETRA - APAN - SEGURIDAD SOCIAL - NUMERADO"
#End Region

#Region "MINETRA - APAN - SEGURIDAD SOCIAL - NO NUMERADO"
#Region "B19"

    ''' <summary>
    ''' Savings-fund run: the worker and company refund steps are the only ones that receive
    ''' mSALDOS, mHORAsEXTRAS and mANUALES. It has no d_ tax or pension step and no
    ''' c_DOS_POR_CIENTO_SN_ call, unlike the other two runs.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        ' An exception in any step skips all the steps after it.
        Try
            ' When CalcularNomina is false, nothing at all is done for this worker.
            If mTRABAJADOR.CalcularNomina Then

                With Me
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            End If

        Catch ex As Exception

            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoFondoAhorro : " & ex.Message)

        End Try

    End Sub
#End Region

#Region "B20"

    ''' <summary>
    ''' Profit-sharing run: only p_31_PTU_PAGO_ adds an item. The rest of the sequence works on
    ''' mCONCEPTOS alone.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me

                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The PTU-specific deduction step runs before the pension step and before
                    ' c_DEDU_DEDUCCIONES_, so it comes ahead of both in the sequence.
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With

            Else

                ' Unlike the other two runs, a worker with CalcularNomina false still gets
                ' c_NO_CALCULADO_INCAPACITADO here.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception

            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoPTU : " & ex.Message)

        End Try

    End Sub

#End Region

#Region "B21"
    ''' <summary>
    ''' Special-period run: the bonus item is added first, and the tax route is then chosen from the
    ''' Reglamento value of concept "29".
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             'Bono
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'Saldo percepción
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'Saldo exento nómina
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          'Saldo exento deducible
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Reglamento 80 goes down the ISPT route and 86 goes to d_51x_REGLAMENTO_86_.
                    ' Any other value runs no tax step, and processing goes straight on to the
                    ' pension step.
                    If mCONCEPTOS.Item("29").Reglamento = 80 Then
                        ' The ISPT table code is trimmed before it is compared, so " 99 " also
                        ' matches. For example, with Reglamento 80, table "99" and
                        ' ISPTProyectaPeriodo 2, d_51_ISPT_Proyecta runs.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' Only the values 1, 2 and 3 run a tax routine. Any other setting
                            ' falls through the Select with no ISPT step.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else
                            ' Any table code other than "99" uses d_51_ISPT_SegunTabla, which
                            ' receives no mANUALES.
                            .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                    ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'Descuento pension alimenticia % sobre percepciones
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          'Saldo deducciones
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If

        Catch ex As Exception

            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)

        End Try

    End Sub

#End Region
#End Region

End Class
