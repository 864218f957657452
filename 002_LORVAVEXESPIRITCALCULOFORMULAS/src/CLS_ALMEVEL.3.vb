' Prices a run of payroll concepts for one worker and period. Each function reads captured inputs
' (Cap1, Cap2, Cap3, Capturado) from the concept collection, keyed by string codes. It writes
' Total, Exento and Gravado back onto its concept and adds to the shared PGR1 accumulator with +=,
' so each function must run once per calculation or PGR1 counts twice. Exemption caps are
' multiples of what GetSalarioMinimo_ returns. For 19 and 21 the exempt part also goes to an EX
' code and to EXEN. p_21_PRIMA_VACACIONAL_ dispatches on gPARAMS02.TipoPrimaVacacional, and the
' non-captured proportional path needs 20 and 20A already priced.
Option Strict Off
Option Explicit On

Imports CALCULO.Comunes
Imports System.Windows.Forms
Imports NomCalculos.clsCalculo

Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO

#Region "FUNCIONES 88 XVIII entradas PARTE 2"


    ''' <summary>
    ''' Takes Cap1 as the amount, fully taxed with no exemption, and adds all of it to PGR1. No
    ''' value is ever returned: results live only in the collection. Errors are caught and shown in
    ''' a message box, leaving any writes made before the failure in place.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc : Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            Trabajador = mTRABAJADOR : Conceptos = mCONCEPTOS
            Conceptos("16B").Total = Conceptos("16B").Cap1
            Conceptos("PGR1").Total += Conceptos("16B").Total
            Conceptos("16B").Exento = 0
            Conceptos("16B").Gravado = Conceptos("16B").Total - Conceptos("16B").Exento
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Doubles the daily wage for Cap1 days and adds Cap2 as a flat amount. Half of the total is
    ''' exempt, capped by a multiple of GetSalarioMinimo_. The full Total, not just the taxed part,
    ''' goes to PGR1.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc : Dim Conceptos As CLS_COLLECTION_CONCEPTOS : Dim Periodo As CLS_PERIODO
        Dim Salariominimo As Double
        Try
            Trabajador = mTRABAJADOR : Conceptos = mCONCEPTOS : Periodo = mPERIODO
            Salariominimo = GetSalarioMinimo_(Trabajador, Periodo)

            ' Example: Cap1 = 1, SueldoDiario = 300, Cap2 = 0 gives Total = 1 × 300 × 2 + 0 = 600.
            Conceptos("17").Total = (Conceptos("17").Cap1 * Trabajador.SueldoDiario * 2) + Conceptos("17").Cap2
            Conceptos("PGR1").Total += Conceptos("17").Total

            Conceptos("17").Exento = 0
            ' Fewer than 2 in Cap1 caps the exemption at 5 times GetSalarioMinimo_, otherwise at
            ' 10 times. With a value of 100 and Total 600, half is 300, below the cap of 500, so
            ' Exento = 300 and Gravado = 300. With Cap1 = 3 and the same wage, Total is 1800, half
            ' is 900, and the cap is 1000, so Exento = 900.
            If Conceptos("17").Cap1 < 2 Then
                If (Conceptos("17").Total / 2) > (Salariominimo * 5) Then
                    Conceptos("17").Exento = (Salariominimo * 5)
                Else
                    Conceptos("17").Exento = Conceptos("17").Total / 2
                End If
            Else
                If (Conceptos("17").Total / 2) > (Salariominimo * 10) Then
                    Conceptos("17").Exento = (Salariominimo * 10)
                Else
                    Conceptos("17").Exento = Conceptos("17").Total / 2
                End If
            End If


            ' EX17 is overwritten rather than accumulated, and this function does not add it to
            ' EXEN.
            Conceptos("EX17").Total = Conceptos("17").Exento

            Conceptos("17").Gravado = Conceptos("17").Total - Conceptos("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same arithmetic as p_17_FESTIVOTRABAJADO_, applied to concept 18 and mirrored into EX18. A
    ''' Cap1 of 1 with a 300 wage again gives Total 600 and Exento 300 when the 5× cap is 500.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc : Dim Conceptos As CLS_COLLECTION_CONCEPTOS : Dim Periodo As CLS_PERIODO
        Dim Salariominimo As Double
        Try
            Trabajador = mTRABAJADOR : Conceptos = mCONCEPTOS : Periodo = mPERIODO
            Salariominimo = GetSalarioMinimo_(Trabajador, Periodo)

            Conceptos("18").Total = (Conceptos("18").Cap1 * Trabajador.SueldoDiario * 2) + Conceptos("18").Cap2

            Conceptos("PGR1").Total += Conceptos("18").Total


            Conceptos("18").Exento = 0
            If Conceptos("18").Cap1 < 2 Then
                If (Conceptos("18").Total / 2) > (Salariominimo * 5) Then
                    Conceptos("18").Exento = (Salariominimo * 5)
                Else
                    Conceptos("18").Exento = Conceptos("18").Total / 2
                End If
            Else
                If (Conceptos("18").Total / 2) > (Salariominimo * 10) Then
                    Conceptos("18").Exento = (Salariominimo * 10)
                Else
                    Conceptos("18").Exento = Conceptos("18").Total / 2
                End If
            End If

            Conceptos("EX18").Total = Conceptos("18").Exento

            Conceptos("18").Gravado = Conceptos("18").Total - Conceptos("18").Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Three mutually exclusive pricing branches, tried in order: Cap3, then Cap2, then Cap1. In
    ''' every branch the exemption is GetSalarioMinimo_ times the day count, and only the excess
    ''' over it is added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc : Dim Periodo As CLS_PERIODO : Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim SalarioMinimo As Double
        Try
            Trabajador = mTRABAJADOR : Periodo = mPERIODO : Conceptos = mCONCEPTOS
            If Conceptos("19").Cap1 <> 0 Or Conceptos("19").Cap2 <> 0 Or Conceptos("19").Cap3 <> 0 Or Conceptos("19").Capturado = True Then
                If Conceptos("19").Cap3 <> 0 Then
                    ' Cap3 acts as the multiplier here, with Cap2 as the day count. Example: Cap2
                    ' = 2, SueldoDiario = 300, Cap3 = 0.25 gives Total 150. Against a cap of 2 ×
                    ' 100 = 200 it is fully exempt, and PGR1 is unchanged.
                    Conceptos("19").Total = Conceptos("19").Cap2 * Trabajador.SueldoDiario * Conceptos("19").Cap3
                    SalarioMinimo = GetSalarioMinimo_(Trabajador, Periodo)
                    If Conceptos("19").Total > (SalarioMinimo * Conceptos("19").Cap2) Then
                        Conceptos("EX19").Total = (SalarioMinimo * Conceptos("19").Cap2)
                        ' Only the amount above the cap reaches PGR1. Exento equals the cap, so
                        ' Gravado equals the same excess.
                        Conceptos("PGR1").Total += (Conceptos("19").Total - (SalarioMinimo * Conceptos("19").Cap2))
                        Conceptos("19").Exento = (SalarioMinimo * Conceptos("19").Cap2)
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    Else
                        Conceptos("EX19").Total = Conceptos("19").Total
                        Conceptos("19").Exento = Conceptos("19").Total
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    End If
                ElseIf Conceptos("19").Cap2 <> 0 Then
                    ' Without Cap3, the multiplier comes from gPARAMS02.PrimaDominical and Cap2
                    ' stays the day count. No worker exclusions are checked in this branch.
                    Conceptos("19").Total = Conceptos("19").Cap2 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    SalarioMinimo = GetSalarioMinimo_(Trabajador, Periodo)
                    If Conceptos("19").Total > (SalarioMinimo * Conceptos("19").Cap2) Then
                        Conceptos("EX19").Total = (SalarioMinimo * Conceptos("19").Cap2)
                        Conceptos("PGR1").Total += (Conceptos("19").Total - (SalarioMinimo * Conceptos("19").Cap2))
                        Conceptos("19").Exento = (SalarioMinimo * Conceptos("19").Cap2)
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    Else
                        Conceptos("EX19").Total = Conceptos("19").Total
                        Conceptos("19").Exento = Conceptos("19").Total
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    End If
                ElseIf Conceptos("19").Cap1 <> 0 Then
                    'Validaciones para saber si se paga la prima dominical
                    If Trabajador.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & Trabajador.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                    ' Each exclusion test strips spaces from the parameter list and wraps both
                    ' list and code in commas, so a list "A, B" becomes ",A,B," and matches ",B,"
                    ' but a code "A" cannot match inside "AB". A blank code skips its test. Any
                    ' match, or a Sunday rest day on the next line, returns at once: concept 19 is
                    ' left as it was and EXEN is not incremented.
                    If Trabajador.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & Trabajador.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                    If Trabajador.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & Trabajador.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                    If Trabajador.Descanso1.Trim = "DOMINGO" Or Trabajador.Descanso2.Trim = "DOMINGO" Then Exit Function


                    ' Of the three branches, only the one driven by Cap1 applies the worker-type,
                    ' department, position and rest-day exclusions above.
                    Conceptos("19").Total = Conceptos("19").Cap1 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    SalarioMinimo = GetSalarioMinimo_(Trabajador, Periodo)
                    If Conceptos("19").Total > (SalarioMinimo * Conceptos("19").Cap1) Then
                        Conceptos("EX19").Total = (SalarioMinimo * Conceptos("19").Cap1)
                        Conceptos("PGR1").Total += (Conceptos("19").Total - (SalarioMinimo * Conceptos("19").Cap1))
                        Conceptos("19").Exento = (SalarioMinimo * Conceptos("19").Cap1)
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    Else
                        Conceptos("EX19").Total = Conceptos("19").Total
                        Conceptos("19").Exento = Conceptos("19").Total
                        Conceptos("19").Gravado = Conceptos("19").Total - Conceptos("19").Exento
                    End If
                End If
            End If
            ' Reached whenever no exclusion exits, including the path where no branch ran, so
            ' EX19's current value is added to EXEN.
            Conceptos("EXEN").Total += Conceptos("EX19").Total



        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Picks the day count from the first non-zero of Cap1, Cap2 and Cap3. If all three are zero,
    ''' it uses DVAC.Total when positive. The total is days times SueldoDiario, fully taxed.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc : Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            Trabajador = mTRABAJADOR : Conceptos = mCONCEPTOS
            If Conceptos("20").Cap1 <> 0 Then
                Conceptos("20").Total = Conceptos("20").Cap1 * Trabajador.SueldoDiario
                ' Only the Cap1 path copies its days into DVAC.Cap1; the Cap2 and Cap3 paths leave
                ' DVAC untouched.
                Conceptos("DVAC").Cap1 = Conceptos("20").Cap1
            ElseIf Conceptos("20").Cap2 <> 0 Then
                Conceptos("20").Total = Conceptos("20").Cap2 * mTRABAJADOR.SueldoDiario
            ElseIf Conceptos("20").Cap3 <> 0 Then
                Conceptos("20").Total = Conceptos("20").Cap3 * mTRABAJADOR.SueldoDiario
            ElseIf Conceptos("DVAC").Total > 0 Then
                ' The fallback writes the DVAC day count back into Cap1, so the proportional prima
                ' vacacional can later sum day counts from 20.Cap1.
                Conceptos("20").Total = Trabajador.SueldoDiario * Conceptos("DVAC").Total
                Conceptos("20").Cap1 = Conceptos("DVAC").Total
            End If
            ' When no branch matched, Total keeps whatever value it held before the call, and that
            ' value is still added to PGR1.
            Conceptos("PGR1").Total += Conceptos("20").Total
            Conceptos("20").Exento = 0
            Conceptos("20").Gravado = Conceptos("20").Total - Conceptos("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' When Capturado is set, Cap1 days drive the total and are copied into DVAC.Cap1, even when
    ''' zero. Otherwise the DVAC.Total day count is used and written back into Cap1. The result is
    ''' fully taxed.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Trabajador As CLS_TRABAJADORc : Dim Conceptos As CLS_COLLECTION_CONCEPTOS

        Try


            Conceptos = mCONCEPTOS
            If Conceptos("20A").Capturado = True Then
                If Conceptos("20A").Cap1 <> 0 Then
                    Conceptos("20A").Total = Conceptos("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    Conceptos("DVAC").Cap1 = Conceptos("20A").Cap1
                Else
                    Conceptos("20A").Total = 0
                    Conceptos("DVAC").Cap1 = Conceptos("20A").Cap1
                End If

            Else
                ' Example: DVAC.Total = 6 and SueldoDiario = 300 give Total 1800 and Cap1 = 6.
                Conceptos("20A").Total = mTRABAJADOR.SueldoDiario * Conceptos("DVAC").Total
                Conceptos("20A").Cap1 = Conceptos("DVAC").Total

            End If
            Conceptos("PGR1").Total = Conceptos("PGR1").Total + Conceptos("20A").Total
            Conceptos("20A").Exento = 0
            Conceptos("20A").Gravado = Conceptos("20A").Total - Conceptos("20A").Exento
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Entry point for concept 21. Pricing and exemption are delegated to one of three variants,
    ''' which share the same yearly or per-period exemption logic.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc : Dim Conceptos As CLS_COLLECTION_CONCEPTOS : Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS : Dim Periodo As CLS_PERIODO
        Try
            Conceptos = mCONCEPTOS : Trabajador = mTRABAJADOR : Periodo = mPERIODO : ConceptosAnuales = mCONCEPTOSANUALES
            ' A captured 21 is priced by the proportional function, with the yearly exemption cap,
            ' whatever TipoPrimaVacacional says, and returns here; the aniversario and capturada
            ' functions never see Capturado = True when reached through this dispatcher.
            If Conceptos("21").Capturado Then
                Conceptos("21").Total = Conceptos("21").Cap1 * Trabajador.SueldoDiario * (Trabajador.f_pvaca / 100)
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Trabajador, Periodo, Conceptos, ConceptosAnuales)
                Exit Function
            End If


            ' Any TipoPrimaVacacional other than "P", "A" or "C" runs no variant. Concept 21 keeps
            ' its prior values and nothing is added to PGR1 or EXEN.
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Trabajador, Periodo, Conceptos, ConceptosAnuales)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(Trabajador, Periodo, Conceptos, ConceptosAnuales)
            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(Trabajador, Periodo, Conceptos, ConceptosAnuales)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 21 from captured inputs or from vacation pay already computed, then splits it
    ''' against an exemption of 15 times GetSalarioMinimo_. When a yearly collection is given, that
    ''' exemption is reduced by what EX21 has accumulated over the year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim Trabajador As CLS_TRABAJADORc : Dim Conceptos As CLS_COLLECTION_CONCEPTOS : Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS : Dim Periodo As CLS_PERIODO : Dim EXENTO21 As Double

        Dim Exento15vsUMA As Double
        Try

            Conceptos = mCONCEPTOS : Trabajador = mTRABAJADOR : Periodo = mPERIODO : ConceptosAnuales = mCONCEPTOSANUALES

            ' With GetSalarioMinimo_ returning 100, the exemption ceiling is 1500.
            Exento15vsUMA = GetSalarioMinimo_(Trabajador, Periodo) * 15

            If Conceptos("21").Capturado Then
                If Conceptos("21").Cap1 <> 0 Then
                    Conceptos("21").Total = Conceptos("21").Cap1 * Trabajador.SueldoDiario * (Trabajador.f_pvaca / 100)
                ElseIf Conceptos("21").Cap2 <> 0 Then
                    Conceptos("21").Total = Conceptos("21").Cap2
                ElseIf Conceptos("21").Cap3 <> 0 Then
                    ' Cap3 is treated as a percentage of the combined 20 and 20A totals: 1800 with
                    ' Cap3 = 30 gives 540.
                    Conceptos("21").Total = (Conceptos("20").Total + Conceptos("20A").Total) * (Conceptos("21").Cap3 / 100)
                Else
                    Conceptos("21").Total = 0
                End If

            Else
                ' Depends on p_20_VACACIONES_ and p_20A_VAC_NO_DISF_ having already run for this
                ' period. Example: 20.Total 1800, 20A.Total 0 and f_pvaca 25 give 450, and Cap1
                ' becomes the summed day counts.
                Conceptos("21").Total = (Conceptos("20").Total + Conceptos("20A").Total) * (Trabajador.f_pvaca / 100)
                Conceptos("21").Cap1 = Conceptos("20").Cap1 + Conceptos("20A").Cap1
            End If

            ' With a yearly collection, the cap is what remains of the yearly ceiling. Without
            ' one, the full ceiling applies to this period alone.
            If Not ConceptosAnuales Is Nothing Then
                With ConceptosAnuales("EX21")
                    If Periodo.IsAnioInicio Then
                        EXENTO21 = Exento15vsUMA
                    Else
                        ' Example: ceiling 1500 and AcumuladoAnual 1200 leave 300. A Total of 500
                        ' then gives EX21 = 300, PGR1 += 200 and Gravado = 200. An accumulated
                        ' 1600 goes negative and is floored to 0 on the next line, leaving
                        ' everything taxed.
                        EXENTO21 = Exento15vsUMA - .AcumuladoAnual
                    End If

                    If EXENTO21 < 0 Then EXENTO21 = 0

                    ' When the remaining exemption equals Total, the else branch runs but adds
                    ' zero to PGR1, so the outcome matches full exemption.
                    If EXENTO21 > Conceptos("21").Total Then
                        Conceptos("EX21").Total = Conceptos("21").Total
                        Conceptos("21").Exento = Conceptos("21").Total
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    Else
                        Conceptos("EX21").Total = EXENTO21
                        Conceptos("PGR1").Total += (Conceptos("21").Total - EXENTO21)
                        Conceptos("21").Exento = EXENTO21
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento

                    End If

                End With
            Else
                ' A Total of zero or below falls to the else branch, making Exento and EX21 equal
                ' to that Total.
                If (Conceptos("21").Total > Exento15vsUMA) And Conceptos("21").Total > 0 Then
                    Conceptos("EX21").Total = Exento15vsUMA
                    Conceptos("PGR1").Total += (Conceptos("21").Total - Exento15vsUMA)
                    Conceptos("21").Exento = Exento15vsUMA
                    Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                Else
                    Conceptos("EX21").Total = Conceptos("21").Total
                    Conceptos("21").Exento = Conceptos("21").Total
                    Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                End If
            End If

            ' EX21 was overwritten above, so EXEN receives only this period's exempt amount.
            Conceptos("EXEN").Total += Conceptos("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 21 only in the period that contains the worker's hiring anniversary. The
    ''' amount is f_vaca days times SueldoDiario times f_pvaca percent, with the same exemption
    ''' split as the proportional variant. In other periods concept 21 is not recomputed, but EX21's
    ''' current value is still added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Trabajador As CLS_TRABAJADORc : Dim Conceptos As CLS_COLLECTION_CONCEPTOS : Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS : Dim Periodo As CLS_PERIODO
        Dim Exento15vsUMA As Double
        Dim EXENTO21 As Double
        Dim DiasDescansoTrabajador As Integer = 0 : Dim FechaIngreso As Date : Dim PorPrimaVacacional As Integer = 0
        Dim aniosAntiguedad As Double

        Try

            Conceptos = mCONCEPTOS : Trabajador = mTRABAJADOR : Periodo = mPERIODO : ConceptosAnuales = mCONCEPTOSANUALES
            Exento15vsUMA = GetSalarioMinimo_(Trabajador, Periodo) * 15


            ' A hire date equal to the default Date value falls back to FechaAlta.
            FechaIngreso = IIf(Trabajador.FechaIngreso <> #12:00:00 AM#, Trabajador.FechaIngreso, Trabajador.FechaAlta)
            DiasDescansoTrabajador = Trabajador.f_vaca
            PorPrimaVacacional = Trabajador.f_pvaca

            ' The anniversary is built with DateSerial in the year of the period start, or of the
            ' period end when the period runs into a new year. A hire date of 29 February rolls to
            ' 1 March in a non-leap year.
            Dim FechaAniversario As Date = DateSerial(Periodo.FechaInicial.Year, FechaIngreso.Month, FechaIngreso.Day)
            If FechaAniversario < Periodo.FechaInicial Then FechaAniversario = DateSerial(Periodo.FechaFinal.Year, FechaIngreso.Month, FechaIngreso.Day)
            ' Requires hiring strictly before the period start and the anniversary within the
            ' period, both ends inclusive. A worker hired during the current period is therefore
            ' never priced here.
            If FechaIngreso < Periodo.FechaInicial And Periodo.FechaInicial <= FechaAniversario And Periodo.FechaFinal >= FechaAniversario Then

                ' Counts days from hiring to two months before the period start, divides by 365,
                ' truncates and adds 1. For example, 1800 days gives 4.93, then 4, then 5.
                aniosAntiguedad = DateDiff(DateInterval.Day, FechaIngreso, Periodo.FechaInicial.AddMonths(-2)) / 365

                aniosAntiguedad = Decimal.Truncate(aniosAntiguedad)
                aniosAntiguedad += 1

                ' Example: f_vaca 12, SueldoDiario 300 and f_pvaca 25 give 12 × 300 × 0.25 = 900,
                ' and Cap1 records the 12 days.
                Conceptos("21").Total = DiasDescansoTrabajador * Trabajador.SueldoDiario * (PorPrimaVacacional / 100)
                Conceptos("21").Cap1 = DiasDescansoTrabajador


                If Not ConceptosAnuales Is Nothing Then
                    With ConceptosAnuales("EX21")
                        If Periodo.IsAnioInicio Then
                            EXENTO21 = Exento15vsUMA
                        Else
                            EXENTO21 = Exento15vsUMA - .AcumuladoAnual
                        End If

                        If EXENTO21 < 0 Then EXENTO21 = 0

                        If EXENTO21 > Conceptos("21").Total Then
                            Conceptos("EX21").Total = Conceptos("21").Total
                            Conceptos("21").Exento = Conceptos("21").Total
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                        Else
                            Conceptos("EX21").Total = EXENTO21
                            Conceptos("PGR1").Total += (Conceptos("21").Total - EXENTO21)
                            Conceptos("21").Exento = EXENTO21
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento

                        End If

                    End With
                Else
                    If (Conceptos("21").Total > Exento15vsUMA) And Conceptos("21").Total > 0 Then
                        Conceptos("EX21").Total = Exento15vsUMA
                        Conceptos("PGR1").Total += (Conceptos("21").Total - Exento15vsUMA)
                        Conceptos("21").Exento = Exento15vsUMA
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    Else
                        Conceptos("EX21").Total = Conceptos("21").Total
                        Conceptos("21").Exento = Conceptos("21").Total
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    End If
                End If

            End If

            ' Runs even when no anniversary fell in the period, adding whatever EX21 already
            ' holds.
            Conceptos("EXEN").Total += Conceptos("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' With Capturado set, Cap1 days times SueldoDiario times Cap2 percent is used when both are
    ''' non-zero, else Cap3 as a flat amount. Otherwise concept 21 keeps its existing Total. The
    ''' exemption split matches the proportional variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Trabajador As CLS_TRABAJADORc : Dim Conceptos As CLS_COLLECTION_CONCEPTOS : Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS : Dim Periodo As CLS_PERIODO
        Dim Exento15vsUMA As Double : Dim EXENTO21 As Double
        Try

            Conceptos = mCONCEPTOS : Trabajador = mTRABAJADOR : Periodo = mPERIODO : ConceptosAnuales = mCONCEPTOSANUALES
            Exento15vsUMA = GetSalarioMinimo_(Trabajador, Periodo) * 15


            If Conceptos("21").Capturado Then
                ' Example: Cap1 = 10, Cap2 = 25 and SueldoDiario 300 give 750. If only one of Cap1
                ' and Cap2 is set and Cap3 is zero, Total is left unchanged.
                If Conceptos("21").Cap1 <> 0 And Conceptos("21").Cap2 <> 0 Then
                    Conceptos("21").Total = Conceptos("21").Cap1 * Trabajador.SueldoDiario * (Conceptos("21").Cap2 / 100)
                ElseIf Conceptos("21").Cap3 <> 0 Then
                    Conceptos("21").Total = Conceptos("21").Cap3
                End If

            End If

            ' The split below runs even when Capturado is False, using whatever Total concept 21
            ' already carries.
            If Not ConceptosAnuales Is Nothing Then
                With ConceptosAnuales("EX21")
                    If Periodo.IsAnioInicio Then
                        EXENTO21 = Exento15vsUMA
                    Else
                        EXENTO21 = Exento15vsUMA - .AcumuladoAnual
                    End If

                    If EXENTO21 < 0 Then EXENTO21 = 0

                    If EXENTO21 > Conceptos("21").Total Then
                        Conceptos("EX21").Total = Conceptos("21").Total
                        Conceptos("21").Exento = Conceptos("21").Total
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    Else
                        Conceptos("EX21").Total = EXENTO21
                        Conceptos("PGR1").Total += (Conceptos("21").Total - EXENTO21)
                        Conceptos("21").Exento = EXENTO21
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento

                    End If

                End With
            Else
                If (Conceptos("21").Total > Exento15vsUMA) And Conceptos("21").Total > 0 Then
                    Conceptos("EX21").Total = Exento15vsUMA
                    Conceptos("PGR1").Total += (Conceptos("21").Total - Exento15vsUMA)
                    Conceptos("21").Exento = Exento15vsUMA
                    Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                Else
                    Conceptos("EX21").Total = Conceptos("21").Total
                    Conceptos("21").Exento = Conceptos("21").Total
                    Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                End If
            End If

            Conceptos("EXEN").Total += Conceptos("EX21").Total


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the amount. Without capture, the existing Total is kept. Either way
    ''' it is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try


            Conceptos = mCONCEPTOS

            If Conceptos("21A").Capturado = True Then
                Conceptos("21A").Total = Conceptos("21A").Cap1
            End If


            Conceptos("PGR1").Total = Conceptos("PGR1").Total + Conceptos("21A").Total
            Conceptos("21A").Exento = 0
            Conceptos("21A").Gravado = Conceptos("21A").Total - Conceptos("21A").Exento
        Catch ex As Exception

            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as a flat amount. If all are zero, the prior
    ''' Total is kept and still added to PGR1. No exemption applies.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            Conceptos = mCONCEPTOS

            If Conceptos("22").Cap1 <> 0 Then
                Conceptos("22").Total = Conceptos("22").Cap1
            ElseIf Conceptos("22").Cap2 <> 0 Then
                Conceptos("22").Total = Conceptos("22").Cap2
            ElseIf Conceptos("22").Cap3 <> 0 Then

                Conceptos("22").Total = Conceptos("22").Cap3

            End If
            Conceptos("PGR1").Total += Conceptos("22").Total
            Conceptos("22").Exento = 0
            Conceptos("22").Gravado = Conceptos("22").Total - Conceptos("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a flat amount. Otherwise Cap2 is prorated over 30 days by the DNOM total. If both
    ''' are zero, the prior Total is kept. The result is fully taxed.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            Conceptos = mCONCEPTOS

            If Conceptos("23").Cap1 <> 0 Then
                Conceptos("23").Total = Conceptos("23").Cap1
            ElseIf Conceptos("23").Cap2 <> 0 Then
                ' Example: Cap2 = 3000 and DNOM.Total = 15 give 3000 / 30 × 15 = 1500.
                Conceptos("23").Total = (Conceptos("23").Cap2 / 30) * Conceptos("DNOM").Total
            End If
            Conceptos("PGR1").Total += Conceptos("23").Total
            Conceptos("23").Exento = 0
            Conceptos("23").Gravado = Conceptos("23").Total - Conceptos("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

#End Region


End Class
