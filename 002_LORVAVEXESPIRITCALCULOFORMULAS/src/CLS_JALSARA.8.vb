' Payroll formula routines: each public c_ method receives a worker, a period and the collection
' of concepts, reads other concepts' totals by key, and writes its result into the Total of a
' named concept instead of returning a value. The methods share state only through that
' collection, so call order matters. c_NO_CALCULADO_INCAPACITADO fills DVAC and DAUS, which the
' vacation-premium and SAR provisions read. PERC and DEDU must be summed before the net-pay
' methods subtract one from the other, and CHEQ must be set before c_01A_DIVISAS_EXTRANJERAS_
' derives the cash amount. Every method catches its own exceptions and only shows them in a
' MessageBox, so a failure can leave the collection partly updated without the caller knowing.
Option Strict OFF
Option Explicit On

Imports LORVAVEX.ESPIRIT.CONSOFT
Imports LORVAVEX.ESPIRIT.TYPES
Imports System.Windows.Forms
Imports SC_Formulas

Partial Public Class CLS_JALSARA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Declared without a return type, so under Option Strict Off it returns Object and yields
    ''' Nothing; the result is the PROPV total. It needs DVAC from c_NO_CALCULADO_INCAPACITADO and
    ''' the DVIG and DPEND totals to be filled first.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Antiguedad As Integer
                Dim ptJornada As Integer
                Dim PorcPrima As Double
                Dim ImporteProvision As Double
                Dim Foo() As DataRow

                ' Seniority counts completed anniversaries by the period end, and the +1 makes the
                ' first year of service 1.
                Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                ' Looks up the integration-factor row for the worker's trimmed type and computed
                ' seniority; only the first matching row is used.
                Foo = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                If Foo.Length > 0 Then
                    ptJornada = CInt(Foo(0)("dias_vacaciones"))
                    PorcPrima = CDbl(Foo(0)("porcentaje_prima"))

                    ' Example: 12 vacation days, DVIG+DVAC+DPEND = 15, daily salary 200 and a 25
                    ' percent premium give 12/365 × 15 = 0.493, × 200 = 98.63, × 0.25 ≈ 24.66. The
                    ' / operator produces a Double even though ptJornada is an Integer.
                    ImporteProvision = ((ptJornada / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (PorcPrima / 100)
                End If
                ' Written even when no table row matched, so PROPV is then reset to 0 rather than
                ' keeping an earlier value.
                .Item("PROPV").Total = ImporteProvision
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provision is 2% of the integrated salary over the worked days of the period. Example: salary
    ''' 300, 15 period days and 2 absence days give 300 × 13 × 0.02 = 78.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Aus As Integer
                Dim ImporteProvision As Double
                Dim Foo() As DataRow

                ' DAUS is the absence-day count copied from the worker by
                ' c_NO_CALCULADO_INCAPACITADO, so that method must run first.
                Aus = .Item("DAUS").Total


                ImporteProvision = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - Aus) * 0.02
                .Item("SAR").Total = ImporteProvision
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals every concept of type "P" that has Totaliza set. The reset to 0 first keeps repeated
    ''' runs from accumulating.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim item As CLS_CONCEPTO
            mCONCEPTOS.Item("PERC").Total = 0
            For Each item In mCONCEPTOS
                If item.TipoConcepto.Trim = "P" And item.Totaliza = True Then
                    With mCONCEPTOS.Item("PERC")
                        .Total = .Total + item.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirror of c_PERC_PERCEPCIONES_ for type "D" concepts, giving the DEDU total.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim item As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each item In mCONCEPTOS
                If item.TipoConcepto.Trim = "D" And item.Totaliza = True Then
                    With mCONCEPTOS.Item("DEDU")
                        .Total = .Total + item.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay for card or cheque payment. The trimmed, upper-cased TipoPago must equal TARJETA or
    ''' CHEQUE; for any other pay type CHEQ is left untouched.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like CHEQ, but subtracts only concepts 51, 59, 65 and REDO from PERC. Example: PERC 5000,
    ''' those four totalling 1200, gives CHEQ1 = 3800.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash counterpart of CHEQ: only for EFECTIVO does TOTA receive PERC − DEDU, so a worker gets
    ''' either CHEQ or TOTA, never both from these two methods.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the Exento amount of every concept, whatever its type or Totaliza flag. Deductions
    ''' contribute nothing because fnAplicaSaldoSyDeducciones zeroes their Exento.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Exc As Double
            Dim cpto As CLS_CONCEPTO
            Exc = 0
            For Each cpto In mCONCEPTOS
                Exc = Exc + cpto.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = Exc
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the Gravado amounts by the concept's Reglamento character code: P goes to PGR1, V to
    ''' PGR2 and O to PGR3, and any other code is ignored. The three totals are overwritten, not
    ''' accumulated.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ImpCOP As Double
            Dim ImpPAR As Double
            Dim ImpCAN As Double
            Dim Cpto As CLS_CONCEPTO

            ImpCOP = 0
            ImpPAR = 0
            ImpCAN = 0
            For Each Cpto In mCONCEPTOS
                Select Case Cpto.Reglamento
                    Case Asc("P"c)
                        ImpCOP = ImpCOP + Cpto.Gravado
                    Case Asc("V"c)
                        ImpPAR = ImpPAR + Cpto.Gravado
                    Case Asc("O"c)
                        ImpCAN = ImpCAN + Cpto.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = ImpCOP
            mCONCEPTOS.Item("PGR2").Total = ImpPAR
            mCONCEPTOS.Item("PGR3").Total = ImpCAN
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim AcmCptos As String
            Dim CONCEPT As CLS_CONCEPTO
            'Inicializando totales
            mCONCEPTOS.Item("2%SN").Total = 0
            ' All three totals are reset so the loop below can add into them.
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each CONCEPT In mCONCEPTOS
                ' The key is searched between commas, so it matches only a whole entry of the list
                ' ("2," is not found in ",25," nor in ",12,").
                AcmCptos = CONCEPT.Clave.Trim + ","
                ' Spaces are stripped from the parameter list so "10, 25" behaves like "10,25".
                ' InStr returns a position, and And-ing it with True (-1) keeps it nonzero, so
                ' this bitwise And works as a logical test. All parts are evaluated, and the
                ' concept must also be type P, nonzero and totalizing.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & AcmCptos) And CONCEPT.TipoConcepto.Trim = "P" And (CONCEPT.Total <> 0 And CONCEPT.Totaliza = True) Then
                    'CALCULO PARA EL 2 % SOBRE NOMINA.
                    With mCONCEPTOS.Item("2%SN")
                        ' The rate is applied as a direct multiplier, not divided by 100. Example:
                        ' a total of 1000 with a rate of 0.02 adds 20 here and 1000 to the base
                        ' B2%N.
                        .Total = .Total + (CONCEPT.Total * gPARAMS02._2PorcientoSobreNomina)
                    End With
                    'CALCULO DE LA BASE PARA CALCULO DEL 2% SOBRE NOMINA.
                    With mCONCEPTOS.Item("B2%N")
                        .Total = .Total + CONCEPT.Total
                    End With
                End If
                ' The IETU base takes any concept in the list, whatever its type, Totaliza flag or
                ' zero total, and uses the same comma-bounded whole-entry match.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & CONCEPT.Clave.Trim & ",") > 0 Then
                    With mCONCEPTOS.Item("BIETU")
                        .Total = .Total + CONCEPT.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into DINCAP, DVAC and DAUS,
    ''' where the provision formulas read them. It then zeroes the net pay for the worker's pay
    ''' type: CHEQ for card or cheque, otherwise TOTA.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Dutilizando As Integer
            With mTRABAJADOR
                With mPERIODO
                    ' With blocks are nested, and the innermost one wins, so every leading-dot
                    ' .Item below refers to mCONCEPTOS.
                    With mCONCEPTOS

                        Dim ImpHaberes As Double
                        Dim TCAMBIO As Double
                        Dim ImpMonedaExt As Double
                        Dim Saldo01A As Double

                        Dutilizando = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                        'Régimen normal de trabajadores
                        ImpHaberes = .Item("50").Total 'IMPORTE NETO DE DESCUENTOS

                        'Si este trabajador tiene Divisas Extranjeras
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                            ' Cap1 is treated as a foreign-currency amount and converted at the
                            ' global exchange rate, while Cap3 is taken as-is. Half of the result
                            ' becomes the balance. Example: Cap1 100 at a rate of 17 gives a total
                            ' of 1700 and a balance of 850. If only Cap2 is set, the 01A total is
                            ' unchanged and the balance stays 0.
                            If (.Item("01A").Cap1 <> 0) Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                Saldo01A = .Item("01A").Total / 2
                            ElseIf (.Item("01A").Cap3 <> 0) Then
                                .Item("01A").Total = .Item("01A").Cap3
                                Saldo01A = .Item("01A").Total / 2
                            End If

                            'El importe de Moneda Extranjera para el trabajador.
                            If (.Item("61").Cap1 <> 0) Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf (.Item("61").Cap2 <> 0) Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf (.Item("61").Cap3 <> 0) Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                'El importe de Moneda extrajera se calcula por diferencia
                                .Item("61").Total = Saldo01A - .Item("65A").Total
                                ' The derived amount is stored back into Cap1 and marked captured,
                                ' with an incidence recorded for the worker. On a later run a
                                ' nonzero value then takes the Cap1 branch and is kept rather than
                                ' recomputed. Example: balance 850 minus a 65A total of 200 gives
                                ' 650.
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If


                            'EL IMPORTE EN EFECTIVO PARA EL TRABAJADOR SE CALCULA POR DIFERENCIA 
                            If (.Item("50").Cap1 <> 0) Then
                                '        'EL IMPORTE EN EFECTIVO PARA EL TRABAJADOR SE CALCULA POR DIFERENCIA 
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                ' The captured Cap1 is read as a gross amount, so the cash total
                                ' is recomputed as Cap1 − CHEQ on each run. This needs CHEQ to be
                                ' set first.
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf (.Item("50").Cap2 <> 0) Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf (.Item("50").Cap3 <> 0) Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                'EL IMPORTE EN EFECTIVO PARA EL TRABAJADOR SE CALCULA POR DIFERENCIA 
                                .Item("50").Cap1 = .Item("61").Total
                                ' Example: 61 at 650 and CHEQ at 400 give 50 a Cap1 of 650 and a
                                ' total of 250.
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim item As CLS_CONCEPTO

            For Each item In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, item.Clave.Trim()) Then

                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike c_PGR1_PERCEPCION_GRAVADA_, this adds Total − Exento for one concept and never resets
    ''' PGR1 to PGR3. The caller must zero them before a pass, and calling it twice for the same
    ''' concept counts it twice. Example: total 1000 with 300 exempt adds 700.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case Asc("P"c)
                        With .Item("PGR1")
                            .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                    Case Asc("V"c)
                        With .Item("PGR2")
                            .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                    Case Asc("O"c)
                        With .Item("PGR3")
                            .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                    ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim item As CLS_CONCEPTO
            For Each item In mCONCEPTOS
                ' Only deduction concepts are touched; the type is trimmed and upper-cased, so "d"
                ' also matches.
                If item.TipoConcepto.Trim.ToUpper() = "D" Then

                    'PUEDE SER UNA DEDUCCION
                    'O UNA INCIDENCIA DE SALDOS
                    If item.Capturado Then
                        ' A captured deduction takes its first nonzero capture, in the order Cap1,
                        ' Cap2, Cap3. If all three are zero the total is cleared to 0.
                        If item.Cap1 <> 0 Then
                            item.Total = item.Cap1
                        ElseIf item.Cap2 <> 0 Then
                            item.Total = item.Cap2
                        ElseIf item.Cap3 <> 0 Then
                            item.Total = item.Cap3
                        Else
                            item.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions change only when balances are being applied and
                        ' the concept keeps a balance. Otherwise the existing total is left as is.
                        If AplicaSaldos Then
                            If item.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(item, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Zeroing these keeps deductions out of the EXEN sum and the PGR split, which
                    ' read Exento and Gravado from every concept.
                    item.Exento = 0
                    item.Gravado = 0
                End If
            Next


        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent hire anniversary relative to the current system clock, not to any
    ''' payroll period. The date is built as a d/M/yyyy string and parsed with the invariant
    ''' culture, so the machine's regional date format does not matter.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        ' A hire date of 29 February cannot exist in a non-leap year, so the flag makes the code
        ' use 28 February instead. The Integer flag is used as a Boolean: any nonzero value counts
        ' as true.
        Dim AJUSTE_AL_AÑO_BISIESTO As Integer = IIf((FechaIngreso.Month = 2 And FechaIngreso.Day = 29) And (Not Date.IsLeapYear(Date.Now.Year)), 1, 0)
        Dim FechaAniver As String
        Dim Dias As Integer
        If AJUSTE_AL_AÑO_BISIESTO Then
            FechaAniver = CStr(FechaIngreso.Day - 1) & "/" & CStr(FechaIngreso.Month) & "/" & Date.Now.Year.ToString
        Else
            FechaAniver = CStr(FechaIngreso.Day) & "/" & CStr(FechaIngreso.Month) & "/" & Date.Now.Year.ToString
        End If

        'PASO A SACAR EL ANIVERSARIO INMEDIATO INFERIOR.
        Dim dtFechaAniver As Date = Date.ParseExact(FechaAniver, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dias = DateDiff(DateInterval.Day, dtFechaAniver, Date.Now)

        ' Only a positive day difference accepts this year's date; otherwise the anniversary is
        ' taken in the previous year.
        If Dias > 0 Then
            fnUltimoAniversario = dtFechaAniver
        Else
            ' For 29 February the leap adjustment is recomputed for the previous year. Assigning
            ' True stores -1, which the If below still treats as true. For any other hire date the
            ' flag keeps its 0 from the first line.
            If FechaIngreso.Month = 2 And FechaIngreso.Day = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) Then
                    AJUSTE_AL_AÑO_BISIESTO = False
                Else
                    AJUSTE_AL_AÑO_BISIESTO = True
                End If
            End If


            If AJUSTE_AL_AÑO_BISIESTO Then
                FechaAniver = CStr(FechaIngreso.Day - 1) & "/" & CStr(FechaIngreso.Month) & "/" & (Date.Now.Year - 1).ToString
            Else
                FechaAniver = CStr(FechaIngreso.Day) & "/" & CStr(FechaIngreso.Month) & "/" & (Date.Now.Year - 1).ToString
            End If
            fnUltimoAniversario = Date.ParseExact(FechaAniver, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

End Class
