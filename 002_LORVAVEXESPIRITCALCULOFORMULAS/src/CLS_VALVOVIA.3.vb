' Computes the payroll concepts keyed 21 and 21R, 22 and 22R, and 23 in a shared concept
' collection, setting each one's Total and splitting it into Exento and Gravado. p_21_ and p_21_R_
' use a captured day count directly or, when nothing is captured, hand off to the proportional,
' anniversary or captured variant chosen by gPARAMS02.TipoPrimaVacacional. Every vacation-premium
' variant measures the exempt part against 15 times the value GetSalarioMinimo_ returns, less the
' year's EX21 accumulation when an annual collection is passed. The non-retroactive variants also
' write EX21, add it into EXEN and in some branches add the taxed excess to PGR1, so they must run
' once per calculation and after the concepts they read, such as 20, 20A and DNOM. Each method
' catches any exception, shows its message in a MessageBox and keeps whatever it had already
' written.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CLS_EMPRESA
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_LOGIC

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

    'Prima Vacacional Normal
    'PRIMA_VACACIONAL_NORMAL
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim cTRABAJADOR = mTRABAJADOR
                Dim cPERIODO = mPERIODO
                Dim cCONCEPTOSANUALES = mCONCEPTOSANUALES

                ' Captured path: Total is Cap1 days times SueldoDiario times f_pvaca as a
                ' percentage, e.g. 10 days at 300 with f_pvaca 25 gives 10 * 300 * 0.25 = 750.
                ' EX21 then takes the whole total, and neither Exento/Gravado nor EXEN is touched
                ' on this path.
                If .Item("21").Capturado Then
                    .Item("21").Total = .Item("21").Cap1 * cTRABAJADOR.SueldoDiario * (cTRABAJADOR.f_pvaca / 100.0)
                    .Item("EX21").Total = .Item("21").Total
                Else
                    ' Not captured: the variant is picked by the one-letter setting; a value other
                    ' than "P", "A" or "C" leaves concept 21 exactly as it was. Because this
                    ' branch only runs when Capturado is false, the captured branches inside the
                    ' variants do not run on this path.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Me.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(cTRABAJADOR, cPERIODO, mCONCEPTOS, cCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Me.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(cTRABAJADOR, cPERIODO, mCONCEPTOS, cCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Me.p_21_PRIMA_VACACIONAL_CAPTURADA_(cTRABAJADOR, cPERIODO, mCONCEPTOS, cCONCEPTOSANUALES)
                    End If
                End If

            End With

        Catch ex As Exception
            ' Totals written before the failure stay in the collection; no value is rolled back.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    'PRIMA_VACACIONAL_RETROACTIVO
    Public Function p_21_R_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim cTRABAJADOR = mTRABAJADOR
                Dim cPERIODO = mPERIODO
                Dim cCONCEPTOSANUALES = mCONCEPTOSANUALES

                ' Captured retroactive premium sets only the 21R Total; unlike the regular
                ' premium, nothing is written to EX21 and no exempt/taxed split is made here.
                If .Item("21R").Capturado Then
                    .Item("21R").Total = .Item("21R").Cap1 * cTRABAJADOR.SueldoDiario * (cTRABAJADOR.f_pvaca / 100.0)
                Else
                    ' Same dispatch as the regular premium, on the same gPARAMS02 setting, so
                    ' regular and retroactive premiums always use the same variant.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Me.p_21_R_PRIMA_VACACIONAL_PROPORCIONAL_(cTRABAJADOR, cPERIODO, mCONCEPTOS, cCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Me.p_21_R_PRIMA_VACACIONAL_ANIVERSARIO_(cTRABAJADOR, cPERIODO, mCONCEPTOS, cCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Me.p_21_R_PRIMA_VACACIONAL_CAPTURADA_(cTRABAJADOR, cPERIODO, mCONCEPTOS, cCONCEPTOSANUALES)
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_R_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function


    'PRIMA_VACACIONAL_PROPORCIONAL                        -PARTE I Y II
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim myConcepto As CLS_CONCEPTO

                Dim cTRABAJADOR = mTRABAJADOR
                Dim cPERIODO = mPERIODO
                Dim cCONCEPTOSANUALES = mCONCEPTOSANUALES

                Dim cParametro As Double
                Dim cparte2 As Double

                ' Exemption ceiling: if GetSalarioMinimo_ returns 200, cParametro is 3000.
                cParametro = GetSalarioMinimo_(cTRABAJADOR, cPERIODO) * 15


                ' Captured values are tried in order and the first nonzero wins: Cap1 as days,
                ' Cap2 as a direct amount, Cap3 as a percentage of the 20 plus 20A totals (Cap3 50
                ' with 4000 and 1000 gives 2500). All three zero sets the total to zero.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then                                              'DIAS A PAGAR
                        .Item("21").Total = .Item("21").Cap1 * cTRABAJADOR.SueldoDiario * (cTRABAJADOR.f_pvaca / 100.0)

                    ElseIf .Item("21").Cap2 <> 0 Then                                          'IMPORTE
                        .Item("21").Total = .Item("21").Cap2

                    ElseIf .Item("21").Cap3 <> 0 Then                                          'PORCENTAJE
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100.0)

                    Else
                        .Item("21").Total = 0.0

                    End If

                Else
                    ' Uncaptured premium is f_pvaca percent of the 20 and 20A totals, e.g. (3000 +
                    ' 0) * 0.25 = 750, so both must already be computed in this run. Cap1 gets the
                    ' summed day counts so the concept shows the days it covers.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (cTRABAJADOR.f_pvaca / 100.0)
                    .Item("21").Cap1 = (.Item("20").Cap1 + .Item("20A").Cap1)

                End If


                ' With an annual collection, the exempt room left is cParametro minus the EX21
                ' amount already accumulated this year; in the first period of the year the full
                ' cParametro is available.
                If Not mCONCEPTOSANUALES Is Nothing Then

                    myConcepto = cCONCEPTOSANUALES.Item("EX21")
                    If cPERIODO.IsAnioInicio Then
                        cparte2 = cParametro
                    Else
                        ' Comparing the string forms treats a ceiling and accumulation that print
                        ' the same as equal, giving zero room instead of a tiny floating-point
                        ' remainder.
                        If cParametro.ToString = myConcepto.AcumuladoAnual.ToString Then
                            cparte2 = 0.0
                        Else
                            cparte2 = cParametro - myConcepto.AcumuladoAnual
                        End If

                    End If

                    ' An accumulation above the ceiling would give negative room; it is clamped to
                    ' zero.
                    If cparte2 < 0 Then
                        cparte2 = 0.0
                    End If

                    ' Room larger than the premium makes the whole premium exempt and Gravado
                    ' zero.
                    If cparte2 > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    ElseIf cparte2 > 0 Then
                        ' Room at or below the premium: exempt part is the room and the excess
                        ' goes to PGR1 and Gravado. Example: ceiling 3000, accumulated 2500, room
                        ' 500, premium 750 gives EX21 500, PGR1 plus 250, Gravado 250.
                        .Item("EX21").Total = cparte2
                        myConcepto = .Item("PGR1")
                        myConcepto.Total = myConcepto.Total + (.Item("21").Total - cparte2)
                        .Item("21").Exento = cparte2
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        ' Zero room: 0.01 is written to EX21 and Exento while Gravado takes the
                        ' whole Total rather than Total minus 0.01, and PGR1 is not increased.
                        .Item("EX21").Total = 0.01
                        .Item("21").Exento = 0.01
                        .Item("21").Gravado = .Item("21").Total

                    End If


                Else
                    ' Without an annual collection no year-to-date amount is subtracted; the split
                    ' compares the premium directly with cParametro.
                    If cParametro > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = cParametro
                        myConcepto = .Item("PGR1")
                        myConcepto.Total = myConcepto.Total + (.Item("21").Total - cParametro)
                        .Item("21").Exento = cParametro
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    End If

                End If


                ' EXEN collects EX21 on every path, so calling this method twice in one
                ' calculation adds EX21 to EXEN twice.
                myConcepto = .Item("EXEN")
                myConcepto.Total = myConcepto.Total + .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try


    End Function


    'PRIMA_VACACIONAL_RETROACTIVA_PROPORCIONAL
    Public Function p_21_R_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim myConcepto As CLS_CONCEPTO

                Dim cTRABAJADOR = mTRABAJADOR
                Dim cPERIODO = mPERIODO
                Dim cCONCEPTOSANUALES = mCONCEPTOSANUALES

                Dim cParametro As Double
                Dim cparte2 As Double


                ' Same ceiling as the regular premium; the retroactive calculation below mirrors
                ' it on 21R, 20R and 20AR.
                cParametro = GetSalarioMinimo_(cTRABAJADOR, cPERIODO) * 15

                If .Item("21R").Capturado Then
                    If .Item("21R").Cap1 <> 0 Then                                              'DIAS A PAGAR
                        .Item("21R").Total = .Item("21R").Cap1 * cTRABAJADOR.SueldoDiario * (cTRABAJADOR.f_pvaca / 100.0)

                    ElseIf .Item("21R").Cap2 <> 0 Then                                          'IMPORTE
                        .Item("21R").Total = .Item("21R").Cap2

                    ElseIf .Item("21R").Cap3 <> 0 Then                                          'PORCENTAJE
                        .Item("21R").Total = (.Item("20R").Total + .Item("20AR").Total) * (.Item("21R").Cap3 / 100.0)

                    Else
                        .Item("21R").Total = 0.0

                    End If

                Else
                    ' Uncaptured retroactive premium is f_pvaca percent of the 20R and 20AR
                    ' totals, which must already be computed.
                    .Item("21R").Total = (.Item("20R").Total + .Item("20AR").Total) * (cTRABAJADOR.f_pvaca / 100.0)
                    .Item("21R").Cap1 = (.Item("20R").Cap1 + .Item("20AR").Cap1)

                End If

                ' The room is taken from the regular EX21 annual accumulation; this method never
                ' writes EX21, EXEN or PGR1.
                If Not mCONCEPTOSANUALES Is Nothing Then

                    myConcepto = cCONCEPTOSANUALES.Item("EX21")

                    If cPERIODO.IsAnioInicio Then
                        cparte2 = cParametro
                    Else
                        ' Plain subtraction with no string comparison, unlike the regular
                        ' proportional premium.
                        cparte2 = cParametro - myConcepto.AcumuladoAnual
                    End If

                    If cparte2 < 0 Then
                        cparte2 = 0.0
                    End If

                    ' Zero room falls into the second branch, giving Exento 0 and Gravado equal to
                    ' Total, not the 0.01 used by the regular premium.
                    If cparte2 > .Item("21R").Total Then
                        .Item("21R").Exento = .Item("21R").Total
                        .Item("21R").Gravado = .Item("21R").Total - .Item("21R").Exento

                    Else
                        .Item("21R").Exento = cparte2
                        .Item("21R").Gravado = .Item("21R").Total - .Item("21R").Exento
                    End If


                Else
                    If cParametro > .Item("21R").Total And .Item("21R").Total > 0 Then
                        .Item("21R").Exento = cParametro
                        .Item("21R").Gravado = .Item("21R").Total - .Item("21R").Exento

                    Else
                        .Item("21R").Exento = .Item("21R").Total
                        .Item("21R").Gravado = .Item("21R").Total - .Item("21R").Exento

                    End If

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_21_R_PRIMA_VACACIONAL_PROPORCIONAL_ : " & ex.Message)
        End Try


    End Function

    'PRIMA_VACACIONAL_Aniversario
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS


                Dim cTRABAJADOR = mTRABAJADOR
                Dim cPERIODO = mPERIODO
                Dim cCONCEPTOSANUALES = mCONCEPTOSANUALES

                Dim myConcepto As CLS_CONCEPTO

                Dim cParametro As Double
                Dim cDiasPresentado As Integer = 0                                          'DIAS
                Dim x_dias As Date
                Dim ccparte2 As Double
                Dim cprinc As Integer = 0
                Dim drr() As System.Data.DataRow
                Dim cdiasp As Double

                'SE OBTIENE EL SALARIO MINIMO 
                cParametro = GetSalarioMinimo_(cTRABAJADOR, cPERIODO) * 15

                ' FechaIngreso is used unless it was never set (Date.MinValue), in which case
                ' FechaAlta stands in as the start date.
                x_dias = IIf(cTRABAJADOR.FechaIngreso = Date.MinValue, cTRABAJADOR.FechaAlta, cTRABAJADOR.FechaIngreso)

                ' The day count and percentage come from the worker's factors, not from captured
                ' values.
                cDiasPresentado = cTRABAJADOR.f_vaca                                            'FACTOR DIAS DE VACACIONES
                ' cprinc is an Integer, so if f_pvaca carries a fraction it is rounded on
                ' assignment here, while the proportional variant uses f_pvaca as is.
                cprinc = cTRABAJADOR.f_pvaca                                                    'PORCIENTO A PAGAR DE VACACIONES

                ' The anniversary is built from its numbers for the period's Ejercicio, so the
                ' machine's date order does not matter. A 29 February start date has no date in a
                ' non-leap Ejercicio; the exception is caught below and 21 is left as it was.
                If x_dias < cPERIODO.FechaInicial And cPERIODO.FechaInicial <= New Date(cPERIODO.Ejercicio, x_dias.Month, x_dias.Day) And cPERIODO.FechaFinal >= New Date(cPERIODO.Ejercicio, x_dias.Month, x_dias.Day) Then

                    cdiasp = Fix(DateDiff(DateInterval.Day, x_dias, cPERIODO.FechaInicial.AddMonths(-2)) / 365.0)
                    cdiasp = cdiasp + 1

                    ' Reached only when the start date precedes the period and this Ejercicio's
                    ' anniversary falls between FechaInicial and FechaFinal inclusive; otherwise
                    ' 21 keeps its earlier values. Example: 12 days at 300 with 25 percent gives
                    ' 12 * 300 * 0.25 = 900.
                    .Item("21").Total = cDiasPresentado * cTRABAJADOR.SueldoDiario * (cprinc / 100.0)
                    ' Cap1 records the days paid so the concept shows them.
                    .Item("21").Cap1 = cDiasPresentado

                    If Not mCONCEPTOSANUALES Is Nothing Then

                        myConcepto = cCONCEPTOSANUALES.Item("EX21")
                        If cPERIODO.IsAnioInicio Then
                            ccparte2 = cParametro
                        Else
                            ' Trimmed string forms are compared so equal printed amounts give zero
                            ' room.
                            If cParametro.ToString.Trim() = myConcepto.AcumuladoAnual.ToString.Trim() Then
                                ccparte2 = 0.0
                            Else
                                ccparte2 = cParametro - myConcepto.AcumuladoAnual
                            End If

                        End If

                        If ccparte2 < 0 Then
                            ccparte2 = 0.0
                        End If

                        ' Unlike the proportional variant, the taxed excess here is not added to
                        ' PGR1 when an annual collection is passed. Example: ceiling 3000,
                        ' accumulated 2600, room 400, premium 900 gives Exento 400 and Gravado
                        ' 500.
                        If ccparte2 > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        ElseIf ccparte2 > 0 Then
                            .Item("EX21").Total = ccparte2
                            .Item("21").Exento = ccparte2
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        ElseIf ccparte2 = 0 Then
                            ' Zero room writes 0.01 as exempt and Gravado is Total minus 0.01,
                            ' unlike the proportional variant where Gravado takes the whole Total.
                            .Item("EX21").Total = 0.01
                            .Item("21").Exento = 0.01
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        End If


                    Else
                        ' Without an annual collection the split matches the proportional variant,
                        ' including the PGR1 update.
                        If cParametro > .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = cParametro
                            myConcepto = .Item("PGR1")
                            myConcepto.Total = myConcepto.Total + (.Item("21").Total - cParametro)
                            .Item("21").Exento = cParametro
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        End If


                    End If

                End If


                ' This runs even when the anniversary is outside the period; EX21 was not written
                ' then, so EXEN receives whatever EX21 already held.
                myConcepto = .Item("EXEN")
                myConcepto.Total = myConcepto.Total + .Item("EX21").Total


            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try


    End Function

    'PRIMA VACACIONAL RETROACTIVA Aniversario
    Public Function p_21_R_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS


                Dim cTRABAJADOR = mTRABAJADOR
                Dim cPERIODO = mPERIODO
                Dim cCONCEPTOSANUALES = mCONCEPTOSANUALES

                Dim myConcepto As CLS_CONCEPTO

                Dim cParametro As Double
                Dim cDiasPresentado As Integer = 0
                Dim x_dias As Date
                Dim ccparte2 As Double
                Dim cprinc As Integer = 0

                Dim drr() As System.Data.DataRow
                Dim cdiasp As Double


                'SE OBTIENE EL SALARIO MINIMO 
                cParametro = GetSalarioMinimo_(cTRABAJADOR, cPERIODO) * 15

                ' Same start-date choice as the regular anniversary premium.
                x_dias = IIf(cTRABAJADOR.FechaIngreso = Date.MinValue, cTRABAJADOR.FechaAlta, cTRABAJADOR.FechaIngreso)

                cDiasPresentado = cTRABAJADOR.f_vaca
                cprinc = cTRABAJADOR.f_pvaca

                ' Same anniversary test as the regular premium, built for the same Ejercicio, so
                ' the same 29 February condition applies.
                If x_dias < cPERIODO.FechaInicial And cPERIODO.FechaInicial <= New Date(cPERIODO.Ejercicio, x_dias.Month, x_dias.Day) And cPERIODO.FechaFinal >= New Date(cPERIODO.Ejercicio, x_dias.Month, x_dias.Day) Then

                    cdiasp = Fix(DateDiff(DateInterval.Day, x_dias, cPERIODO.FechaInicial.AddMonths(-2)) / 365.0)
                    cdiasp = cdiasp + 1

                    ' Same day count, daily wage and rounded percentage as the regular anniversary
                    ' premium, written to 21R.
                    .Item("21R").Total = cDiasPresentado * cTRABAJADOR.SueldoDiario * (cprinc / 100.0)
                    .Item("21R").Cap1 = cDiasPresentado

                    If Not mCONCEPTOSANUALES Is Nothing Then

                        myConcepto = cCONCEPTOSANUALES.Item("EX21")
                        If cPERIODO.IsAnioInicio Then
                            ccparte2 = cParametro
                        Else
                            ' Room comes from the regular EX21 accumulation by plain subtraction;
                            ' nothing is written back to EX21, PGR1 or EXEN.
                            ccparte2 = cParametro - myConcepto.AcumuladoAnual
                        End If

                        If ccparte2 < 0 Then
                            ccparte2 = 0.0
                        End If

                        ' The net effect is Exento equal to the smaller of the premium and the
                        ' room; zero room gives Exento 0 and Gravado the full Total.
                        If ccparte2 > .Item("21R").Total Then
                            .Item("21R").Exento = .Item("21R").Total
                            .Item("21R").Gravado = .Item("21R").Total - .Item("21R").Exento

                        Else
                            .Item("21R").Exento = ccparte2
                            .Item("21R").Gravado = .Item("21R").Total - .Item("21R").Exento

                        End If


                    Else
                        If cParametro > .Item("21R").Total And .Item("21R").Total > 0 Then
                            .Item("21R").Exento = cParametro
                            .Item("21R").Gravado = .Item("21R").Total - .Item("21R").Exento

                        Else
                            .Item("21R").Exento = .Item("21R").Total
                            .Item("21R").Gravado = .Item("21R").Total - .Item("21R").Exento

                        End If

                    End If

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_21_R_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try


    End Function

    'PRIMA_VACACIONAL_CAPTURADA 
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim cTRABAJADOR = mTRABAJADOR
                Dim cPERIODO = mPERIODO
                Dim cCONCEPTOSANUALES = mCONCEPTOSANUALES

                Dim myConcepto As CLS_CONCEPTO
                Dim cParametro As Double
                Dim cAuxiliar As Double

                cParametro = GetSalarioMinimo_(cTRABAJADOR, cPERIODO) * 15

                ' When not captured, the existing 21 Total is kept and only split below, so a
                ' total set earlier stays in effect.
                If .Item("21").Capturado Then
                    ' Both Cap1 days and Cap2 percentage must be nonzero; Cap2 replaces f_pvaca
                    ' here. Example: 6 days at 400 with Cap2 25 gives 6 * 400 * 0.25 = 600.
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then         'DIAS Y PORCIENTO
                        .Item("21").Total = .Item("21").Cap1 * cTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100.0)

                    ' Cap3 is used as a direct amount only when the days-and-percent pair is
                    ' incomplete; if both fail, Total is left unchanged.
                    ElseIf .Item("21").Cap3 <> 0 Then                                     'IMPORTE
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If


                ' Same room calculation as the other variants, without the string-equality check.
                If Not mCONCEPTOSANUALES Is Nothing Then

                    myConcepto = cCONCEPTOSANUALES.Item("EX21")
                    If cPERIODO.IsAnioInicio Then
                        cAuxiliar = cParametro
                    Else
                        cAuxiliar = cParametro - myConcepto.AcumuladoAnual
                    End If

                    If cAuxiliar < 0 Then
                        cAuxiliar = 0.0
                    End If

                    ' Room above the premium makes it wholly exempt.
                    If cAuxiliar > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        ' Zero room also lands here: EX21 becomes 0 and the whole premium goes to
                        ' PGR1 and Gravado. Example: room 200, premium 600 gives PGR1 plus 400.
                        .Item("EX21").Total = cAuxiliar
                        myConcepto = .Item("PGR1")
                        myConcepto.Total = myConcepto.Total + (.Item("21").Total - cAuxiliar)
                        .Item("21").Exento = cAuxiliar
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else
                    If cParametro > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = cParametro
                        myConcepto = .Item("PGR1")
                        myConcepto.Total = myConcepto.Total + (.Item("21").Total - cParametro)
                        .Item("21").Exento = cParametro
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If


                ' As in the other regular variants, EX21 is added into EXEN once per call.
                myConcepto = .Item("EXEN")
                myConcepto.Total = myConcepto.Total + .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try


    End Function

    'PRIMA VACACIONAL CAPTURADA RETROACTIVA
    Public Function p_21_R_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim cTRABAJADOR = mTRABAJADOR
                Dim cPERIODO = mPERIODO
                Dim cCONCEPTOSANUALES = mCONCEPTOSANUALES

                Dim myConcepto As CLS_CONCEPTO
                Dim cParametro As Double
                Dim cAuxiliar As Double

                cParametro = GetSalarioMinimo_(cTRABAJADOR, cPERIODO) * 15

                ' Same captured rules as the regular captured premium, applied to 21R; an
                ' uncaptured 21R keeps its existing Total.
                If .Item("21R").Capturado Then
                    If .Item("21R").Cap1 <> 0 AndAlso .Item("21R").Cap2 <> 0 Then
                        .Item("21R").Total = .Item("21R").Cap1 * cTRABAJADOR.SueldoDiario * (.Item("21R").Cap2 / 100.0)

                    ElseIf .Item("21R").Cap3 <> 0 Then
                        .Item("21R").Total = .Item("21R").Cap3

                    End If

                End If

                ' Room uses the regular EX21 accumulation; only 21R's Exento and Gravado are
                ' written.
                If Not mCONCEPTOSANUALES Is Nothing Then

                    myConcepto = cCONCEPTOSANUALES.Item("EX21")
                    If cPERIODO.IsAnioInicio Then
                        cAuxiliar = cParametro
                    Else
                        cAuxiliar = cParametro - myConcepto.AcumuladoAnual
                    End If

                    If cAuxiliar < 0 Then
                        cAuxiliar = 0.0
                    End If

                    ' Exento ends up as the smaller of the premium and the room, so zero room
                    ' gives a fully taxed premium.
                    If cAuxiliar > .Item("21R").Total Then
                        .Item("21R").Exento = .Item("21R").Total
                        .Item("21R").Gravado = .Item("21R").Total - .Item("21R").Exento
                    Else
                        .Item("21R").Exento = cAuxiliar
                        .Item("21R").Gravado = .Item("21R").Total - .Item("21R").Exento
                    End If

                Else
                    If cParametro > .Item("21R").Total And .Item("21R").Total > 0 Then
                        .Item("21R").Exento = cParametro
                        .Item("21R").Gravado = .Item("21R").Total - .Item("21R").Exento
                    Else
                        .Item("21R").Exento = .Item("21R").Total
                        .Item("21R").Gravado = .Item("21R").Total - .Item("21R").Exento
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_R_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try


    End Function

    'PREMIOxPRODUCTIVIDAD
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' The first nonzero of Cap1, Cap2 and Cap3 becomes the Total as is, with no scaling;
            ' all zero leaves Total unchanged.
            With mCONCEPTOS
                Dim myConcepto As CLS_CONCEPTO

                'DIAS,IMPORTE,PORCENTAJE
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1

                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2

                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3

                End If

                ' The whole award is taxed: it is added to PGR1 and Exento is fixed at zero.
                myConcepto = .Item("PGR1")
                myConcepto.Total = myConcepto.Total + .Item("22").Total
                .Item("22").Exento = 0.0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try


    End Function

    'PREMIOxPRODUCTIVIDAD_RETROACTIVO
    Public Function p_22_R_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Same first-nonzero choice as the regular award; the retroactive award is fully
                ' taxed but not added to PGR1.
                If .Item("22R").Cap1 <> 0 Then
                    .Item("22R").Total = .Item("22R").Cap1

                ElseIf .Item("22R").Cap2 <> 0 Then
                    .Item("22R").Total = .Item("22R").Cap2

                ElseIf .Item("22R").Cap3 <> 0 Then
                    .Item("22R").Total = .Item("22R").Cap3

                End If


                .Item("22R").Exento = 0.0
                .Item("22R").Gravado = .Item("22R").Total - .Item("22R").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_22_R_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try


    End Function


    '########################################################################
    '             PERCEPCIONES  FINIQUITO (23)  Y  RETROACTIVO (24)
    '########################################################################

    '23 COMPENSACION_F_
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim myConcepto As CLS_CONCEPTO


                ' Cap1 is taken as the amount itself; Cap3 is never read.
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1

                ElseIf .Item("23").Cap2 <> 0 Then
                    ' Cap2 is divided by 30 and multiplied by the DNOM total, which must already
                    ' be computed. Example: Cap2 6000 and DNOM 15 gives 200 * 15 = 3000.
                    .Item("23").Total = (.Item("23").Cap2 / 30.0) * .Item("DNOM").Total

                End If

                ' The whole compensation is added to PGR1 and treated as taxed, with Exento fixed
                ' at zero.
                myConcepto = .Item("PGR1")
                myConcepto.Total = myConcepto.Total + .Item("23").Total
                .Item("23").Exento = 0.0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try


    End Function


End Class
