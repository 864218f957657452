' Runs the special payroll passes for one worker: savings-fund return, profit sharing (PTU) and a
' special-period bonus, plus two entry points with empty bodies. Each pass runs only when the
' worker's CalcularNomina flag is true. It first computes the pass-specific concepts and then the
' summary concepts in a fixed order, so that each total sees the results written before it. The
' routines share state only through the objects passed in, mainly mCONCEPTOS. An exception ends
' the rest of that worker's pass and is shown in a message box instead of reaching the caller.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_NOMINA
Imports LORVAVEX.ESPIRIT.FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_LEGAL

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO
    ''' <summary>
    ''' Savings-fund pass. It computes the worker's return (44) and then the company's return (44A),
    ''' followed by the totals. It calls no tax routine between the taxed total (86) and deductions
    ''' (89), and unlike the PTU pass it has no Else branch for workers who are not calculated.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' "Aquí se hace todo lo que se necesita para que el trabajador reciba el dinero"
                Me.p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'AL FINAL SE EJECUTAN CONCEPTOS ULTIMOS
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '88 c_PERC_PERCEPCIONES
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '87
                Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '86 c_PGR1_PERCEPCION_GRAVADA
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '88 c_PERC_PERCEPCIONES

                ' Deductions (89) must come before the electronic payroll concept (90), because it
                ' runs last and reads the finished deduction total.
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '89
                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '----------------- 90
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SELMERO.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    'PTU
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                '26 c_DPTU_DIAS_PTU_
                Me.c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '31 p_31_PTU_PAGO_ HAY QUE LLAMAR A p_31_PTU_PAGO_ PARA TODOS LOS TRABAJADORES
                Me.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'AL FINAL SE EJECUTAN CONCEPTOS ULTIMOS
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '88 c_PERC_PERCEPCIONES
                ' This pass never calls the taxed total (86). Tax comes from the reglamento 86 PTU
                ' routine instead.
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '87

                'd_51x_REGLAMENTO_86_PTU_
                Me.d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Alimony (84) is computed after tax and before the deduction total (89), so the
                ' total can include it.
                Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '84
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '89
                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '90
                ' Concept 91 runs after concept 90 has been produced.
                Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '91
            Else
                ' Workers with CalcularNomina False still get this routine in the PTU pass. The
                ' other passes skip them entirely.
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SELMERO.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The bonus (29) comes first because the totals and the tax choice below read it.
                Me.p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '88 c_PERC_PERCEPCIONES
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '87
                Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '86 c_PGR1_PERCEPCION_GRAVADA
                ' The tax method depends on concept 29's Reglamento: 80 goes through the ISPT
                ' branches, and 86 uses the reglamento 86 routine. Any other value computes no
                ' tax. Item("29") expects the concept to be present in the collection.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then
                    ' When the period's ISPT table, after trimming, is "99", the method is chosen
                    ' by gPARAMS02.ISPTProyectaPeriodo. 1 gives the plain calculation, 2 the
                    ' projected one, and 3 the projected one with monthly subsidy, passing "N".
                    ' Any other setting computes no tax. Every other table code uses the period's
                    ' own table.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                Me.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                Me.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        Me.d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If
                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                    Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' As in the PTU pass, alimony comes after tax and before the deduction total (89),
                ' followed by 90 and 91.
                Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '   55 PENSION ALIMENTICIA
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '89
                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '90
                Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '91

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The body only reads the flag, so nothing is calculated. With the Implements clause commented
    ''' out, this method is reached only by a direct call.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then


            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Like ProcesarCalculoContingencia, it does nothing beyond the flag check and is not bound to
    ''' the interface.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
