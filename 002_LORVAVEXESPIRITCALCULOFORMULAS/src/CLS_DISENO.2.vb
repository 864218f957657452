' Payroll routines that compute perception concepts for one worker in one period: Sunday premium,
' vacations, vacation premium, productivity bonus, other perceptions and year-end bonus. Each
' routine reads captured inputs (Cap1, Cap2, Cap3, Capturado) and worker data, writes Total,
' Exento and Gravado on its concept, and updates shared accumulator concepts such as EXEN, PGR1
' and PGR2 inside the same collection. The vacation premium entry point either uses captured
' values or hands off to one of three variants chosen by a global parameter. The premium variants
' read vacation totals, so vacations must be computed first. Errors are caught per routine and
' shown in a message box, leaving any values already written in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MODULOS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports System.Windows.Forms
Partial Public Class CLS_DISENO
    Implements I_FORMULARIO

#Region "PERCEPCIONES "

    ''' <summary>
    ''' Computes concept 19 from the net count of Sunday days and splits it into exempt and taxable
    ''' parts, with one daily minimum wage of exemption per day. No return value is set; all results
    ''' land in mCONCEPTOS.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim m_Periodo = mPERIODO
                Dim m_Conceptos = mCONCEPTOS

                ' Net Sundays are DVIG minus DAUS. For example, 4 worked minus 1 absent gives 3,
                ' and any nonzero value, even a negative one, lets the calculation proceed.
                Dim m_Vigentes_Dominicales = m_Conceptos.Item("DVIG").Total - m_Conceptos.Item("DAUS").Total
                Dim m_Salario_Minimo As Double

                ' When the net count is zero nothing is recalculated, but the EXEN line below
                ' still adds whatever EX19 holds.
                If m_Vigentes_Dominicales <> 0 Then
                    ' The concept is recalculated only when some capture exists, either a nonzero
                    ' Cap1, Cap2 or Cap3 or the Capturado flag.
                    If m_Conceptos.Item("19").Cap1 <> 0 Or m_Conceptos.Item("19").Cap2 <> 0 Or m_Conceptos.Item("19").Cap3 <> 0 Or m_Conceptos.Item("19").Capturado = True Then
                        ' A nonzero Cap3 supplies the premium factor directly and overrides the
                        ' PrimaDominical parameter. Cap2 is the day count.
                        If m_Conceptos.Item("19").Cap3 <> 0 Then
                            ' Example: Cap2 = 2 days, SueldoDiario = 500 and Cap3 = 0.25 give
                            ' Total = 250. If the minimum wage is 200, the limit is 400, so all
                            ' 250 is exempt.
                            m_Conceptos.Item("19").Total = m_Conceptos.Item("19").Cap2 * .SueldoDiario * m_Conceptos.Item("19").Cap3
                            m_Salario_Minimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            ' The exemption limit is one minimum wage per Sunday counted. Any
                            ' excess above it becomes taxable.
                            If m_Conceptos.Item("19").Total > m_Salario_Minimo * m_Conceptos.Item("19").Cap2 Then
                                m_Conceptos.Item("EX19").Total = m_Salario_Minimo * m_Conceptos.Item("19").Cap2
                                ' PGR1 accumulates the taxable excess of this and other premiums,
                                ' so it uses += and is never reset here.
                                m_Conceptos.Item("PGR1").Total += m_Conceptos.Item("19").Total - m_Salario_Minimo * m_Conceptos.Item("19").Cap2
                                m_Conceptos.Item("19").Exento = m_Salario_Minimo * m_Conceptos.Item("19").Cap2
                                m_Conceptos.Item("19").Gravado = m_Conceptos.Item("19").Total - m_Conceptos.Item("19").Exento
                            Else
                                m_Conceptos.Item("EX19").Total = m_Conceptos.Item("19").Total
                                m_Conceptos.Item("19").Exento = m_Conceptos.Item("19").Total
                                m_Conceptos.Item("19").Gravado = m_Conceptos.Item("19").Total - m_Conceptos.Item("19").Exento
                            End If


                        Else

                            'por si existe una cantidad y no se abre grid ++++++++++++++++++++++++++++++++++++++++++++++++
                            If m_Conceptos.Item("19").Cap2 <> 0 Then

                                ' Without Cap3, the factor comes from the global PrimaDominical
                                ' parameter and the day count from Cap2. The split follows the
                                ' same rule as above.
                                m_Conceptos.Item("19").Total = m_Conceptos.Item("19").Cap2 * .SueldoDiario * gPARAMS02.PrimaDominical
                                m_Salario_Minimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                If m_Conceptos.Item("19").Total > m_Salario_Minimo * m_Conceptos.Item("19").Cap2 Then
                                    m_Conceptos.Item("EX19").Total = m_Salario_Minimo * m_Conceptos.Item("19").Cap2
                                    m_Conceptos.Item("PGR1").Total += m_Conceptos.Item("19").Total - m_Salario_Minimo * m_Conceptos.Item("19").Cap2
                                    m_Conceptos.Item("19").Exento = m_Salario_Minimo * m_Conceptos.Item("19").Cap2
                                    m_Conceptos.Item("19").Gravado = m_Conceptos.Item("19").Total - m_Conceptos.Item("19").Exento
                                Else
                                    m_Conceptos.Item("EX19").Total = m_Conceptos.Item("19").Total
                                    m_Conceptos.Item("19").Exento = m_Conceptos.Item("19").Total
                                    m_Conceptos.Item("19").Gravado = m_Conceptos.Item("19").Total - m_Conceptos.Item("19").Exento
                                End If
                            ElseIf m_Conceptos.Item("19").Cap1 <> 0 Then

                                ' The exclusion parameters are comma-delimited lists, and the
                                ' worker's code is wrapped in commas so "B" matches ",A,B," but
                                ' not ",AB,". InStr returns the position, which counts as True
                                ' when greater than zero. GoTo 1 jumps to the end of the function,
                                ' so Total is not set and EXEN is not increased for this worker.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + .TipoTrabajador.Trim + ",") Then GoTo 1
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + .ClaveDepartamento.Trim + ",") Then GoTo 1
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + .ClavePuesto.Trim + ",") Then GoTo 1
                                ' Workers whose rest day (either Descanso field) is Sunday get no
                                ' premium through this branch.
                                If .Descanso1.Trim = "DOMINGO" Or .Descanso2.Trim = "DOMINGO" Then GoTo 1
                                ' Cap1 is the day count here. Example: Cap1 = 3, SueldoDiario =
                                ' 400 and PrimaDominical = 0.25 give Total = 300, which is
                                ' compared against 3 minimum wages.
                                m_Conceptos.Item("19").Total = m_Conceptos.Item("19").Cap1 * .SueldoDiario * gPARAMS02.PrimaDominical
                                m_Salario_Minimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                If m_Conceptos.Item("19").Total > m_Salario_Minimo * m_Conceptos.Item("19").Cap1 Then
                                    m_Conceptos.Item("EX19").Total = m_Salario_Minimo * m_Conceptos.Item("19").Cap1
                                    m_Conceptos.Item("PGR1").Total += m_Conceptos.Item("19").Total - m_Salario_Minimo * m_Conceptos.Item("19").Cap1
                                    m_Conceptos.Item("19").Exento = m_Salario_Minimo * m_Conceptos.Item("19").Cap1
                                    m_Conceptos.Item("19").Gravado = m_Conceptos.Item("19").Total - m_Conceptos.Item("19").Exento
                                Else
                                    m_Conceptos.Item("EX19").Total = m_Conceptos.Item("19").Total
                                    m_Conceptos.Item("19").Exento = m_Conceptos.Item("19").Total
                                    m_Conceptos.Item("19").Gravado = m_Conceptos.Item("19").Total - m_Conceptos.Item("19").Exento
                                End If
                            End If
                        End If
                    End If
                End If


                'LIMITE EXENTO 
                m_Conceptos.Item("EXEN").Total += m_Conceptos.Item("EX19").Total
            End With


        Catch ex As Exception
            ' Any exception, such as a missing concept key, is shown to the user and swallowed.
            ' Fields written before the failure keep their new values.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

