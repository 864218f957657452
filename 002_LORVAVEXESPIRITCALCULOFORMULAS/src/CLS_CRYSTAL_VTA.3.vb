' Computes concept 21 and the fixed-amount concepts 21A through 27E for one worker and period,
' writing each concept's Total, Exento and Gravado into the shared mCONCEPTOS collection. Concept
' 21 is split into an exempt part, stored in EX21 and capped at fifteen times the
' GetSalarioMinimo_ value less what EX21 has already accumulated in the annual collection. The
' other concepts here are fully taxable. Most methods add their taxable amount to PGR1 with +=,
' and the 21 variants add EX21 to EXEN, so each should run once per calculation. The proportional
' variant reads concepts 20 and 20A, which must already hold their totals. Exceptions are shown in
' a message box instead of being rethrown, leaving any partial updates in place.
Imports System.Data

Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

#Region "Percepcion 21"
    ''' <summary>
    ''' Entry point for concept 21. A captured 21 is priced and split here, without touching PGR1 or
    ''' EXEN. An uncaptured 21 is handed to one variant chosen by company, category or
    ''' gPARAMS02.TipoPrimaVacacional, and that variant does its own accumulation.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mEXENTO As Double
                Dim sANUAL As Double
                ' Exempt cap for the year. For example, if GetSalarioMinimo_ returns 200, the cap
                ' is 3000.
                sANUAL = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap1 is taken as a count multiplied by the daily wage and the f_pvaca
                        ' percentage. For example, Cap1 = 6, SueldoDiario = 300 and f_pvaca = 25
                        ' give 6 * 300 * 0.25 = 450. Cap2 is used as a flat amount only when Cap1
                        ' is zero.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            .Item("21").Total = 0
                        End If
                    End If

                    ' With an annual collection, the exempt room left is the cap minus EX21's
                    ' AcumuladoAnual. In the first period of the year the accumulation is ignored
                    ' and the whole cap is available.
                    If mCONCEPTOSANUALES IsNot Nothing Then
                        With mCONCEPTOSANUALES("EX21")
                            If mPERIODO.IsAnioInicio Then
                                mEXENTO = sANUAL
                            Else
                                ' Equality is tested on the formatted strings, so a cap and an
                                ' accumulation that print the same leave no room even if their
                                ' binary values differ slightly.
                                If sANUAL.ToString = .AcumuladoAnual.ToString Then
                                    mEXENTO = 0
                                Else
                                    ' For example, a cap of 3000 and an accumulation of 2500 leave
                                    ' 500. A Total of 800 then splits into Exento 500 and Gravado
                                    ' 300 in the final branch below.
                                    mEXENTO = sANUAL - .AcumuladoAnual
                                End If
                            End If
                        End With
                        ' An accumulation above the cap gives negative room, which is clamped to
                        ' zero so it never produces a negative exemption.
                        If mEXENTO < 0 Then mEXENTO = 0
                        ' When the room covers a positive Total, the whole Total is exempt and
                        ' Gravado comes out as zero.
                        If mEXENTO > .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mEXENTO > .Item("21").Total And .Item("21").Total < 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total
                        Else
                            If mEXENTO > 0 Then
                                .Item("EX21").Total = mEXENTO
                                .Item("21").Exento = mEXENTO
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                ' With no room left, 0.01 is stored in EX21 and Exento while
                                ' Gravado keeps the full Total, so Exento plus Gravado exceeds
                                ' Total by 0.01.
                                .Item("EX21").Total = 0.01
                                .Item("21").Exento = 0.01
                                .Item("21").Gravado = .Item("21").Total
                            End If
                        End If
                    Else
                        ' Without an annual collection only this period's Total is compared
                        ' against the full cap. For example, with a cap of 3000, a Total of 3500
                        ' gives Exento 3000 and Gravado 500. A Total at or below the cap is exempt
                        ' in full.
                        If .Item("21").Total > sANUAL And .Item("21").Total > 0 Then
                            .Item("EX21").Total = sANUAL
                            .Item("21").Exento = sANUAL
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    'Funciones específicas para proporcional
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' For company "003" the category alone selects the variant: "C" uses the
                        ' anniversary variant and "S" the proportional one. Any other category
                        ' under "003" leaves concept 21 uncalculated.
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                    'Funciones específicas para proporcional
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                        ' For other companies, "P", "A" and "C" select the proportional,
                        ' anniversary and captured variants. Any other value computes nothing.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    End If
                End If
            End With
            Return Nothing
        Catch ex As Exception
            ' After an exception the function ends without an explicit return, and concept values
            ' already written stay as they are.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 21 as a percentage of concepts 20 and 20A, unless it was captured. It then
    ''' splits the amount into exempt and taxable parts and adds the taxable excess to PGR1 and EX21
    ''' to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mEXENTO As Double
                Dim sANUAL As Double
                sANUAL = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            If .Item("21").Cap3 <> 0 Then
                                ' Cap3 is a percentage applied to the sum of the 20 and 20A
                                ' totals. It is used only when Cap1 and Cap2 are both zero.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If
                        End If
                    End If
                Else
                    ' For example, 20 = 4000 and 20A = 500 with f_pvaca = 25 give (4000 + 500) *
                    ' 0.25 = 1125. Concepts 20 and 20A must already be computed when this runs.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)


                    ' Cap1 is overwritten with the combined Cap1 of 20 and 20A, so the stored
                    ' count reflects both sources.
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If


                If mCONCEPTOSANUALES IsNot Nothing Then

                    With mCONCEPTOSANUALES("EX21")
                        If mPERIODO.IsAnioInicio Then
                            mEXENTO = sANUAL
                        Else
                            If sANUAL.ToString = .AcumuladoAnual.ToString Then
                                mEXENTO = 0
                            Else
                                mEXENTO = sANUAL - .AcumuladoAnual
                            End If
                        End If
                    End With
                    If mEXENTO < 0 Then mEXENTO = 0
                    ' Room above the Total makes everything exempt. Unlike the entry point, this
                    ' test is not limited to positive totals.
                    If mEXENTO > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If mEXENTO > 0 Then
                            .Item("EX21").Total = mEXENTO
                            ' Only the part above the remaining room reaches PGR1. For example, a
                            ' Total of 800 with room of 500 adds 300. The 0.01 branch below adds
                            ' nothing to PGR1.
                            .Item("PGR1").Total += .Item("21").Total - mEXENTO
                            .Item("21").Exento = mEXENTO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0.01
                            .Item("21").Exento = 0.01
                            .Item("21").Gravado = .Item("21").Total
                        End If
                    End If
                Else
                    If .Item("21").Total > sANUAL And .Item("21").Total > 0 Then
                        .Item("EX21").Total = sANUAL
                        ' With no annual collection, the excess over the full cap is what PGR1
                        ' receives.
                        .Item("PGR1").Total += .Item("21").Total - sANUAL
                        .Item("21").Exento = sANUAL
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' Runs on every path, so EXEN grows by whatever EX21 holds after this call,
                ' including the 0.01 case.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays concept 21 only when the worker's hire anniversary in the exercise year falls inside
    ''' the accumulation window set by gPARAMS02.Frecuencia_PrimaVac. Days and percentage come from
    ''' the seniority table, with the worker's own factors as fallback.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mEXENTO As Double
                Dim sANUAL As Double
                sANUAL = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' A FechaIngreso equal to Date.MinValue is treated as unset, and FechaAlta is used
                ' instead.
                Dim FechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                Dim viento As Date
                ' In a non-leap exercise a 29 February hire date is moved to the 28th, so the
                ' anniversary still forms a real date.
                If mPERIODO.IsBisiesto = False And FechaIngreso.Day.ToString = "29" And FechaIngreso.Month.ToString = "2" Then
                    FechaIngreso = FechaIngreso.AddDays(-1)
                End If
                ' The anniversary and the month bounds below are built as dates from their
                ' parts, so they do not depend on the culture's date order.
                viento = New Date(mPERIODO.Ejercicio, FechaIngreso.Month, FechaIngreso.Day)

                Dim sACUMULADO As Boolean = False
                Dim InicioAcumulado As Date
                Dim FinAcumulado As Date

                ' "PA" makes the current period the window and always allows payment.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    InicioAcumulado = mPERIODO.FechaInicial
                    FinAcumulado = mPERIODO.FechaFinal
                    sACUMULADO = True
                End If

                ' "IM" and "FM" use the MesAcumula month as the window but allow payment only in
                ' the month's first ("IM") or last ("FM") period. Any other frequency leaves
                ' sACUMULADO False, and nothing is paid.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ' The window is the whole MesAcumula month. Dias_Mes must be that month's
                    ' last day for the date to be valid.
                    InicioAcumulado = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, 1)
                    FinAcumulado = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, mPERIODO.Dias_Mes)

                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        sACUMULADO = True
                    End If
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        sACUMULADO = True
                    End If
                End If

                Dim mAÑOS As Double
                Dim dVacas As Integer = 0
                Dim dPerc As Integer = 0

                ' These defaults hold when no seniority row matches below.
                dVacas = mTRABAJADOR.f_vaca
                dPerc = mTRABAJADOR.f_pvaca

                ' The worker must have been hired before the window opens, so a hire date inside
                ' the window pays nothing. The anniversary must also lie within the window's
                ' bounds, inclusive.
                If sACUMULADO = True And FechaIngreso < InicioAcumulado And InicioAcumulado <= viento And _
               FinAcumulado >= viento Then

                    'calculo de los días de vacaciones

                    mAÑOS = DateDiff(DateInterval.Day, FechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365

                    ' Whole years are counted to two months before the period start, then one is
                    ' added. For example, a hire on 2015-03-10 and a period starting 2020-03-01
                    ' give 1758 days to 2020-01-01, and 1758 / 365 = 4.8. That truncates to 4, so
                    ' the lookup uses 5.
                    mAÑOS = Convert.ToDouble(Decimal.Truncate(mAÑOS))

                    mAÑOS += 1

                    Dim drVACA() As DataRow
                    ' Single quotes in the worker type are doubled so the DataTable filter literal
                    ' stays well formed. mAÑOS is a whole number at this point, so it formats
                    ' without decimals.
                    drVACA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAÑOS & "'")
                    If drVACA.Length > 0 Then
                        dVacas = drVACA(0)("dias_vacaciones")
                        dPerc = drVACA(0)("porcentaje_prima")
                    End If

                    ' Cap1 records the days used, so the stored count matches the table row when
                    ' one was found.
                    .Item("21").Total = dVacas * mTRABAJADOR.SueldoDiario * (dPerc / 100)
                    .Item("21").Cap1 = dVacas

                    If mCONCEPTOSANUALES IsNot Nothing Then

                        With mCONCEPTOSANUALES("EX21")

                            If mPERIODO.IsAnioInicio Then
                                mEXENTO = sANUAL
                            Else
                                If sANUAL.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                    mEXENTO = 0
                                Else
                                    mEXENTO = sANUAL - .AcumuladoAnual
                                End If

                            End If

                        End With

                        If mEXENTO < 0 Then mEXENTO = 0
                        If mEXENTO > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            If mEXENTO > 0 Then
                                .Item("EX21").Total = mEXENTO
                                .Item("21").Exento = mEXENTO
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                ' Unlike the other variants, the 0.01 exemption here is also
                                ' subtracted from Gravado, so Exento plus Gravado equals Total.
                                If mEXENTO = 0 Then
                                    .Item("EX21").Total = 0.01
                                    .Item("21").Exento = 0.01
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        End If
                    Else
                        If .Item("21").Total > sANUAL And .Item("21").Total > 0 Then
                            .Item("EX21").Total = sANUAL
                            ' Only the path without an annual collection adds a taxable excess to
                            ' PGR1 in this variant.
                            .Item("PGR1").Total += .Item("21").Total - sANUAL
                            .Item("21").Exento = sANUAL
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' This also runs when no anniversary fell in the window, adding whatever EX21
                ' already holds.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 21 from captured values only. An uncaptured 21 keeps the Total it already
    ''' had, which is still split and accumulated below.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mEXENTO As Double
                Dim sANUAL As Double
                sANUAL = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                ' A nonzero Cap1 forces Cap2 to the worker's f_pvaca percentage before pricing.
                ' Otherwise Cap3 is taken as a flat amount.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                If mCONCEPTOSANUALES IsNot Nothing Then
                    With mCONCEPTOSANUALES("EX21")
                        If mPERIODO.IsAnioInicio Then
                            mEXENTO = sANUAL
                        Else
                            ' No string-equality check and no 0.01 case here. Zero room sends the
                            ' whole Total to PGR1, with EX21 and Exento both zero.
                            mEXENTO = sANUAL - .AcumuladoAnual
                        End If
                    End With
                    If mEXENTO < 0 Then mEXENTO = 0
                    If mEXENTO > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        ' For example, a Total of 800 with room of 500 gives EX21 500 and adds 300
                        ' to PGR1.
                        .Item("EX21").Total = mEXENTO
                        .Item("PGR1").Total += .Item("21").Total - mEXENTO
                        .Item("21").Exento = mEXENTO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If .Item("21").Total > sANUAL And .Item("21").Total > 0 Then
                        .Item("EX21").Total = sANUAL
                        .Item("PGR1").Total += .Item("21").Total - sANUAL
                        .Item("21").Exento = sANUAL
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                .Item("EXEN").Total += .Item("EX21").Total
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 21A is taken from Cap1 when captured and is entirely taxable. A Total that was not
    ''' captured is still added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then .Item("21A").Total = .Item("21A").Cap1
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Percepcion 22"
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the Total, whether or not the concept is
    ''' flagged as captured. If all three are zero, the prior Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    If .Item("22").Cap2 <> 0 Then
                        .Item("22").Total = .Item("22").Cap2
                    Else
                        If .Item("22").Cap3 <> 0 Then .Item("22").Total = .Item("22").Cap3
                    End If
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Percepcion 23"
    ''' <summary>
    ''' Same pattern as 21A: Cap1 when captured, fully taxable, added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then .Item("23").Total = .Item("23").Cap1
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Percepcion 24"
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The captured amount is stored negated, so Total and Gravado are negative. This
                ' concept is not added to PGR1.
                If .Item("24").Capturado Then .Item("24").Total = .Item("24").Cap1 * -1
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Percepcion 25"
    ''' <summary>
    ''' Chooses the Total the same way as concept 22: the first nonzero capture wins, and all-zero
    ''' keeps the prior Total.
    ''' </summary>
    Public Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                Else
                    If .Item("25").Cap2 <> 0 Then
                        .Item("25").Total = .Item("25").Cap2
                    Else
                        If .Item("25").Cap3 <> 0 Then .Item("25").Total = .Item("25").Cap3
                    End If
                End If
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Percepcion 27"
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Number of days in the calendar month of the period's start date, used as the
                ' divisor for the default case.
                Dim mTOTALDIAS As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Paid days are DVIG + DVAC + SEPD + DPEND less the sum of DIASF, DIASP and DIASS.
                ' For example, 15 + 0 + 0 + 0 - (1 + 0 + 0) gives 14.
                Dim dDiasAyuda As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                dDiasAyuda -= .Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total

                If .Item("27").Capturado Then
                    ' Cap1 is prorated per day by a divisor of 30 for company "008", 15 for
                    ' category "C", or otherwise the month's length. For example, Cap1 = 3100 in a
                    ' 31-day month with 20 paid days gives 2000.
                    If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30) * dDiasAyuda
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = (.Item("27").Cap1 / 15) * dDiasAyuda
                        Else
                            .Item("27").Total = (.Item("27").Cap1 / mTOTALDIAS) * dDiasAyuda
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 when captured, otherwise the existing Total. Fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then .Item("27B").Total = .Item("27B").Cap1
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is reset first, so an uncaptured 27D contributes zero instead of a
                ' leftover value.
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then .Item("27D").Total = .Item("27D").Cap1

                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' As with 27D, the reset means only a captured amount ever reaches PGR1.
                .Item("27E").Total = 0

                If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1

                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

#End Region
End Class
