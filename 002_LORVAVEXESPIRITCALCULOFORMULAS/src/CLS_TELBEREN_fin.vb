' Computes the severance and settlement payroll concepts and runs a full settlement calculation in
' a fixed order on top of the inherited CLS_TELBEREN formulas. Each p_ method here looks up its
' concept by code in mCONCEPTOS. If the concept was entered by hand (Capturado), the Cap fields
' set its Total. If not, the values come from CLS_FINIQUITO, from the minimum wage, or from a
' balance in mSALDOS. ProcesarCalculoFiniquito calls the day counts, the perceptions, the balance
' application, the deductions and the closing summary concepts, all working on the same concept
' objects in place, so call order decides what each step sees. Each method shown catches its own
' exceptions and reports them in a message box instead of rethrowing them.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_TELBEREN
Imports LORVAVEX.ESPIRIT.CALCULO.MODULOS
Imports System.Math

#End Region

''' <summary>
''' Adds the settlement concepts to the payroll formulas of CLS_TELBEREN. Each p_ method writes Cap1
''' and Total onto the concept found by its code in mCONCEPTOS; the result lives on that concept
''' object, not in a return value.
''' </summary>
Public Class CLS_TELBEREN_fin
    Inherits CLS_TELBEREN

    ''' <summary>
    ''' Sets Cap1 and Total of concept 32. A hand-entered concept uses the first nonzero of Cap1
    ''' (days times SueldoDiario), Cap2 or Cap3 (an amount taken as is); if all three are zero,
    ''' Total is 0. Otherwise the settlement's amount, then its months, then its days are tried, and
    ''' the first nonzero one wins. Cap1 ends in days in every branch. Example: IndemnizacionMeses 3
    ''' and SueldoDiario 200 give Cap1 90 and Total 18000. When all three settlement values are
    ''' zero, Cap1 and Total keep their prior values.
    ''' </summary>
    Public Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                  ByVal mFINIQUITO As CLS_FINIQUITO)


        Try

            Dim conNOM As CLS_CONCEPTO


            conNOM = mCONCEPTOS("32")


            If conNOM.Capturado Then

                ' The ElseIf chain gives Cap1 priority, so a nonzero Cap1 hides any value in Cap2
                ' or Cap3.
                If conNOM.Cap1 <> 0 Then
                    conNOM.Total = conNOM.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf conNOM.Cap2 <> 0 Then
                    conNOM.Total = conNOM.Cap2
                ElseIf conNOM.Cap3 <> 0 Then
                    conNOM.Total = conNOM.Cap3
                Else
                    conNOM.Total = 0
                End If

            Else

                If mFINIQUITO.IndemnizacionMonto <> 0 Then

                    ' Turns a fixed amount back into days so that Cap1 keeps the same unit as the
                    ' other branches, e.g. 6000 / 200 = 30 days.
                    conNOM.Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    conNOM.Total = mFINIQUITO.IndemnizacionMonto

                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then

                    ' Each month counts as a flat 30 days, whatever the calendar length.
                    conNOM.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                    conNOM.Total = ((mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario)

                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                    conNOM.Cap1 = mFINIQUITO.IndeminizacionDias
                    conNOM.Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)

                End If

            End If

        Catch ex As Exception

            MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same rule as p_32_GratificacionRetiro, applied to concept 32A and to the settlement's
    ''' Antiguedad amount, months and days, in that order of precedence. Example: AntiguedadMonto
    ''' and AntiguedadMeses are 0, AntiguedadDias is 20 and SueldoDiario is 150, which gives Cap1 20
    ''' and Total 3000. If none of the three is nonzero, the concept is left as it was.
    ''' </summary>
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                  ByVal mFINIQUITO As CLS_FINIQUITO)


        Try

            Dim conNOM As CLS_CONCEPTO

            conNOM = mCONCEPTOS("32A")

            If conNOM.Capturado Then

                If conNOM.Cap1 <> 0 Then
                    conNOM.Total = conNOM.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf conNOM.Cap2 <> 0 Then
                    conNOM.Total = conNOM.Cap2
                ElseIf conNOM.Cap3 <> 0 Then
                    conNOM.Total = conNOM.Cap3
                Else
                    conNOM.Total = 0
                End If

            Else

                If mFINIQUITO.AntiguedadMonto <> 0 Then

                    conNOM.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    conNOM.Total = mFINIQUITO.AntiguedadMonto

                ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then

                    ' Months are again counted as 30 days, so 2 months become Cap1 60.
                    conNOM.Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    conNOM.Total = ((mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario)

                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then

                    conNOM.Cap1 = mFINIQUITO.AntiguedadDias
                    conNOM.Total = (mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario)

                End If

            End If

        Catch ex As Exception

            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 33, with the daily base capped at twice the minimum wage returned by
    ''' GetSalarioMinimo_. A hand-entered Cap1 is multiplied by that capped base, while Cap2 or Cap3
    ''' are taken as amounts. Without hand entry, Cap1 becomes the settlement's PrimaAntiguedad and
    ''' Total becomes capped base times PrimaAntiguedad times the worker's Antiguedad. Example:
    ''' minimum 100 and SueldoDiario 250 give a base of 200, so PrimaAntiguedad 12 and Antiguedad 5
    ''' give Total 12000.
    ''' </summary>
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                  ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim SalMinimo As Double

        Try

            Dim conNOM As CLS_CONCEPTO

            conNOM = mCONCEPTOS("33")

            ' The minimum wage is fetched before the Capturado test because both the Cap1 path and
            ' the computed path compare the salary against it.
            SalMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If conNOM.Capturado Then

                If conNOM.Cap1 <> 0 Then

                    ' The comparison is strict, but a salary of exactly twice the minimum gives
                    ' the same product either way. For example, minimum 100 and salary 200 both
                    ' yield a base of 200.
                    If mTRABAJADOR.SueldoDiario > (SalMinimo * 2) Then
                        conNOM.Total = conNOM.Cap1 * (SalMinimo * 2)
                    Else
                        conNOM.Total = conNOM.Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf conNOM.Cap2 <> 0 Then
                    conNOM.Total = conNOM.Cap2
                ElseIf conNOM.Cap3 <> 0 Then
                    conNOM.Total = conNOM.Cap3
                Else
                    conNOM.Total = 0
                End If

            Else


                    ' Unlike concepts 32 and 32A, there is no zero test here, so this branch
                    ' always overwrites Cap1 and Total. It yields Total 0 when PrimaAntiguedad or
                    ' Antiguedad is 0.
                    If mTRABAJADOR.SueldoDiario > (SalMinimo * 2) Then

                        conNOM.Cap1 = mFINIQUITO.PrimaAntiguedad
                        conNOM.Total = (SalMinimo * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad

                    Else

                        conNOM.Cap1 = mFINIQUITO.PrimaAntiguedad
                        conNOM.Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad

                    End If


            End If

        Catch ex As Exception

            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Sets concept 49Y. A hand-entered concept takes the first nonzero of Cap1, Cap2 and Cap3
    ''' directly as the amount, with no salary factor. Otherwise Total is copied from the Saldo of
    ''' balance entry 64 in mSALDOS. In the settlement sequence this runs after
    ''' fnAplicaSaldoSyDeducciones, so it reads the balances as that call left them.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Dim conNOM As CLS_CONCEPTO
        Dim conCOL As CLS_COLLECTION_CONCEPTOS

        Try

            conNOM = mCONCEPTOS("49Y")
            conCOL = mCONCEPTOS

            If conNOM.Capturado Then


                If conNOM.Cap1 <> 0 Then
                    conNOM.Total = conNOM.Cap1
                ElseIf conNOM.Cap2 <> 0 Then
                    conNOM.Total = conNOM.Cap2
                ElseIf conNOM.Cap3 <> 0 Then
                    conNOM.Total = conNOM.Cap3
                Else
                    conNOM.Total = 0
                End If

            Else

                ' Only an entry found under code 64 sets Total. When the lookup gives Nothing,
                ' Total and Cap1 keep their prior values.
                If mSALDOS.Item("64") IsNot Nothing Then
                    conNOM.Total = mSALDOS.Item("64").Saldo
                End If

            End If

        Catch ex As Exception

            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 49Z only when it was entered by hand, taking the first nonzero of Cap1, Cap2
    ''' and Cap3 as the amount, or 0 if all are zero. A concept not entered by hand is left exactly
    ''' as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Dim conNOM As CLS_CONCEPTO
        Dim conCOL As CLS_COLLECTION_CONCEPTOS

        Try

            conNOM = mCONCEPTOS("49Z")
            conCOL = mCONCEPTOS

            ' There is no Else branch, so nothing is derived from mSALDOS or the settlement for
            ' this concept.
            If conNOM.Capturado Then


                If conNOM.Cap1 <> 0 Then
                    conNOM.Total = conNOM.Cap1
                ElseIf conNOM.Cap2 <> 0 Then
                    conNOM.Total = conNOM.Cap2
                ElseIf conNOM.Cap3 <> 0 Then
                    conNOM.Total = conNOM.Cap3
                Else
                    conNOM.Total = 0
                End If

            End If

        Catch ex As Exception

            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)

        End Try

    End Function

    'CALCULO DE FINIQUITOS


    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mFINIQUITO As CLS_FINIQUITO, _
                              ByVal LiqPrestamos As Boolean)

        ' Runs the whole settlement calculation for one worker by calling each concept formula in
        ' a fixed sequence on the shared collections. This single Try covers the whole sequence,
        ' so an exception that escapes any call skips every later call. Results already written to
        ' the concepts remain. The methods defined in this class catch their own errors, so their
        ' failures do not stop the sequence.
        Try

            With Me

                ' The day-count concepts run first, ahead of the salary and perception formulas
                ' that follow.
                .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                ' The seventh-day concept is computed only when the period category, after
                ' trimming, equals SEMANAL.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                .p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The settlement concepts of this class run here, fed from mFINIQUITO, so their
                ' Cap1 and Total are already set on the concepts when c_PERC_PERCEPCIONES_ runs
                ' further down.
                .p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                .p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'IPRIMERO ACTUALIZAR EL VALOR DE LAS PERCEPCIONES

                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'AHORA ACTUALIZAR EL VALOR DE LAS EXENTAS E IMPORTE GRAVADO

                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Exempt and taxable amounts are computed after the perception summary, following
                ' the order stated in the comments above.
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'APLICAR SALDOS DE TRABAJADOR

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' The savings-fund liquidations run after the balances have been applied with
                ' LiqPrestamos and the F flag, and before any deduction formula.
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

                ' The deduction formulas start here, once all perceptions, the exempt and taxable
                ' split and the balance application are done.
                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' The provision concepts run after every deduction and before the closing
                ' summaries.
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ runs a second time so that the perception figure is rebuilt
                ' after every formula above has run. The deduction summary and the payment and
                ' rounding concepts come after it.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With


        Catch ex As Exception
            ' The message names the class and method, because only the exception text is shown and
            ' nothing is rethrown to the caller.
            MessageBox.Show("CLS_TELBEREN_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try


    End Sub

End Class
