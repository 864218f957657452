' Runs the payroll formula routines for one worker through the I_FORMULARIO entry points for
' regular payroll, aguinaldo, PTU and special periods. Each routine changes the shared mCONCEPTOS
' collection in place, so a routine sees whatever earlier routines in the same entry point wrote.
' A run goes from day counts to earnings, totals, the exempt and taxable split, balances, tax,
' deductions, and then final totals and provisions. Get_No_Primas_ reads one captured value for a
' worker from a stored procedure. Errors are shown in a message box and are not passed up to the
' caller.
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO

#Region "información fiscal"

    ''' <summary>
    ''' Works only on concepts whose TipoConcepto, trimmed and upper-cased, is "D", and leaves every
    ''' other concept as it is. A captured deduction takes its Total from its captures. An
    ''' uncaptured one is sent to fnCALCULaSALDoCONCEPTo only when AplicaSaldos is True and the
    ''' concept handles a balance. Otherwise its Total is left unchanged. mTRABAJADOR, mPERIODO,
    ''' mANUALES and mTIEMPoEXTRA are accepted but not read here.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                       ByVal AplicaSaldos As Boolean, _
                                       ByVal Operacion As String)
        Try

            'Aplica todos los saldos
            'ACOMODA LAS DEDUCCIONES EN EL ORDEN CORRESPONDIENTE
            For Each mCONC As CLS_CONCEPTO In mCONCEPTOS


                'TIPO DE CONCEPTO DEDUCCION
                If mCONC.TipoConcepto.Trim.ToUpper = "D" Then
                    'verifica si fue capturado
                    If mCONC.Capturado = True Then
                        ' The first nonzero capture wins, checked in the order Cap1, Cap2, Cap3.
                        ' For example, Cap1=0, Cap2=150 and Cap3=90 give a Total of 150. If all
                        ' three are zero, the Total is 0.
                        If mCONC.Cap1 <> 0 Then
                            mCONC.Total = mCONC.Cap1
                        ElseIf mCONC.Cap2 <> 0 Then
                            mCONC.Total = mCONC.Cap2
                        ElseIf mCONC.Cap3 <> 0 Then
                            mCONC.Total = mCONC.Cap3
                        Else
                            mCONC.Total = 0
                        End If
                    Else
                        'verifica si se va aplicar saldo 
                        If AplicaSaldos = True Then
                            'verifica si maneja saldo
                            If mCONC.IsManejaSaldo Then
                                'CALCULAR SALDOS 
                                fnCALCULaSALDoCONCEPTo(mCONC, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Every deduction ends with no exempt or taxable part, whichever branch ran.
                    ' This happens after the capture or balance step, so any Exento or Gravado
                    ' value set there is overwritten.
                    mCONC.Exento = 0
                    mCONC.Gravado = 0
                End If
            Next
        Catch ex As Exception
            ' An exception ends the loop early, and the deductions already handled keep their new
            ' values.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' There is no As clause, so the function returns Object. With no rows, it returns 0, the
    ''' default of cap1. After a caught error, execution reaches the end of the function, so it
    ''' returns Nothing.
    ''' </summary>
    Public Function Get_No_Primas_(ByVal clave_trabajador As String)

        Dim cap1 As Double
        Dim dt_no_prima As New DataTable
        Try

            Dim Conn As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            Conn.Open()
            Dim Cmd_SP As SqlCommand = New SqlCommand()
            Cmd_SP.Connection = Conn
            ' CommandTimeout is measured in seconds, so the stored procedure may run for up to
            ' 30000 seconds.
            Cmd_SP.CommandTimeout = 30000
            Cmd_SP.CommandType = CommandType.StoredProcedure

            Cmd_SP.CommandText = "sp_CAL_Get_No_Prima_"
            ' The worker key is the only parameter sent to sp_CAL_Get_No_Prima_.
            Cmd_SP.Parameters.Add("@clave_trabajador", clave_trabajador)


            Dim da As New SqlDataAdapter(Cmd_SP)
            da.Fill(dt_no_prima)
            '*******************************************************************************************

            If dt_no_prima.Rows.Count > 0 Then
                ' Only the first row is read. If cap1 holds DBNull, the conversion to Double
                ' throws and control goes to the catch block.
                cap1 = dt_no_prima.Rows(0).Item("cap1")
            End If

            Return (cap1)
        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Implements the ProcesarCalculo function
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' The steps below depend on their order, because each one reads and writes the same
        ' concepts. Moving a routine before or after a totals step changes which values that step
        ' sees.
        Try
            ' A worker with CalcularNomina False gets no formulas at all, only
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina = True Then

                'PROCESA LOS DIAS Y VNIGENCIAS
                c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Day counts run first, before any earnings routine.
                c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PROCESA LAS PERCEPCIONES
                p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         '03 comisiones 
                p_04_BONO_COEJ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          '04 bono_coej 
                p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     '05 dias_pendientes
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)       '10 horas_extras 
                p_12_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     '12_cuartos_extras 
                p_13_INCENTIVOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         '13 incentivos 
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        '14 retroactivo 
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      '15 turnos_dobles 
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     '16 compensaciones 
                p_16A_COMPENSACION_POR_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            '16A Compensacion por retiro 
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    '19 prima_dominical 
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         '20 vacaciones
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)      '21 prima_vacacional
                p_22_RECONOCIMIENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    '22 reconocimientos
                p_24_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   '24 ayuda_transporte 
                p_25_GARANTIA_COMPENSAT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          '25 garantia_compensat 
                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        '27 ayuda_renta 
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  '29 otras_percepciones
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)            '30 aguinaldo 
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)           '31 ptu 
                p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  '40 premio_puntualidad 
                p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   '41 premio_asistencia
                p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       '42 fondo_ahorro 
                p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          '45 vales_despensa 
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       '46 subsidio_por_incap
                ' Totals the earnings now, before the exempt and taxable steps. It runs again
                ' after all deductions.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PROCESA LOS EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'Exentos de Nómina
                ' The exempt and taxable split is done before balances and tax, so the tax
                ' routines run after it.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '########################################################################
                '   APLICAR SALDOS DE CONCEPTOS
                '########################################################################
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")


                ' Before this point, balances are applied with AplicaSaldos True and Operacion
                ' "N". Captured deductions therefore already hold their totals before tax is
                ' computed. A Tabla_Ispt of "99" (after trimming) selects d_51_ISPT_, which also
                ' receives the annual concepts. Any other value selects d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)              '51 I.S.P.T.
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' The indemnización tax and the annual ISPT adjustment run whichever tax branch
                ' was taken above.
                d_51C_ISR_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                       '52 I.M.S.S.
                d_53_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             '53 cuota_sindical
                d_54_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                    '54 comedor
                d_55_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            '55 anticipo_sueldo
                d_56_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       '56 cuota_extraordinaria
                ' Only the deduction routines given mSALDOS here (60, 62, 63, 64 and 70) receive
                ' the balance collection directly. d_62 also receives the annual concepts.
                d_60_PRESTAMO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)           '60 CAJA_CHICA
                d_61_SEGURO_DE_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             '61 SEGURO_DE_VIDA
                d_62_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)                 '62 CAJA_DE_AHORRO
                d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_64_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)           '64 FONACOT
                d_65_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          '65 CREDITO_INFONAVIT 
                d_65A_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)              '65A SEGURO_VIVIENDA
                d_65B_AJUSTE_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              '65B AJUSTE_CREDITO_INFONAVIT 
                d_69_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          '69 otras_deducciones
                d_70_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)     '70 cxc_empleados
                d_72_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        '72 pension_alimenticia
                d_73_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              '73 tarjeta_salud
                d_74_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                '74 ajuste_ispt
                d_75_AJUSTE_CRED_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                '75 ajuste_cred_salario
                d_76_SEGURO_VIDA_ZURICH_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          '76 seguro_vida_zurich
                d_77_GASTOS_FUNERARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_80_FINIQUITOS_PAGADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         '80 finiquitos pagados

                ' Earnings are totalled again, followed by deductions and the payment totals, once
                ' every earnings and deduction routine has run.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Provision concepts are computed last, after all payroll totals.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_IETU(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     'Provision imss
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Only c_NO_CALCULADO_INCAPACITADO runs for workers flagged not to be calculated.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' An exception here stops the remaining steps, and the concepts keep whatever values
            ' they had when it happened.
            MessageBox.Show("CLS_FLAMENCO.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The aguinaldo run has p_30_AGUINALDO_ as its only earnings routine. It skips day counts,
    ''' balances, other deductions and provisions. Tax comes from d_51x_REGLAMENTO_86_ instead of
    ''' d_51_ISPT_, and then the annual adjustment runs.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            If mTRABAJADOR.CalcularNomina = True Then

                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)            '30 aguinaldo 
                ' Totals the earnings after the aguinaldo is set, ahead of the exempt and taxable
                ' steps.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'Exentos de Nómina
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The d_51x_REGLAMENTO_86_ routine replaces both regular ISPT branches in this
                ' run.
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)              '51 I.S.P.T.
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Final totals are recomputed after the tax and the annual adjustment.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_BRISAVAN.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The body is empty, so a call leaves every concept as it was.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

    End Sub

    ''' <summary>
    ''' The PTU run computes only p_25_GARANTIA_COMPENSAT_ as earnings. It goes to the exempt step
    ''' without first totalling earnings and without c_PGR1_PERCEPCION_GRAVADA_. Tax is d_51_ISPT_
    ''' followed by d_51x_REGLAMENTO_86_PTU_.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                ' This routine must run first, because it is the only earnings routine in this
                ' run.
                p_25_GARANTIA_COMPENSAT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' Runs after d_51_ISPT_, so it sees the tax that routine produced.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Totals are computed only after both tax routines.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Workers flagged not to be calculated get only c_NO_CALCULADO_INCAPACITADO.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The special-period run has no earnings, tax or deduction routine. It only recomputes totals,
    ''' the exempt and taxable split, and the payment total from values already in mCONCEPTOS.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' Unlike the other entry points, a worker with CalcularNomina False is left untouched
            ' here, and c_NO_CALCULADO_INCAPACITADO is not called.
            If mTRABAJADOR.CalcularNomina = True Then

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'Exentos de Nómina
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Deductions are totalled here without any deduction routine running first, so
                ' they come from the concepts as loaded.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This run stops at the payment total and does not call c_TOTA_NOMINA_EN_EFECTIVO_
                ' or c_DOS_POR_CIENTO_SN_.
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' An error is shown and the remaining totals are not computed.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub


End Class