1:
    End Function

    ''' <summary>
    ''' Sets concept 20 from either captured input or the DVAC day count. The whole amount is
    ''' taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim m_Conceptos = mCONCEPTOS


                ' For a captured entry, Cap1 is read as days (paid at SueldoDiario and copied to
                ' DVAC.Cap1). When Cap1 is zero, Cap2 is taken as a ready amount.
                If m_Conceptos.Item("20").Capturado = True Then
                    If m_Conceptos.Item("20").Cap1 <> 0 Then
                        m_Conceptos.Item("20").Total = m_Conceptos.Item("20").Cap1 * .SueldoDiario
                        m_Conceptos.Item("DVAC").Cap1 = m_Conceptos.Item("20").Cap1
                    Else
                        m_Conceptos.Item("20").Total = m_Conceptos.Item("20").Cap2
                    End If

                Else
                    ' Without a capture, DVAC.Total is the number of vacation days. Cap1 records
                    ' those days so the premium routines can reuse them. When DVAC is zero or
                    ' negative, Total keeps its previous value.
                    If m_Conceptos.Item("DVAC").Total > 0 Then

                        m_Conceptos.Item("20").Total = .SueldoDiario * m_Conceptos.Item("DVAC").Total
                        m_Conceptos.Item("20").Cap1 = m_Conceptos.Item("DVAC").Total
                    End If
                End If

                ' Exento is forced to zero, so Gravado always equals Total for this concept.
                m_Conceptos.Item("20").Exento = 0
                m_Conceptos.Item("20").Gravado = m_Conceptos.Item("20").Total - m_Conceptos.Item("20").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Entry point for concept 21. Captured values are handled inline with a cap of 15 minimum
    ''' wages. Otherwise the work goes to the proportional, anniversary or captured variant
    ''' according to TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_Conceptos = mCONCEPTOS
            With mTRABAJADOR
                Dim m_Periodo = mPERIODO
                Dim m_ConceptosAnuales = mCONCEPTOSANUALES
                ' The exemption cap is 15 daily minimum wages. For example, a minimum of 100 gives
                ' a cap of 1500.
                Dim m_Salario_Minimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If m_Conceptos.Item("21").Capturado = True Then
                    If m_Conceptos.Item("21").Cap1 <> 0 Then
                        ' Cap1 is days, paid at SueldoDiario times the worker's premium percentage
                        ' f_pvaca. For example, 6 × 400 × 25/100 = 600.
                        m_Conceptos.Item("21").Total = m_Conceptos.Item("21").Cap1 * .SueldoDiario * (.f_pvaca / 100)
                    ElseIf m_Conceptos.Item("21").Cap2 <> 0 Then
                        m_Conceptos.Item("21").Total = m_Conceptos.Item("21").Cap2
                    Else
                        m_Conceptos.Item("21").Total = 0

                    End If

                    ' A zero Total leaves EX21, Exento and Gravado untouched. This branch checks
                    ' no annual accumulation and adds nothing to EXEN.
                    If m_Conceptos.Item("21").Total <> 0 Then

                        '*****************************************************
                        If m_Salario_Minimo > m_Conceptos.Item("21").Total Then
                            m_Conceptos.Item("EX21").Total = m_Conceptos.Item("21").Total
                            m_Conceptos.Item("21").Exento = m_Conceptos.Item("21").Total
                            m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento
                        Else
                            m_Conceptos.Item("EX21").Total = m_Salario_Minimo
                            m_Conceptos.Item("21").Exento = m_Salario_Minimo
                            m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento
                        End If

                    End If

                Else
                    ' Only "P", "A" and "C" are recognised. Any other value leaves concept 21
                    ' unchanged. The delegated routines receive the same collections and do their
                    ' own EXEN accumulation.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, m_Conceptos, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, m_Conceptos, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, m_Conceptos, mCONCEPTOSANUALES)
                    End If
                End If



            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium proportional to the vacation amount already paid in concepts 20 and 20A. The
    ''' exemption is limited by what remains of the yearly cap after the EX21 annual accumulation,
    ''' when that accumulation is supplied.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_Conceptos = mCONCEPTOS
            With mTRABAJADOR
                Dim m_Periodo = mPERIODO
                Dim m_ConceptosAnuales = mCONCEPTOSANUALES
                Dim m_Salario_Minimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If m_Conceptos.Item("21").Capturado = True Then
                    If m_Conceptos.Item("21").Cap1 <> 0 Then
                        m_Conceptos.Item("21").Total = m_Conceptos.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf m_Conceptos.Item("21").Cap2 <> 0 Then
                        m_Conceptos.Item("21").Total = m_Conceptos.Item("21").Cap2
                    ElseIf m_Conceptos.Item("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage applied to the vacation totals. Example: (3000 + 0)
                        ' × 25/100 = 750.
                        m_Conceptos.Item("21").Total = (m_Conceptos.Item("20").Total + m_Conceptos.Item("20A").Total) * (m_Conceptos.Item("21").Cap3 / 100)
                    Else
                        m_Conceptos.Item("21").Total = 0
                    End If
                Else
                    ' Depends on concept 20 (and 20A) having been computed earlier in the same
                    ' run. Example: 20 = 3000, 20A = 0 and f_pvaca = 25 give 750. Cap1 records the
                    ' combined vacation days.
                    m_Conceptos.Item("21").Total = (m_Conceptos.Item("20").Total + m_Conceptos.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    m_Conceptos.Item("21").Cap1 = m_Conceptos.Item("20").Cap1 + m_Conceptos.Item("20A").Cap1
                End If

                ' With annual data, the available exemption is the full cap at the first period of
                ' the year. Otherwise it is the cap minus the EX21 already accumulated this year.
                If m_ConceptosAnuales Is Nothing = False Then

                    Dim m_Prima_A_Exentar As Double
                    With m_ConceptosAnuales.Item("EX21")

                        If mPERIODO.IsAnioInicio = True Then
                            m_Prima_A_Exentar = m_Salario_Minimo
                        Else
                            ' Equality is tested on the text of the two Doubles. When they print
                            ' the same, the remaining exemption is set to exactly zero instead of
                            ' a tiny subtraction result.
                            If m_Salario_Minimo.ToString = .AcumuladoAnual.ToString Then
                                m_Prima_A_Exentar = 0
                            Else
                                m_Prima_A_Exentar = m_Salario_Minimo - .AcumuladoAnual
                            End If
                        End If

                        ' Clamping makes an over-used cap count as zero remaining exemption rather
                        ' than negative.
                        If m_Prima_A_Exentar < 0 Then m_Prima_A_Exentar = 0
                        ' Example: with a cap of 1500 and 600 already accumulated, 900 remains. A
                        ' Total of 750 is fully exempt, while a Total of 1200 gets 900 exempt and
                        ' 300 added to PGR1.
                        If m_Prima_A_Exentar > m_Conceptos.Item("21").Total Then
                            m_Conceptos.Item("EX21").Total = m_Conceptos.Item("21").Total
                            m_Conceptos.Item("21").Exento = m_Conceptos.Item("21").Total
                            m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento
                        ElseIf m_Prima_A_Exentar > 0 Then
                            m_Conceptos.Item("EX21").Total = m_Prima_A_Exentar
                            m_Conceptos.Item("PGR1").Total += m_Conceptos.Item("21").Total - m_Prima_A_Exentar
                            m_Conceptos.Item("21").Exento = m_Prima_A_Exentar
                            m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento

                        Else    '******AGREGADO 10-05-2016 SE TOMA EN CONSIDERACION TABLA DE EXENCION

                            ' When nothing remains of the cap, a token 0.01 is recorded as exempt.
                            ' Gravado here takes the whole Total rather than Total minus 0.01.
                            m_Conceptos.Item("EX21").Total = 0.01
                            m_Conceptos.Item("21").Exento = 0.01
                            m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total

                        End If

                    End With
                Else
                    ' Without annual data, the full 15-minimum-wage cap is applied against this
                    ' period's Total alone.
                    If m_Salario_Minimo > m_Conceptos.Item("21").Total And m_Conceptos.Item("21").Total >= 0 Then
                        m_Conceptos.Item("EX21").Total = m_Conceptos.Item("21").Total
                        m_Conceptos.Item("PGR1").Total += m_Conceptos.Item("21").Total - m_Salario_Minimo
                        m_Conceptos.Item("21").Exento = m_Conceptos.Item("21").Total
                        m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento
                    Else
                        m_Conceptos.Item("EX21").Total = m_Salario_Minimo
                        m_Conceptos.Item("21").Exento = m_Salario_Minimo
                        m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento
                    End If


                End If
                'LIMITE EXENTO 
                m_Conceptos.Item("EXEN").Total += m_Conceptos.Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation premium only in the period or month window that contains the worker's
    ''' anniversary in the period's year. It then splits the amount against the remaining yearly
    ''' exemption. When the window condition fails, concept 21 is not recalculated, but EX21 is
    ''' still added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_dias_total, m_dias_vacaciones As Integer
            Dim m_cadena As String
            Dim m_fecha_aniversario As Date
            Dim m_esaniversariorep As Boolean = False

            Dim m_AnioIni As DateTime
            Dim m_AnioFin As DateTime

            Dim m_Conceptos = mCONCEPTOS
            Dim m_ConceptosAnuales = mCONCEPTOSANUALES
            With mTRABAJADOR
                Dim m_Periodo = mPERIODO
                Dim m_Salario_Minimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                ' The anniversary is based on FechaIngreso, falling back to FechaAlta when
                ' FechaIngreso is unset (Date.MinValue).
                m_fecha_aniversario = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                ' A 29 February anniversary in a non-leap period year moves to 28 February, so the
                ' date text built below parses as a real date.
                Dim m_dia_ing_trab_es_29 As Boolean = Not m_Periodo.IsBisiesto And m_fecha_aniversario.Day.ToString = "29"
                If m_dia_ing_trab_es_29 And m_fecha_aniversario.Month.ToString = "2" Then
                    m_fecha_aniversario = m_fecha_aniversario.AddDays(-1)
                End If

                ' Builds the anniversary in the period's year as day/month/year text. Later CDate
                ' calls parse it with the current culture, so a day-first date order is assumed.
                m_cadena = m_fecha_aniversario.Day.ToString & "/" & (m_fecha_aniversario.Month.ToString) & "/" & (m_Periodo.Ejercicio.ToString.Trim)

                ' "PA" uses the period's own start and end dates as the window and always lets the
                ' anniversary test run.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then

                    m_AnioIni = m_Periodo.FechaInicial
                    m_AnioFin = m_Periodo.FechaFinal
                    m_esaniversariorep = True

                End If

                ' "IM" and "FM" use the whole accumulation month as the window. The test runs only
                ' in the first period of the month (IM) or the last (FM).
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    m_AnioIni = "1/" & m_Periodo.MesAcumula & "/" & m_Periodo.Ejercicio

                    m_AnioFin = m_Periodo.Dias_Mes & "/" & m_Periodo.MesAcumula & "/" & m_Periodo.Ejercicio

                    If m_Periodo.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        m_esaniversariorep = True
                    End If
                    If m_Periodo.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        m_esaniversariorep = True
                    End If

                End If


                ' f_vaca supplies the vacation days and f_pvaca the premium percentage. Both are
                ' stored as Integer.
                m_dias_vacaciones = .f_vaca


                m_dias_total = .f_pvaca

                ' Example: a hire date of 15/3/2018, a period year of 2024 and a window of
                ' 1/3/2024–31/3/2024 give an anniversary of 15/3/2024 inside the window, so the
                ' premium is paid. Requiring the hire date before the window start excludes
                ' workers whose first year has not begun.
                If m_esaniversariorep = True And CDate(m_fecha_aniversario) < CDate(m_AnioIni) And CDate(m_AnioIni) <= CDate(m_cadena) And CDate(m_AnioFin) >= CDate(m_cadena) Then

                    Dim m_diferencia_años As Double = DateDiff(DateInterval.Day, m_fecha_aniversario, m_Periodo.FechaInicial.AddMonths(-2)) / 365
                    m_diferencia_años = CDbl(Decimal.Truncate(m_diferencia_años))
                    m_diferencia_años += 1

                    ' Example: 12 days × 400 × 25/100 = 1200. Cap1 stores the 12 days.
                    m_Conceptos.Item("21").Total = (m_dias_vacaciones * (mTRABAJADOR.SueldoDiario) * (m_dias_total / 100))
                    m_Conceptos.Item("21").Cap1 = m_dias_vacaciones

                    Dim dias_totales As Integer

                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then

                        ' For this company key, Cap3 holds the premium spread per day over 365.
                        ' Total is then rebuilt as that daily figure times a day count capped at
                        ' 365.
                        m_Conceptos.Item("21").Cap3 = m_Conceptos.Item("21").Total / 365
                        Dim anios_act As Long = DateDiff(DateInterval.Day, New Date(2014, 1, 16), New Date(m_Periodo.Ejercicio, m_fecha_aniversario.Month, m_fecha_aniversario.Day))
                        dias_totales = anios_act And m_Periodo.FechaFinal >= New Date(m_Periodo.Ejercicio, m_fecha_aniversario.Month, m_fecha_aniversario.Day)
                        If dias_totales > 365 Then dias_totales = 365
                        m_Conceptos.Item("21").Total = m_Conceptos.Item("21").Cap3 * dias_totales

                    End If

                    Dim m_EXEN21 As Double


                    ' Same remaining-exemption rule as the proportional variant: the full cap at
                    ' the start of the year, otherwise the cap minus the annual EX21 accumulation,
                    ' compared as trimmed text and clamped at zero.
                    If m_ConceptosAnuales Is Nothing = False Then
                        With m_ConceptosAnuales.Item("EX21")

                            If mPERIODO.IsAnioInicio = True Then
                                m_EXEN21 = m_Salario_Minimo
                            Else
                                If m_Salario_Minimo.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                    m_EXEN21 = 0
                                Else
                                    m_EXEN21 = m_Salario_Minimo - .AcumuladoAnual
                                End If

                            End If

                            If m_EXEN21 < 0 Then m_EXEN21 = 0
                            '*************************** PASA LA PRIMA COMPLETAMENTE
                            If m_EXEN21 > m_Conceptos.Item("21").Total Then
                                m_Conceptos.Item("EX21").Total = m_Conceptos.Item("21").Total
                                m_Conceptos.Item("21").Exento = m_Conceptos.Item("21").Total
                                m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento
                            ElseIf m_EXEN21 > 0 Then
                                m_Conceptos.Item("EX21").Total = m_EXEN21
                                m_Conceptos.Item("21").Exento = m_EXEN21
                                m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento
                            ElseIf m_EXEN21 = 0 Then     '******AGREGADO 10-05-2016 SE TOMA EN CONSIDERACION TABLA DE EXENCION
                                m_Conceptos.Item("EX21").Total = 0.01
                                m_Conceptos.Item("21").Exento = 0.01
                                m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento
                            End If
                        End With

                    Else


                        ' Without annual data, only amounts above the cap are taxable, and that
                        ' excess is added to PGR1. Zero or negative totals are treated as fully
                        ' exempt.
                        If m_Salario_Minimo < m_Conceptos.Item("21").Total And m_Conceptos.Item("21").Total > 0 Then
                            m_Conceptos.Item("EX21").Total = m_Salario_Minimo
                            m_Conceptos.Item("PGR1").Total += m_Conceptos.Item("21").Total - m_Salario_Minimo
                            m_Conceptos.Item("21").Exento = m_Salario_Minimo
                            m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento
                        Else
                            m_Conceptos.Item("EX21").Total = m_Conceptos.Item("21").Total
                            m_Conceptos.Item("21").Exento = m_Conceptos.Item("21").Total
                            m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento
                        End If
                    End If
                End If
            End With
            'LIMITE EXENTO 
            m_Conceptos.Item("EXEN").Total += m_Conceptos.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Variant for a premium given by capture. Cap1 is days and Cap2 a percentage, or Cap3 is a
    ''' ready amount. The yearly exemption is applied the same way as in the other variants.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_Conceptos = mCONCEPTOS
            With mTRABAJADOR
                Dim m_Periodo = mPERIODO
                Dim m_ConceptosAnuales = mCONCEPTOSANUALES
                Dim m_Salario_Minimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' The recalculation also runs when only Cap3 is filled, even if Capturado is
                ' False. Otherwise Total keeps its existing value.
                If m_Conceptos.Item("21").Capturado = True Or m_Conceptos.Item("21").Cap3 <> 0 Then
                    Dim m_res As Integer
                    ' The days-times-percentage formula needs both Cap1 and Cap2 nonzero. If
                    ' either is zero, Cap3 is used as the amount. Example: 6 × 400 × 25/100 = 600.
                    If (m_Conceptos.Item("21").Cap1 = 0 OrElse m_Conceptos.Item("21").Cap2 = 0) Then
                        m_res = 0
                    Else
                        m_res = 1
                    End If
                    ' m_res is an Integer used as a condition, so 1 selects the formula and 0
                    ' selects Cap3.
                    If m_res Then
                        m_Conceptos.Item("21").Total = m_Conceptos.Item("21").Cap1 * .SueldoDiario * (m_Conceptos.Item("21").Cap2 / 100)
                    Else
                        m_Conceptos.Item("21").Total = m_Conceptos.Item("21").Cap3
                    End If

                End If
                If m_ConceptosAnuales Is Nothing = False Then
                    Dim m_Prima_A_Exentar As Double
                    With m_ConceptosAnuales.Item("EX21")
                        If mPERIODO.IsAnioInicio = True Then
                            m_Prima_A_Exentar = m_Salario_Minimo
                        Else

                            ' Unlike the other variants, there is no text-equality check here; a
                            ' negative difference is clamped on the next line.
                            m_Prima_A_Exentar = m_Salario_Minimo - .AcumuladoAnual

                        End If

                        If m_Prima_A_Exentar < 0 Then m_Prima_A_Exentar = 0
                        ' When the remaining exemption is zero, the Else branch records zero
                        ' exempt and the whole Total as taxable. PGR1 is not updated in this
                        ' routine.
                        If m_Prima_A_Exentar > m_Conceptos.Item("21").Total Then
                            m_Conceptos.Item("EX21").Total = m_Conceptos.Item("21").Total
                            m_Conceptos.Item("21").Exento = m_Conceptos.Item("21").Total
                            m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento
                        Else
                            m_Conceptos.Item("EX21").Total = m_Prima_A_Exentar
                            m_Conceptos.Item("21").Exento = m_Prima_A_Exentar
                            m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento
                        End If
                    End With
                Else


                    ' Without annual data, at most the 15-minimum-wage cap is exempt and the rest
                    ' of Total is taxable.
                    If m_Salario_Minimo > m_Conceptos.Item("21").Total And m_Conceptos.Item("21").Total >= 0 Then
                        m_Conceptos.Item("EX21").Total = m_Conceptos.Item("21").Total
                        m_Conceptos.Item("21").Exento = m_Conceptos.Item("21").Total
                        m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento
                    Else
                        m_Conceptos.Item("EX21").Total = m_Salario_Minimo
                        m_Conceptos.Item("21").Exento = m_Salario_Minimo
                        m_Conceptos.Item("21").Gravado = m_Conceptos.Item("21").Total - m_Conceptos.Item("21").Exento
                    End If


                End If
                'LIMITE EXENTO 
                m_Conceptos.Item("EXEN").Total += m_Conceptos.Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 22 takes Cap1 as its amount when captured. Otherwise it keeps its current Total, and
    ''' all of it is taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_Conceptos = mCONCEPTOS
            If m_Conceptos.Item("22").Capturado = True Then
                m_Conceptos.Item("22").Total = m_Conceptos.Item("22").Cap1
            End If
            m_Conceptos.Item("22").Exento = 0
            m_Conceptos.Item("22").Gravado = m_Conceptos.Item("22").Total - m_Conceptos.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 29 follows the same rule as 22: a captured Cap1 becomes Total, and everything is
    ''' taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_Conceptos = mCONCEPTOS
            If m_Conceptos.Item("29").Capturado = True Then
                m_Conceptos.Item("29").Total = m_Conceptos.Item("29").Cap1
            End If
            m_Conceptos.Item("29").Exento = 0
            m_Conceptos.Item("29").Gravado = m_Conceptos.Item("29").Total - m_Conceptos.Item("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 and limits its exemption to 30 minimum wages per year less what EX30 has
    ''' already accumulated. mANUALES is dereferenced directly, so it must not be Nothing, or the
    ''' catch block reports the error. Overridable so derived designs can replace the rule.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0

                End If

            Else
                ' Without a capture, Cap1 is still read as days, so a zero Cap1 gives a zero
                ' Total.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario

            End If

            Dim m_Aguinaldo_A_Exentar As Double

            ' The cap uses the global SalarioMinimoZona rather than GetSalarioMinimo_. For
            ' example, 200 × 30 = 6000.
            m_Aguinaldo_A_Exentar = gPARAMS02.SalarioMinimoZona * 30


            ' Example: 6000 minus 4500 already exempted this year leaves 1500. Results below zero
            ' become zero on the next line.
            m_Aguinaldo_A_Exentar -= mANUALES.Item("EX30").AcumuladoAnual
            m_Aguinaldo_A_Exentar = IIf(m_Aguinaldo_A_Exentar < 0, 0, m_Aguinaldo_A_Exentar)

            ' A zero remainder becomes 0.01, so any positive Total always lands in the first
            ' branch and gets a 0.01 exemption.
            If m_Aguinaldo_A_Exentar = 0 Then    '******AGREGADO 10-05-2016 SE TOMA EN CONSIDERACION TABLA DE EXENCION,ANTES NO SE SABIA COMO TRABAJAR CON EL 0 
                m_Aguinaldo_A_Exentar = 0.01
            End If

            ' Example: with a Total of 9000 and 1500 remaining, EX30 = 1500, PGR2 gains 7500 and
            ' Gravado = 7500.
            If mCONCEPTOS.Item("30").Total > m_Aguinaldo_A_Exentar Then
                mCONCEPTOS.Item("EX30").Total = m_Aguinaldo_A_Exentar
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = m_Aguinaldo_A_Exentar
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' When Total fits within the remaining cap, all of it is exempt. PGR2 is increased
                ' by zero, and Gravado is zero.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            ' Errors, including a missing key or a Nothing mANUALES, are reported and swallowed,
            ' leaving partial results in the collection.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
