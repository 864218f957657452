' This partial class implements four special-run payroll entry points of the formulary interface:
' aguinaldo, savings fund, PTU and special period. Each entry point receives a worker, period,
' concept collection, balances, overtime and annual concepts. Only when the worker's
' CalcularNomina flag is set does it run a fixed sequence of routines on the shared mCONCEPTOS
' collection: payment concepts first, then perception, exempt and taxed totals, withholding and
' deductions, and the closing routines. Later routines read amounts that earlier ones wrote, so
' the call order matters. Any exception is caught and shown in a message box rather than
' propagated.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.FUNC_CALCULOS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_ISPT

Partial Public Class CLS_LORVINOR

    Implements FORMULAS.I_FORMULARIO


    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements FORMULAS.I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            ' A worker whose CalcularNomina is False is not calculated;
            ' c_NO_CALCULADO_INCAPACITADO handles that worker instead.
            If (mTRABAJADOR.CalcularNomina) Then
                With Me
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The Reglamento of concept "30" selects the withholding routine. A value of
                    ' 80 picks one of three ISPT variants by gPARAMS02.ISPTProyectaPeriodo, and 86
                    ' uses d_51x_REGLAMENTO_86_. Any other value runs no withholding routine here,
                    ' and neither does an ISPTProyectaPeriodo value matching none of the three
                    ' cases.
                    If mCONCEPTOS.Item("30").Reglamento = 80 Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case RO9_CONFIGURACION.RO9_ISPT_NORMAL
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case RO9_CONFIGURACION.RO9_ISPT_PROYECTA
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case RO9_CONFIGURACION.RO9_ISPT_PROYECTASUBSMen
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' The annual ISPT adjustment runs after whichever withholding branch ran and
                    ' is the only step in this path that also receives balances and overtime.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Perceptions are totaled a second time here, after the tax, annual adjustment
                    ' and alimony steps, just before deductions are totaled.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch oException As System.Exception
            ' The error is only displayed; the method then returns normally, so the caller gets no
            ' signal that the calculation stopped partway.
            System.Windows.Forms.MessageBox.Show("CLS_ZENRANOR.ProcesarCalculoAguinaldo : " + oException.Message)
        End Try

    End Sub
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements FORMULAS.I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' There is no Else branch here, unlike the aguinaldo and PTU paths, so a worker not
            ' flagged for calculation is left untouched.
            If (mTRABAJADOR.CalcularNomina) Then
                With Me
                    .p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Both fund refund routines, for the worker and the company portions, receive
                    ' annual concepts, balances and overtime.
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The perceptions total is repeated after the exempt and taxed split. This
                    ' path runs no withholding routine and no c_DOS_POR_CIENTO_SN_.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If

        Catch oException As System.Exception
            System.Windows.Forms.MessageBox.Show("CLS_ZENRANOR.ProcesarCalculoFondoAhorro : " + oException.Message)
        End Try

    End Sub
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements FORMULAS.I_FORMULARIO.ProcesarCalculoPTU
        Try
            If (mTRABAJADOR.CalcularNomina) Then
                With Me
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The PTU path splits exempt amounts before totaling perceptions and skips
                    ' c_PGR1_PERCEPCION_GRAVADA_. It always withholds through
                    ' d_51x_REGLAMENTO_86_PTU_, whatever the Reglamento of concept "30" is.
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch oException As System.Exception
            System.Windows.Forms.MessageBox.Show("CLS_ZENRANOR.ProcesarCalculoPTU : " + oException.Message)
        End Try

    End Sub
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements FORMULAS.I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If (mTRABAJADOR.CalcularNomina) Then
                With Me
                    ' No payment concept is calculated here; the routines only total and close
                    ' whatever amounts mCONCEPTOS already holds, and no withholding is computed.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If

        Catch oException As System.Exception
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + oException.Message)
        End Try

    End Sub

End Class
