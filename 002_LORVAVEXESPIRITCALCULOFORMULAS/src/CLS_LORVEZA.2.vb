' Computes the extra earning concepts of a payroll run, one function per concept code. Each
' function reads the captured inputs Cap1 to Cap3 and the Capturado flag from the shared concept
' collection, then writes that concept's Total, Exento and Gravado in place. Every function also
' adds its taxed part to the PGR1 running total, and the ones with an exemption add their exempt
' part to EXEN, so both totals accumulate across calls. Some functions read totals of other
' concepts (20, 20A, DVIG, DPEND, DVAC), so those must be calculated first. Errors are shown in a
' message box and swallowed, and any updates made before the failure remain.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.Nomina.CLS_BASE
Imports LORVAVEX.ESPIRIT
Imports System.Runtime.InteropServices
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.PROCESOS
Imports LORVAVEX.PROCNASA

Partial Public Class CLS_LORVEZA
    Implements I_FORMULARIO
#Region "PERCEPCIONES EXTRAS"
    ''' <summary>
    ''' Splits the captured amount into a taxed part, Cap1, and an exempt part, Cap2, and a zero in
    ''' either leaves its local at the default 0. For Cap1 = 800 and Cap2 = 200, Total becomes 1000,
    ''' PGR1 grows by 800 and EXEN grows by 200.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Cap2 As Double
        Dim Cap1 As Double
        Try
            c_CONCEPTOS = mCONCEPTOS

            If (c_CONCEPTOS("14").Cap1 <> 0) Then
                Cap1 = c_CONCEPTOS("14").Cap1
            End If

            If (c_CONCEPTOS("14").Cap2 <> 0) Then
                Cap2 = c_CONCEPTOS("14").Cap2
            End If

            c_CONCEPTOS("14").Total = Cap1 + Cap2
            c_CONCEPTOS("PGR1").Total += Cap1 
            c_CONCEPTOS("EXEN").Total += Cap2
            c_CONCEPTOS("14").Exento = Cap2
            c_CONCEPTOS("14").Gravado = Cap1

        Catch w As Exception

            MessageBox.Show("p_14_RETROACTIVO_() : " & w.Message)

        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 units at twice the daily wage, and all of it is taxed: Cap1 = 2 with SueldoDiario
    ''' = 300 gives 2 × 600 = 1200. Both branches give the same amount, because a zero Cap1 yields 0
    ''' either way.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            c_CONCEPTOS = mCONCEPTOS

            If c_CONCEPTOS("15").Capturado Then
                If c_CONCEPTOS("15").Cap1 <> 0 Then
                    c_CONCEPTOS("15").Total = c_CONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    c_CONCEPTOS("15").Total = 0
                End If
            Else
                c_CONCEPTOS("15").Total = c_CONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If


            c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("15").Total

            c_CONCEPTOS("15").Exento = 0
            c_CONCEPTOS("15").Gravado = c_CONCEPTOS("15").Total - c_CONCEPTOS("15").Exento
        Catch w As Exception

            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & w.Message)

        End Try
    End Function


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount, so Cap1 = 0, Cap2 = 500 and
    ''' Cap3 = 900 yield 500. When all three are zero, Total keeps whatever it already held, and
    ''' that value is still added to PGR1. The whole amount is taxed.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            c_CONCEPTOS = mCONCEPTOS

            If (c_CONCEPTOS("16").Cap1 <> 0) Then
                c_CONCEPTOS("16").Total = c_CONCEPTOS("16").Cap1
            ElseIf (c_CONCEPTOS("16").Cap2 <> 0) Then
                c_CONCEPTOS("16").Total = c_CONCEPTOS("16").Cap2
            ElseIf (c_CONCEPTOS("16").Cap3 <> 0) Then
                c_CONCEPTOS("16").Total = c_CONCEPTOS("16").Cap3
            End If

            c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("16").Total

            c_CONCEPTOS("16").Exento = 0
            c_CONCEPTOS("16").Gravado = c_CONCEPTOS("16").Total - c_CONCEPTOS("16").Exento
        Catch w As Exception

            MessageBox.Show("p_16_COMPENSACIONES_() : " & w.Message)

        End Try
    End Function


    ''' <summary>
    ''' Sunday premium is days × daily wage × the PrimaDominical factor, and the exempt part is
    ''' capped at one minimum wage per day. Cap2 takes precedence over Cap1 and skips the exclusion
    ''' and rest-day checks that the Cap1 branch applies. If only Capturado is set, concept 19 is
    ''' left untouched but EX19 is still added to EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRB As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim salario_minimo As Double

        Try
            TRB = mTRABAJADOR
            PERIODO = mPERIODO
            c_CONCEPTOS = mCONCEPTOS

            If ((c_CONCEPTOS("19").Cap1 <> 0) Or (c_CONCEPTOS("19").Cap2 <> 0) Or c_CONCEPTOS("19").Capturado) Then

                If (c_CONCEPTOS("19").Cap2 <> 0) Then

                    ' Example: Cap2 = 2, SueldoDiario = 2000 and a factor of 0.25 give 1000. With
                    ' a minimum wage of 250 the cap is 500, so 500 is exempt, 500 is taxed and
                    ' PGR1 grows by 500.
                    c_CONCEPTOS("19").Total = c_CONCEPTOS("19").Cap2 * TRB.SueldoDiario * gPARAMS02.PrimaDominical

                    salario_minimo = GetSalarioMinimo_(TRB, PERIODO)


                    'SI EL PORCENTAJE DE PRIMA ES DEL 25% ASEGURARSE DE PONER EN EL PORCENTAJE DE PRIMA DOMINICAL EL '25':
                    '0.25 *4=      1.00
                    'ERROR: 1.00* 25.00=  25.00
                    'CORRECTO: 1.00 * 1=  1.00

                    If c_CONCEPTOS("19").Total > salario_minimo * c_CONCEPTOS("19").Cap2 Then

                        c_CONCEPTOS("EX19").Total = salario_minimo * c_CONCEPTOS("19").Cap2
                        c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("19").Total - ((salario_minimo * c_CONCEPTOS("19").Cap2))

                        c_CONCEPTOS("19").Exento = salario_minimo * c_CONCEPTOS("19").Cap2
                        c_CONCEPTOS("19").Gravado = c_CONCEPTOS("19").Total - c_CONCEPTOS("19").Exento

                    Else

                        ' At or under the cap the whole premium is exempt and nothing goes to
                        ' PGR1. For example, SueldoDiario = 400 gives 200 against a 500 cap.
                        c_CONCEPTOS("EX19").Total = c_CONCEPTOS("19").Total
                        c_CONCEPTOS("19").Exento = c_CONCEPTOS("19").Total
                        c_CONCEPTOS("19").Gravado = c_CONCEPTOS("19").Total - c_CONCEPTOS("19").Exento

                    End If

                ElseIf (c_CONCEPTOS("19").Cap1 <> 0) Then

                    ' Only a whole listed code counts, and a blank code never does. Any exit here
                    ' leaves concept 19 as it was and skips the EXEN addition at the end.
                    If (TRB.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & TRB.TipoTrabajador.Trim & ",") <> 0) Then
                        Exit Function
                    End If

                    ' The department and position lists are checked the same way as the
                    ' worker-type list. Spaces inside each list are removed before matching, but
                    ' the worker's own code is only trimmed.
                    If (TRB.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & TRB.ClaveDepartamento.Trim & ",") <> 0) Then
                        Exit Function
                    End If

                    If (TRB.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & TRB.ClavePuesto.Trim & ",") <> 0) Then
                        Exit Function
                    End If


                    ' Workers with Sunday as either rest day get no premium. The comparison is an
                    ' exact string match on the trimmed value.
                    If (TRB.Descanso1.Trim = "DOMINGO" Or TRB.Descanso2.Trim = "DOMINGO") Then
                        Exit Function
                    End If

                    c_CONCEPTOS("19").Total = c_CONCEPTOS("19").Cap1 * TRB.SueldoDiario * gPARAMS02.PrimaDominical
                    salario_minimo = GetSalarioMinimo_(TRB, PERIODO)

                    ' Uses the same per-day cap as the Cap2 branch, scaled by Cap1 instead.
                    If c_CONCEPTOS("19").Total > salario_minimo * c_CONCEPTOS("19").Cap1 Then

                        If c_CONCEPTOS("19").Total < 0 Then
                            c_CONCEPTOS("EX19").Total = c_CONCEPTOS("19").Total
                            c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("19").Total - ((salario_minimo * c_CONCEPTOS("19").Cap1))

                            c_CONCEPTOS("19").Exento = c_CONCEPTOS("19").Total
                            c_CONCEPTOS("19").Gravado = c_CONCEPTOS("19").Total - c_CONCEPTOS("19").Exento
                        Else
                            c_CONCEPTOS("EX19").Total = salario_minimo * c_CONCEPTOS("19").Cap1
                            c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("19").Total - ((salario_minimo * c_CONCEPTOS("19").Cap1))

                            c_CONCEPTOS("19").Exento = salario_minimo * c_CONCEPTOS("19").Cap1
                            c_CONCEPTOS("19").Gravado = c_CONCEPTOS("19").Total - c_CONCEPTOS("19").Exento
                        End If


                    Else

                        c_CONCEPTOS("EX19").Total = c_CONCEPTOS("19").Total
                        c_CONCEPTOS("19").Exento = c_CONCEPTOS("19").Total
                        c_CONCEPTOS("19").Gravado = c_CONCEPTOS("19").Total - c_CONCEPTOS("19").Exento
                    End If

                End If

            End If

            ' Runs on every path that reaches it, so EX19 is added even when this call left it
            ' unchanged.
            c_CONCEPTOS("EXEN").Total += c_CONCEPTOS("EX19").Total

        Catch w As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & w.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation pay, all taxed, with this precedence: DVAC.Cap1 days, then 20.Cap1 days (copied
    ''' back into DVAC.Cap1 so DVAC carries the same day count), then the fixed amounts Cap2 or
    ''' Cap3, then DVAC.Total days if positive. Example: DVAC.Cap1 = 6 and SueldoDiario = 350 give
    ''' 2100.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim i As Integer
        Dim TRB As CLS_TRABAJADORc
        Try

            TRB = mTRABAJADOR
            c_CONCEPTOS = mCONCEPTOS

            If (c_CONCEPTOS("DVAC").Cap1 <> 0) Then
                c_CONCEPTOS("20").Total = c_CONCEPTOS("DVAC").Cap1 * TRB.SueldoDiario
            ElseIf (c_CONCEPTOS("20").Cap1 <> 0) Then
                c_CONCEPTOS("20").Total = c_CONCEPTOS("20").Cap1 * TRB.SueldoDiario
                c_CONCEPTOS("DVAC").Cap1 = c_CONCEPTOS("20").Cap1
            ElseIf (c_CONCEPTOS("20").Cap2 <> 0) Then
                c_CONCEPTOS("20").Total = c_CONCEPTOS("20").Cap2
            ElseIf (c_CONCEPTOS("20").Cap3 <> 0) Then
                c_CONCEPTOS("20").Total = c_CONCEPTOS("20").Cap3
            Else
                ' With nothing captured and DVAC.Total zero or negative, Total keeps its prior
                ' value, which is still added to PGR1.
                If (c_CONCEPTOS("DVAC").Total > 0) Then
                    c_CONCEPTOS("20").Total = TRB.SueldoDiario * c_CONCEPTOS("DVAC").Total

                End If
            End If

            c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("20").Total
            c_CONCEPTOS("20").Exento = 0
            c_CONCEPTOS("20").Gravado = c_CONCEPTOS("20").Total - c_CONCEPTOS("20").Exento
        Catch w As Exception

            MessageBox.Show("p_20_VACACIONES_: " & w.Message)

        End Try

    End Function


    ''' <summary>
    ''' Pays captured days at the daily wage, all taxed, so Cap1 = 3 with SueldoDiario = 400 gives
    ''' 1200. Without Capturado, or with Cap1 zero, Total keeps its prior value and that value is
    ''' still added to PGR1.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim i As Integer
        Dim TRB As CLS_TRABAJADORc
        Try

            TRB = mTRABAJADOR
            c_CONCEPTOS = mCONCEPTOS

            If (c_CONCEPTOS("20A").Capturado) Then
                If (c_CONCEPTOS("20A").Cap1 <> 0) Then
                    c_CONCEPTOS("20A").Total = c_CONCEPTOS("20A").Cap1 * TRB.SueldoDiario
                End If
            Else
            End If


            c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("20A").Total
            c_CONCEPTOS("20A").Exento = 0
            c_CONCEPTOS("20A").Gravado = c_CONCEPTOS("20A").Total - c_CONCEPTOS("20A").Exento
        Catch w As Exception

            MessageBox.Show("p_20A_VAC_NO_DISF_: " & w.Message)

        End Try

    End Function

    ''' <summary>
    ''' Chooses the vacation premium method from TipoPrimaVacacional: P runs the proportional
    ''' variant and A the anniversary one. Any other value leaves concept 21, EX21, PGR1 and EXEN
    ''' untouched. The annual collection is passed through unchanged and may be Nothing.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim c_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Concepto As CLS_CONCEPTO

        Dim i As Integer
        Dim TRB As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim c_CONCEPTOSAnuales As CLS_COLLECTION_CONCEPTOS

        Try
            c_CONCEPTOS = mCONCEPTOS
            TRB = mTRABAJADOR
            PERIODO = mPERIODO
            c_CONCEPTOSAnuales = mCONCEPTOSANUALES

            '27/05/2015: Prima_Vacacional_Proporcional
            'Si el Tipo de Prima Vacacional es "Proporcional", entra a la condición
            '*******************************************************************************
            If gPARAMS02.TipoPrimaVacacional = "P" Then 'Proporcional
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRB, PERIODO, c_CONCEPTOS, c_CONCEPTOSAnuales)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then 'Aniversario
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRB, PERIODO, c_CONCEPTOS, c_CONCEPTOSAnuales)
            End If
            '***************************************************************************<END>

        Catch er As Exception

            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & er.Message)

        End Try
    End Function


    '27/05/2015: Prima_Vacacional_Proporcional
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'Definición de variables
        Dim c_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        ' Vacation premium from a percentage looked up by worker type and whole years of service.
        ' The exemption ceiling is 15 minimum wages per year, shared across periods through the
        ' annual EX21 accumulation.
        Dim TRB As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim c_CONCEPTOSAnuales As CLS_COLLECTION_CONCEPTOS
        Dim Concepto As CLS_CONCEPTO
        Dim salario_minimo As Double
        Dim TipoTrabajador As String
        Dim AntiguedadAnios As String
        Dim Strsql As String

        Dim FechaIngreso As Date
        Dim FechaActual As Date
        Dim DiferenciaDias As Integer
        Dim Antiguedad As Integer
        Dim dtRegistroSS As DataTable
        Dim drRegistroSS As DataRow
        Dim Porcentaje_prima As Double
        Dim porcentaje_prima_dec As Double

        Dim prima_vacacional As Double

        Try

            c_CONCEPTOS = mCONCEPTOS
            TRB = mTRABAJADOR
            PERIODO = mPERIODO
            c_CONCEPTOSAnuales = mCONCEPTOSANUALES


            ' Seniority counts from FechaIngreso, falling back to FechaAlta, and runs up to the
            ' current clock date rather than any period date. Recalculating the same period on
            ' another day can therefore give a different year count.
            If IsDBNull(TRB.FechaIngreso) Then
                FechaIngreso = TRB.FechaAlta
            Else
                FechaIngreso = TRB.FechaIngreso
            End If

            FechaActual = Date.Now

            ' The +1 counts both end days, and integer division by 365 gives whole years: a
            ' difference of 800 days gives 801 \ 365 = 2. AntiguedadAnios holds that number as
            ' text for the query.
            DiferenciaDias = DateDiff(DateInterval.Day, FechaIngreso, FechaActual) + 1
            Antiguedad = DiferenciaDias \ 365
            AntiguedadAnios = Antiguedad

            'Seleccionar el valor del porcentaje de la prima vacacional
            TipoTrabajador = Trim(TRB.TipoTrabajador)

            ' Reads the premium percentage for this worker type and year count from the detail
            ' rows. Quotes in the worker type are doubled so the value stays one string literal,
            ' and only the first returned row is used.
            Strsql = "SELECT FID.num4 AS porcentaje_prima " & _
                          "FROM dbo.dbENC4 FIE INNER JOIN dbo.dbDET4 FID ON FIE.NUM_DOC = FID.NUM_DOC " & _
                          "WHERE (FIE.cve6 = '" & TipoTrabajador.Replace("'", "''") & "') AND (CONVERT (int,FID.cve9) = '" & AntiguedadAnios & "')" & _
                          "ORDER BY FIE.cve6, CONVERT (int,FID.cve9)"

            dtRegistroSS = DataAccess.SqlHelper.ExecuteDatatable(Strsql, gCONFIG.CONN_STRING_BOOK)
            ' With no row, or a null value, the percentage stays 0, so every percentage-based
            ' formula below yields 0.
            If dtRegistroSS.Rows.Count > 0 Then
                drRegistroSS = dtRegistroSS.Rows(0)
                Porcentaje_prima = IIf(Not IsDBNull(drRegistroSS.Item("porcentaje_prima")), drRegistroSS.Item("porcentaje_prima"), "0")
            End If
            ' The table holds whole percentages, so 25 becomes 0.25.
            porcentaje_prima_dec = Porcentaje_prima / 100
            ' Exemption ceiling of 15 minimum daily wages: a minimum wage of 250 gives 3750.
            salario_minimo = GetSalarioMinimo_(TRB, PERIODO) * 15 ' 15 días de salario mínimo general


            'Si se captura un valor para la Prima Vacacional
            If (c_CONCEPTOS("21").Capturado) Then

                'Prima vacacional Cap1 = Dias a Pagart/1 <> 0
                If (c_CONCEPTOS("21").Cap1 <> 0) Then
                    ' Captured days × daily wage × percentage, for example 10 × 400 × 0.25 = 1000.
                    c_CONCEPTOS("21").Total = c_CONCEPTOS("21").Cap1 * TRB.SueldoDiario * porcentaje_prima_dec

                ElseIf (c_CONCEPTOS("21").Cap2 <> 0) Then
                    c_CONCEPTOS("21").Total = c_CONCEPTOS("21").Cap2

                    'Prima vacacional Cap3 = 100 % sobre concepto 20 y 20A
                ElseIf (c_CONCEPTOS("21").Cap3 <> 0) Then
                    ' Cap3 is a percentage of the vacation totals 20 and 20A, so those must
                    ' already be computed in this run.
                    c_CONCEPTOS("21").Total = (c_CONCEPTOS("20").Total + c_CONCEPTOS("20A").Total) * (c_CONCEPTOS("21").Cap3 / 100)

                    'No hay ningún valor captura para la Prima Vacacional
                Else
                    c_CONCEPTOS("21").Total = 0

                End If

                'Si no se captura información para la Prima Vacacional
            Else
                ' When nothing is captured, the looked-up percentage applies to 20 plus 20A: (2100
                ' + 0) × 0.25 = 525.
                c_CONCEPTOS("21").Total = (c_CONCEPTOS("20").Total + c_CONCEPTOS("20A").Total) * porcentaje_prima_dec

            End If

            'Valida si se tiene archivo de conceptos anuales
            If Not mCONCEPTOSANUALES Is Nothing Then

                Concepto = c_CONCEPTOSAnuales("EX21")

                ' At year start the full ceiling is available. Otherwise the amount EX21 has
                ' already accumulated this year is subtracted, floored at 0 below, so 3750 − 1000
                ' leaves 2750.
                If PERIODO.IsAnioInicio Then
                    prima_vacacional = salario_minimo
                Else
                    prima_vacacional = (salario_minimo - Concepto.AcumuladoAnual)
                End If

                If prima_vacacional < 0 Then
                    prima_vacacional = 0

                End If


                'SI EL PORCENTAJE DE PRIMA ES DEL 25% ASEGURARSE DE PONER EN EL PORCENTAJE DE PRIMA DOMINICAL EL '25':
                '0.25 *4=      1.00
                'ERROR: 1.00* 25.00=  25.00
                'CORRECTO: 1.00 * 1=  1.00

                'Valida que los importes de la prima vacacional total sea menor que la prima vacacional exenta
                If prima_vacacional > c_CONCEPTOS("21").Total Then

                    ' Below the remaining ceiling the whole premium is exempt and PGR1 is
                    ' untouched.
                    c_CONCEPTOS("EX21").Total = c_CONCEPTOS("21").Total
                    c_CONCEPTOS("21").Exento = c_CONCEPTOS("21").Total
                    c_CONCEPTOS("21").Gravado = c_CONCEPTOS("21").Total - c_CONCEPTOS("21").Exento

                Else
                    ' At or above the remaining ceiling only the remainder is exempt. A Total of
                    ' 4000 against 2750 gives 2750 exempt and 1250 taxed, and PGR1 grows by 1250.
                    c_CONCEPTOS("EX21").Total = prima_vacacional
                    c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("21").Total - (prima_vacacional)
                    c_CONCEPTOS("21").Exento = prima_vacacional
                    c_CONCEPTOS("21").Gravado = c_CONCEPTOS("21").Total - c_CONCEPTOS("21").Exento
                End If

                'Valida que el importe de la prima vacacional sea mayor que la exención y mayor que 0
            Else
                ' Without annual data the full 15-wage ceiling applies in every period. A zero or
                ' negative Total falls to the else branch and is recorded as exempt as it stands.
                If c_CONCEPTOS("21").Total > salario_minimo And c_CONCEPTOS("21").Total > 0 Then
                    c_CONCEPTOS("EX21").Total = salario_minimo
                    c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("21").Total - (salario_minimo)
                    c_CONCEPTOS("21").Exento = salario_minimo
                    c_CONCEPTOS("21").Gravado = c_CONCEPTOS("21").Total - c_CONCEPTOS("21").Exento
                Else
                    c_CONCEPTOS("EX21").Total = c_CONCEPTOS("21").Total
                    c_CONCEPTOS("21").Exento = c_CONCEPTOS("21").Total
                    c_CONCEPTOS("21").Gravado = c_CONCEPTOS("21").Total - c_CONCEPTOS("21").Exento

                End If

            End If
            ' EX21 is added whichever branch ran.
            c_CONCEPTOS("EXEN").Total += c_CONCEPTOS("EX21").Total

        Catch er As Exception

            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & er.Message)

        End Try
    End Function
    '*************************************************************************************************<END>

    '16/06/2015: Prima_Vacacional_Aniversario
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        'Definición de variables
        Dim anios As Double
        ' Pays the vacation premium only in the period containing the worker's hiring anniversary.
        ' Days and percentage come from dbTIPOSINTEGRACION by worker type and service year, and
        ' the exemption follows the same 15-minimum-wage rule as the proportional variant.
        Dim FechaAna As Date
        Dim c_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRB As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim c_CONCEPTOSAnuales As CLS_COLLECTION_CONCEPTOS
        Dim Concepto As CLS_CONCEPTO
        Dim salario_minimo As Double
        Dim dias_vacaciones As Integer = 0
        Dim prima_dominical As Integer = 0
        Dim prima_vacacional As Double

        Try
            c_CONCEPTOS = mCONCEPTOS
            TRB = mTRABAJADOR
            PERIODO = mPERIODO
            c_CONCEPTOSAnuales = mCONCEPTOSANUALES

            ' Ceiling of 15 minimum daily wages. Below, the hire date (FechaAlta when FechaIngreso
            ' is the default date) must come before the period start. Its anniversary in the start
            ' date's year must also fall between FechaInicial and FechaFinal. A 29 February hire
            ' date in a non-leap year makes New Date throw, and control goes to the Catch.
            salario_minimo = GetSalarioMinimo_(TRB, PERIODO) * 15 ' 15 días de salario mínimo general

            'Seleccionar la fecha del tirabajador para calcular la antigüedad
            FechaAna = IIf(TRB.FechaIngreso = Nothing, TRB.FechaAlta, TRB.FechaIngreso)


            'Valida que la fecha del trabajador sea menor al primer día del periodo y que su aniversario del año del periodo caiga dentro del periodo
            If FechaAna < PERIODO.FechaInicial And PERIODO.FechaInicial <= New Date(PERIODO.FechaInicial.Year, FechaAna.Month, FechaAna.Day) And PERIODO.FechaFinal >= New Date(PERIODO.FechaInicial.Year, FechaAna.Month, FechaAna.Day) Then

                'Calcula los años de servicio que se dividen en 365 para obtener los días según la TABLA DE DIAS DE VACACIONES POR ANTIGUEDAD
                anios = DateDiff(DateInterval.Day, FechaAna, PERIODO.FechaInicial.AddMonths(-2)) / 365
                ' Years are counted up to two months before the period start, truncated, then
                ' incremented, so the year being completed is used: 1700 days / 365 = 4.66, which
                ' becomes 4 and then 5.
                anios = Decimal.Truncate(anios)
                anios += 1


                ' Matches worker type and year count as text, and with no row both values stay 0,
                ' making Total 0. The columns land in Integer variables, so fractional values are
                ' rounded.
                Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & anios & "'")
                If rows.Length > 0 Then
                    dias_vacaciones = rows(0)("dias_vacaciones")
                    prima_dominical = rows(0)("porcentaje_prima")

                End If
                
                ' Example: 12 days × 400 × 25 / 100 = 1200.
                c_CONCEPTOS("21").Total = dias_vacaciones * TRB.SueldoDiario * (prima_dominical / 100)

                'Valida si se tiene archivo de conceptos anuales
                If Not mCONCEPTOSANUALES Is Nothing Then

                    ' The exemption logic mirrors the proportional variant: the ceiling shrinks by
                    ' the EX21 amount accumulated this year unless the period opens the year.
                    Concepto = c_CONCEPTOSAnuales("EX21")

                    If PERIODO.IsAnioInicio Then
                        prima_vacacional = salario_minimo
                    Else
                        prima_vacacional = salario_minimo - Concepto.AcumuladoAnual
                    End If

                    If prima_vacacional < 0 Then
                        prima_vacacional = 0

                    End If


                    'SI EL PORCENTAJE DE PRIMA ES DEL 25% ASEGURARSE DE PONER EN EL PORCENTAJE DE PRIMA DOMINICAL EL '25':
                    '0.25 *4=      1.00
                    'ERROR: 1.00* 25.00=  25.00
                    'CORRECTO: 1.00 * 1=  1.00

                    If prima_vacacional > c_CONCEPTOS("21").Total Then
                        c_CONCEPTOS("EX21").Total = c_CONCEPTOS("21").Total
                        c_CONCEPTOS("21").Exento = c_CONCEPTOS("21").Total
                        c_CONCEPTOS("21").Gravado = c_CONCEPTOS("21").Total - c_CONCEPTOS("21").Exento
                    Else
                        c_CONCEPTOS("EX21").Total = prima_vacacional
                        c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("21").Total - (prima_vacacional)
                        c_CONCEPTOS("21").Exento = prima_vacacional
                        c_CONCEPTOS("21").Gravado = c_CONCEPTOS("21").Total - c_CONCEPTOS("21").Exento
                    End If

                Else
                    If c_CONCEPTOS("21").Total > salario_minimo And c_CONCEPTOS("21").Total > 0 Then
                        c_CONCEPTOS("EX21").Total = salario_minimo
                        c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("21").Total - (salario_minimo)
                        c_CONCEPTOS("21").Exento = salario_minimo
                        c_CONCEPTOS("21").Gravado = c_CONCEPTOS("21").Total - c_CONCEPTOS("21").Exento
                    Else
                        c_CONCEPTOS("EX21").Total = c_CONCEPTOS("21").Total
                        c_CONCEPTOS("21").Exento = c_CONCEPTOS("21").Total
                        c_CONCEPTOS("21").Gravado = c_CONCEPTOS("21").Total - c_CONCEPTOS("21").Exento

                    End If


                End If
            End If
            ' Outside the anniversary period, concept 21 and EX21 keep their prior values, yet
            ' EX21 is still added here.
            c_CONCEPTOS("EXEN").Total += c_CONCEPTOS("EX21").Total

        Catch ex As Exception

            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Captured vacation premium, all taxed. When Cap1 and Cap2 are both nonzero it pays Cap1 days
    ''' × daily wage × the Cap2 percent, for example 10 × 400 × 25 / 100 = 1000. Otherwise Cap3 is
    ''' used as a fixed amount. Cap1 alone or Cap2 alone is ignored, and when nothing matches, Total
    ''' keeps its prior value.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Concepto As CLS_CONCEPTO

        Dim i As Integer
        Dim TRB As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            c_CONCEPTOS = mCONCEPTOS
            TRB = mTRABAJADOR
            PERIODO = mPERIODO

            If (c_CONCEPTOS("21A").Capturado) Then
                If (c_CONCEPTOS("21A").Cap1 <> 0 AndAlso c_CONCEPTOS("21A").Cap2 <> 0) Then
                    c_CONCEPTOS("21A").Total = (c_CONCEPTOS("21A").Cap1 * TRB.SueldoDiario) * (c_CONCEPTOS("21A").Cap2 / 100)
                ElseIf (c_CONCEPTOS("21A").Cap3 <> 0) Then
                    c_CONCEPTOS("21A").Total = c_CONCEPTOS("21A").Cap3
                End If

            End If

            c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("21A").Total
            c_CONCEPTOS("21A").Exento = 0
            c_CONCEPTOS("21A").Gravado = c_CONCEPTOS("21A").Total - c_CONCEPTOS("21A").Exento

        Catch w As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & w.Message)

        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero choice of Cap1, Cap2 and Cap3 as concept 16, fully taxed. When
    ''' all three are zero, Total keeps its prior value.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            c_CONCEPTOS = mCONCEPTOS

            If (c_CONCEPTOS("22").Cap1 <> 0) Then
                c_CONCEPTOS("22").Total = c_CONCEPTOS("22").Cap1
            ElseIf (c_CONCEPTOS("22").Cap2 <> 0) Then
                c_CONCEPTOS("22").Total = c_CONCEPTOS("22").Cap2
            ElseIf (c_CONCEPTOS("22").Cap3 <> 0) Then
                c_CONCEPTOS("22").Total = c_CONCEPTOS("22").Cap3
            End If

            c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("22").Total
            c_CONCEPTOS("22").Exento = 0
            c_CONCEPTOS("22").Gravado = c_CONCEPTOS("22").Total - c_CONCEPTOS("22").Exento
        Catch w As Exception

            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & w.Message)

        End Try
    End Function

    ''' <summary>
    ''' Only when the concept is captured is Cap1 used, as a rate multiplied by the DVIG total plus
    ''' the DPEND total, which must already be set: 50 × (14 + 1) = 750. Otherwise Cap2 or Cap3 is
    ''' used as an amount, or the Total is set to 0. When the concept is not captured, Total keeps
    ''' its prior value, and all of it is taxed.
    ''' </summary>
    Public Function p_23_TRASNVALE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim c_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRB As CLS_TRABAJADORc
        Dim subSIdio_asist As Double = 0
        Try

            TRB = mTRABAJADOR
            c_CONCEPTOS = mCONCEPTOS
            If (c_CONCEPTOS("23").Capturado) Then


                If (c_CONCEPTOS("23").Cap1 <> 0) Then
                    c_CONCEPTOS("23").Total = c_CONCEPTOS("23").Cap1 * (c_CONCEPTOS("DVIG").Total + c_CONCEPTOS("DPEND").Total)
                ElseIf (c_CONCEPTOS("23").Cap2 <> 0) Then
                    c_CONCEPTOS("23").Total = c_CONCEPTOS("23").Cap2
                ElseIf (c_CONCEPTOS("23").Cap3 <> 0) Then
                    c_CONCEPTOS("23").Total = c_CONCEPTOS("23").Cap3
                Else
                    c_CONCEPTOS("23").Total = 0
                End If

            End If

            c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("23").Total

            c_CONCEPTOS("23").Exento = 0
            c_CONCEPTOS("23").Gravado = c_CONCEPTOS("23").Total - c_CONCEPTOS("23").Exento

        Catch w As Exception

            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & w.Message)

        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero selection as concepts 16 and 22, and the whole amount is taxed
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_24_COMPENSACION_FIJA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            c_CONCEPTOS = mCONCEPTOS

            If (c_CONCEPTOS("24").Cap1 <> 0) Then
                c_CONCEPTOS("24").Total = c_CONCEPTOS("24").Cap1
            ElseIf (c_CONCEPTOS("24").Cap2 <> 0) Then
                c_CONCEPTOS("24").Total = c_CONCEPTOS("24").Cap2
            ElseIf (c_CONCEPTOS("24").Cap3 <> 0) Then
                c_CONCEPTOS("24").Total = c_CONCEPTOS("24").Cap3
            End If

            c_CONCEPTOS("PGR1").Total += c_CONCEPTOS("24").Total

            c_CONCEPTOS("24").Exento = 0
            c_CONCEPTOS("24").Gravado = c_CONCEPTOS("24").Total - c_CONCEPTOS("24").Exento
        Catch w As Exception

            MessageBox.Show("p_24_COMPENSACION_FIJA_() : " & w.Message)

        End Try
    End Function

#End Region

End Class
