' Implements the I_FORMULARIO payroll entry points for savings-fund, PTU and special-period runs,
' plus two routines that do no calculation. Each entry point first checks the worker's
' CalcularNomina flag. It then calls concept routines in a fixed order on the shared mCONCEPTOS
' collection: earnings first, then totals, then tax and deductions, then the bank step. This order
' lets later routines read values that earlier ones stored in the collection. Exceptions are
' caught in each entry point and shown in a message box instead of being passed to the caller.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_VTA_030

    Implements I_FORMULARIO
#Region "-"

#Region "FONDO"

    ''' <summary>
    ''' Computes the worker and company savings-fund concepts, then rebuilds the totals. A worker
    ''' whose CalcularNomina is False gets no calculation at all, and mCONCEPTOS is left as it was.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina = False Then Exit Sub

            'P44 DEVOLUCION AL FONDO DE AHORRO 
            Call p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'P44A DEVOLUCION AL FONDO DE AHORRO EMPRESA 
            Call p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'CONCEPTOS DE TOTALES
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' c_PERC_PERCEPCIONES_ runs a second time here, after the exempt and taxed-income
            ' steps, so the earnings total is rebuilt from whatever those steps left in
            ' mCONCEPTOS. Unlike the other entry points, no tax routine runs in this sequence.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' An exception stops every remaining step for this worker. Because it is shown here
            ' and not rethrown, the caller carries on with the next worker and holds only partial
            ' results for this one.
            MessageBox.Show("CLS_CRYSTAL_VTA_030.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "PTU"

    ''' <summary>
    ''' Days come before payment, so the payment routine can read them from mCONCEPTOS. Tax runs
    ''' only after the earnings and exempt totals exist, and deductions are totalled only after tax
    ''' and alimony have been added.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then

                'DPTU.-    DIAS DE PTU .-
                Call c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'D31.-     PTU  PAGO.-
                Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'D8A.-     BONO DE COMPENSACION.-
                Call p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'CONCEPTOS DE TOTALES
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULO DEL ISPT AL FINAL DE LA NOMINA
                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'D55.-     PENSION ALIMENTICIA
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CONCEPTOS DE TOTALES 
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CUENTAS BANCARIAS
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs last, after the deduction total and the bank step.
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' PTU is the only entry point in this class that does something for a worker whose
                ' CalcularNomina is False. The others simply skip that worker.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA_030.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "PERIODO ESPECIAL"

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then

                'D29.- BONO
                Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CONCEPTOS DE TOTALES
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'D51.- ISPT 
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' Trim lets a padded code such as " 99 " still match. With code 99,
                    ' gPARAMS02.ISPTProyectaPeriodo picks the method: 1, 2 or 3. Any other setting
                    ' adds no tax, but the pension and total steps still run.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        ' Any table code other than 99 goes straight to the table-based tax.
                        Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                'D55.-     PENSION ALIMENTICIA
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CONCEPTOS DE TOTALES 
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CUENTAS BANCARIAS
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "OTRAS FORMULAS"

    ''' <summary>
    ''' Only checks CalcularNomina and returns. The result is the same whether the flag is True or
    ''' False, because nothing is calculated.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina = False Then Exit Sub
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as ProcesarCalculoContingencia: no concept is computed, so mCONCEPTOS is left
    ''' unchanged.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina = False Then Exit Sub
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

#End Region

#End Region

End Class
