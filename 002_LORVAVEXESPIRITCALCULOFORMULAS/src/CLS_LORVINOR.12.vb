' Runs the payroll formulas for one worker in one period. All results are written into a
' collection of concepts looked up by key, where Cap1, Cap2 and Cap3 hold captured inputs and
' Total, Exento and Gravado hold results. ProcesarCalculoNomina is the I_FORMULARIO entry point
' and calls the formula methods in a fixed order: day counts, earnings, earning totals, captured
' deductions and balances, income tax, other deductions, provisions and final totals. Steps share
' state only through the concepts they mutate in place and the global gPARAMS02 parameters, so a
' later step sees what earlier steps wrote. Each shown method catches its own exceptions and
' reports them in a message box instead of rethrowing them.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports Microsoft.VisualBasic.Strings
Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Short path for a worker whose CalcularNomina flag is off. It copies the worker's incapacity,
    ''' vacation and absence day counts into their concepts so they still appear, and it zeroes one
    ''' payment total.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' TipoPago is trimmed and upper-cased before comparing, so " tarjeta " and "CHEQUE"
            ' both match. For those two payment types CHEQ is cleared, and for any other type TOTA
            ' is cleared instead, so exactly one of the two is zeroed per call.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                mCONCEPTOS("CHEQ").Total = 0

            Else

                mCONCEPTOS("TOTA").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Converts a foreign-currency salary captured on 01A and derives concepts 61 and 50 from it.
    ''' It reads 65A and CHEQ as they stand when it is called, so their totals must already be set.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DaysInMonth As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        Dim TotalAdeudoSueldo As Double = mCONCEPTOS("50").Total


                        ' Nothing in the method changes unless at least one capture on 01A is
                        ' nonzero. In that case every concept this method touches keeps its
                        ' previous values.
                        If mCONCEPTOS("01A").Cap1 <> 0 Or mCONCEPTOS("01A").Cap2 <> 0 Or mCONCEPTOS("01A").Cap3 <> 0 Then


                            Dim SalarioUS As Double
                            ' Cap1 is taken as a foreign amount and multiplied by the exchange
                            ' rate, while Cap3 is taken as already converted. For example, Cap1 =
                            ' 500 and TipoCambio = 20 give Total = 10000 and SalarioUS = 5000.
                            ' When only Cap2 is nonzero, neither branch runs, 01A.Total keeps its
                            ' old value and SalarioUS stays 0.
                            If mCONCEPTOS("01A").Cap1 <> 0 Then
                                mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                                SalarioUS = mCONCEPTOS("01A").Total / 2
                            ElseIf mCONCEPTOS("01A").Cap3 <> 0 Then
                                mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap3
                                SalarioUS = mCONCEPTOS("01A").Total / 2
                            End If

                            ' A value captured on 61 wins, with Cap1 checked before Cap2 and Cap2
                            ' before Cap3. Only when all three are zero is 61 derived from half
                            ' the converted salary.
                            If mCONCEPTOS("61").Cap1 <> 0 Then

                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1

                            ElseIf mCONCEPTOS("61").Cap2 <> 0 Then

                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2

                            ElseIf mCONCEPTOS("61").Cap3 <> 0 Then

                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3

                            Else
                                ' The derived value is half the salary minus the 65A total; for
                                ' example, 5000 - 300 = 4700. It is then written back into Cap1
                                ' and marked as captured, so a later run on the same concepts
                                ' takes the Cap1 branch and reuses 4700 instead of deriving it
                                ' again.
                                mCONCEPTOS("61").Total = SalarioUS - mCONCEPTOS("65A").Total
                                mCONCEPTOS("61").Cap1 = mCONCEPTOS("61").Total
                                mCONCEPTOS("61").Capturado = True
                                mCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)

                            End If

                            ' palante
                            If mCONCEPTOS("50").Cap1 <> 0 Then

                                ' Cap1 keeps the amount before CHEQ, and each run subtracts the
                                ' CHEQ total read at that moment from it into Total.
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                                mCONCEPTOS("50").Capturado = True
                                mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)

                            ElseIf mCONCEPTOS("50").Cap2 <> 0 Then

                                ' Cap2 and Cap3 are used as they are, without subtracting CHEQ and
                                ' without recording an incidence, unlike the Cap1 branch above.
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2

                            ElseIf mCONCEPTOS("50").Cap3 <> 0 Then

                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3

                            Else
                                ' With no capture, 50 is 61 minus CHEQ, for example 8500 - 3000 =
                                ' 5500. 61 is stored in Cap1 and 50 is recorded as an incidence,
                                ' like 61 above.
                                mCONCEPTOS("50").Cap1 = mCONCEPTOS("61").Total
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                                mCONCEPTOS("50").Capturado = True
                                mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)

                            End If

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Walks every concept and tests whether its trimmed key occurs in the ConceptosIETU parameter
    ''' text.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' InStr returns the 1-based position of the key inside the parameter string, or 0
                ' when the key is absent, so the test is a plain substring match.
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) <> 0 Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds the taxable part of one concept, Total minus Exento, to one of three accumulator
    ''' concepts chosen by its Reglamento code: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3. Any
    ''' other code adds nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        With mCONCEPTOS("PGR1")
                            ' The accumulator is added to, not assigned, so calling this twice for
                            ' the same concept counts it twice. For example, Total 1200 with
                            ' Exento 200 adds 1000 each time.
                            .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                    Case 86
                        With mCONCEPTOS("PGR2")
                            .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                    Case 79
                        With mCONCEPTOS("PGR3")
                            .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                End Select
            End With


        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Sets the totals of deduction concepts, those whose trimmed, upper-cased TipoConcepto is "D",
    ''' before the tax step. Concepts of any other type are left untouched.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    ' For a captured deduction, the first nonzero of Cap1, Cap2 and Cap3 becomes
                    ' the Total. If all three are zero, the Total is forced to 0, so a captured
                    ' deduction with no amount is cleared.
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


                    ElseIf AplicaSaldos Then

                        If mCONCEPTO.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If

                    End If

                    ' Exempt and taxed parts are reset for every deduction concept, captured or
                    ' not, so deductions never carry a taxable split into later steps.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next


        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that is strictly before today. It tries
    ''' the current year first and falls back to the previous year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim intAdd As Integer
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day
        ' An entry date of 29 February is moved back to the 28th in a year that has no 29
        ' February, because building that date would otherwise fail to parse.
        If mes = 2 And dia = 29 Then
            If Not System.DateTime.IsLeapYear(Date.Now.Year) Then
                intAdd = 1
            Else
                intAdd = 0
            End If
        Else
            intAdd = 0
        End If

        Dim strFechaRegreso As String
        ' intAdd is an Integer used as a condition: 1 means True and selects the day-minus-one
        ' text.
        If intAdd Then
            strFechaRegreso = CStr(dia - 1) + "/" + CStr(mes) + "/" + Date.Now.Year.ToString
        Else
            strFechaRegreso = CStr(dia) + "/" + CStr(mes) + "/" + Date.Now.Year.ToString
        End If

        ' Convert.ToDateTime reads the text with the current culture, so the day/month/year order
        ' built above must match that culture's date format for the parse to give the intended
        ' day.
        Dim dteFechaRetorno As Date = Convert.ToDateTime(strFechaRegreso)
        Dim DifFechas As Integer = DateDiff(DateInterval.Day, dteFechaRetorno, Date.Now)
        ' DateDiff counts day boundaries from the candidate date up to now. If this year's
        ' anniversary is today or still ahead, the difference is 0 or negative, and the same day
        ' and month of the previous year are returned instead. For example, entry day 15 of month
        ' 3, checked on day 10 of month 3, gives the 15th of month 3 of last year.
        If DifFechas > 0 Then
            Return dteFechaRetorno
        Else
            If mes = 2 And dia = 29 Then
                ' The leap-year test is repeated for the previous year, since that year can differ
                ' from the current one.
                If Not System.DateTime.IsLeapYear(Date.Now.Year - 1) Then
                    intAdd = 1
                Else
                    intAdd = 0
                End If
            Else
                intAdd = 0
            End If
            If intAdd Then
                strFechaRegreso = CStr(dia - 1) + "/" + CStr(mes) + "/" + CStr(Date.Now.Year - 1)
            Else
                strFechaRegreso = CStr(dia) + "/" + CStr(mes) + "/" + CStr(Date.Now.Year - 1)
            End If
            Return Convert.ToDateTime(strFechaRegreso)
        End If
    End Function

    ''' <summary>
    ''' Runs the full calculation for one worker. The order of calls matters because later formulas
    ''' read totals that earlier ones wrote into mCONCEPTOS. Any exception that escapes a step skips
    ''' the remaining steps and is shown in a message box.
    ''' </summary>
    Public Sub ProcesarCalculoNomina( _
         ByVal mTRABAJADOR As CLS_TRABAJADORc,  _
         ByVal mPERIODO As CLS_PERIODO,  _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,  _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        Try
            ' Workers with CalcularNomina off skip the whole sequence and only go through
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then

                With Me

                    'UDF DIAS___________________________________________________________________________________________________________________

                    .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The seventh-day count is run only for periods whose trimmed category is
                    ' exactly "SEMANAL". The comparison is case-sensitive.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    'DEVENGOS___________________________________________________________________________________________________________________

                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    ' Earning totals, exempt totals and the taxed total are computed here, after
                    ' all earning formulas and before the tax step, so the tax formulas below see
                    ' the period's complete earnings.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' Captured deductions and balance-driven deductions are settled before tax is
                    ' computed. AplicaSaldos is True, so balances are applied on this run.
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' Table "99" selects a tax method by gPARAMS02.ISPTProyectaPeriodo: 1 is the
                    ' plain calculation, 2 projects the period and 3 projects with monthly
                    ' subsidy. Any other setting computes no tax here. Any other table uses the
                    ' table-based calculation.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then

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


                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    'DESCUENTOS___________________________________________________________________________________________________________________


                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_73_SeguroCroc_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_77_ServiCroc_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'PROVISIONES___________________________________________________________________________________________________________________
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'TOTAL___________________________________________________________________________________________________________________


                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                ' This path writes only day counts and one zeroed payment total; no earnings,
                ' deductions or provisions are calculated for this worker.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.ProcesarCalculo : " + ex.Message)
        End Try
    End Sub


End Class
