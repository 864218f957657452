' Computes vacation pay, vacation premium and several other payroll concepts for one worker in one
' period, by reading and writing entries of a shared concept collection keyed by code strings.
' Each method uses the capture fields (Capturado, Cap1 to Cap3) to choose between a captured value
' and a formula on SueldoDiario, then sets Total, Exento and Gravado, and most add into the
' running totals "PGR1" or "EXEN". p_21_PRIMA_VACACIONAL_ dispatches to the proportional,
' anniversary or captured premium by company key and gPARAMS02.TipoPrimaVacacional. The
' proportional premium reads "20" and "20A", so those must be computed first. Exceptions are shown
' in a message box and not rethrown, so the collection keeps whatever was written before the
' failure.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_IXNOMEX_CV : Implements I_FORMULARIO

#Region "VACACIONES"

    ''' <summary>
    ''' When "20" is captured, Cap1 is a day count: Total = Cap1 × SueldoDiario. For example, 6 days
    ''' at 400 gives 2400. A zero Cap1 makes Cap2 the amount itself. When not captured, the days
    ''' come from "DVAC".Total instead and are copied back into Cap1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Writes the captured day count into "DVAC" so that later concepts
                            ' reading "DVAC" see the same days that were paid here.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If

                    Else
                        ' With no capture and "DVAC".Total at zero or below, "20".Total keeps the
                        ' value it already held, and that value is still added to "PGR1" below.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' "PGR1" is a running sum fed by several methods here, so each call adds to it
                    ' rather than replacing it.
                    .Item("PGR1").Total += .Item("20").Total

                    ' Vacation pay has no exempt portion in this method, so Gravado always equals
                    ' Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Accrues vacation pay per paid day. The vacation days for the worker's type and seniority,
    ''' divided by 365, give a daily factor. That factor is multiplied by the days in "DNOM" plus
    ''' "DPEND", plus an optional extra day, and by SueldoDiario. For example, 12 days gives 12/365
    ''' ≈ 0.03288, and 15 days at 500 gives about 246.58. The factor is also stored in "21" and that
    ''' concept is marked as captured.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim dataDIAS() As DataRow
            Dim mANTIGUEDAD As Integer
            ' Days in the month where the period starts; only a 31-day month qualifies for the
            ' extra day below.
            Dim _DiasMes As Integer = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
            Dim mBonoQuodiem As Integer = 0

            ' The extra day is granted only when all five conditions hold together. VB And
            ' evaluates every operand, not just until the first false one.
            If _DiasMes = 31 _
                And Mid(mPERIODO.Categoria, 1, 1) = "Q" _
                And mPERIODO.IsMesFin _
                And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
                And gPARAMS02.PagoConfianza Then
                mBonoQuodiem = 1
            End If

            With mCONCEPTOS

                ' Completed years of service plus one. Someone hired in December gets 0 + 1 = 1 in
                ' a period ending the next January.
                mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Single quotes in the worker type are doubled so the filter string stays a valid
                ' literal. The seniority is compared as text, and only the first matching row is
                ' used.
                dataDIAS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                Dim mVACA As Integer = 0
                Dim mPV As Double = 0
                Dim mP_1 As Double = 0
                ' With no matching table row, the factor stays 0, so "20A".Total becomes 0. "21"
                ' is still marked captured with Cap1 = 0.
                If dataDIAS.Length > 0 Then
                    mVACA = dataDIAS(0)("dias_vacaciones")
                    mPV = dataDIAS(0)("porcentaje_prima")
                    mP_1 = mVACA / 365
                End If

                ' Because "21" is now flagged as captured, a later p_21_PRIMA_VACACIONAL_ takes
                ' its captured branch. That branch computes Cap1 × SueldoDiario × f_pvaca/100 from
                ' this factor: 0.03288 × 500 × 25% ≈ 4.11.
                mCONCEPTOS.Item("21").Cap1 = mP_1
                mCONCEPTOS.Item("21").Capturado = True
                .Item("20A").Cap1 = mP_1
                .Item("20A").Total = mP_1 * (.Item("DNOM").Total + .Item("DPEND").Total + mBonoQuodiem) * mTRABAJADOR.SueldoDiario
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function
#End Region
#Region "AGUINALDO"

    ''' <summary>
    ''' Vacation premium entry point. A captured premium is computed here: Cap1 is days ×
    ''' SueldoDiario × f_pvaca percent, or Cap2 is a direct amount, or the premium is 0. Otherwise
    ''' the work goes to one of the three variants below. The exempt cap is 15 daily UMA or 15 daily
    ''' minimum wages, reduced by the "EX21" already accumulated this year. For example, a UMA of
    ''' 100 gives a cap of 1500, and 600 accumulated leaves 900.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim _PrimaVacExento As Double

            With mCONCEPTOS

                ' IIf evaluates both products and returns an Object, which is converted to Double
                ' on assignment.
                _PrimaVacExento = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If


                    ' In the first period of the year, or with no annual collection, the full
                    ' 15-day cap applies.
                    If Not mCONCEPTOSANUALES Is Nothing AndAlso Not mPERIODO.IsAnioInicio Then
                        _PrimaVacExento = Math.Max(_PrimaVacExento - mCONCEPTOSANUALES.Item("EX21").AcumuladoAnual, 0)
                    End If
                    .Item("EX21").Total = 0
                    ' A zero premium leaves Exento and Gravado of "21" as they were; only "EX21"
                    ' is reset to 0.
                    If .Item("21").Total <> 0 Then
                        ' A premium below the cap is fully exempt: 800 against 900 gives Exento
                        ' 800 and Gravado 0. Otherwise only the cap is exempt: 1200 against 900
                        ' gives Exento 900 and Gravado 300.
                        If _PrimaVacExento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total - _PrimaVacExento)
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = _PrimaVacExento
                            .Item("21").Exento = _PrimaVacExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                Else


                    ' Company "003" runs the anniversary variant only for CategoriaFactor "C"; its
                    ' other categories get no premium from this branch. Other companies go by
                    ' TipoPrimaVacacional, and any value other than "P", "A" or "C" leaves "21"
                    ' untouched.
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim <> "003" Then

                        Select Case gPARAMS02.TipoPrimaVacacional
                            Case "P"
                                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Case "A"
                                Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Case "C"
                                Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End Select

                    End If

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Without a capture, the premium is (Total of "20" + Total of "20A") × f_pvaca/100. For
    ''' example, (2400 + 246.58) × 25% ≈ 661.65. Cap1 records the combined day counts of both
    ''' concepts. A captured Cap3 is read as a percentage of that same base.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim oc_ex21 As CLS_CONCEPTO
            Dim _PrimaVacExento As Double
            Dim _PrimaVacProporcional As Double

            With mCONCEPTOS

                _PrimaVacExento = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If

                Else
                    'TOTAL PRIMA VACACIONAL
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' Remaining yearly exemption: the full cap in the first period of the year,
                ' otherwise the cap minus accumulated "EX21", floored at zero.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    oc_ex21 = mCONCEPTOSANUALES.Item("EX21")

                    If mPERIODO.IsAnioInicio Then
                        _PrimaVacProporcional = _PrimaVacExento
                    Else

                        ' The two values are compared by their text forms; equal text gives zero,
                        ' the same result the subtraction would give for equal values.
                        If _PrimaVacExento.ToString = oc_ex21.AcumuladoAnual.ToString Then
                            _PrimaVacProporcional = 0
                        Else
                            _PrimaVacProporcional = _PrimaVacExento - oc_ex21.AcumuladoAnual
                        End If

                    End If

                    If _PrimaVacProporcional < 0 Then _PrimaVacProporcional = 0
                    ' Three outcomes: a cap above the premium exempts all of it, a positive cap
                    ' exempts exactly that much, and a zero cap exempts nothing.
                    If _PrimaVacProporcional > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    ElseIf _PrimaVacProporcional > 0 Then
                        .Item("EX21").Total = _PrimaVacProporcional
                        .Item("21").Exento = _PrimaVacProporcional
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    End If
                Else

                    ' The fully exempt branch also requires a non-negative Total; a negative Total
                    ' falls to the Else branch.
                    If (_PrimaVacExento > .Item("21").Total) And (.Item("21").Total >= 0) Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - _PrimaVacExento)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = _PrimaVacExento
                        .Item("21").Exento = _PrimaVacExento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If

                ' "EXEN" collects the exempt premium on every path through this method.
                .Item("EXEN").Total += .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays the premium only when the worker's anniversary in the fiscal year falls inside the
    ''' window chosen by Frecuencia_PrimaVac. The amount is f_vaca days × SueldoDiario ×
    ''' f_pvaca/100. Company "003" with CategoriaFactor "S" is handed to the proportional variant
    ''' instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim oc_ex21 As CLS_CONCEPTO
            Dim mANT As Integer = 0
            Dim mANT2 As Double
            Dim mPTOT1 As Integer = 0
            Dim mEX21 As Double = 0
            Dim _Fecha_Ingreso As Date

            'Agregado para anexar los valores de fecha inicial y fecha final en la determinacion de la formula.
            Dim _FECHA_INI As Date
            Dim _FECHA_FIN As Date
            'Agregado el 17/08/2011
            Dim _PrimaVacExento As Double
            Dim _strFechaAC As Date

            Dim lb_PrimaVacAniv As Boolean = False


            With mCONCEPTOS

                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then

                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                Else
                    'agregado el 17/11/2011
                    _PrimaVacExento = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    ' FechaIngreso equal to Date.MinValue is treated as unset, and FechaAlta is
                    ' used instead.
                    _Fecha_Ingreso = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)


                    ' A hire date of day 29 of month 2 is moved back one day in a non-leap period,
                    ' so that building the anniversary date below does not throw.
                    If Not mPERIODO.IsBisiesto Then
                        If _Fecha_Ingreso.Day.ToString = "29" And _Fecha_Ingreso.Month.ToString = "2" Then
                            _Fecha_Ingreso = _Fecha_Ingreso.AddDays(-1)
                        End If
                    End If

                    ' Anniversary in this fiscal year. The window checks below compare dates
                    ' against it.
                    _strFechaAC = New Date(mPERIODO.Ejercicio, _Fecha_Ingreso.Month, _Fecha_Ingreso.Day)

                    ' With "PA" the window is the period itself and it is always eligible. With
                    ' "IM" or "FM" the window is the whole accumulation month, eligible only in
                    ' the month's first ("IM") or last ("FM") period. For example, an anniversary
                    ' on day 10 of month 3 with "FM" and MesAcumula 3 is paid in the period
                    ' flagged IsMesFin. Any other setting pays nothing.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        _FECHA_INI = mPERIODO.FechaInicial
                        _FECHA_FIN = mPERIODO.FechaFinal
                        lb_PrimaVacAniv = True
                    End If
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        _FECHA_INI = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, 1)
                        _FECHA_FIN = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, mPERIODO.Dias_Mes)
                        If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                            lb_PrimaVacAniv = True
                        End If
                        If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            lb_PrimaVacAniv = True
                        End If
                    End If


                    ' f_vaca is used as the number of premium days and f_pvaca as the percentage.
                    mANT = mTRABAJADOR.f_vaca
                    mPTOT1 = mTRABAJADOR.f_pvaca

                    ' The hire date must be before the window start, so a worker whose hire date
                    ' lies inside the window is not paid in that window.
                    If lb_PrimaVacAniv And _Fecha_Ingreso < _FECHA_INI And _FECHA_INI <= _strFechaAC And _FECHA_FIN >= _strFechaAC Then
                        mANT2 = DateDiff(DateInterval.Day, _Fecha_Ingreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                        mANT2 = Fix(mANT2)
                        mANT2 += 1

                        .Item("21").Total = mANT * mTRABAJADOR.SueldoDiario * (mPTOT1 / 100)
                        .Item("21").Cap1 = mANT

                        'agregado 23/03/2012
                        If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                            ' For company "009", Cap3 keeps the premium's daily share over 365
                            ' days, and Total is rebuilt from that share times lDias.
                            .Item("21").Cap3 = .Item("21").Total / 365
                            Dim lDias As Integer = Math.Min(365, DateDiff(DateInterval.Day, New Date(2014, 1, 16), _strFechaAC)) And (mPERIODO.FechaFinal >= _strFechaAC)
                            .Item("21").Total = .Item("21").Cap3 * lDias
                        End If

                        ' Same exemption rule as the proportional variant, with trimmed text forms
                        ' compared for equality.
                        If Not mCONCEPTOSANUALES Is Nothing Then

                            oc_ex21 = mCONCEPTOSANUALES.Item("EX21")

                            If mPERIODO.IsAnioInicio Then
                                mEX21 = _PrimaVacExento
                            Else
                                If _PrimaVacExento.ToString.Trim = oc_ex21.AcumuladoAnual.ToString.Trim Then
                                    mEX21 = 0
                                Else
                                    mEX21 = _PrimaVacExento - oc_ex21.AcumuladoAnual
                                End If
                            End If

                            If mEX21 < 0 Then
                                mEX21 = 0
                            End If

                            ' After the clamp above, mEX21 is never negative, so these three
                            ' branches cover every case.
                            If mEX21 > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            ElseIf mEX21 > 0 Then
                                .Item("EX21").Total = mEX21
                                .Item("21").Exento = mEX21
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            ElseIf mEX21 = 0 Then
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            End If

                        Else

                            ' Without annual data the full 15-day cap is compared against the
                            ' premium directly.
                            If (_PrimaVacExento > .Item("21").Total) And (.Item("21").Total >= 0) Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - _PrimaVacExento)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = _PrimaVacExento
                                .Item("21").Exento = _PrimaVacExento
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        End If

                    End If

                    ' This runs whether or not the window check passed; when it did not,
                    ' "EX21".Total is added as it already stood.
                    .Item("EXEN").Total += .Item("EX21").Total


                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' With Cap1 captured, Cap2 is overwritten with f_pvaca and the premium is Cap1 × SueldoDiario
    ''' × Cap2/100. Otherwise Cap3 is the amount. Without a capture, Total is kept as is, but the
    ''' exemption split still runs on it.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim oc_ex21 As CLS_CONCEPTO
            Dim _PrimaVacExento As Double
            'Agregado el 17-08-2011

            With mCONCEPTOS
                _PrimaVacExento = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                Dim _PrimaVacProporcional As Double

                If Not mCONCEPTOSANUALES Is Nothing Then
                    oc_ex21 = mCONCEPTOSANUALES.Item("EX21")

                    If mPERIODO.IsAnioInicio Then
                        _PrimaVacProporcional = _PrimaVacExento
                    Else
                        ' Unlike the other variants, there is no text equality check; the plain
                        ' difference is used and then floored at zero.
                        _PrimaVacProporcional = _PrimaVacExento - oc_ex21.AcumuladoAnual
                    End If

                    If _PrimaVacProporcional < 0 Then _PrimaVacProporcional = 0
                    ' A cap above the premium exempts all of it, a positive cap exempts that
                    ' amount, and zero exempts nothing.
                    If _PrimaVacProporcional > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If _PrimaVacProporcional > 0 Then
                            .Item("EX21").Total = _PrimaVacProporcional
                            .Item("21").Exento = _PrimaVacProporcional
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If


                Else

                    If (_PrimaVacExento > .Item("21").Total) And (.Item("21").Total >= 0) Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - _PrimaVacExento)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = _PrimaVacExento
                        .Item("21").Exento = _PrimaVacExento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' The exempt amount from either branch is added to the running "EXEN" total.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' A captured Cap1 is taken as the amount from the previous fiscal year. It is fully taxable
    ''' and is added to "PGR1".
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If

                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try

    End Function
