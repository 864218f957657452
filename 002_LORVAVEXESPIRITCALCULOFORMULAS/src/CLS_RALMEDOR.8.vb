' Holds the CLS_RALMEDOR payroll formulas for one worker: four I_FORMULARIO entry points for the
' regular, Aguinaldo, FondoAhorro and PTU runs, plus helpers for foreign-currency vouchers,
' rule-based tax accumulation, deduction captures and anniversary dates. Each entry point calls a
' fixed chain of routines against the same CLS_COLLECTION_CONCEPTOS. Concepts are looked up by
' their string Clave and carry captures (Cap1 to Cap3), a Total, and exempt and taxable parts, so
' the call order decides which totals each step sees. Each shown method catches its own exceptions
' and shows them in a message box instead of rethrowing them.
#Region "Option, Imports"
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL



Imports LORVAVEX.DATOS.CONSULTA

#End Region

Partial Public Class CLS_RALMEDOR
    Implements I_FORMULARIO




    ''' <summary>
    ''' Turns the 01A capture into voucher and cash amounts and spreads them over concepts 61 and
    ''' 50. The result is left in those concepts' Total, Cap1 and Capturado fields rather than
    ''' returned. Cap1 of 01A is multiplied by the exchange rate, while Cap3 is used as it stands.
    ''' Half of the resulting total is the voucher-cheque amount that feeds 61 when 61 has no
    ''' capture of its own.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim peri As CLS_PERIODO = mPERIODO
            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim diasDelMes = System.DateTime.DaysInMonth(Year(peri.FechaInicial), Month(peri.FechaInicial))

            Dim MiSueldo = Con.Item("50").Total
            Dim MiValeCheque, _mivaledespensa As Double


            ' Nothing changes unless 01A has at least one capture. If only Cap2 is set, neither
            ' branch below runs, so 01A Total keeps its prior value and MiValeCheque stays 0.
            If Con.Item("01A").Cap1 <> 0 Or Con.Item("01A").Cap2 <> 0 Or Con.Item("01A").Cap3 <> 0 Then

                ''Vale de despensc + VALE CHEQUE DESPENSA

                If Con.Item("01A").Cap1 <> 0 Then

                    ' Cap1 wins over Cap3 and is multiplied by the global exchange rate; for
                    ' example, Cap1 100 at TipoCambio 20 gives Total 2000 and MiValeCheque 1000.
                    Con.Item("01A").Total = Con.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    MiValeCheque = Con.Item("01A").Total / 2



                ElseIf Con.Item("01A").Cap3 <> 0 Then

                    ' Cap3 is taken without any exchange rate and is halved the same way.
                    Con.Item("01A").Total = Con.Item("01A").Cap3
                    MiValeCheque = Con.Item("01A").Total / 2

                End If

                ''Pago con Vales

                If Con.Item("61").Cap1 <> 0 Then
                    ' A capture already in 61 is used in Cap1, Cap2, Cap3 priority and is not
                    ' saved again here.
                    Con.Item("61").Total = Con.Item("61").Cap1

                ElseIf Con.Item("61").Cap2 <> 0 Then
                    Con.Item("61").Total = Con.Item("61").Cap2

                ElseIf Con.Item("61").Cap3 <> 0 Then
                    Con.Item("61").Total = Con.Item("61").Cap3
                Else
                    ' With no capture, 61 becomes the half-value less whatever 65A Total holds at
                    ' this moment, so 1000 less 150 gives 850. The result is negative when 65A
                    ' exceeds the half-value.
                    Con.Item("61").Total = MiValeCheque - Con.Item("65A").Total

                    '' 65A Cuentas por cobrar al Empleado
                    Con.Item("61").Cap1 = Con.Item("61").Total
                    ' The computed amount was just copied into Cap1 and is now flagged as
                    ' captured, so if 61 is of type D, fnAplicaSaldoSyDeducciones takes Cap1 as
                    ' its Total instead of applying a saldo. The capture is then recorded under
                    ' the worker's Clave.
                    Con.Item("61").Capturado = True
                    Con.Item("61").InsertIncidencia(mTRABAJADOR.Clave)

                End If

                ''Pago con efectivo
                If Con.Item("50").Cap1 <> 0 Then

                    ''Si hay cheq elec Extrangero

                    Con.Item("50").Total = Con.Item("50").Cap1 - Con.Item("CHEQ").Total
                    ' Total holds the captured amount minus the CHEQ total. Cap1 keeps the
                    ' captured amount, which is saved below as the stored capture.

                    Con.Item("50").Capturado = True
                    Con.Item("50").InsertIncidencia(mTRABAJADOR.Clave)



                ElseIf Con.Item("50").Cap2 <> 0 Then
                    ' A Cap2 or Cap3 capture of 50 is used as it stands: unlike Cap1, it is not
                    ' reduced by CHEQ and not recorded as an incidence.
                    Con.Item("50").Total = Con.Item("50").Cap2

                ElseIf Con.Item("50").Cap3 <> 0 Then
                    Con.Item("50").Total = Con.Item("50").Cap3
                Else

                    ''Si hay cheq elec Extrangero

                    Con.Item("50").Cap1 = Con.Item("61").Total
                    ' Uncaptured cash pay is the voucher payment in 61 less the electronic
                    ' check, so 850 in 61 and 300 in CHEQ leave 550. The voucher payment is
                    ' stored in Cap1 and saved like a capture.
                    Con.Item("50").Total = Con.Item("50").Cap1 - Con.Item("CHEQ").Total

                    Con.Item("50").Capturado = True
                    Con.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If


        Catch ex As Exception
            ' Any exception ends the routine after the message is shown; totals already assigned
            ' above stay in the collection.
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Walks every concept and tests whether its trimmed Clave occurs in the
    ''' gPARAMS02.ConceptosIETU text. InStr is a substring test, so a Clave of 5 also matches a list
    ''' that contains 50.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pConcepto As CLS_CONCEPTO
            For Each pConcepto In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, pConcepto.Clave.Trim) <> 0 Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function


