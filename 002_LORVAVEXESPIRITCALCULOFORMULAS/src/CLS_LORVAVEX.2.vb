' Computes payroll amounts for one worker in one period, covering the concepts keyed "19", "20",
' "21", "22" and "29". Results are written into the shared concept collection mCONCEPTOS. Each
' method reads the captured inputs of its concept (Cap1, Cap2, Cap3 and the Capturado flag), sets
' Total, and splits that total into Exento and Gravado. Running totals "PGR1" and "EXEN" are
' increased with +=, so each method must run once per calculation and after any concept it reads;
' for example, the proportional prima reads "20" and "20A". p_21_PRIMA_VACACIONAL_ hands
' uncaptured "21" to one of three variants, which can cap the exempt part by the year's
' accumulated "EX21" taken from mCONCEPTOSANUALES. Errors are caught inside each method and shown
' in a message box.
Imports System
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports Minetra.AppRoot
Imports NEWVARIABLES = LORVAVEX.ESPIRIT.MODVARIABLES
Imports VARIABLES = LORVAVEX.ESPIRIT.MODCONEXION
Imports LORVAVEX.ESPIRIT.MODCONEXION
Imports LORVAVEX.ESPIRIT.MODFORMULAS
Imports System.Math

Imports GLOBALES = LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Uses the first non-zero capture in the order Cap3, Cap2, Cap1. The exempt part is capped at
    ''' GetSalarioMinimo_ times the day count (Cap2 or Cap1), and only the excess goes to "PGR1". No
    ''' return value is ever assigned, so callers rely only on the changes made to mCONCEPTOS.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO ,ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim DiasLaborados As Double = .Item("DVIG").Total - .Item("DAUS").Total

                        If DiasLaborados <> 0 Then
                            ' If Capturado is true but all three captures are zero, no inner
                            ' branch assigns a Total, so "19" keeps whatever values it already
                            ' held.
                            If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 _
                                Or .Item("19").Capturado Then

                                ' On the Cap3 path, Cap2 is the day count and Cap3 replaces
                                ' gPARAMS02.PrimaDominical as the rate. Example: Cap2=2,
                                ' SueldoDiario=500, Cap3=0.25 gives a Total of 250. With
                                ' GetSalarioMinimo_ at 200 the cap is 400, so all 250 is exempt.
                                If .Item("19").Cap3 <> 0 Then
                                    .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * _
                                                        .Item("19").Cap3

                                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                    ' Example: a Total of 1000 against a cap of 400 gives EX19 and
                                    ' Exento of 400, Gravado of 600, and adds 600 to PGR1.
                                    If .Item("19").Total > (SalarioMinimo * .Item("19").Cap2) Then
                                        .Item("EX19").Total = SalarioMinimo * .Item("19").Cap2
                                        .Item("PGR1").Total += .Item("19").Total - (SalarioMinimo * .Item("19").Cap2)

                                        .Item("19").Exento = SalarioMinimo * .Item("19").Cap2
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        ' Fully exempt: Gravado becomes zero and PGR1 is not
                                        ' increased.
                                        .Item("EX19").Total = .Item("19").Total

                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                Else
                                    ' The Cap2 path applies the configured rate and skips the
                                    ' exclusion-list and rest-day checks that the Cap1 path
                                    ' performs.
                                    If .Item("19").Cap2 <> 0 Then
                                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * _
                                                            gPARAMS02.PrimaDominical

                                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                        If .Item("19").Total > (SalarioMinimo * .Item("19").Cap2) Then
                                            .Item("EX19").Total = SalarioMinimo * .Item("19").Cap2
                                            .Item("PGR1").Total += .Item("19").Total - (SalarioMinimo * .Item("19").Cap2)

                                            .Item("19").Exento = SalarioMinimo * .Item("19").Cap2
                                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                        Else
                                            .Item("EX19").Total = .Item("19").Total

                                            .Item("19").Exento = .Item("19").Total
                                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                        End If
                                    Else
                                        If .Item("19").Cap1 <> 0 Then
                                            ' Each exclusion list is a text searched for
                                            ' ",value,", so a list must start and end with a comma
                                            ' for its first and last entries to match. Example:
                                            ' ",A,B," matches a trimmed TipoTrabajador of "B" but
                                            ' not "AB".
                                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                                Exit Function
                                            End If
                                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                                Exit Function
                                            End If
                                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                                Exit Function
                                            End If
                                            ' The comparison is exact upper-case text after Trim.
                                            ' A worker whose first or second rest day is "DOMINGO"
                                            ' gets nothing.
                                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or _
                                                mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                                Exit Function
                                            End If

                                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * _
                                                                gPARAMS02.PrimaDominical

                                            Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                            If .Item("19").Total > (SalarioMinimo * .Item("19").Cap1) Then
                                                .Item("EX19").Total = SalarioMinimo * .Item("19").Cap1
                                                .Item("PGR1").Total += .Item("19").Total - (SalarioMinimo * .Item("19").Cap1)

                                                .Item("19").Exento = SalarioMinimo * .Item("19").Cap1
                                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                            Else
                                                .Item("EX19").Total = .Item("19").Total

                                                .Item("19").Exento = .Item("19").Total
                                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                            End If
                                        End If
                                    End If
                                End If

                            End If
                        End If

                        ' Adds whatever EX19 currently holds, even on paths where no branch above
                        ' assigned it.
                        .Item("EXEN").Total += .Item("EX19").Total

                    End With
                End With
            End With

        Catch ex As Exception
            ' The exception is shown and swallowed. Concepts already changed before the failure
            ' keep their new values.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes vacation pay "20", which is always fully gravado.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        ' A captured Cap1 counts days paid at SueldoDiario. A captured Cap1 of
                        ' zero makes Cap2 a fixed amount instead.
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario

                            ' Copying the day count into DVAC.Cap1 keeps the vacation-days concept
                            ' in step with the captured days.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total

                            ' Storing the days in Cap1 lets the proportional prima variant sum
                            ' "20".Cap1 and "20A".Cap1 as its day count.
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    .Item("PGR1").Total += .Item("20").Total

                    ' Example: 6 DVAC days at a SueldoDiario of 500 give a Total of 3000, Exento 0
                    ' and Gravado 3000, and add 3000 to PGR1.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured "21" is computed here directly. Otherwise one variant is chosen by
    ''' TipoPrimaVacacional; any value other than "P", "A" or "C" leaves "21" untouched. The
    ''' variants add EX21 to EXEN themselves, while the captured path here does not add to EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' The exempt ceiling for "21" is fifteen times GetSalarioMinimo_. For
                        ' example, 200 gives a ceiling of 3000; the same figure is used by every
                        ' variant.
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        If .Item("21").Capturado Then

                            If .Item("21").Cap1 <> 0 Then
                                ' f_pvaca is a percentage. Example: Cap1=10, SueldoDiario=500,
                                ' f_pvaca=25 gives 10*500*0.25 = 1250.
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            Else
                                .Item("21").Total = 0
                            End If

                            ' A zero Total skips the exemption split, so EX21, Exento and Gravado
                            ' keep their earlier values.
                            If .Item("21").Total <> 0 Then
                                ' Example with a ceiling of 3000: a Total of 1250 is fully exempt,
                                ' while a Total of 4000 gets Exento 3000 and Gravado 1000.
                                If SalarioMinimo > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += .Item("21").Total - SalarioMinimo

                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = SalarioMinimo

                                    .Item("21").Exento = SalarioMinimo
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                        Else
                            ' The comparison is exact and case-sensitive. The annual collection is
                            ' passed on so the variants can cap the exemption by the year's
                            ' accumulated EX21.
                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The proportional prima is a percentage of vacation pay "20" plus "20A". It must run after
    ''' both of those totals are final. Captures are used in the order Cap1 (days with f_pvaca),
    ''' Cap2 (fixed amount), Cap3 (percentage).
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mConceptoAnual As CLS_CONCEPTO
        Dim Acumulada_EX_21 As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        If .Item("21").Capturado Then

                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            ElseIf .Item("21").Cap3 <> 0 Then
                                ' Example: "20" totals 3000, "20A" totals 1000 and Cap3 is 25,
                                ' giving (3000+1000)*0.25 = 1000.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If

                        Else
                            ' When uncaptured, the worker's f_pvaca is applied to the same sum.
                            ' Cap1 records the combined days of "20" and "20A".
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)

                            .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                        End If

                        ' With annual data, the remaining exemption is the ceiling minus the EX21
                        ' already accumulated this year. In the first period of the year, the full
                        ' ceiling is available.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            mConceptoAnual = mCONCEPTOSANUALES.Item("EX21")

                            If mPERIODO.IsAnioInicio Then
                                Acumulada_EX_21 = SalarioMinimo
                            Else
                                ' The values are compared by their text forms. When the texts
                                ' match, the ceiling counts as used up and the remaining exemption
                                ' is zero.
                                If SalarioMinimo.ToString() = mConceptoAnual.AcumuladoAnual.ToString Then
                                    Acumulada_EX_21 = 0
                                Else
                                    ' Example: a ceiling of 3000 and 2200 accumulated leave 800. A
                                    ' Total of 1000 then splits into Exento 800 and Gravado 200,
                                    ' adding 200 to PGR1.
                                    Acumulada_EX_21 = SalarioMinimo - mConceptoAnual.AcumuladoAnual
                                End If
                            End If
                            ' An accumulated amount above the ceiling would give a negative
                            ' remainder, so it is clamped to zero.
                            If Acumulada_EX_21 < 0 Then Acumulada_EX_21 = 0

                            ' When the remainder covers the whole Total, everything is exempt and
                            ' PGR1 is not increased.
                            If Acumulada_EX_21 > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total

                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            ElseIf Acumulada_EX_21 > 0 Then
                                .Item("EX21").Total = Acumulada_EX_21

                                .Item("PGR1").Total += .Item("21").Total - Acumulada_EX_21

                                .Item("21").Exento = Acumulada_EX_21
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                ' When the exemption is exhausted, EX21 and Exento take the fixed
                                ' 0.01 and Gravado takes the whole Total.
                                .Item("EX21").Total = 0.01

                                .Item("21").Exento = 0.01
                                .Item("21").Gravado = .Item("21").Total
                            End If
                        Else
                            ' Without annual data, the ceiling applies to this period alone. A
                            ' negative Total fails the >= 0 test and falls into the else branch.
                            If SalarioMinimo > .Item("21").Total And .Item("21").Total >= 0 Then
                                .Item("EX21").Total = .Item("21").Total

                                .Item("PGR1").Total += .Item("21").Total - SalarioMinimo

                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = SalarioMinimo

                                .Item("21").Exento = SalarioMinimo
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                    End With
                End With
            End With


            ' This sits outside the nested With blocks but inside Try, so an exception earlier
            ' skips it.
            With mCONCEPTOS
                .Item("EXEN").Total += .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays "21" only when this year's anniversary of the worker falls inside the payment window
    ''' and the frequency setting allows payment. The days come from f_vaca and the percentage from
    ''' f_pvaca.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mConceptoAnual As CLS_CONCEPTO
        Dim Acumulada_EX_21 As Double

        Dim TieneAniver As String

        Dim FechaAniversario As Date
        Dim FechaInicioPeriodo As Date
        Dim FechaFinalPeriodo As Date
        Dim bTienePago As Boolean = False

        Dim DiasVac As Integer = 0
        Dim PorVac As Integer = 0

        Dim esbisiesto As Boolean = False

        Dim DiasTranscurridos As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        ' IIf evaluates both arguments. FechaAlta is used only when FechaIngreso
                        ' equals Nothing, which is the default Date.
                        FechaAniversario = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                        esbisiesto = (Not mPERIODO.IsBisiesto) And (FechaAniversario.Day.ToString() = "29")

                        If esbisiesto And FechaAniversario.Month.ToString() = "2" Then
                            FechaAniversario = FechaAniversario.AddDays(-1)
                        End If

                        ' The anniversary is built as day/month/year text and read with CDate, so
                        ' the result depends on the current culture reading the day first.
                        TieneAniver = FechaAniversario.Day.ToString() + "/" + FechaAniversario.Month.ToString() + "/" + _
                                      mPERIODO.Ejercicio.ToString().Trim()

                        If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                            FechaInicioPeriodo = mPERIODO.FechaInicial()
                            FechaFinalPeriodo = mPERIODO.FechaFinal()
                            bTienePago = True
                        ElseIf gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                            ' The month's first and last day are also built as culture-dependent
                            ' day/month/year text, ending at Dias_Mes.
                            FechaInicioPeriodo = CDate("1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                            FechaFinalPeriodo = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                            If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                                bTienePago = True
                            End If

                            If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                                bTienePago = True
                            End If
                        End If

                        DiasVac = mTRABAJADOR.f_vaca

                        PorVac = mTRABAJADOR.f_pvaca

                        ' The base date must be strictly before the window start, which excludes a
                        ' worker whose base date falls inside the window. This year's anniversary
                        ' must lie within the window, with both ends inclusive.
                        If bTienePago And FechaAniversario < FechaInicioPeriodo And FechaInicioPeriodo <= CDate(TieneAniver) _
                           And FechaFinalPeriodo >= CDate(TieneAniver) Then

                            DiasTranscurridos = DateDiff(DateInterval.Day, FechaAniversario, mPERIODO.FechaInicial.AddMonths(-2)) / 365

                            DiasTranscurridos = Decimal.Truncate(DiasTranscurridos)

                            DiasTranscurridos += 1

                            ' Example: f_vaca=12, SueldoDiario=500, f_pvaca=25 gives 12*500*0.25 =
                            ' 1500, and Cap1 records the 12 days.
                            .Item("21").Total = DiasVac * mTRABAJADOR.SueldoDiario * (PorVac / 100)

                            .Item("21").Cap1 = DiasVac

                            ' For ClaveCompania "009", Cap3 stores Total/365 and Total is
                            ' recomputed as Cap3 times dia_. dias is the day difference from a
                            ' fixed reference date to this year's anniversary, limited to at most
                            ' 365.
                            If mTRABAJADOR.ClaveCompania.Trim() = "009" Then

                                .Item("21").Cap3 = .Item("21").Total / 365

                                Dim aniversarioSubsidio As Date = New Date(2014, 1, 16)
                                Dim fechaAniversarioPeriodo As Date = New Date(mPERIODO.Ejercicio, FechaAniversario.Month, FechaAniversario.Day)
                                Dim dias As Long = Math.Min(DateDiff(DateInterval.Day, aniversarioSubsidio, fechaAniversarioPeriodo), 365)
                                Dim mPERIODOFinal As DateTime = mPERIODO.FechaFinal()
                                Dim dia_ As Integer = dias And (mPERIODOFinal >= fechaAniversarioPeriodo)
                                .Item("21").Total = .Item("21").Cap3 * dia_
                            End If

                            ' Uses the same remaining-ceiling logic as the proportional variant,
                            ' except that both text forms are trimmed before comparing.
                            If Not mCONCEPTOSANUALES Is Nothing Then


                                mConceptoAnual = mCONCEPTOSANUALES.Item("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    Acumulada_EX_21 = SalarioMinimo
                                Else
                                    If SalarioMinimo.ToString().Trim() = mConceptoAnual.AcumuladoAnual.ToString().Trim() Then
                                        Acumulada_EX_21 = 0
                                    Else
                                        Acumulada_EX_21 = SalarioMinimo - mConceptoAnual.AcumuladoAnual
                                    End If
                                End If
                                If Acumulada_EX_21 < 0 Then Acumulada_EX_21 = 0

                                ' When the remainder covers the whole Total, everything is exempt.
                                If Acumulada_EX_21 > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total

                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                ElseIf Acumulada_EX_21 > 0 Then
                                    .Item("EX21").Total = Acumulada_EX_21

                                    .Item("21").Exento = Acumulada_EX_21
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf Acumulada_EX_21 = 0 Then
                                    .Item("EX21").Total = 0.01

                                    .Item("21").Exento = 0.01
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If

                            Else
                                ' Without annual data, a Total above the ceiling splits with the
                                ' excess going to PGR1. A Total that is zero, negative or within
                                ' the ceiling goes wholly to EX21.
                                If SalarioMinimo < .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = SalarioMinimo

                                    .Item("PGR1").Total += .Item("21").Total - SalarioMinimo

                                    .Item("21").Exento = SalarioMinimo
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total

                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                        End If

                    End With
                End With
            End With

            ' This runs even when no anniversary payment was made, adding EX21's current value.
            With mCONCEPTOS
                .Item("EXEN").Total += .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes "21" from captures only when Capturado is set or Cap3 is non-zero; otherwise the
    ''' existing Total is kept.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mConceptoAnual As CLS_CONCEPTO
        Dim Acumulada_EX_21 As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                            ' Both Cap1 (days) and Cap2 (percent) must be non-zero; otherwise Cap3
                            ' is taken as a fixed amount. Example: 10 days at 500 with Cap2=25
                            ' gives 1250.
                            If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            Else
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        End If

                        If Not mCONCEPTOSANUALES Is Nothing Then
                            mConceptoAnual = mCONCEPTOSANUALES.Item("EX21")

                            If mPERIODO.IsAnioInicio Then
                                Acumulada_EX_21 = SalarioMinimo
                            Else
                                ' Unlike the other variants, there is no text-equality test here.
                                ' The remainder is simply the ceiling minus the accumulated
                                ' amount, clamped at zero next.
                                Acumulada_EX_21 = SalarioMinimo - mConceptoAnual.AcumuladoAnual
                            End If
                            If Acumulada_EX_21 < 0 Then Acumulada_EX_21 = 0

                            If Acumulada_EX_21 > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total

                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = Acumulada_EX_21

                                .Item("PGR1").Total += .Item("21").Total - Acumulada_EX_21

                                .Item("21").Exento = Acumulada_EX_21
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        Else
                            ' Without annual data, the fifteen-fold ceiling applies to this period
                            ' alone.
                            If SalarioMinimo > .Item("21").Total And .Item("21").Total >= 0 Then
                                .Item("EX21").Total = .Item("21").Total

                                .Item("PGR1").Total += .Item("21").Total - SalarioMinimo

                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = SalarioMinimo

                                .Item("21").Exento = SalarioMinimo
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                        ' This sits inside the With block within Try, so it is skipped if an
                        ' earlier step throws.
                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero capture in the order Cap1, Cap2, Cap3 becomes Total. For example, Cap1=0,
    ''' Cap2=300, Cap3=500 gives 300. If all are zero, the previous Total stays and is still added
    ''' to PGR1.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

                ' No part of this concept is exempt, so Gravado always equals Total.
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same selection as concept "22": the first non-zero of Cap1, Cap2, Cap3 becomes Total, which
    ''' is fully gravado and added to PGR1.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total

                ' Exento is forced to zero, so the whole Total is reported as gravado.
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

End Class
