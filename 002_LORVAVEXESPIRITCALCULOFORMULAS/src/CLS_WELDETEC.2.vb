' Computes the perception concepts of one worker's payroll for one period by writing into the
' shared concept collection, which every function changes in place. Each function reads a
' concept's captured values (Cap1–Cap3 and the Capturado flag) and the worker's daily salary, sets
' that concept's Total, and splits it into Exento and Gravado. It then adds the result into
' accumulator items such as PGR1, EXEN, EX17, EX19 or EX21. Order matters: vacation pay (20, 20A)
' must be computed before the proportional vacation premium, which reads their totals. Errors are
' caught in each function and shown in a message box, leaving whatever was already written.
Imports LORVAVEX.ESPIRIT.CALCULO.LN
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_PRINCIPAL
Imports LORVAVEX.ESPIRIT.CALCULO.CAPTURAS
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_PRINCIPAL


#Region "Formulas"

Partial Public Class CLS_WELDETEC : Implements I_FORMULARIO

#Region "PERCEPCIONES"
    ''' <summary>
    ''' The functions declare no return type and never return a value; their only result is what
    ''' they write into mCONCEPTOS.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Genera formula del concepto : p_14_RETROACTIVO_
        'Clave:14                    
        'Nombre:RETROACTIVO          
        Try
            With mCONCEPTOS
                Dim Cap1 As Double = 0
                Dim Cap2 As Double = 0


                ' A zero capture leaves the local at 0 either way, so Cap1 and Cap2 are in effect
                ' copied directly.
                If .Item("14").Cap1 <> 0 Then
                    Cap1 = .Item("14").Cap1
                End If

                If .Item("14").Cap2 <> 0 Then
                    Cap2 = .Item("14").Cap2
                End If

                ' Cap1 is the taxable part and Cap2 the exempt part. With Cap1 = 500 and Cap2 =
                ' 200, the Total is 700, PGR1 gains 500 and EXEN gains 200.
                .Item("14").Total = Cap1 + Cap2
                .Item("PGR1").Total = .Item("PGR1").Total + Cap1

                .Item("EXEN").Total = .Item("EXEN").Total + Cap2
                .Item("14").Exento = Cap2
                .Item("14").Gravado = Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Double shifts are priced at twice the daily salary per captured unit. With Cap1 = 3 and
    ''' SueldoDiario = 400, the Total is 3 × 800 = 2400.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'LOS TURNOS DOBLES se capturaran en cantidad y el IMPORTE sera grabado sobre la formula

                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        ' When captured with no quantity, Cap2 is taken as a ready-made amount.
                        .Item("15").Total = .Item("15").Cap2
                    End If
                Else
                    ' When not captured, the same quantity formula runs, so a zero Cap1 gives a
                    ' Total of 0.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Total

                ' The whole amount is taxable and is also added in full to PGR1 above.
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' The first nonzero capture among Cap1, Cap2 and Cap3 becomes the Total. If all three are
    ''' zero, Total keeps its prior value, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                Else
                    If .Item("16").Cap2 <> 0 Then
                        .Item("16").Total = .Item("16").Cap2
                    Else
                        If .Item("16").Cap3 <> 0 Then
                            .Item("16").Total = .Item("16").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16").Total

                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry sets the Total (Total = Cap1) and adds to PGR1. Otherwise the existing
    ''' Total is split but not added to PGR1 again.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim PeriodoActual As CLS_PERIODO = mPERIODO
                With mCONCEPTOS
                    ' The daily minimum wage sets the exempt cap below.
                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, PeriodoActual)

                    If .Item("17B").Capturado = True Then

                        .Item("17B").Total = .Item("17B").Cap1
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("17B").Total
                    End If

                    .Item("17B").Exento = 0
                    .Item("17B").Gravado = 0

                    ' Half of the total is exempt, capped at 5 minimum wages when Cap1 is below 2
                    ' and at 10 otherwise. With SalMin = 250, Total = Cap1 = 3000: half is 1500,
                    ' the cap is 2500, so 1500 is exempt and 1500 taxable.
                    If .Item("17B").Total <> 0 Then
                        If .Item("17B").Cap1 < 2 Then
                            If .Item("17B").Total / 2 > (SalMin * 5) Then
                                .Item("17B").Exento = (SalMin * 5)
                            Else
                                .Item("17B").Exento = .Item("17B").Total / 2
                            End If
                        Else
                            If .Item("17B").Total / 2 > (SalMin * 10) Then
                                .Item("17B").Exento = (SalMin * 10)
                            Else
                                .Item("17B").Exento = (.Item("17B").Total / 2)
                            End If
                        End If

                        ' Only the exempt part is accumulated, in EX17 rather than EXEN.
                        .Item("EX17").Total = .Item("EX17").Total + .Item("17B").Exento
                        .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                    End If

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is always overwritten with the count from Get_No_Primas_ before any test, so a captured
    ''' Cap1 does not survive. A nonzero Cap2 takes priority over that count. Unlike most functions
    ''' here, nothing is added to PGR1, and EX19 is assigned rather than accumulated.
    ''' </summary>
    Public Overridable Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Genera formula del concepto : p_19_PRIMA_DOMINICAL_
        'Clave:19                    
        'Nombre:PRIMA DOMINICAL      
        Try
            With mTRABAJADOR
                Dim PeriodoActual As CLS_PERIODO = mPERIODO
                With mCONCEPTOS
                    Dim No_Prima As Double = 0
                    No_Prima = Get_No_Primas_(mTRABAJADOR.Clave)
                    .Item("19").Cap1 = No_Prima

                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        If .Item("19").Cap2 <> 0 Then
                            'Prima = Domingos Laborados * Sueldo Diario * PD

                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, PeriodoActual)
                            If .Item("19").Total > (SalMin * .Item("19").Cap2) Then
                                .Item("EX19").Total = (SalMin * .Item("19").Cap2)
                                .Item("19").Exento = (SalMin * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = (.Item("19").Total)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            ' If Cap2 is zero, Capturado is true and the fetched count is also
                            ' zero, neither branch runs and item 19 is left untouched.
                            If .Item("19").Cap1 <> 0 Then
                                ' Each exclusion list is matched as ",key," inside the parameter
                                ' text, so a list must begin and end with a comma for its first
                                ' and last keys to match. InStr returns a position, and any
                                ' nonzero position counts as true.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then GoTo Fin
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then GoTo Fin
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then GoTo Fin

                                ' Workers whose rest day is Sunday get no premium. Like the list
                                ' matches, this jumps to Fin and skips every assignment below.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then GoTo Fin

                                ' With Cap1 = 2, SueldoDiario = 400 and PrimaDominical = 0.25, the
                                ' Total is 200. The cap is 250 × 2 = 500 with SalMin = 250, so the
                                ' full 200 is exempt.
                                .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                                Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, PeriodoActual)
                                If .Item("19").Total > (SalMin * .Item("19").Cap1) Then
                                    ' A negative Total in this branch is recorded wholly as exempt
                                    ' instead of being capped.
                                    If .Item("19").Total < 0 Then
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = (.Item("19").Total)
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = (SalMin * .Item("19").Cap1)
                                        .Item("19").Exento = (SalMin * .Item("19").Cap1)
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = (.Item("19").Total)
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
' Target of the exclusion jumps; normal completion also falls through here.
Fin:
    End Function
    ''' <summary>
    ''' Priority order: Cap1 days × salary, then Cap2 amount, then Cap3 amount, then the DVAC total
    ''' in days × salary when positive. If none applies, Total keeps its prior value.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Genera formula del concepto : p_20_VACACIONES_
        'Clave:20                    
        'Nombre:VACACIONES           
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    'Modificador de las vacaciones
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = (.Item("20").Cap1 * mTRABAJADOR.SueldoDiario)
                        ' The captured day count is copied into DVAC.Cap1 so the DVAC item
                        ' reflects the days paid.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    Else
                        If .Item("20").Cap2 <> 0 Then
                            .Item("20").Total = .Item("20").Cap2
                        Else
                            If .Item("20").Cap3 <> 0 Then
                                .Item("20").Total = .Item("20").Cap3
                            Else
                                If .Item("DVAC").Total > 0 Then
                                    .Item("20").Total = (mTRABAJADOR.SueldoDiario * .Item("DVAC").Total)
                                End If
                            End If
                        End If
                    End If
                    ' Vacation pay is fully taxable. Its Total is later read by the proportional
                    ' vacation premium.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20").Total

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured entry prices Cap1 days. It also copies Cap1 into DVAC.Cap1, zero included, and a
    ''' zero Cap1 forces the Total to 0.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Modificador de las vacaciones
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = (.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario)
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' When not captured, the DVAC total (in days) is priced with no sign check,
                    ' unlike the positive test in p_20_VACACIONES_.
                    .Item("20A").Total = (mTRABAJADOR.SueldoDiario * .Item("DVAC").Total)
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total

                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses the premium method from the TipoPrimaVacacional parameter: "P" is proportional and
    ''' "A" is anniversary. Any other value computes nothing.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'Genera formula del concepto : p_21_PRIMA_VACACIONAL_
        'Clave:21                    
        'Nombre:PRIMA VACACIONAL     
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim PeriodoActual As CLS_PERIODO = mPERIODO
                    With mCONCEPTOSANUALES
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' The exempt limit is 15 daily minimum wages. It is reduced by the EX21 exemption already
    ''' accumulated in the year when the annual collection is supplied.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'Genera formula del concepto : p_21_PRIMA_VACACIONAL_
        'Clave:21                    
        'Nombre:PRIMA VACACIONAL     
        Try
            With mCONCEPTOS
                Dim PeriodoActual As CLS_PERIODO = mPERIODO

                Dim LimiteExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("21").Capturado = True Then
                    'MODIFICADOR DE LA PRIMA VACACIONAL
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap1 is a day count paid at a fixed 25% premium. With Cap1 = 12 and
                        ' SueldoDiario = 400, the Total is 1200.
                        .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * 0.25
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = (.Item("21").Cap2)
                        Else
                            If .Item("21").Cap3 <> 0 Then
                                ' Cap3 is a percentage applied to vacation pay (20 + 20A totals).
                                ' Both must already be computed for this period.
                                .Item("21").Total = ((.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100))
                            Else
                                .Item("21").Total = 0
                            End If
                        End If
                    End If
                Else
                    ' When not captured, the default premium is 25% of vacation pay.
                    .Item("21").Total = ((.Item("20").Total + .Item("20A").Total) * 0.25)
                End If

                'LIMITE EXENTO
                Dim LimiteExentoDisp As Double
                If Not mCONCEPTOSANUALES Is Nothing Then
                    With mCONCEPTOSANUALES.Item("EX21")
                        ' The first period of the year starts with the full limit. Later periods
                        ' subtract the annual EX21 accumulation; text equality of the two numbers
                        ' marks the limit as exhausted.
                        If mPERIODO.IsAnioInicio = True Then
                            LimiteExentoDisp = LimiteExento
                        Else
                            If LimiteExento.ToString() = .AcumuladoAnual.ToString() Then
                                LimiteExentoDisp = 0
                            Else
                                ' With SalMin = 250 the limit is 3750. After 3000 accumulated, 750
                                ' remains, so a Total of 1000 splits into 750 exempt and 250
                                ' taxable.
                                LimiteExentoDisp = LimiteExento - .AcumuladoAnual
                            End If
                        End If
                    End With
                    ' Accumulations beyond the limit leave nothing available rather than a
                    ' negative amount.
                    If LimiteExentoDisp < 0 Then
                        LimiteExentoDisp = 0
                    End If

                    If LimiteExentoDisp > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If LimiteExentoDisp > 0 Then
                            .Item("EX21").Total = LimiteExentoDisp
                            .Item("21").Exento = LimiteExentoDisp
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            ' With no limit left, 0.01 is recorded as exempt and the rest of the
                            ' total stays taxable, never below 0.
                            .Item("EX21").Total = 0.01
                            .Item("21").Exento = 0.01
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            If .Item("21").Gravado < 0 Then .Item("21").Gravado = 0
                        End If
                    End If
                Else
                    ' Without annual data, the limit is applied to this period alone.
                    If .Item("21").Total > LimiteExento Then
                        .Item("EX21").Total = LimiteExento
                        .Item("21").Exento = LimiteExento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' Only the exempt part goes into EXEN; the taxable part of concept 21 is not added
                ' to PGR1 here.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays the vacation premium only in the period whose window contains the hire anniversary.
    ''' Days and percentage come from the integration table by seniority.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'Genera formula del concepto : p_21_PRIMA_VACACIONAL_
        'Clave:21                    
        'Nombre:PRIMA VACACIONAL     
        Try
            With mCONCEPTOS
                Dim PeriodoActual As CLS_PERIODO = mPERIODO
                Dim VACACIONES As Integer = 0
                Dim PVACACIONALES As Integer = 0
                Dim TIENE As Boolean = False
                Dim DD As String
                Dim DESDE As Date
                Dim HASTA As Date
                Dim AA As Double
                Dim LimiteExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' A FechaIngreso equal to the default date falls back to FechaAlta.
                Dim FECHAINGRESO As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                ' A 29 February hire date is moved back one day in a non-leap exercise, so the
                ' anniversary text built next names a real date.
                If Not mPERIODO.IsBisiesto = True And FECHAINGRESO.Day.ToString = "29" And FECHAINGRESO.Month.ToString = "2" Then
                    FECHAINGRESO = FECHAINGRESO.AddDays(-1)
                End If
                ' DD is the anniversary in this exercise as day/month/year text. It is compared
                ' with Date values through implicit conversion, so it depends on that text order
                ' being read correctly.
                DD = FECHAINGRESO.Day.ToString & "/" & FECHAINGRESO.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                ' With "PA" the window is the period itself and always qualifies. With "IM" or
                ' "FM" the window is the whole accumulation month, and it qualifies only in the
                ' month's first or last period respectively.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    DESDE = mPERIODO.FechaInicial
                    HASTA = mPERIODO.FechaFinal
                    TIENE = True
                End If
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    DESDE = "1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    HASTA = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then TIENE = True
                    If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then TIENE = True
                End If
                ' The worker's own vacation days and premium percentage are the defaults when no
                ' table row matches.
                VACACIONES = mTRABAJADOR.f_vaca
                PVACACIONALES = mTRABAJADOR.f_pvaca
                ' Requires a qualifying window, a hire date before the window start, and the
                ' anniversary falling within the window.
                If TIENE = True And FECHAINGRESO < DESDE And DESDE <= DD And HASTA >= DD Then
                    ' Seniority is the whole years from hire to two months before the period
                    ' start, plus one. For example, 2123 days / 365 = 5.8, which truncates to 5,
                    ' so the lookup uses seniority 6.
                    AA = DateDiff(DateInterval.Day, FECHAINGRESO, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    AA = Decimal.Truncate(AA)
                    AA = AA + 1
                    ' Single quotes in the worker type are doubled so the DataTable filter
                    ' expression stays well-formed.
                    Dim RR() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & AA & "'")
                    If RR.Length > 0 Then
                        VACACIONES = RR(0)("dias_vacaciones")
                        PVACACIONALES = RR(0)("porcentaje_prima")
                    End If

                    ' With 12 days, salary 400 and a 25 percent premium, the Total is 12 × 400 ×
                    ' 0.25 = 1200.
                    .Item("21").Total = VACACIONES * mTRABAJADOR.SueldoDiario * (PVACACIONALES / 100)

                    Dim LimiteExentoDisp As Double
                    ' The exempt split mirrors the proportional method. Here, though, the taxable
                    ' part left after the 0.01 exemption is not clamped at zero.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        With mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio = True Then
                                LimiteExentoDisp = LimiteExento
                            Else
                                If LimiteExento.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                    LimiteExentoDisp = 0
                                Else
                                    LimiteExentoDisp = LimiteExento - .AcumuladoAnual
                                End If
                            End If
                        End With
                        If LimiteExentoDisp < 0 Then
                            LimiteExentoDisp = 0
                        End If

                        If LimiteExentoDisp > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            If LimiteExentoDisp > 0 Then
                                .Item("EX21").Total = LimiteExentoDisp
                                .Item("21").Exento = LimiteExentoDisp
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                If LimiteExentoDisp = 0 Then
                                    .Item("EX21").Total = 0.01
                                    .Item("21").Exento = 0.01
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        End If
                    Else
                        If .Item("21").Total > LimiteExento Then
                            .Item("EX21").Total = LimiteExento
                            .Item("21").Exento = LimiteExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If

                ' This runs even when no premium was paid this period, so any EX21 total already
                ' present is still added to EXEN.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured entry with both Cap1 (days) and Cap2 (percentage) priced gives days × salary ×
    ''' Cap2/100. Otherwise a nonzero Cap3 is used as the amount. Failing both, Total keeps its
    ''' prior value.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim PeriodoActual As CLS_PERIODO = mPERIODO
                    If .Item("21A").Capturado = True Then
                        If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                            .Item("21A").Total = (.Item("21A").Cap1 * mTRABAJADOR.SueldoDiario) * (.Item("21A").Cap2 / 100)
                        Else
                            If .Item("21A").Cap3 <> 0 Then
                                .Item("21A").Total = .Item("21A").Cap3
                            End If
                        End If
                    End If
                    ' This premium is fully taxable and adds to PGR1, unlike concept 21, whose
                    ' amount goes only to exempt accounting.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("21A").Total

                    .Item("21A").Exento = 0
                    .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same first-nonzero capture rule as p_16_COMPENSACIONES_. An all-zero capture leaves the
    ''' prior Total, which is still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Genera formula del concepto : p_22_PREMIOxPRODUCTIVIDAD_
        'Clave:22                    
        'Nombre:PREMIOxPRODUCTIVIDAD 
        Try
            With mCONCEPTOS

                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    If .Item("22").Cap2 <> 0 Then
                        .Item("22").Total = .Item("22").Cap2
                    Else
                        If .Item("22").Cap3 <> 0 Then
                            .Item("22").Total = .Item("22").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("22").Total

                .Item("22").Exento = 0
                ' The full amount is taxable.
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same first-nonzero capture rule and fully taxable split as the productivity bonus above.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                Else
                    If .Item("23").Cap2 <> 0 Then
                        .Item("23").Total = .Item("23").Cap2
                    Else
                        If .Item("23").Cap3 <> 0 Then
                            .Item("23").Total = .Item("23").Cap3
                        End If
                    End If
                End If
                ' The Total is added to PGR1 whether it was set here or left from before.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try

    End Function
#End Region

End Class
#End Region
