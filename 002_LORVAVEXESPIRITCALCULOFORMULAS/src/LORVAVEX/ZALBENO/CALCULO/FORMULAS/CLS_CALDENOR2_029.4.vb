' Runs the calculation sequences for three kinds of payroll run for one worker: savings-fund
' refund, profit sharing (PTU) and special period. Each entry point first checks the worker's
' CalcularNomina flag. It then calls concept routines in a fixed order, passing the same worker,
' period and concepts collection to each one, so reordering the calls changes which concepts exist
' when the totals are built. The special-period run picks its income-tax routine from three
' inputs: the regulation number on concept "29", the period's tax-table code, and a global
' parameter. Every entry point reports exceptions in a message box and does not rethrow them, so
' the caller carries on.
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports CLI = LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc
Imports CAN = NOMINA5c.CLS_ANUAL
Imports CCH = NOMINA5c.CLS_CALCULO_HONORARIOS_ASIMILADOS
Imports System.DBNull

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CALDENOR2_029
    Implements I_FORMULARIO


    ' PR_CALCULO_NOMINA_FONDO_AHORRO
    '#######################################################################
    '#######################################################################

    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLI, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        ' Any exception from a step ends the rest of the sequence for this worker. It is shown to
        ' the user prefixed with the class and method name, and is then swallowed.
        Try
            ' When the flag is false nothing is computed for this run type; unlike the PTU run,
            ' there is no alternative branch here.
            If mTRABAJADOR.CalcularNomina Then
                ' 44. Devolucion Fondo de Ahorro Trabajador (DFA1)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' 44+   Devolucion Fondo de Ahorro Empresa (DFA2)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' IPER PERCEPCIONES
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' EXEN EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' IPGE PERCEPCION GRAVADA EMPRESA
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' DEDU DEDUCCIONES
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '67. Deposito a la Cuenta de cheques por diferencia de nomina en Importe a pagar expresado en efectivo (CHEQ)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The caller never learns that the calculation failed, so the worker's concepts may be
            ' left partly computed.
            MessageBox.Show("CLS_CALDENOR2_029.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub


    ' PR_CALCULO_NOMINA_PTU
    '#######################################################################
    '#######################################################################

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLI, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        ' A failure in any step skips every later step, including the electronic deposit and the
        ' two percent union step.
        Try
            ' The PTU steps run in order: days, then payment, then CCT compensation, then totals
            ' and exemptions, then the regulation 86 tax, pension and deductions, and finally the
            ' deposit.
            If mTRABAJADOR.CalcularNomina Then

                ' 30. Dias Participacion de Utilidades (PTU)
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 31. Pago de la participacion de utilidades (PTU)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '08A. Compensacion CCT (PTU)
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Percepciones
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Exenciones
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 51x Impuesto Reglamento Art.82 XXII, 86)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 55 Pension Alimenticia
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' DEDU DEDUCCIONES
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Generar Dispersion electronica
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' ONNN 2 POR CIENTO SINDICATO NACIONAL
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' This branch is unique to the PTU run; the other run types do nothing for a
                ' worker whose flag is false.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CALDENOR2_029.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub


    ' PR_CALCULO_NOMINA_ESPECIAL
    '#######################################################################
    '#######################################################################

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLI, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        ' The exception text here carries only the method name, without the class prefix used by
        ' the fund and PTU runs.
        Try
            ' Both income-paying concepts, the complementary fees and bonus 29, are computed
            ' before the perception, exempt and taxed totals. The tax step that follows therefore
            ' works on both.
            If mTRABAJADOR.CalcularNomina Then

                ' Honorarios asimilables (Complementarios)

                p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' 29 Bono (ESPECIAL)
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The bonus concept's regulation number chooses the tax method. The value 80 goes
                ' through the table or projection routines, and 86 goes through the regulation 86
                ' routine. Any other value computes no income tax at all, but pension, deductions
                ' and the deposit still run.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' Trim makes a code such as " 99 " match the "99" case. Any other code uses
                    ' the plain table calculation.
                    Select Case mPERIODO.Tabla_Ispt.Trim()
                        Case "99"
                            ' This global setting is read on every call. A value outside 1 to 3
                            ' matches no case, so no income tax is computed even with table "99".
                            Select Case LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                                ' For example, regulation 80, table "99" and a parameter of 1 call
                                ' the ordinary ISPT routine with the annual concepts.
                                Case 1
                                    ' 51. Impuesto sobre los Ingresos por salarios y en general por la prestacion de un servicio personal subordinado (ISPT)
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                ' A parameter of 2 selects the projected calculation, which also
                                ' receives the annual concepts.
                                Case 2
                                    ' Impuesto sobre los Ingresos por salarios y en general por la prestacion de un servicio personal subordinado Proyectado (ISPT)
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                ' A parameter of 3 selects the projected variant with the monthly
                                ' subsidy and passes the literal flag "N".
                                Case 3
                                    ' 51. Impuesto sobre los Ingresos por salarios y en general por la prestacion de un servicio personal subordinado (ISPT)
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        ' This case takes any table code other than "99". It needs only the
                        ' worker, period and concepts, not the annual collection.
                        Case Else
                            ' ISR DE TABLAS
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End Select
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    ' This is the same regulation 86 routine family used by the PTU run, here in
                    ' its general form rather than the PTU-specific one.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                '55 Pension alimenticia
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Deductions are totalled only after the tax and pension steps above, whichever
                ' branch ran.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Generar Dispersion electronica
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' ONNN 2 POR CIENTO SINDICATO NACIONAL
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' The message shows the method name without the class name, unlike the fund and PTU
            ' runs.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    ' PR_CALCULO_NOMINA_CONTINGENCIA
    '#######################################################################
    '#######################################################################
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLI, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia
        ' For this run type, exceptions are likewise shown in a message box and swallowed.
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' This entry point takes the same six arguments as the others. It is not bound to the
    ''' interface, because its Implements clause sits inside a comment.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLI, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2

        ' NOTA: NO INCLUIR EL PROCEDIMIENTO NOMINAS ESPECIALES PORQUE YA SE PROCESO YA
        '  1: PR_CALCULO_NOMINA_ESPECIAL

        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            ' As in the other entry points, the error is displayed and execution returns normally
            ' to the caller.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try


    End Sub


End Class
End Namespace
