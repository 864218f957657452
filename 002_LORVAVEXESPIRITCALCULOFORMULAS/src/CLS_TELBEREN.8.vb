' Implements the I_FORMULARIO calculation entry points for one worker. Each entry point runs a
' fixed sequence of steps over the same worker, period and concept collections: earnings (p_),
' subtotals (c_), and then deductions (d_). A later step can only see what the earlier steps left
' in those collections, so the call order is part of the contract. Each entry point first checks
' mTRABAJADOR.CalcularNomina. Any exception is caught and shown in a MessageBox, which skips the
' remaining steps for that worker instead of passing the error to the caller.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TELBEREN
    Implements I_FORMULARIO


#Region "Calculos"
    ''' <summary>
    ''' Regular payroll run. Step order: day counters, then base salary, then the mode-dependent
    ''' earnings, then the earnings, exempt and taxable subtotals, then balances and deductions,
    ''' then tax, then the mode-dependent deductions and provisions, and finally the closing totals.
    ''' The first character of gPARAMS02.Modo_Operacion is tested three times. When it is "A", every
    ''' step runs. With any other character, only the day counters, salary, subtotals, tax steps,
    ''' credit adjustment and closing totals run.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc _
                                 , ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                 , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                 , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                 , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                 ) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            With Me

                ' When CalcularNomina is False, nothing below runs and only
                ' c_NO_CALCULADO_INCAPACITADO is applied, at the Else branch.
                If mTRABAJADOR.CalcularNomina Then
                    'A01
                    .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'A01
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'a01
                    .c_RETA_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'A01
                    .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'A01
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'A01
                    .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'A01
                    .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'A01
                    .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Base salary runs in every operating mode, and always after all the
                    ' day-counting c_ steps above it. Keep new day counters above this line.
                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Mid(...,1,1) takes only the first character, so "A" and "AX" both enable
                    ' this block. An empty mode string yields "" and disables it. The comparison
                    ' is case-sensitive, so "a" does not match.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                        'NORMAL
                        If mPERIODO.Categoria.Trim = "SEMANAL" Then
                            ' Seventh day is added only for weekly periods. Every other earning in
                            ' this block runs regardless of period category.
                            .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        End If
                        .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                        ' From here on, most earning steps receive only the worker, period and
                        ' concept collections. Any of them that needs the overtime or annual
                        ' collections must get them added to its call.
                        .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                        .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' Vacation premium is one of the few later earnings passed mANUALES, as is
                        ' the year-end bonus below.
                        .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                        .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    ' First subtotal pass. It must follow every earning step so that earnings,
                    ' exempt and taxable amounts include them all. The tax steps below run after
                    ' these three subtotals.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Called without the Me. prefix, unlike its neighbours. It runs after the
                    ' taxable subtotal and before tax, and receives all six collections plus the
                    ' literal arguments True and "N".
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")


                    ' Tabla_Ispt is trimmed before comparison, so " 99 " picks d_51_ISPT_, which
                    ' gets the annual collection. Any other value, including an empty one, uses
                    ' d_51_ISPT_SegunTabla, which does not.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The credit adjustment runs in every mode and is the only tax-section step
                    ' here that receives the balances collection.
                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                        ' These deductions and the provision steps that follow run only in mode
                        ' "A". In any other mode a worker gets tax but none of these deductions.
                        .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                        .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' Four housing-credit steps run back to back. Each one sees whatever the
                        ' previous one left in the concept collection.
                        .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                        .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                        .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                        ' Provision steps run after all deductions and before the closing totals.
                        .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    End If

                    ' Earnings are totalled a second time, because steps after the first pass
                    ' (balances, tax and deductions) may have changed the collection. The
                    ' deduction total and the two payment totals come after it.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Rounding and the two-per-cent step run last, after the payment totals, and
                    ' again only in mode "A". With any other mode, the totals above are final.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                        .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                Else
                    .c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
            End With
        Catch ex As Exception
            ' The message prefix is fixed text, not the name of the failing step, so the message
            ' alone does not tell which step raised the error.
            MessageBox.Show("CLS_TELBEREN.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Year-end bonus run. It uses the same subtotal steps as regular payroll, but there is no
    ''' operating-mode check, so rounding is skipped and the two-per-cent step always runs.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                     , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
        ) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' The year-end bonus is the only earning computed here. Everything after it is
                    ' subtotals, tax and totals built over the collection it leaves.
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Annual tax adjustment takes the place of the ISPT steps used by regular
                    ' payroll. It runs after the article 86 step and before alimony, so alimony is
                    ' computed with the tax already present.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Earnings are totalled again after tax and alimony, mirroring the closing
                    ' sequence of regular payroll.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' Called without Me., which has the same effect because the method belongs to this
                ' class.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_TELBEREN.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Savings-fund run. Interest is computed first, then the worker's and the company's refunds.
    ''' When CalcularNomina is False there is no Else branch, so nothing is written for the worker,
    ''' and no two-per-cent step runs here.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc _
                             , ByVal mPERIODO As CLS_PERIODO _
                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                             ) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me

                    ' Me. is written explicitly inside With Me, which is equivalent to the
                    ' leading-dot form used elsewhere.
                    Me.p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    Me.p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Me.p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    ' c_PERC_PERCEPCIONES_ runs both before and after the exempt and taxable
                    ' subtotals. No tax or deduction step lies between these subtotals and the
                    ' closing totals.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Profit-sharing run. After the payment step, only the exempt subtotal is computed; the
    ''' taxable subtotal is not.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc _
                                 , ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                 , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                 , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                 , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                 ) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' d_51_ISPT_ is called directly, without the Tabla_Ispt check used in regular
                    ' payroll, and it receives the annual collection.
                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    ' Uses the profit-sharing variant of the article 86 step rather than
                    ' d_51x_REGLAMENTO_86_.
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The earnings total here runs only once, after tax and alimony, so it covers
                    ' the payment plus whatever those steps added.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_TELBEREN.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Special-period run. It computes no earnings or deductions of its own, only subtotals over
    ''' what the concept collection already holds. It has no Else branch and does not compute the
    ''' cash total, rounding or the two-per-cent step.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                             , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                             ) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' The deduction total follows the three earning subtotals directly, so it
                    ' reflects only deductions already in the collection when this run starts.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

#End Region


End Class