#Region "REGLAMENTOS"

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of one concept to PGR1, PGR2 or PGR3 for
    ''' Reglamento 80, 86 or 79; any other number leaves all three untouched. For example, Total
    ''' 1200 with Exento 200 adds 1000 to PGR2 when Reglamento is 86. It adds rather than assigns,
    ''' so the same concept passed twice is counted twice. A Reglamento that CInt cannot convert
    ''' raises an exception that is caught and shown.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CptoR As CLS_CONCEPTO
            Select Case CInt(mCONCEPTO.Reglamento)
                Case 80
                    CptoR = mCONCEPTOS.Item("PGR1")
                    CptoR.Total = CptoR.Total + CDbl(mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 ''REGLAMENTO 86
                    CptoR = mCONCEPTOS.Item("PGR2")
                    CptoR.Total = CptoR.Total + CDbl(mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    CptoR = mCONCEPTOS.Item("PGR3")
                    CptoR.Total = CptoR.Total + CDbl(mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Settles the Total of each deduction, meaning TipoConcepto D compared trimmed and uppercased.
    ''' A captured deduction takes its first nonzero capture in Cap1, Cap2, Cap3 order, or 0 when
    ''' all three are zero. An uncaptured one goes to fnCALCULaSALDoCONCEPTo only when AplicaSaldos
    ''' is True and the concept keeps a balance; otherwise its Total is left as it was. Operacion is
    ''' passed through unchanged, and the regular payroll run passes "N".
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal AplicaSaldos As Boolean, _
                                      ByVal Operacion As String _
                                      )
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS

                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Exempt and taxable parts are cleared whatever path set the Total, so no
                    ' deduction carries an exempt or taxable amount after this pass.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso strictly before today: this year's date
    ''' if it has passed, otherwise last year's. wDia holds the month and wMes the day, and the text
    ''' is built as day/month/year, so Convert.ToDateTime reads it as intended only under a culture
    ''' that puts the day first. For example, an entry date of 15 March gives 15 March of this year
    ''' when run on 10 June, and 15 March of last year when run on 10 January.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim wDia As Integer = FechaIngreso.Month
        Dim wMes As Integer = FechaIngreso.Day
        Dim wTextoFecha As String
        Dim wfechaComp As DateTime
        Dim wDif As Integer

        ' A 29 February entry date becomes 28 February in a year that is not a leap year, because
        ' 29/2 would not parse there.
        If wDia = 2 And wMes = 29 AndAlso Not DateTime.IsLeapYear(DateTime.Now.Year) Then
            wTextoFecha = CStr(wMes - 1) & "/" & CStr(wDia) & "/" & Now.Year.ToString
        Else
            wTextoFecha = CStr(wMes) & "/" & CStr(wDia) & "/" & Now.Year.ToString
        End If

        wfechaComp = Convert.ToDateTime(wTextoFecha)
        ' DateDiff counts day boundaries from the candidate to now, so on the anniversary itself
        ' the difference is 0 and the previous year's date is returned.
        wDif = DateDiff(DateInterval.Day, wfechaComp, Now)
        If wDif > 0 Then
            Return wfechaComp
        Else
            ' Same leap-day rule, checked against the previous year.
            If wDia = 2 And wMes = 29 AndAlso Not DateTime.IsLeapYear(Now.Year - 1) Then
                ' The subtraction binds before the concatenation, so the year part is Now.Year -
                ' 1, as in the branch below.
                wTextoFecha = CStr(wMes - 1) & "/" & CStr(wDia) & "/" & Now.Year - 1
            Else
                wTextoFecha = CStr(wMes) & "/" & CStr(wDia) & "/" & CStr((Now.Year - 1))
            End If
            Return Convert.ToDateTime(wTextoFecha)
        End If

    End Function


#Region "Procesa Calculo de Nomina"
    ''' <summary>
    ''' Runs the full regular payroll for one worker as a fixed sequence over the shared concept
    ''' collection. Day counts come first, then perceptions with their sum and their exempt and
    ''' taxable split. Next come the deduction captures and saldos, ISPT, IMSS and the remaining
    ''' deductions, then provisions. The run ends with the totals, rounding and the 2 percent step.
    ''' A worker whose CalcularNomina is False skips all of this and goes to
    ''' c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                              ) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try


            If mTRABAJADOR.CalcularNomina Then

                With Me
                    ''has carefull, .c_DIAS... update Total Days DAYX

                    .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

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

                    ' This first perception total is taken before the exempt and taxable split and
                    ' before any deduction. It is computed again at the end, after deductions and
                    ' provisions have run.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ''DEDUCCIONES

                    ''Aplicar Saldos de Conceptos
                    ''Para Calcular Credito al Salario
                    '0,Neto Grav
                    '1,ISPT1 + almeses - Ingresos 10 Grav (Solo por Mes en Curso)
                    '2, ISPT2 + almeses - Ingresos 10 Grav(Solo por Mes en Curso)
                    '3 + Exento del mes + Actual  -- se toma en cuenta el exento mes Actual + Saldo Exento (Fac agui)
                    '4 + Gravado mes anterior
                    '99 + Exento Aguinaldo
                    '5 + Exento prima vac

                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' fnAplicaSaldoSyDeducciones has just run, so deduction totals from captures
                    ' and saldos are settled before tax. A Tabla_Ispt of "99", compared trimmed,
                    ' selects d_51_ISPT_, which also receives the annual concepts; any other table
                    ' code uses d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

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

                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


                    .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


                    ''Deducciones ''Sy
                    .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    .d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ''PROVISIONES
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ''final

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The final totals run last, after every perception, deduction and provision
                    ' step above.
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End With

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            ' An exception that reaches this handler skips every remaining step for this worker;
            ' whatever earlier steps wrote stays in the collection.
            MessageBox.Show("CLS_RALMEDOR.ProcesarCalculo : " & ex.Message)
        End Try

    End Sub
#End Region


#Region "Procesa Calculo de Aguinaldo"
    ''' <summary>
    ''' Runs the Aguinaldo calculation. Only perception 30, its sum and its exempt and taxable split
    ''' are computed. These are followed by the Reglamento 86 step, the annual ISPT adjustment, the
    ''' pension deduction, the final totals and the 2 percent step. Unlike the regular run, no
    ''' rounding step is called, and a worker whose CalcularNomina is False goes to
    ''' c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     ) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try


            If mTRABAJADOR.CalcularNomina Then
                With Me

                    ''PERCEPCIONES
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    ' Perceptions are summed here, before the exempt split, and summed again among
                    ' the final totals.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ''Calculo Isptx Aguinaldo

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ''Deduclciones 
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Tax comes from d_51D_AjusteAnualIspt, which receives the annual concepts,
                    ' saldos and overtime, in place of the d_51 table routines of the regular run.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ''final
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
            MessageBox.Show("CLS_RALMEDOR.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
#End Region


#Region "Procesa Calculo de Fondo Ahorro"
    ''' <summary>
    ''' Runs the FondoAhorro pay-out: interest 42A and the refunds 44 and 44A, followed by their
    ''' sums and the final totals. No tax, pension or 2 percent step runs here. A worker whose
    ''' CalcularNomina is False gets no call at all, since this routine has no Else branch.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     ) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try


            If mTRABAJADOR.CalcularNomina Then
                With Me

                    ''PERCEPCIONES

                    .p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
#End Region


#Region "Procesa Calculo de PTU"
    ''' <summary>
    ''' Runs the PTU payment: perception 31, its sum and exempt split, then d_51_ISPT_ whatever
    ''' Tabla_Ispt holds. After that come the PTU variant of the Reglamento 86 step, the pension
    ''' deduction, the final totals and the 2 percent step. c_PGR1_PERCEPCION_GRAVADA_ is not called
    ''' here, and c_PERC_PERCEPCIONES_ runs only once, before the deductions.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     ) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try


            If mTRABAJADOR.CalcularNomina Then
                With Me

                    ''PERCEPCIONES
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)



                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ''DEDUCCIONES

                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End With

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub
#End Region
End Class
