' Runs each kind of payroll calculation (regular, aguinaldo, savings fund, PTU, special period)
' for one worker and period by calling concept routines in a fixed order. All routines read and
' write the same mCONCEPTOS collection, whose items are looked up by code such as "PERC" or
' "PGR1", so each step sees the totals left by the steps before it. A typical run goes from day
' counts to perceptions, then to perception, exempt and taxable totals, then to deductions, and
' ends with the deduction totals and the net payment. The two helpers copy captured amounts into
' perception and deduction concepts. Every entry point traps its own exceptions and shows a
' message box, so a failure stops the remaining steps and keeps whatever was already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONSULTAS
#Region "VERSION OFICINAS CENTRALES"
Partial Public Class CLS_MELVIZO
    Implements I_FORMULARIO

#Region "DETERMINA FORMA DE CALCULAR NOMINA"
    ''' <summary>
    ''' Regular payroll run. The order of calls is the contract here: moving a call changes which
    ''' concept totals it finds already computed in mCONCEPTOS.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' An exception in any step skips all later steps, including the net payment calculation,
        ' and concepts already written keep their values.
        Try
            With Me
                'DIAS DE pago-inCAPACIDADES Y VACACIONES
                Call .c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The day-count routines all run before any perception routine.
                Call .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'PERCEPCIONES DEL EMPLEADO
                Call .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Paternity leave is the only perception here that also receives the annual
                ' concepts, balances and overtime collections.
                Call .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                Call .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'APLICA PERCEPCIONES
                Call Me.fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                ' Runs after fnAplicaPercepciones has filled captured perceptions. The PERC total
                ' checked before the deductions block is read after this call and the exempt and
                ' taxable totals that follow.
                Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'DEDUCCIONES 
                If mCONCEPTOS.Item("PERC").Total > 0 Then
                    'APLICA SALDOS Y DEDUCCIONES POR PORCENTAJE
                    Call Me.fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                    'IMPUESTOS
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' A table code of "99" (trimmed, so padded values also match) selects
                        ' d_51_ISPT_, the only tax branch given mANUALES. Any other code uses
                        ' d_51_ISPT_SegunTabla.
                        Call .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Else
                        Call .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' The ISPT adjustment runs after whichever tax branch was taken, and the
                    ' credit adjustment also receives the balances.
                    Call .d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    Call .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'IMSS
                    Call .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'DEDUCCIONES AL EMPELADO
                    Call .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' These three savings fund deductions receive both the balances and the annual
                    ' concepts, and they run in this order.
                    Call .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    Call .d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    Call .d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    Call .d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    Call .d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    Call .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    Call .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    ' The net salary adjustment is the last deduction and runs only when PERC is
                    ' above zero, like the rest of this block.
                    Call .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                End If
                ' The provisions sit outside the PERC check, so they are computed even when the
                ' worker has no perceptions and no deduction was calculated.
                Call .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'CHEQUE 
                Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perceptions are totalled a second time just before this, after every deduction,
                ' and only then are deductions totalled and the payment concept built.
                Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The last step of the regular run, called after the payment concept.
                Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            ' The error is only shown, not rethrown, so the caller carries on as if the run had
            ' completed.
            MessageBox.Show("CLS_MELVIZO.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Aguinaldo run. It has no CalcularNomina check, no fnAplicaPercepciones pass and no PERC
    ''' threshold, so every step runs for every worker passed in.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            With Me
                Call .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Tax comes from the reglamento 86 routine and the annual ISPT adjustment instead
                ' of d_51_ISPT_, and only pension and check deductions follow.
                Call .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                Call .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'CHEQUE 
                Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            ' The error is shown and swallowed, as in the regular run.
            MessageBox.Show("CLS_MELVIZO.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Savings fund payout. Workers with CalcularNomina False get nothing at all, with no fallback
    ''' branch, and no tax or deduction routine is called.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    ' Interest and both refund perceptions receive the annual concepts, balances
                    ' and overtime collections.
                    Call .p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'CHEQUE 
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This run ends with the payment concept and does not call
                    ' c_DOS_POR_CIENTO_SN_.
                    Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' PTU run. Workers with CalcularNomina False go to c_NO_CALCULADO_INCAPACITADO instead of
    ''' being skipped.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' PTUU 2007
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    Call .p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_31C_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Here the taxable total is computed before the perception total, the reverse
                    ' of the other runs.
                    Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The PTU reglamento 86 tax runs after all totals, followed by the pension
                    ' deduction only.
                    Call .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'CHEQUE 
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Deductions are totalled without a second perception total, unlike the
                    ' regular and aguinaldo runs.
                    Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Special period run. Workers with CalcularNomina False are skipped with no fallback branch.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    Call .p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' In this run the reglamento 86 PTU tax is called before the totals are
                    ' computed, while the PTU run calls it after them.
                    Call .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'CHEQUE 
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "PROCESOS AUXILIARES"
    ' PROC. INDIRECTOS
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        ' Fills only perception concepts (TipoConcepto "P", trimmed and case-insensitive) whose
        ' Total is still zero, so amounts already set by the p_ routines are left alone.
        Dim cnCONCEPTO As CLS_CONCEPTO
        Try
            For Each cnCONCEPTO In mCONCEPTOS
                If cnCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And cnCONCEPTO.Total = 0 Then
                    ' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3. For
                    ' example, Cap1 = 0, Cap2 = 150 and Cap3 = 200 give Total = 150.
                    If cnCONCEPTO.Capturado Then
                        If cnCONCEPTO.Cap1 <> 0 Then
                            cnCONCEPTO.Total = cnCONCEPTO.Cap1
                        ElseIf cnCONCEPTO.Cap2 <> 0 Then
                            cnCONCEPTO.Total = cnCONCEPTO.Cap2
                        ElseIf cnCONCEPTO.Cap3 <> 0 Then
                            cnCONCEPTO.Total = cnCONCEPTO.Cap3
                        Else
                            cnCONCEPTO.Total = 0
                        End If
                    End If
                    ' Any exempt part is cleared for every zero-total perception, whether captured
                    ' or not, so the whole amount becomes taxable.
                    cnCONCEPTO.Exento = 0
                    ' Gravado takes the full Total only when ClaseCon is exactly "NORMAL",
                    ' compared without trimming or case folding. Any other class gets 0.
                    cnCONCEPTO.Gravado = IIf(cnCONCEPTO.ClaseCon = "NORMAL", cnCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of one concept to a bucket chosen by its
    ''' Reglamento code: "P" to PGR1, "V" to PGR2 and "O" to PGR3. For example, Total 1000, Exento
    ''' 300 and Reglamento "V" add 700 to PGR2. Any other code, including lowercase, is ignored.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cnCONCEPTO As CLS_CONCEPTO
            Select Case mCONCEPTO.Reglamento
                Case "P"
                    cnCONCEPTO = mCONCEPTOS.Item("PGR1")
                    ' The bucket accumulates, so calling this twice for the same concept counts it
                    ' twice unless the bucket is reset between calls.
                    cnCONCEPTO.Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case "V"
                    cnCONCEPTO = mCONCEPTOS.Item("PGR2")
                    cnCONCEPTO.Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case "O"
                    cnCONCEPTO = mCONCEPTOS.Item("PGR3")
                    cnCONCEPTO.Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case Else
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Handles every deduction concept (TipoConcepto "D"). Unlike fnAplicaPercepciones, it has no
    ''' zero-total filter, so a captured value replaces any Total already present.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim cnCONCEPTO As CLS_CONCEPTO
        Try
            For Each cnCONCEPTO In mCONCEPTOS
                If cnCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    ' Captured deductions use the same first-nonzero rule over Cap1, Cap2 and Cap3
                    ' as perceptions.
                    If cnCONCEPTO.Capturado Then
                        If cnCONCEPTO.Cap1 <> 0 Then
                            cnCONCEPTO.Total = cnCONCEPTO.Cap1
                        ElseIf cnCONCEPTO.Cap2 <> 0 Then
                            cnCONCEPTO.Total = cnCONCEPTO.Cap2
                        ElseIf cnCONCEPTO.Cap3 <> 0 Then
                            cnCONCEPTO.Total = cnCONCEPTO.Cap3
                        Else
                            ' Since there is no zero-total filter, a captured deduction with all
                            ' three captures at zero has any existing Total reset to 0.
                            cnCONCEPTO.Total = 0
                        End If
                    Else
                        ' Balance handling applies only to non-captured concepts, and only when
                        ' the caller passes AplicaSaldos True, as the regular run does.
                        If AplicaSaldos Then
                            If cnCONCEPTO.IsManejaSaldo Then
                                ' Balance-tracked deductions are passed to fnCALCULaSALDoCONCEPTo
                                ' with the balances collection and Operacion, which the regular
                                ' run passes as "N".
                                Call fnCALCULaSALDoCONCEPTo(cnCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Every deduction leaves this loop with Exento and Gravado at zero, whether it
                    ' was captured, computed from a balance or left untouched.
                    cnCONCEPTO.Exento = 0
                    cnCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            ' A failure on one concept ends the loop, so the deductions after it are not
            ' processed.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
#End Region
