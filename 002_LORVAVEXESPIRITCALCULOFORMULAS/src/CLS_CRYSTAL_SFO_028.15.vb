' Runs the payroll formulas for the fund-savings, PTU and special-period runs of I_FORMULARIO,
' each against one worker, period and shared concept collection. Every entry point checks
' mTRABAJADOR.CalcularNomina, then calls the concept routines before the aggregate routines
' (c_PERC_PERCEPCIONES_, c_EXEN_EXENTOS_NOMINA_, c_DEDU_DEDUCCIONES_, c_CHEQ_NOMINA_ELECTRONICA_),
' so each later step finds the earlier results in mCONCEPTOS. Errors are caught per entry point
' and shown in a message box, not rethrown.
Option Explicit On
Imports MinetraCore.v5._2._3._0
Imports MinetraLogic.v5._2._3._0
Imports Procnasa.v5._2._3._0
Imports System
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Net.Mail

Partial Public Class CLS_CRYSTAL_SFO_028 : Implements I_FORMULARIO

#Region "Formulario Periodo Regular"
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
        Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        ' If a step throws, the later steps are skipped and mCONCEPTOS keeps whatever the earlier
        ' steps already wrote.
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' Only the two fund-return routines receive mANUALES, mSALDOS and mHORAsEXTRAS;
                ' p_44Z_LIQFAEMPTRAB_ runs after both and gets only the worker, period and
                ' concepts.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ runs again after the exempt and taxed steps, so the state
                ' it leaves is the one after those two calls. This path calls no ISR or d_55 step.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SFO_028.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub


    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
        Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            ' Unlike the other entry points, a worker with CalcularNomina false is still handled
            ' here, by the else branch.
            If mTRABAJADOR.CalcularNomina Then

                ' The PTU days step runs before p_31_PTU_PAGO_, and both run before the totals.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_51x_REGLAMENTO_86_PTU_ and d_55_PENSION_ALIMENTICIA_ run after the exempt step
                ' and before c_DEDU_DEDUCCIONES_.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DOS_POR_CIENTO_SN_ comes last, after the electronic payroll step.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Se agrego el 09/08/2016
            Else
                ' c_NO_CALCULADO_INCAPACITADO replaces the whole chain for a worker whose
                ' CalcularNomina is false.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SFO_028.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub


    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
            Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The ISR branch below reads Reglamento from concept "29", so this routine and the
                ' totals run first.
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       'VIATICOS
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'SI ES REGLAMENTO 80
                If mCONCEPTOS.Item("29").Reglamento = 80 Then
                    ' Trim lets a padded " 99 " still choose the projection path. Any other table
                    ' goes to d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        '08.12.2016 Selección si se usa proyección en periodo especial (M80 octubre 2005)
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 'Proporcional con ISR Julio 2016
                                Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 'Proyección de la base gravable con ISR Julio 2017
                                Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 'Proyección de la base gravable Noviembre 2017
                                ' The "N" argument is passed only on this case.
                                Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                    ' For a Reglamento other than 80 or 86, neither branch runs, so no ISR routine
                    ' is called.
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Pension alimenticia runs after whichever ISR branch was taken and before
                ' c_DEDU_DEDUCCIONES_.
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Se agrego el 09/08/2016
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Has no Implements clause, so it is reached only through the class type, not through
    ''' I_FORMULARIO.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Like ProcesarCalculoContingencia, it has no Implements clause and is reached only through
    ''' the class type.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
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
