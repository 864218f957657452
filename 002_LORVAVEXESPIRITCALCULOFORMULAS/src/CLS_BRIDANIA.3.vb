' Prices one worker's payroll perception concepts for one period by writing Total, Exento and
' Gravado onto CLS_CONCEPTO entries looked up by code in mCONCEPTOS, reading rates and switches
' from gPARAMS02. Concept 21 goes through one dispatcher that picks a proportional, anniversary or
' captured routine. Those routines and concept 30 split amounts into exempt and taxed parts
' against an annual ceiling, using year-to-date accumulations from a second collection, and post
' the exempt part to EX21 or EX30. Several routines read concepts that must already be calculated,
' such as 20 and 20A for the proportional premium and DNOM, DVIG, DAUS and DPEND for concepts 40
' and 41. Some also add into the shared totals EXEN and PGR1. Every routine reports failures in a
' message box and does not rethrow, so results flow only through the modified concepts.
Option Strict Off
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Entry point for concept 21. A captured concept is priced here directly. Otherwise
    ''' gPARAMS02.TipoPrimaVacacional picks the proportional (P), anniversary (A) or captured (C)
    ''' routine, and any other value leaves the total as it was. The captured path here sets only
    ''' Total, so Exento, Gravado and EX21 are not touched on it.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Salario Minimo de la zona geografica
                Dim vSalarioVig As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
                'Verifico si el Concepto es Capturado o Automatico
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap1 is read as a day count: 6 days at SueldoDiario 200 with f_pvaca 25
                        ' gives 6 × 200 × 0.25 = 300.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        'Si el dato capturado es el porcentaje de prima
                    ElseIf .Item("21").Cap2 <> 0 Then
                        ' Cap2 is taken as the finished amount, with no scaling by salary or
                        ' percentage.
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        ' A captured concept with all inputs zero yields no premium, rather than
                        ' keeping a prior total.
                        .Item("21").Total = 0
                    End If
                Else
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller continues with whatever concepts
            ' were already updated.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional variant: the premium follows the vacation pay already in concepts 20 and 20A,
    ''' so those must be calculated first. It then splits the total into exempt and taxed parts
    ''' against the annual ceiling. Unlike the anniversary and captured variants, it does not add
    ''' into EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS _
    )

        Try
            With mCONCEPTOS
                'Salario Minimo de la zona geografica
                Dim vSalarioVig As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
                'Verifico si el Concepto es Capturado o Automatico
                If .Item("21").Capturado Then
                    'Si el dato capturado es el monto de prima
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        'Si el dato capturado es el porcentaje de prima
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                        'Si el dato capturado es el porcentaje sobre las percepciones de vacaciones
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage of the vacation pay: 20 at 1000 plus 20A at 200
                        ' with Cap3 10 gives 120.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' Automatic case: 20 at 1000 plus 20A at 200 with f_pvaca 25 gives 300.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    ' Cap1 is overwritten with the combined day count of 20 and 20A, so the
                    ' premium line carries the days it was based on.
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                'Proceso Exento
                If Not mCONCEPTOSANUALES Is Nothing Then
                    'Almacenar Exento ultima vez 
                    Dim oConceptoExento As CLS_CONCEPTO = mCONCEPTOSANUALES("EX21")
                    ' The exempt remainder for this period is the ceiling (15 times what
                    ' GetSalarioMinimo_ returns, so 1500 when that is 100) less what EX21 has
                    ' accumulated in the year. This block is skipped when no annual collection is
                    ' passed, leaving Exento and Gravado as they were.
                    Dim vExentoPeriodo As Double
                    'Obtiene el Exento Consumo en el año 
                    If mPERIODO.IsAnioInicio Then
                        ' The first period of the year starts from the full ceiling and ignores
                        ' any prior accumulation.
                        vExentoPeriodo = vSalarioVig
                    ElseIf vSalarioVig.ToString = oConceptoExento.AcumuladoAnual.ToString Then
                        ' The comparison is on the text forms of both doubles, so a ceiling
                        ' exactly used up gives zero remaining.
                        vExentoPeriodo = 0
                    Else
                        vExentoPeriodo = vSalarioVig - oConceptoExento.AcumuladoAnual
                    End If
                    If vExentoPeriodo < 0 Then
                        ' An accumulation above the ceiling would give a negative remainder, so it
                        ' is clamped and Exento never goes below zero.
                        vExentoPeriodo = 0
                    End If 'Exento este periodo
                    ' With 300 remaining and a total of 500, Exento is 300 and Gravado is 200. A
                    ' total under the remainder is fully exempt. EX21 receives the same exempt
                    ' amount.
                    .Item("21").Exento = Math.Min(.Item("21").Total, vExentoPeriodo)
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    .Item("EX21").Total = .Item("21").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary variant: pays the premium only in the period whose pay window contains the
    ''' worker's hire anniversary in year Ejercicio, using f_vaca days and the f_pvaca percentage.
    ''' It then adds EX21 into EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS _
    )
        Try
            With mCONCEPTOS
                Dim vAnios As Integer = 0
                'Salario Minimo de la zona geografica
                Dim vSalarioVig As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)

                'Si FechaIngreso no tiene valor entonces se calcula con FechaAlta
                Dim vFechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                Dim vFechaAlta As Date 'Fecha del cumpleaños de ingreso del trabajador
                Dim idxAniversario As Double
                ' In a non-leap year a 29 February hire date becomes the 28th so the anniversary
                ' is a valid date; later comparisons then use the 28th too.
                If Not mPERIODO.IsBisiesto And vFechaIngreso.Day.ToString = "29" And vFechaIngreso.Month.ToString = "2" Then
                    vFechaIngreso = vFechaIngreso.AddDays(-1)
                End If
                ' The anniversary is built as a date from the period's year and the hire month
                ' and day, so it does not depend on the culture's date order.
                vFechaAlta = New Date(mPERIODO.Ejercicio, vFechaIngreso.Month, vFechaIngreso.Day)

                ' The window bounds and vPagoIncluido keep their defaults for any
                ' Frecuencia_PrimaVac other than PA, IM or FM, so nothing is paid in that case.
                Dim vFechaPeriodoIncio As Date
                Dim vFechaPeriodoFin As Date
                Dim vPagoIncluido As Boolean = False

                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    ' PA: the window is the period itself, and every period is eligible.
                    vFechaPeriodoIncio = CDate(mPERIODO.FechaInicial)
                    vFechaPeriodoFin = CDate(mPERIODO.FechaFinal)
                    vPagoIncluido = True
                End If
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ' IM and FM widen the window to the whole accumulation month, day 1 through
                    ' Dias_Mes. They pay only in the first (IM) or last (FM) period of that month,
                    ' so the anniversary is paid once whichever period of the month it falls in.
                    vFechaPeriodoIncio = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, 1)
                    vFechaPeriodoFin = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, mPERIODO.Dias_Mes)

                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        vPagoIncluido = True
                    End If
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        vPagoIncluido = True
                    End If
                End If

                vAnios = mTRABAJADOR.f_vaca
                Dim vPorcentaje As Integer = mTRABAJADOR.f_pvaca


                ' Example: hired on 10 March of an earlier year, with a window from 1 to 15 March.
                ' The hire precedes the window start and the anniversary lies inside it, so the
                ' premium pays. A worker hired during Ejercicio never qualifies, because the
                ' anniversary then equals the hire date and cannot be both after the hire and at
                ' or past the window start.
                If vPagoIncluido And vFechaIngreso < vFechaPeriodoIncio And vFechaPeriodoIncio <= vFechaAlta And vFechaPeriodoFin >= vFechaAlta Then

                    idxAniversario = DateDiff(DateInterval.Day, vFechaIngreso, CDate(mPERIODO.FechaInicial.AddMonths(-2))) / 365
                    idxAniversario = Convert.ToDouble(System.Decimal.Truncate(idxAniversario))
                    idxAniversario += 1

                    'Prima vacacional
                    .Item("21").Total = vAnios * mTRABAJADOR.SueldoDiario * (vPorcentaje / 100)
                    ' Cap1 records the f_vaca days that the amount was based on. Because / is
                    ' floating division, a vPorcentaje of 25 gives a factor of 0.25.
                    .Item("21").Cap1 = vAnios

                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then

                        .Item("21").Cap3 = .Item("21").Total / 365
                        Dim diferencia As Long = DateDiff(DateInterval.Day, New Date(2014, 1, 16), New Date(Date.Now.Year, vFechaIngreso.Month, vFechaIngreso.Day))
                        Dim VACACIONES_GRAVADO As Integer = diferencia And mPERIODO.FechaFinal >= New Date(Date.Now.Year, vFechaIngreso.Month, vFechaIngreso.Day)
                        .Item("21").Total = .Item("21").Cap3 * VACACIONES_GRAVADO
                    End If

                    'Proceso Exento
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        'Almacenar Exento ultima vez 
                        Dim oConceptoExento As CLS_CONCEPTO = mCONCEPTOSANUALES("EX21")
                        ' This is the same exempt remainder as in the proportional variant,
                        ' reached here only when the anniversary pays.
                        Dim vExentoPeriodo As Double
                        'Obtiene el Exento Consumo en el año 
                        If mPERIODO.IsAnioInicio Then
                            vExentoPeriodo = vSalarioVig
                        ElseIf vSalarioVig.ToString.Trim = oConceptoExento.AcumuladoAnual.ToString.Trim Then
                            vExentoPeriodo = 0
                        Else
                            vExentoPeriodo = vSalarioVig - oConceptoExento.AcumuladoAnual
                        End If
                        If vExentoPeriodo < 0 Then
                            vExentoPeriodo = 0
                        End If 'Exento este periodo
                        .Item("21").Exento = Math.Min(.Item("21").Total, vExentoPeriodo)
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        .Item("EX21").Total = .Item("21").Exento
                    End If

                End If
                ' This runs whether or not the anniversary fell in the window, so EXEN receives
                ' EX21's current total either way, and each call adds to it again.
                Dim concepto As CLS_CONCEPTO = .Item("EXEN")
                concepto.Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured variant: prices concept 21 only when it is marked captured or carries a Cap3
    ''' amount. Otherwise Total keeps its value, and the exempt split still runs on it. It then adds
    ''' EX21 into EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS _
    )

        Try
            With mCONCEPTOS
                'Salario Minimo de la zona geografica
                Dim vSalarioVig As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
                'Verifico si el Concepto es Capturado o Automatico
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    'Si se capturan los dias y el porcentaje de prima
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        ' With days and percentage both captured, 10 days at SueldoDiario 200 with
                        ' Cap2 25 gives 500.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        ' If either Cap1 or Cap2 is zero, Cap3 is the amount, so a captured
                        ' concept with only Cap1 set totals zero when Cap3 is zero.
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                'Proceso Exento
                If Not mCONCEPTOSANUALES Is Nothing Then
                    'Almacenar Exento ultima vez 
                    Dim oConceptoExento As CLS_CONCEPTO = mCONCEPTOSANUALES("EX21")
                    Dim vExentoPeriodo As Double
                    'Obtiene el Exento Consumo en el año 
                    If mPERIODO.IsAnioInicio Then
                        vExentoPeriodo = vSalarioVig
                    Else
                        ' There is no text-equality shortcut here. The remainder is the ceiling
                        ' less the year's EX21 accumulation, clamped at zero below.
                        vExentoPeriodo = vSalarioVig - oConceptoExento.AcumuladoAnual
                    End If
                    If vExentoPeriodo < 0 Then
                        vExentoPeriodo = 0
                    End If 'Exento este periodo
                    .Item("21").Exento = Math.Min(.Item("21").Total, vExentoPeriodo)
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    .Item("EX21").Total = .Item("21").Exento
                End If
                ' Adds this period's exempt premium into the EXEN running total.
                Dim concepto As CLS_CONCEPTO = .Item("EXEN")
                concepto.Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity premium, concept 22: the first nonzero of Cap1, Cap2 and Cap3 becomes the
    ''' total. When all three are zero, the previous total stays. The whole amount is taxed.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )

        Try
            With mCONCEPTOS
                'Verifica si el concepto es Capturado
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Other perceptions, concept 29: uses the same first-nonzero selection as concept 22. The
    ''' total is also added into PGR1, so each call grows PGR1 again.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )

        Try
            With mCONCEPTOS
                'Verifica si el concepto es Capturado
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                Dim concepto As CLS_CONCEPTO = .Item("PGR1")
                concepto.Total += .Item("29").Total
                ' No exemption applies, so Gravado equals Total.
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 30 is priced as Cap1 days times SueldoDiario in both the automatic and captured
    ''' cases. The captured case also accepts Cap2 as a direct amount, and gives zero when both are
    ''' empty. The function is Overridable, so a derived class may replace it.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Calculo para la Compañia 
                'Verifico si el Concepto es Capturado o Automatico
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                '1. Verifica el exento 'ANUAL'

                Dim vExento As Double = gPARAMS02.SalarioMinimoZona * 30

                ' The annual exempt ceiling is 30 times SalarioMinimoZona, less the EX30
                ' accumulated in the year from mANUALES, which must be supplied. With 100 and 2500
                ' accumulated, 500 remains.
                vExento -= mANUALES("EX30").AcumuladoAnual
                vExento = IIf(vExento < 0, 0, vExento)

                ' A used-up ceiling becomes 0.01, so Min still gives a one-cent exempt part on any
                ' positive total.
                If vExento = 0 Then
                    vExento = 0.01

                End If
                ' With 500 remaining and a total of 4000, Exento is 500 and Gravado is 3500. EX30
                ' mirrors the exempt part.
                .Item("30").Exento = Math.Min(.Item("30").Total, vExento)
                .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                .Item("EX30").Total = .Item("30").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 31: a captured entry takes the first nonzero of Cap1 to Cap3, or zero. An automatic
    ''' entry keeps whatever Total it already has. Exento and Gravado are not set here.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    'Verifico si el Concepto es Capturado o Automatico
                    If .Item("31").Capturado Then
                        If .Item("31").Cap1 <> 0 Then
                            .Item("31").Total = .Item("31").Cap1
                        ElseIf .Item("31").Cap2 <> 0 Then
                            .Item("31").Total = .Item("31").Cap2
                        ElseIf .Item("31").Cap3 <> 0 Then
                            .Item("31").Total = .Item("31").Cap3
                        Else
                            .Item("31").Total = 0
                        End If
                    End If
                    Dim vSalarioVig As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "PERCEPCIONES ESPECIALES"

    ''' <summary>
    ''' Punctuality premium, concept 40. The captured path takes the first nonzero Cap value. The
    ''' automatic path picks a rate by CategoriaFactor ("C" or any other value) and then caps the
    ''' result. It reads DNOM, DVIG, DAUS and DPEND, which must already be computed. The whole
    ''' amount is taxed.
    ''' </summary>
    Function p_40_PremioPuntualidad( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
    )

        Try
            Dim vDiasTrabajados As Double
            Dim vSDm As Double = gPARAMS02.SalarioMinimoDf
            Dim vSZP As Double = gPARAMS02.SalarioMinimoZona

            ' The cap is SalarioMinimoDf times the DNOM days: 100 with 13 days caps the premium at
            ' 1300.
            vDiasTrabajados = mCONCEPTOS("DNOM").Total
            'Calculo del monto minimo a aplicar
            Dim MontoMinimo As Double = vSDm * vDiasTrabajados

            With mCONCEPTOS
                With .Item("40")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                ' The days counted are DVIG minus DAUS plus DPEND. With
                                ' SalarioMinimoDf 100, PremioPuntualidadCp 0.1 and 15 − 2 + 0
                                ' days, the result is 130.
                                .Total = vSDm * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - _
                                                                               mCONCEPTOS("DAUS").Total + _
                                                                                mCONCEPTOS("DPEND").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                ' The Cc amount is used as it is, not scaled by days.
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            ' For other categories, the Sp rate is tried before the Sc amount.
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = vSDm * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - _
                                                                           mCONCEPTOS("DAUS").Total + _
                                                                            mCONCEPTOS("DPEND").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' Sc is spread over 15 days and then multiplied by the days
                                ' counted: 300 over 13 days gives 260.
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS("DVIG").Total - _
                                                                           mCONCEPTOS("DAUS").Total + _
                                                                            mCONCEPTOS("DPEND").Total)
                            End If
                        End If
                        ' The cap applies only to the automatic path, so captured amounts are not
                        ' limited. If no rate or amount is positive, the previous Total is kept
                        ' and then capped.
                        If .Total >= MontoMinimo Then .Total = MontoMinimo
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance premium, concept 41: built like the punctuality premium but with the
    ''' PremioAsistencia settings. It uses the same cap of SalarioMinimoDf times the DNOM days, and
    ''' the whole amount is taxed.
    ''' </summary>
    Function p_41_PremioAsistencia( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
    )

        Try
            Dim vDiasTrabajados As Double
            Dim vSDm As Double = gPARAMS02.SalarioMinimoDf
            Dim vSZP As Double = gPARAMS02.SalarioMinimoZona

            vDiasTrabajados = mCONCEPTOS("DNOM").Total
            'Calculo del monto minimo a aplicar
            Dim MontoMinimo As Double = vSDm * vDiasTrabajados

            With mCONCEPTOS
                With .Item("41")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = vSDm * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - _
                                                                                mCONCEPTOS("DAUS").Total + _
                                                                                mCONCEPTOS("DPEND").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            ' Unlike the punctuality premium, the non-C branch checks the Sc
                            ' amount per 15 days before the Sp rate, so Sp applies only when Sc is
                            ' zero or less.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS("DVIG").Total - _
                                                                            mCONCEPTOS("DAUS").Total + _
                                                                            mCONCEPTOS("DPEND").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = vSDm * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - _
                                                                           mCONCEPTOS("DAUS").Total + _
                                                                            mCONCEPTOS("DPEND").Total)
                            End If
                        End If
                        ' As with concept 40, only automatic amounts are capped at the DNOM-based
                        ' limit.
                        If .Total >= MontoMinimo Then .Total = MontoMinimo
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

#End Region

End Class