#End Region
#Region "OTROS CONCEPTOS"

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3, whether or not Capturado is set. If all
    ''' three are zero, Total keeps its previous value.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                .Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets the amount; the whole amount is taxable and is added to "PGR1".
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("23").Capturado Then
                    .Item("23").Total = .Item("23").Cap1
                End If

                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' The captured amount is stored negated, so Cap1 = 150 gives Total and Gravado of -150. Unlike
    ''' the neighbouring concepts, nothing is added to "PGR1" here.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If

                .Item("24").Exento = 0

                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same selection rule as concept "22": the first non-zero capture field wins, and all zeros
    ''' leave Total unchanged.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If

                .Item("PGR1").Total += .Item("25").Total

                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Prorates a captured monthly amount by worked days: "DVIG" + "DVAC" + "SEPD" + "DPEND", minus
    ''' "DIASF" + "DIASP" + "DIASS". The divisor is 30 for company "008", 15 for CategoriaFactor
    ''' "C", and otherwise the days in the starting month. For example, 3000 over 15 days in a
    ''' 31-day month gives ≈ 1451.61, while company "008" gives 1500 and category "C" gives 3000.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim _DiasMes As Integer = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                Dim _Dias As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                _Dias = _Dias - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)

                If .Item("27").Capturado Then
                    If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30) * _Dias
                    Else


                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = (.Item("27").Cap1 / 15) * _Dias
                        Else
                            .Item("27").Total = (.Item("27").Cap1 / _DiasMes) * _Dias
                        End If

                    End If
                End If

                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
