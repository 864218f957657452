' Runs three of the interface calculation passes for one worker: a savings-fund refund, profit
' sharing (PTU) and a special-period bonus. Each pass acts only when the worker's CalcularNomina
' flag is set. It then calls the class's numbered concept procedures first and the aggregate c_
' routines after them, ending with the electronic-payroll step. The same mTRABAJADOR, mPERIODO and
' mCONCEPTOS objects go to every step, so later steps work on whatever earlier ones leave in them.
' An exception ends the pass with a message box instead of reaching the caller.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.DATOS.COM.BD


Partial Public Class CLS_TORRELIX
    Implements I_FORMULARIO

#Region "PROCEDIMIENTOS Y FUNCIONES PRIVADOS"


#End Region

#Region "PROCEDIMIENTOS CALCULO CRYSTAL"

#Region "NECESARIOS"
#End Region

#End Region

#Region "IMPLEMENTACION DE INTEFACE"
    ''' <summary>
    ''' Only the two concept-44 procedures receive the annual concepts, balances and overtime
    ''' collections. Every later step gets just the worker, period and concepts.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                                         mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                                         mSALDOS, mHORAsEXTRAS)
                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The perceptions total runs a second time here, after the taxable-perception
                    ' step, having already run right after the 44Z step.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            ' The exception is swallowed here. Steps already run in this pass are not undone, and
            ' the caller carries on without seeing an error.
            MessageBox.Show("CLS_TORRELIX.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' Unlike the other two passes, this one has an else branch. A worker with
            ' CalcularNomina off still gets c_NO_CALCULADO_INCAPACITADO run on mCONCEPTOS.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The regulation-86 deduction for PTU runs after the exempt and deductible
                    ' totals. It also runs before the pension step that depends on it.
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'se adiciona la pension alimenticia...ya que se toma de la regla del 86
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                '20130122 se deben colocar los conceptos "NO APLICA"
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_TORRELIX.ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub


    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The Reglamento of concept "29" picks the tax path. A value of 80 uses the
                    ' ISPT routines and 86 uses d_51x_REGLAMENTO_86_. Any other value runs neither
                    ' of them and goes straight on to other deductions.
                    If mCONCEPTOS.Item("29").Reglamento = 80 Then
                        'Si entra en esta condición, significa que no proyecta el BONO, sino, se fué a ProcesarCalculoPeriodoEspecialProyectado, ver código en "CLS_CRYSTAL_PROY.vb"
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' ISPTProyectaPeriodo selects the routine: 1 plain, 2 projected, 3
                            ' projected with monthly subsidy. For example, a value of 2 calls
                            ' d_51_ISPT_Proyecta. A value outside 1 to 3 matches no Case, so no
                            ' ISPT is computed for a table-99 period.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select

                        Else
                            .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                    ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' Other deductions run on every path, whichever tax branch was taken above.
                    .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Only the first character of Modo_Operacion is tested. Any mode starting with
                    ' "C" adds the fees concept and then its VAT and ISR steps in this order,
                    ' since the three tax steps follow the fees step.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                        .p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    'se adiciona la pension alimenticia...ya que se maneja en la regla del 86 si se calcula
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Totalling deductions comes after pension and any fee taxes, so the total
                    ' includes them. The electronic-payroll and two-percent steps follow last.
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            ' Unlike the other two passes, this message carries no class prefix.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try

    End Sub

#End Region


End Class
