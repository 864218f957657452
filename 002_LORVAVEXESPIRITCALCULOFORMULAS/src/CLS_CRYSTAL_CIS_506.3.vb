' Computes a group of payroll earning concepts for one worker in one period. Every method reads
' and writes entries of a shared concepts collection keyed by codes such as "20", "21", "DVAC",
' "PGR1", "EX21" and "EXEN", sets a concept's Total and then splits it into Exento and Gravado,
' where Gravado = Total − Exento. The vacation premium "21" enters through p_21_PRIMA_VACACIONAL_,
' which routes to a proportional, anniversary or captured variant by company key and
' gPARAMS02.TipoPrimaVacacional. Order matters: day counters such as DVAC, DNOM and DPEND and the
' totals of "20" and "20A" must be filled before the methods that read them. Each method catches
' its own exceptions and shows them in a message box, leaving the concepts it already changed as
' they are, and no function assigns a return value.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.LOGICA
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO
#Region "PERCEPCIONES"


#Region "20 VACACIONES,  21 PRIMA VACACIONAL, 22 PREMIOS"

    ''' <summary>
    ''' Vacation pay "20". When captured, a nonzero Cap1 is a day count paid at the daily salary and
    ''' is copied into DVAC's Cap1, and a zero Cap1 makes Cap2 the amount. When not captured, DVAC's
    ''' total days drive it. Example: Cap1 = 6, SueldoDiario = 500 gives Total 3000. When neither
    ''' path sets Total, the earlier Total stays and is still added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador_ = mTRABAJADOR
            Dim oConceptos_ = mCONCEPTOS
            If oConceptos_("20").Capturado = True Then
                If oConceptos_("20").Cap1 <> 0.0 Then
                    oConceptos_("20").Total = oConceptos_("20").Cap1 * oTrabajador_.SueldoDiario
                    oConceptos_("DVAC").Cap1 = oConceptos_("20").Cap1
                Else
                    oConceptos_("20").Total = oConceptos_("20").Cap2
                End If
            Else
                If oConceptos_("DVAC").Total > 0.0 Then
                    oConceptos_("20").Total = oTrabajador_.SueldoDiario * oConceptos_("DVAC").Total
                    oConceptos_("20").Cap1 = oConceptos_("DVAC").Total
                End If
            End If
            oConceptos_("PGR1").Total += oConceptos_("20").Total
            ' The whole vacation payment is taxable, so Gravado equals Total.
            oConceptos_("20").Exento = 0.0
            oConceptos_("20").Gravado = oConceptos_("20").Total - oConceptos_("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation pay "20A". Looks up vacation days for the worker type and seniority,
    ''' turns them into a per-day factor (days / 365) and pays factor × (DNOM + DPEND + leap
    ''' increment) × daily salary. Example: 12 days gives 0.03288; with DNOM 15, DPEND 0, increment
    ''' 1 and salary 400 this is 0.03288 × 16 × 400 ≈ 210.41. Unlike "20", it is not added to PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos_ = mCONCEPTOS
            Dim oTrabajador_ = mTRABAJADOR
            Dim oPeriodo_ = mPERIODO

            Dim oResultados() As DataRow
            Dim nTotDias As Integer
            Dim nDiasVacaciones, nPorcPrima As Double
            Dim nAntig, nBisiIncremento As Integer

            Dim nDiasXMes As Integer = DateTime.DaysInMonth(Year(oPeriodo_.FechaInicial), Month(oPeriodo_.FechaInicial))

            nBisiIncremento = 0
            ' The extra day applies only in a 31-day month, for a category starting with "Q", in
            ' the month-closing period, for a worker type starting with "C", and when
            ' PagoConfianza is set. VB's And evaluates every operand, so each property is read
            ' even when an earlier test is false.
            If nDiasXMes = 31 And Mid(oPeriodo_.Categoria, 1, 1) = "Q" And oPeriodo_.IsMesFin And Mid(oTrabajador_.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                nBisiIncremento = 1
            End If

            ' Completed years plus one. A December hire has antiguedad 1 in the following
            ' January.
            nAntig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            oResultados = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & nAntig & "'")
            nTotDias = 0
            nPorcPrima = 0
            nDiasVacaciones = 0
            ' With no matching table row the factor stays 0, so "20A" and the Cap1 of "21" both
            ' come out zero.
            If oResultados.Length > 0 Then
                nTotDias = CInt(oResultados(0)("dias_vacaciones"))
                nPorcPrima = CDbl(oResultados(0)("porcentaje_prima"))
                ' nTotDias is an Integer, but "/" yields a Double, so the fraction is kept.
                nDiasVacaciones = nTotDias / 365

            End If

            ' Marking "21" as captured with the daily factor in Cap1 makes a later
            ' p_21_PRIMA_VACACIONAL_ call take its captured path, which pays Cap1 × daily salary ×
            ' f_pvaca%.
            oConceptos_("21").Cap1 = nDiasVacaciones
            oConceptos_("21").Capturado = True
            oConceptos_("20A").Cap1 = nDiasVacaciones
            oConceptos_("20A").Total = nDiasVacaciones * (oConceptos_("DNOM").Total + oConceptos_("DPEND").Total + nBisiIncremento) * oTrabajador_.SueldoDiario
            oConceptos_("20A").Exento = 0.0
            oConceptos_("20A").Gravado = oConceptos_("20A").Total
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Entry point for the vacation premium "21". A captured concept is priced and split here.
    ''' Otherwise the work is delegated by company key and premium type. Only the delegated variants
    ''' add EX21 into EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos_ = mCONCEPTOS
            Dim oTrabajador_ = mTRABAJADOR
            Dim oPeriodo_ = mPERIODO
            Dim oConceptosAnuales_ = mCONCEPTOSANUALES

            ' IIf evaluates both arguments and returns Object. The exempt ceiling is 15 daily UMA
            ' or 15 daily minimum wages, e.g. UMA 100 gives 1500.
            Dim nLimiteExento As Double = IIf(oConceptos_("21").Exento_UMA _
                                        , gPARAMS02.UMA_Diario * 15 _
                                        , gPARAMS02.SalarioMinimoDf * 15)

            ' The captured path takes the EX21 already accumulated this year off the limit. It
            ' does not add EX21 into EXEN; c_EXEN_EXENTOS_NOMINA_ sums the Exento parts later.
            If oConceptos_("21").Capturado = True Then
                ' Example: 6 days × salary 500 × f_pvaca 25 / 100 = 750.
                If oConceptos_("21").Cap1 <> 0.0 Then
                    oConceptos_("21").Total = oConceptos_("21").Cap1 * oTrabajador_.SueldoDiario * (oTrabajador_.f_pvaca / 100)
                ElseIf oConceptos_("21").Cap2 <> 0.0 Then
                    oConceptos_("21").Total = oConceptos_("21").Cap2
                Else
                    oConceptos_("21").Total = 0.0
                End If
                ' Resetting EX21 first means a zero premium leaves no exempt amount from an
                ' earlier run.
                oConceptos_("EX21").Total = 0.0
                If Not oConceptosAnuales_ Is Nothing AndAlso Not oPeriodo_.IsAnioInicio Then
                    ' Outside the year's first period, the ceiling shrinks by what EX21 has
                    ' accumulated this year, floored at 0. Example: 1500 − 1200 = 300.
                    nLimiteExento = Math.Max(0.0, nLimiteExento - oConceptosAnuales_("EX21").AcumuladoAnual)
                End If

                ' A zero Total leaves Exento and Gravado of "21" as they were.
                If oConceptos_("21").Total <> 0 Then
                    ' When the ceiling strictly exceeds the premium, the whole premium is exempt.
                    ' Example: premium 750 and ceiling 1500 give Exento 750 and Gravado 0.
                    If nLimiteExento > oConceptos_("21").Total Then
                        oConceptos_("EX21").Total = oConceptos_("21").Total
                        oConceptos_("PGR1").Total += (oConceptos_("21").Total - nLimiteExento)
                        oConceptos_("21").Exento = oConceptos_("21").Total
                        oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                    Else
                        ' When the ceiling is reached, only the ceiling is exempt. Example:
                        ' premium 750 and remaining ceiling 300 give Exento 300 and Gravado 450.
                        oConceptos_("EX21").Total = nLimiteExento
                        oConceptos_("21").Exento = nLimiteExento
                        oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                    End If
                End If
            Else
                ' For company key "003", only category "C" gets a computed premium here. Any other
                ' "003" category leaves "21" untouched.
                If oTrabajador_.ClaveCompania.Trim = "003" And oTrabajador_.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oTrabajador_, oPeriodo_, oConceptos_, oConceptosAnuales_)
                End If

                ' For other companies the premium type picks the variant. Any value other than
                ' "P", "A" or "C" leaves "21" untouched.
                If oTrabajador_.ClaveCompania.Trim <> "003" Then
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTrabajador_, oPeriodo_, oConceptos_, oConceptosAnuales_)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oTrabajador_, oPeriodo_, oConceptos_, oConceptosAnuales_)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(oTrabajador_, oPeriodo_, oConceptos_, oConceptosAnuales_)
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Premium as a percentage of vacation pay. Uncaptured: ("20" + "20A" totals) × f_pvaca / 100,
    ''' with Cap1 holding the combined day factors. Example: (3000 + 210) × 25 / 100 = 802.5.
    ''' Captured: the first nonzero of Cap1 (days), Cap2 (amount) or Cap3 (percentage of "20" +
    ''' "20A") is used.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oConceptos_ = mCONCEPTOS
            Dim oTrabajador_ = mTRABAJADOR
            Dim oPeriodo_ = mPERIODO
            Dim oConceptosAnuales_ = mCONCEPTOSANUALES

            Dim oConceptoProv_ As CLS_CONCEPTO

            Dim nLimiteExento As Double = IIf(oConceptos_("21").Exento_UMA _
                                        , gPARAMS02.UMA_Diario * 15 _
                                        , gPARAMS02.SalarioMinimoDf * 15)

            Dim nExento As Double

            If oConceptos_("21").Capturado = True Then
                If oConceptos_("21").Cap1 <> 0.0 Then
                    oConceptos_("21").Total = oConceptos_("21").Cap1 * oTrabajador_.SueldoDiario * (oTrabajador_.f_pvaca / 100)
                ElseIf oConceptos_("21").Cap2 <> 0.0 Then
                    oConceptos_("21").Total = oConceptos_("21").Cap2
                ElseIf oConceptos_("21").Cap3 <> 0.0 Then
                    oConceptos_("21").Total = (oConceptos_("20").Total + oConceptos_("20A").Total) * (oConceptos_("21").Cap3 / 100)
                Else
                    oConceptos_("21").Total = 0.0
                End If
            Else
                oConceptos_("21").Total = (oConceptos_("20").Total + oConceptos_("20A").Total) * (oTrabajador_.f_pvaca / 100)
                oConceptos_("21").Cap1 = oConceptos_("20").Cap1 + oConceptos_("20A").Cap1
            End If

            ' With annual data, the remaining exemption is the full ceiling in the year's first
            ' period and otherwise the ceiling minus EX21 accumulated so far, clamped at 0 below.
            If Not oConceptosAnuales_ Is Nothing Then
                oConceptoProv_ = oConceptosAnuales_("EX21")
                If oPeriodo_.IsAnioInicio = True Then
                    nExento = nLimiteExento
                Else

                    ' When the ceiling and the accumulated amount print the same, the exemption is
                    ' set to exactly 0 rather than left as a tiny remainder from floating-point
                    ' subtraction.
                    If nLimiteExento.ToString() = oConceptoProv_.AcumuladoAnual.ToString() Then
                        nExento = 0
                    Else
                        nExento = nLimiteExento - oConceptoProv_.AcumuladoAnual
                    End If

                End If

                If nExento < 0 Then
                    nExento = 0
                End If

                ' Three outcomes: the whole premium is exempt when the remaining exemption exceeds
                ' it; otherwise the positive remainder is exempt; otherwise nothing is exempt.
                If nExento > oConceptos_("21").Total Then
                    oConceptos_("EX21").Total = oConceptos_("21").Total
                    oConceptos_("21").Exento = oConceptos_("21").Total
                    oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                Else
                    If nExento > 0 Then
                        oConceptos_("EX21").Total = nExento
                        oConceptos_("21").Exento = nExento
                        oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                    Else
                        oConceptos_("EX21").Total = 0.0
                        oConceptos_("21").Exento = 0.0
                        oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                    End If
                End If
            Else
                ' Without annual data the full ceiling applies. A negative Total fails the second
                ' test and takes the Else branch.
                If nLimiteExento > oConceptos_("21").Total And oConceptos_("21").Total >= 0 Then
                    oConceptos_("EX21").Total = oConceptos_("21").Total
                    oConceptos_("PGR1").Total += (oConceptos_("21").Total - nLimiteExento)
                    oConceptos_("21").Exento = oConceptos_("21").Total
                    oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                Else
                    oConceptos_("EX21").Total = nLimiteExento
                    oConceptos_("21").Exento = nLimiteExento
                    oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                End If
            End If
            ' EX21 is added to EXEN on every path of this method, including a zero exemption.
            oConceptos_("EXEN").Total += oConceptos_("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary-based premium. It is paid only in the period whose application window contains
    ''' the worker's anniversary in this exercise. It is priced from f_vaca days and the f_pvaca
    ''' percentage, and its exempt part is split the same way as the proportional variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos_ = mCONCEPTOS
            Dim oTrabajador_ = mTRABAJADOR
            Dim oPeriodo_ = mPERIODO
            Dim oConceptosAnuales_ = mCONCEPTOSANUALES


            Dim oConceptoProv_ As CLS_CONCEPTO

            Dim dFechaBase As Date
            Dim nAnios As Double
            Dim nFactorCal, nPorcPagoTrab As Integer
            Dim nExento As Double
            Dim sFechaCumple As String
            Dim dFechaAplicaIni As Date
            Dim dFechaAplicaFin As Date
            Dim bAplica As Boolean = False

            nFactorCal = 0
            nPorcPagoTrab = 0


            ' For company "003" with category "S" the proportional method does all the work,
            ' including its own EXEN update, and this method stops.
            If oTrabajador_.ClaveCompania.Trim = "003" And oTrabajador_.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTrabajador_, oPeriodo_, oConceptos_, oConceptosAnuales_)

                Exit Function
            End If

            Dim nLimiteExento As Double = IIf(mCONCEPTOS("21").Exento_UMA _
                                        , gPARAMS02.UMA_Diario * 15 _
                                        , gPARAMS02.SalarioMinimoDf * 15)


            ' A default (Nothing) FechaIngreso falls back to FechaAlta as the seniority base.
            dFechaBase = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

            ' A February 29 base in a non-leap period moves to February 28 so the anniversary date
            ' built below exists in this exercise.
            If mPERIODO.IsBisiesto = False And dFechaBase.Day.ToString() = "29" And dFechaBase.Month.ToString() = "2" Then
                dFechaBase = dFechaBase.AddDays(-1)

            End If

            ' The anniversary is kept as a day/month/year string. CDate parses it under the
            ' current culture's date order.
            sFechaCumple = dFechaBase.Day.ToString() + "/" + dFechaBase.Month.ToString() + "/" + oPeriodo_.Ejercicio.ToString().Trim()

            ' Frequency "PA" uses the period's own dates as the window and always applies.
            If (gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA") Then
                dFechaAplicaIni = oPeriodo_.FechaInicial
                dFechaAplicaFin = oPeriodo_.FechaFinal
                bAplica = True
            End If
            ' Frequencies "IM" and "FM" use the whole accumulation month as the window. "IM"
            ' applies only in the month's first period and "FM" only in its last. Any other
            ' frequency never applies.
            If (gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM") Or (gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM") Then

                dFechaAplicaIni = "1/" & oPeriodo_.MesAcumula & "/" & oPeriodo_.Ejercicio
                dFechaAplicaFin = oPeriodo_.Dias_Mes & "/" & oPeriodo_.MesAcumula & "/" & oPeriodo_.Ejercicio
                If oPeriodo_.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                    bAplica = True
                End If

                If oPeriodo_.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                    bAplica = True
                End If

            End If

            ' f_vaca and f_pvaca are stored in Integer variables, so fractional values are
            ' rounded.
            nFactorCal = mTRABAJADOR.f_vaca
            nPorcPagoTrab = mTRABAJADOR.f_pvaca


            ' The base date must precede the window, and the anniversary must fall inside it.
            ' Example: base 10 March, window 1–15 March of the exercise; the anniversary on 10
            ' March lies inside, so the premium is paid.
            If bAplica = True And dFechaBase < dFechaAplicaIni And dFechaAplicaIni <= CDate(sFechaCumple) And dFechaAplicaFin >= CDate(sFechaCumple) Then

                nAnios = DateDiff(DateInterval.Day, dFechaBase, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                nAnios = Decimal.Truncate(CType(nAnios, Decimal))
                nAnios = nAnios + 1

                ' Example: 12 days × salary 400 × 25 / 100 = 1200. Cap1 records the days used.
                oConceptos_("21").Total = nFactorCal * mTRABAJADOR.SueldoDiario * (nPorcPagoTrab / 100)
                oConceptos_("21").Cap1 = nFactorCal

                ' Company "009" prorates the premium. Cap3 holds the daily share (Total / 365),
                ' and Total becomes that share times a day count.
                If oTrabajador_.ClaveCompania.Trim = "009" Then
                    oConceptos_("21").Cap3 = (oConceptos_("21").Total / 365)
                    '// verificar si ya entro al sistema y cual fue su fecha de ingreso para verificar cuantos dias le voy a calcular 
                    ' Days from 16/01/2014 to this period year's anniversary, at most a full year.
                    Dim dCumple As Date = New Date(mPERIODO.Ejercicio, dFechaBase.Month, dFechaBase.Day)
                    Dim nDiasLaborados As Integer = Math.Min(365, DateDiff(DateInterval.Day, New Date(2014, 1, 16), dCumple)) And (mPERIODO.FechaFinal >= dCumple)
                    oConceptos_("21").Total = oConceptos_("21").Cap3 * nDiasLaborados
                End If

                ' The exemption split matches the proportional variant. Because nExento is clamped
                ' at 0 first, exactly one of the three branches runs.
                If Not oConceptosAnuales_ Is Nothing Then

                    oConceptoProv_ = oConceptosAnuales_("EX21")
                    If oPeriodo_.IsAnioInicio = True Then
                        nExento = nLimiteExento
                    Else

                        If nLimiteExento.ToString().Trim = oConceptoProv_.AcumuladoAnual.ToString().Trim Then
                            nExento = 0
                        Else
                            nExento = nLimiteExento - oConceptoProv_.AcumuladoAnual
                        End If
                    End If

                    If nExento < 0 Then
                        nExento = 0
                    End If

                    If nExento > oConceptos_("21").Total Then
                        oConceptos_("EX21").Total = oConceptos_("21").Total
                        oConceptos_("21").Exento = oConceptos_("21").Total
                        oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                    ElseIf nExento > 0 Then
                        oConceptos_("EX21").Total = nExento
                        oConceptos_("21").Exento = nExento
                        oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                    ElseIf nExento = 0 Then
                        oConceptos_("EX21").Total = 0.0
                        oConceptos_("21").Exento = 0.0
                        oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                    End If
                Else
                    If nLimiteExento > oConceptos_("21").Total And oConceptos_("21").Total >= 0 Then
                        oConceptos_("EX21").Total = oConceptos_("21").Total
                        oConceptos_("PGR1").Total += (oConceptos_("21").Total - nLimiteExento)
                        oConceptos_("21").Exento = oConceptos_("21").Total
                        oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                    Else

                        oConceptos_("EX21").Total = nLimiteExento
                        oConceptos_("21").Exento = nLimiteExento
                        oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento

                    End If
                End If
            End If
            ' This runs even when the anniversary does not fall in the window, so EX21's current
            ' Total is still added to EXEN.
            oConceptos_("EXEN").Total += oConceptos_("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium from captured values. A nonzero Cap1 is a day count priced at the worker's f_pvaca,
    ''' which overwrites Cap2. Otherwise Cap3 is the amount. When "21" is not captured, Total keeps
    ''' its earlier value.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos_ = mCONCEPTOS
            Dim oTrabajador_ = mTRABAJADOR
            Dim oPeriodo_ = mPERIODO
            Dim oConceptosAnuales_ = mCONCEPTOSANUALES

            Dim oConceptoProv_ As CLS_CONCEPTO
            Dim nExento As Double

            Dim nLimiteExento As Double = IIf(mCONCEPTOS("21").Exento_UMA _
                                        , gPARAMS02.UMA_Diario * 15 _
                                        , gPARAMS02.SalarioMinimoDf * 15)

            If oConceptos_("21").Capturado = True Then
                If oConceptos_("21").Cap1 <> 0.0 Then
                    oConceptos_("21").Cap2 = oTrabajador_.f_pvaca
                    oConceptos_("21").Total = oConceptos_("21").Cap1 * oTrabajador_.SueldoDiario * (oConceptos_("21").Cap2 / 100)
                Else
                    oConceptos_("21").Total = oConceptos_("21").Cap3
                End If
            End If

            ' The remaining exemption is the ceiling minus EX21 accumulated this year (the full
            ' ceiling in the first period), floored at 0, with no string-equality shortcut.
            If Not oConceptosAnuales_ Is Nothing Then
                oConceptoProv_ = oConceptosAnuales_("EX21")
                If oPeriodo_.IsAnioInicio = True Then
                    nExento = nLimiteExento
                Else
                    nExento = nLimiteExento - oConceptoProv_.AcumuladoAnual
                End If

                If nExento < 0 Then
                    nExento = 0
                End If

                If nExento > oConceptos_("21").Total Then
                    oConceptos_("EX21").Total = oConceptos_("21").Total
                    oConceptos_("21").Exento = oConceptos_("21").Total
                    oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                Else
                    If nExento > 0 Then
                        oConceptos_("EX21").Total = nExento
                        oConceptos_("21").Exento = nExento
                        oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                    Else
                        oConceptos_("EX21").Total = 0.0
                        oConceptos_("21").Exento = 0.0
                        oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                    End If
                End If
            Else
                ' Without annual data the whole ceiling is available. A negative Total takes the
                ' Else branch.
                If nLimiteExento > oConceptos_("21").Total And oConceptos_("21").Total >= 0 Then
                    oConceptos_("EX21").Total = oConceptos_("21").Total
                    oConceptos_("PGR1").Total += (oConceptos_("21").Total - nLimiteExento)
                    oConceptos_("21").Exento = oConceptos_("21").Total
                    oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                Else
                    oConceptos_("EX21").Total = nLimiteExento
                    oConceptos_("21").Exento = nLimiteExento
                    oConceptos_("21").Gravado = oConceptos_("21").Total - oConceptos_("21").Exento
                End If
            End If
            ' EX21 is added to EXEN whichever branch ran.
            oConceptos_("EXEN").Total += oConceptos_("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prior-year vacation premium "21A". A captured Cap1 is taken as the amount; it is fully
    ''' taxable and added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos_ = mCONCEPTOS
            If oConceptos_("21A").Capturado = True Then
                oConceptos_("21A").Total = oConceptos_("21A").Cap1
            End If
            oConceptos_("PGR1").Total += oConceptos_("21A").Total
            oConceptos_("21A").Exento = 0.0
            oConceptos_("21A").Gravado = oConceptos_("21A").Total - oConceptos_("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus "22". It takes the first nonzero of Cap1, Cap2 and Cap3 whether or not
    ''' the concept is marked captured. When all three are zero, the earlier Total is kept.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos_ = mCONCEPTOS
            If oConceptos_("22").Cap1 <> 0.0 Then
                oConceptos_("22").Total = oConceptos_("22").Cap1
            ElseIf oConceptos_("22").Cap2 <> 0.0 Then
                oConceptos_("22").Total = oConceptos_("22").Cap2
            ElseIf oConceptos_("22").Cap3 <> 0.0 Then
                oConceptos_("22").Total = oConceptos_("22").Cap3
            End If
            oConceptos_("PGR1").Total += oConceptos_("22").Total
            oConceptos_("22").Exento = 0.0
            oConceptos_("22").Gravado = oConceptos_("22").Total - oConceptos_("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Concept "23" takes the captured Cap1 as its amount, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos_ = mCONCEPTOS
            If oConceptos_("23").Capturado = True Then
                oConceptos_("23").Total = oConceptos_("23").Cap1
            End If
            oConceptos_("PGR1").Total += oConceptos_("23").Total
            oConceptos_("23").Exento = 0.0
            oConceptos_("23").Gravado = oConceptos_("23").Total - oConceptos_("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "24" is stored as a negative amount, e.g. Cap1 200 gives Total −200. It is not added
    ''' to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos_ = mCONCEPTOS
            If oConceptos_("24").Capturado = True Then
                oConceptos_("24").Total = (oConceptos_("24").Cap1 * -1)
            End If
            oConceptos_("24").Exento = 0.0
            oConceptos_("24").Gravado = oConceptos_("24").Total - oConceptos_("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive "25" follows the same Cap1/Cap2/Cap3 priority as "22" and keeps an earlier Total
    ''' when all three are zero.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos_ = mCONCEPTOS
            If oConceptos_("25").Cap1 <> 0.0 Then
                oConceptos_("25").Total = oConceptos_("25").Cap1
            ElseIf oConceptos_("25").Cap2 <> 0.0 Then
                oConceptos_("25").Total = oConceptos_("25").Cap2
            ElseIf oConceptos_("25").Cap3 <> 0.0 Then
                oConceptos_("25").Total = oConceptos_("25").Cap3
            End If
            oConceptos_("PGR1").Total += oConceptos_("25").Total
            oConceptos_("25").Exento = 0.0
            oConceptos_("25").Gravado = oConceptos_("25").Total - oConceptos_("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent aid "27" prorates a captured monthly amount by paid days. Days = DVIG + DVAC + SEPD +
    ''' DPEND − (DIASF + DIASP + DIASS). The divisor is 30 for company "008", 15 for category "C",
    ''' and the calendar days of the period's month otherwise. Example: Cap1 3000 with 15 days and
    ''' divisor 30 gives 1500.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos_ = mCONCEPTOS
            Dim oPeriodo_ = mPERIODO
            Dim oTrabajador_ = mTRABAJADOR
            Dim nDias As Double
            Dim nDiasXMes As Integer = DateTime.DaysInMonth(Year(oPeriodo_.FechaInicial), Month(oPeriodo_.FechaInicial))

            nDias = oConceptos_("DVIG").Total + oConceptos_("DVAC").Total + oConceptos_("SEPD").Total + oConceptos_("DPEND").Total
            nDias = nDias - (oConceptos_("DIASF").Total + oConceptos_("DIASP").Total + oConceptos_("DIASS").Total)


            ' An uncaptured "27" keeps its earlier Total, which is still added to PGR1.
            If oConceptos_("27").Capturado = True Then
                If oTrabajador_.ClaveCompania.Trim = "008" Then
                    oConceptos_("27").Total = oConceptos_("27").Cap1 / 30 * nDias
                Else
                    If oTrabajador_.CategoriaFactor.Trim = "C" Then
                        oConceptos_("27").Total = oConceptos_("27").Cap1 / 15 * nDias
                    Else
                        oConceptos_("27").Total = oConceptos_("27").Cap1 / nDiasXMes * nDias
                    End If
                End If

            End If
            oConceptos_("PGR1").Total += oConceptos_("27").Total
            oConceptos_("27").Exento = 0.0
            oConceptos_("27").Gravado = oConceptos_("27").Total - oConceptos_("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
