' Computes the settlement (finiquito) concepts for one worker by reading and writing entries of
' one shared CLS_COLLECTION_CONCEPTOS. Entries are keyed by concept codes such as "10", "EX10",
' "PGR1" or "DVIG", and each method sets their Total, Exento, Gravado and the capture fields Cap1
' to Cap3. ProcesarCalculoFiniquito runs the steps in a fixed order: day counts, perceptions,
' exempt amounts, perception totals, tax, deductions, provisions and net pay. Later steps read
' totals that earlier steps wrote. In most methods a concept marked Capturado takes its amounts
' from Cap1, Cap2 or Cap3 instead of computing them. Rates and limits come from the global
' gPARAMS02, and each method catches its own exceptions and shows them in a message box, leaving
' the collection as far as it got.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_RENBERO_CV_fin
    Inherits LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_RENBERO_CV

    Dim OPERACION As String

    ''' <summary>
    ''' Prices overtime concepts 10 (double hours), 11 (triple hours), 17 and 18, and splits them
    ''' into exempt and taxable parts. The exempt part of 10, 17 and 18 is half the amount, limited
    ''' by a cap DEXENTOS that each later concept reduces by the exemptions already granted (EX10,
    ''' then EX17). Every taxable part is added to PGR1. The function never assigns its result, so
    ''' it returns 0. Example: SueldoDiario 400 and 3 captured hours give 400 / 8 × 2 × 3 = 300 for
    ''' concept 10.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN( _
                       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) _
              As Integer
        Try

            'PERCEPCIONES POR HORAS EXTRAS
            'OBTENEMOS PARAMETRO DE HORAS DE INDICAR EL TIEMPO EXTRA
            '---------------------------------------------------------------------------------
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO

            '10 DOBLES CONTROLADO POR PARAMETROS Y ENTERO DE HORAS EXTRAS
            CONCEPTOS.Item("10").Total = 0
            ' Only 10, 11 and EX10 are cleared here. 17, 18, EX17 and EX18 keep whatever they held
            ' when their concept is not captured. EX10 has to start at 0 because 17 and 18
            ' subtract it from the shared cap, so an uncaptured 10 leaves the whole cap to them.
            CONCEPTOS.Item("11").Total = 0
            CONCEPTOS.Item("EX10").Total = 0
            ' HT1 is read from concept 10's Cap1 even when 10 is not captured, and it also sizes
            ' the caps of 17 and 18. Fewer than 9 hours give a factor of 1; 9 or more give 2.
            ' Example: Cap1 = 6 gives HT1 = 1, while Cap1 = 12 gives HT1 = 2 and doubles DEXENTOS.
            Dim HT1 As Integer = IIf(CONCEPTOS.Item("10").Cap1 < 9, 1, 2) ' Aqui se obtiene si es 1 o 2 Horas

            'HORA DOBLE=====================================================================================
            If CONCEPTOS.Item("10").Capturado Then
                ' Exactly one of Cap1 and Cap2 must be non-zero. Cap1 alone is hours priced at
                ' twice the hourly rate SueldoDiario / 8; Cap2 alone is a ready amount. When both
                ' or neither are set, Total stays at the 0 written above.
                If CONCEPTOS.Item("10").Cap1 <> 0 And CONCEPTOS.Item("10").Cap2 = 0 Then CONCEPTOS.Item("10").Total = Trabajador.SueldoDiario / 8 * 2 * CONCEPTOS.Item("10").Cap1 ' Entonces Capturo Multip.DIAS
                If CONCEPTOS.Item("10").Cap1 = 0 And CONCEPTOS.Item("10").Cap2 <> 0 Then CONCEPTOS.Item("10").Total = CONCEPTOS.Item("10").Cap2 ' Entonces captura Monto

                ' IIf evaluates both operands and returns the UMA daily value when Exento_UMA is
                ' set, otherwise the minimum wage parameter. The result is the daily unit on which
                ' the exemption cap is built.
                Dim mUMA As Double = IIf(CONCEPTOS.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap is five daily units per week of overtime, times HT1. Example: a unit of
                ' 100 with HT1 = 1 gives DEXENTOS = 500; with HT1 = 2 it gives 1000.
                Dim DEXENTOS = mUMA * 5 * HT1 '5 UMAs por Jornada semanal de 40 Hrs.

                'ESTO ES PARA LOS SN
                If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS.Item("EX10").Total = CONCEPTOS.Item("10").Total
                    CONCEPTOS.Item("10").Exento = CONCEPTOS.Item("10").Total
                    CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento
                Else
                    'Debe Mandar 50% de la Hora Doble como Gravada... el resto como Exenta
                    If CONCEPTOS.Item("10").Total / 2 <= DEXENTOS Then
                        CONCEPTOS.Item("EX10").Total = CONCEPTOS.Item("10").Total / 2
                        ' PGR1 accumulates the taxable part of many concepts through +=, so each
                        ' method adds only its own taxable share. Running this method twice on the
                        ' same collection adds the share twice.
                        CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("10").Total / 2)
                        CONCEPTOS.Item("10").Exento = CONCEPTOS.Item("10").Total / 2
                        CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento
                    Else
                        CONCEPTOS.Item("EX10").Total = DEXENTOS
                        CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("10").Total - DEXENTOS)
                        CONCEPTOS.Item("10").Exento = DEXENTOS
                        CONCEPTOS.Item("10").Gravado = CONCEPTOS.Item("10").Total - CONCEPTOS.Item("10").Exento
                    End If
                End If

            End If

            'HORA TRIPLE===============================================================================================================
            If CONCEPTOS.Item("11").Capturado Then
                ' When captured, triple hours are priced from Cap1 hours at three times
                ' SueldoDiario / 8, Cap2 is not read, and the whole amount is taxable. Example:
                ' SueldoDiario 400 and 2 hours give 300, all of it added to PGR1.
                CONCEPTOS.Item("11").Total = Trabajador.SueldoDiario / 8 * 3 * CONCEPTOS.Item("11").Cap1
                CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("11").Total
                CONCEPTOS.Item("11").Exento = 0
                CONCEPTOS.Item("11").Gravado = CONCEPTOS.Item("11").Total - CONCEPTOS.Item("11").Exento
            End If

            'HORA EXTRA 17 DOBLE (CON LA MAS REMOTA POSIBILIDAD DE CAPTURASER===============================================================================================================
            If CONCEPTOS.Item("17").Capturado Then
                ' Unlike concept 10, this Cap1 path multiplies SueldoDiario itself by 2 without
                ' dividing by 8, so Cap1 counts days here. Example: SueldoDiario 400 and Cap1 =
                ' 1.5 give 1200. Concept 18 below uses the same factor 2.
                If CONCEPTOS.Item("17").Cap1 <> 0 And CONCEPTOS.Item("17").Cap2 = 0 Then CONCEPTOS.Item("17").Total = Trabajador.SueldoDiario * 2 * CONCEPTOS.Item("17").Cap1 ' Entonces Capturo Multip.DIAS
                If CONCEPTOS.Item("17").Cap1 = 0 And CONCEPTOS.Item("17").Cap2 <> 0 Then CONCEPTOS.Item("17").Total = CONCEPTOS.Item("17").Cap2 ' Entonces captura Monto
                ' Concept 17 picks its daily unit from its own Exento_UMA flag, but the multiplier
                ' HT1 still comes from concept 10.
                Dim mUMA As Double = IIf(CONCEPTOS.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DEXENTOS = mUMA * 5 * HT1 '5 UMAs por Jornada semanal de 40 Hrs.
                'ESTO ES PARA LOS SN
                If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS.Item("EX17").Total = CONCEPTOS.Item("17").Total
                    CONCEPTOS.Item("17").Exento = CONCEPTOS.Item("17").Total
                    CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                Else
                    ' The cap is shared with concept 10: the half of 17 plus the exemption already
                    ' given to EX10 must fit under DEXENTOS. Example: DEXENTOS 500, EX10 300 and
                    ' Total 600 give 300 + 300 = 600 > 500. The Else branch then grants EX17 = 500
                    ' − 300 = 200 and taxes 400.
                    If CONCEPTOS.Item("17").Total / 2 + CONCEPTOS.Item("EX10").Total <= DEXENTOS Then
                        CONCEPTOS.Item("EX17").Total = CONCEPTOS.Item("17").Total / 2
                        CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("17").Total / 2)
                        CONCEPTOS.Item("17").Exento = CONCEPTOS.Item("17").Total / 2
                        CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                    Else
                        ' The exempt part here is whatever the cap has left after EX10. The
                        ' taxable part added to PGR1 is Total minus that remainder.
                        CONCEPTOS.Item("EX17").Total = DEXENTOS - CONCEPTOS.Item("EX10").Total
                        CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("17").Total - CONCEPTOS.Item("EX17").Total)
                        CONCEPTOS.Item("17").Exento = DEXENTOS - CONCEPTOS.Item("EX10").Total
                        CONCEPTOS.Item("17").Gravado = CONCEPTOS.Item("17").Total - CONCEPTOS.Item("17").Exento
                    End If
                End If
            End If

            'HORA EXTRA 18 TRIPLE (CON LA MAS REMOTA POSIBILIDAD DE CAPTURASER===============================================================================================================
            If CONCEPTOS.Item("18").Capturado Then
                If CONCEPTOS.Item("18").Cap1 <> 0 And CONCEPTOS.Item("18").Cap2 = 0 Then CONCEPTOS.Item("18").Total = Trabajador.SueldoDiario * 2 * CONCEPTOS.Item("18").Cap1 ' Entonces Capturo Multip.DIAS
                If CONCEPTOS.Item("18").Cap1 = 0 And CONCEPTOS.Item("18").Cap2 <> 0 Then CONCEPTOS.Item("18").Total = CONCEPTOS.Item("18").Cap2 ' Entonces captura Monto
                Dim mUMA As Double = IIf(CONCEPTOS.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DEXENTOS = mUMA * 5 * HT1 '5 UMAs por Jornada semanal de 40 Hrs.
                'ESTO ES PARA LOS SN
                If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS.Item("EX18").Total = CONCEPTOS.Item("18").Total
                    CONCEPTOS.Item("18").Exento = CONCEPTOS.Item("18").Total
                    CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                Else
                    ' Concept 18 gets what remains after both EX10 and EX17. Example: DEXENTOS
                    ' 500, EX10 200, EX17 150 and Total 400 give 200 + 200 + 150 = 550 > 500. EX18
                    ' is then 500 − 200 − 150 = 150, and 250 is taxable.
                    If CONCEPTOS.Item("18").Total / 2 + CONCEPTOS.Item("EX10").Total + CONCEPTOS.Item("EX17").Total <= DEXENTOS Then
                        CONCEPTOS.Item("EX18").Total = CONCEPTOS.Item("18").Total / 2
                        CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("18").Total / 2)
                        CONCEPTOS.Item("18").Exento = CONCEPTOS.Item("18").Total / 2
                        CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                    Else
                        CONCEPTOS.Item("EX18").Total = DEXENTOS - CONCEPTOS.Item("EX10").Total - CONCEPTOS.Item("EX17").Total
                        CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("18").Total - CONCEPTOS.Item("EX18").Total)
                        CONCEPTOS.Item("18").Exento = DEXENTOS - CONCEPTOS.Item("EX10").Total - CONCEPTOS.Item("EX17").Total
                        CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
#Disable Warning BC42016 ' Conversión de "Double" a "Integer".
    End Function
#Enable Warning BC42016 ' Conversión de "Double" a "Integer".
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Computes the Sunday premium, concept 19, as days × SueldoDiario × gPARAMS02.PrimaDominical.
    ''' Up to one daily unit (UMA or minimum wage, per Exento_UMA) per day is exempt, and the rest
    ''' is added to PGR1. Cap2 days are paid without checks; Cap1 days are first screened against
    ''' worker type, department, position and rest days. Example: 2 days, SueldoDiario 500 and
    ''' PrimaDominical 0.25 give 250; with a unit of 100 the exemption is 200 and 50 is taxable.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        'PERCEPCIONES POR PRIMA DOMINICAL
        'OBTENEMOS PARAMETRO DE HORAS DE INDICAR EL TIEMPO EXTRA
        '---------------------------------------------------------------------------------
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            '-1.CONCEPTO No.-19 PRIMA DOMINICAL ************************************************************************************************************************************
            If CONCEPTOS.Item("19").Cap1 <> 0 Or CONCEPTOS.Item("19").Cap2 <> 0 Or CONCEPTOS.Item("19").Capturado Then
                ' Cap2 takes priority over Cap1 and bypasses the exclusion lists and the Sunday
                ' rest check below.
                If CONCEPTOS.Item("19").Cap2 <> 0 Then
                    CONCEPTOS.Item("19").Total = CONCEPTOS.Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim mUMA As Double = IIf(CONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Above the limit of one unit per day, the excess is taxable. At or below it,
                    ' the whole premium is exempt and PGR1 is left untouched.
                    If CONCEPTOS.Item("19").Total > mUMA * CONCEPTOS.Item("19").Cap2 Then
                        CONCEPTOS.Item("EX19").Total = mUMA * CONCEPTOS.Item("19").Cap2
                        CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("19").Total - (mUMA * CONCEPTOS.Item("19").Cap2))
                        CONCEPTOS.Item("19").Exento = mUMA * CONCEPTOS.Item("19").Cap2
                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                    Else
                        CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total
                        CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total
                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                    End If
                Else
                    If CONCEPTOS.Item("19").Cap1 <> 0 Then
                        '-No paga prima dominical para tipo de trabajador, departamento y puesto.
                        If InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & TRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            ' Excluded workers only have the capture flag cleared. Total, Exento
                            ' and EX19 are not reset here, so they keep any values they already
                            ' had.
                            CONCEPTOS.Item("19").Capturado = False
                        ElseIf InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            CONCEPTOS.Item("19").Capturado = False
                        ElseIf InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            CONCEPTOS.Item("19").Capturado = False
                        ElseIf TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            CONCEPTOS.Item("19").Capturado = False
                        Else

                            ' Same computation as the Cap2 branch, with Cap1 as the number of
                            ' days.
                            CONCEPTOS.Item("19").Total = CONCEPTOS.Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim mUMA As Double = IIf(CONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If CONCEPTOS.Item("19").Total > mUMA * CONCEPTOS.Item("19").Cap1 Then
                                CONCEPTOS.Item("EX19").Total = mUMA * CONCEPTOS.Item("19").Cap1
                                CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("19").Total - (mUMA * CONCEPTOS.Item("19").Cap1))
                                CONCEPTOS.Item("19").Exento = mUMA * CONCEPTOS.Item("19").Cap1
                                CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                            Else
                                CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total
                                CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total
                                CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Computes proportional vacation pay, concept 20A, and passes the vacation days on to DVAC and
    ''' to concept 21. This way p_21_PRIMA_VACACIONAL_FIN_, which runs after it, works from the same
    ''' day count. Captured values give the amount directly. Otherwise, days accrue from the last
    ''' anniversary for most termination keys, or come from a factor table by complete years of
    ''' service for key "F09". Vacation pay gets Exento 0 in every branch.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO) As Integer

        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try


            ' When captured, a non-zero Cap1 means days at SueldoDiario; otherwise Cap2 is the
            ' amount, even if it is 0. The result is added to PGR1 as fully taxable.
            If CONCEPTOS.Item("20A").Capturado Then
                If CONCEPTOS.Item("20A").Cap1 <> 0 Then
                    CONCEPTOS.Item("20A").Total = CONCEPTOS.Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                Else
                    CONCEPTOS.Item("20A").Total = CONCEPTOS.Item("20A").Cap2
                End If
                CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("20A").Total
                CONCEPTOS.Item("20A").Exento = 0
                CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento

            Else
                ' Concept 21 is cleared so that the block after End If can hand it the vacation
                ' days computed here.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    CONCEPTOS.Item("21").Cap1 = 0
                    CONCEPTOS.Item("21").Capturado = False

                    Dim DIASFAL As Double = 0
                    ' If the anniversary date from fnUltimoAniversario lies after the termination
                    ' date, one year is taken off. The span then starts at an anniversary on or
                    ' before FechaBaja.
                    Dim FECHAANIV As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < FECHAANIV Then FECHAANIV = DateAdd(DateInterval.Year, -1, FECHAANIV)
                    ' The day count includes both ends. Example: an anniversary 60 days before
                    ' FechaBaja gives 61 days.
                    Dim DIAPROPOR As Integer = (DateDiff(DateInterval.Day, FECHAANIV, mFINIQUITO.FechaBaja) + 1)
                    ' The yearly PrestacionVacaciones days are spread over 365 days. Example: 12
                    ' days a year over 61 days give 12 / 365 × 61 ≈ 2.005 days, which pay about
                    ' 802 at SueldoDiario 400.
                    Dim PVACJR As Double = TRABAJADOR.PrestacionVacaciones / 365
                    ' DIASFAL is 0, so DIASPROPOR ends up as the accrued days alone.
                    Dim DIASPROPOR As Double = DIASFAL
                    DIASPROPOR = DIASPROPOR + (PVACJR * DIAPROPOR)
                    Dim mVACJR As Double = DIASPROPOR * TRABAJADOR.SueldoDiario
                    Dim vPVACJR As Double = (mVACJR + CONCEPTOS.Item("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)
                    'GUARDAMOS EL IMPORTE
                    CONCEPTOS.Item("20A").Cap1 = DIASPROPOR
                    ' Cap1, set just above, keeps the fractional day count that is later copied
                    ' into DVAC and concept 21. Total is the pay for those days, and all of it
                    ' goes to PGR1.
                    CONCEPTOS.Item("20A").Total = mVACJR
                    CONCEPTOS.Item("PGR1").Total += mVACJR
                    CONCEPTOS.Item("20A").Exento = 0
                    CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    CONCEPTOS.Item("21").Cap1 = 0
                    CONCEPTOS.Item("21").Capturado = False

                    ' For key "F09", the inclusive days of service become complete years through
                    ' integer division. Example: 1000 days give 2 years. Fewer than 365 days give
                    ' 0, which the IIf below raises to 1, so the factor lookup asks for at least
                    ' one year.
                    Dim DIAPROPOR As Integer = (DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1)
                    DIAPROPOR = DIAPROPOR \ 365
                    DIAPROPOR = Convert.ToInt32(Decimal.Truncate(DIAPROPOR))
                    DIAPROPOR = IIf(DIAPROPOR <= 0, 1, DIAPROPOR)
                    Dim DIASPROPOR As Double = 0
                    ' FactoresDiferentes is called with the company, "SAE", "SA" and the years.
                    ' The first row's VACACIONES_DIF gives the vacation days, or 0 when that field
                    ' is null. A returned table with no rows makes Rows(0) throw; the Catch
                    ' reports it and every step after that point is skipped.
                    Dim factoresAnual As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DIAPROPOR)
                    If Not factoresAnual Is Nothing Then
                        Dim fila As DataRow = factoresAnual.Rows(0)
                        DIASPROPOR = IIf(Not (IsDBNull(fila.Item("VACACIONES_DIF"))), fila.Item("VACACIONES_DIF"), 0)
                    End If
                    'GUARDAMOS EL IMPORTE
                    CONCEPTOS.Item("20A").Cap1 = DIASPROPOR
                    ' In this branch the pay is not added to PGR1, unlike in the accrual branch
                    ' above.
                    CONCEPTOS.Item("20A").Total = DIASPROPOR * TRABAJADOR.SueldoDiario
                    CONCEPTOS.Item("20A").Exento = 0
                    CONCEPTOS.Item("20A").Gravado = CONCEPTOS.Item("20A").Total - CONCEPTOS.Item("20A").Exento

                End If
            End If

            ' DVAC receives 20A's Cap1 whichever branch ran; that is 0 when only Cap2 was
            ' captured. c_DVIG_DiasTrabajados_FIN and p_45A_ComplementoVales_FIN_ read DVAC.
            CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("20A").Cap1
            ' Concept 21 is filled only when it has no Cap3 and is not already captured. Its Cap1
            ' then becomes the vacation days and it is marked captured, which sends
            ' p_21_PRIMA_VACACIONAL_FIN_ down its captured route.
            If CONCEPTOS.Item("21").Cap3 = 0 And Not CONCEPTOS.Item("21").Capturado Then
                If CONCEPTOS.Item("21").Cap1 = 0 And Not CONCEPTOS.Item("21").Capturado Then
                    CONCEPTOS.Item("21").Cap1 = CONCEPTOS.Item("20A").Cap1
                    CONCEPTOS.Item("21").Capturado = True
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

    ''' <summary>
    ''' Pays the pending vacation balance, concept 20B, as pending days × SueldoDiario. The amount
    ''' is fully taxable and is not added to PGR1. Days come from a captured Cap1 or, when the
    ''' settlement's PagaVac is "SI", from the first row found for the worker in the global table
    ''' gdtVACACIONESSALDOS. The function has no declared return type and returns Nothing.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim FINIQUITO As CLS_FINIQUITO = mFINIQUITO

            Dim VACACIONES() As DataRow
            ' The counters are Integer, so a fractional Cap1 or table value is rounded when
            ' stored. Example: 2.5 becomes 2, because VB rounds halves to even.
            Dim diasPendientes As Integer = 0
            Dim vacProp As Integer = 0
            Dim vacDur As Integer = 0
            If CONCEPTOS.Item("20B").Capturado Then
                diasPendientes = CONCEPTOS.Item("20B").Cap1
            Else
                If FINIQUITO.PagaVac = "SI" Then
                    ' Single quotes in the worker key are doubled so the key can sit inside the
                    ' quoted filter literal.
                    VACACIONES = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(FINIQUITO.ClaveTrabajador, "'", "''") & "'")
                    ' With no matching row, or when PagaVac is not "SI", the days stay 0 and the
                    ' concept total becomes 0.
                    If VACACIONES.Length > 0 Then
                        diasPendientes = VACACIONES(0)("SALDO")
                        vacProp = VACACIONES(0)("PRESTACION")
                        vacDur = VACACIONES(0)("DURACION")
                        CONCEPTOS.Item("20B").Cap1 = diasPendientes
                        CONCEPTOS.Item("20B").Cap2 = vacProp
                        CONCEPTOS.Item("20B").Cap3 = vacDur
                    End If
                End If
            End If
            ' These assignments run on every path. In the captured case, Cap2 and Cap3 are
            ' overwritten with 0 and Cap1 with its rounded value.
            CONCEPTOS.Item("20B").Cap1 = diasPendientes
            CONCEPTOS.Item("20B").Cap2 = vacProp
            CONCEPTOS.Item("20B").Cap3 = vacDur
            ' Example: 5 pending days at SueldoDiario 400 give a total of 2000, all of it Gravado.
            CONCEPTOS.Item("20B").Total = (diasPendientes * TRABAJADOR.SueldoDiario)
            CONCEPTOS.Item("20B").Exento = 0
            CONCEPTOS.Item("20B").Gravado = CONCEPTOS.Item("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Chooses how the vacation premium, concept 21, is computed. It calls
    ''' p_21_PRIMA_VACACIONAL_CAPTURADA_ when 21 is captured or has a Cap3, otherwise
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_. p_20A_VacacionesProporcion runs first; when 21 had
    ''' neither a Cap3 nor a capture flag, it stores the vacation days in 21's Cap1 and marks it
    ''' captured, so the captured routine is the one called.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        'PERCEPCIONES POR PRIMA VACACIONAL
        'OBTENEMOS PARAMETRO DE HORAS DE INDICAR EL TIEMPO EXTRA
        '---------------------------------------------------------------------------------
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If CONCEPTOS.Item("21").Capturado Or CONCEPTOS.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Computes the year-end bonus, concept 30, for a settlement and splits it into an exempt and a
    ''' taxable part. The exempt part is capped at 30 daily units minus what was already exempted
    ''' this year. Captured amounts are used as they stand. Otherwise, days accrue from the start of
    ''' the year net of absences, or come from a factor table for key "F09". The taxable part stays
    ''' in Gravado and is not added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO) As Integer
        Try
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO


            If CONCEPTOS.Item("30").Capturado Then
                ' In the captured case, Cap1 and Cap2 are both treated as amounts, with Cap1
                ' taking priority. With neither set, the total is 0.
                If CONCEPTOS.Item("30").Cap1 <> 0 Then
                    CONCEPTOS.Item("30").Total = CONCEPTOS.Item("30").Cap1
                ElseIf CONCEPTOS.Item("30").Cap2 <> 0 Then
                    CONCEPTOS.Item("30").Total = CONCEPTOS.Item("30").Cap2
                Else
                    CONCEPTOS.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The count starts on 1 January of the termination year, or on the hire date
                    ' if that is later. "01/01" parses the same in day-first and month-first
                    ' cultures.
                    Dim INICIOANIO As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                    If mFINIQUITO.FechaIngreso >= INICIOANIO Then INICIOANIO = mFINIQUITO.FechaIngreso
                    Dim mDiasAus As Integer = 0
                    Dim dTabDias() As DataRow
                    Dim wSQLDias As String
                    Dim dAus As DataTable = TRABAJADOR.GetAusentismos

                    If Not dAus Is Nothing Then
                        ' Counts absence rows of types F, P, X and S dated from INICIOANIO to
                        ' FechaBaja, using the month-first date literals that DataTable filter
                        ' expressions read. Each matching row counts as one day. Without an
                        ' absences table, no days are deducted.
                        wSQLDias = "(fecha_ausentismo>=#" + Format(INICIOANIO, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        dTabDias = dAus.Select(wSQLDias)
                        mDiasAus = dTabDias.Length
                    End If
                    ' Example: a FechaBaja 89 days after INICIOANIO gives 90 days, and two
                    ' absences leave 88. With PrestacionAguinaldo 15 that is 15 / 365 × 88 ≈ 3.616
                    ' days, which pay about 1446.58 at SueldoDiario 400.
                    Dim DIASAG As Integer = (DateDiff(DateInterval.Day, INICIOANIO, mFINIQUITO.FechaBaja) + 1) - mDiasAus
                    Dim PAGUI As Double = TRABAJADOR.PrestacionAguinaldo / 365
                    Dim DIASPROPOR = DIASAG
                    Dim mOMON As Double = (PAGUI * DIASPROPOR * TRABAJADOR.SueldoDiario)
                    ' Cap1 stores the accrued bonus days and Total the amount.
                    CONCEPTOS.Item("30").Cap1 = PAGUI * DIASPROPOR
                    CONCEPTOS.Item("30").Total = mOMON
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' Uses the same complete-years rule as p_20A_VacacionesProporcion: inclusive
                    ' days \ 365, at least 1, then AGUINALDO_DIF from the first factor row.
                    ' DIASPROPOR is Integer, so a fractional factor is rounded to whole days.
                    Dim DIAS As Integer = (DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1)
                    DIAS = DIAS \ 365
                    DIAS = Convert.ToInt32(Decimal.Truncate(DIAS))
                    DIAS = IIf(DIAS <= 0, 1, DIAS)
                    Dim DIASPROPOR As Integer = 0
                    Dim factoresAnual As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DIAS)
                    If Not factoresAnual Is Nothing Then
                        Dim fila As DataRow = factoresAnual.Rows(0)
                        DIASPROPOR = IIf(Not (IsDBNull(fila.Item("AGUINALDO_DIF"))), fila("AGUINALDO_DIF"), 0)
                    End If

                    CONCEPTOS.Item("30").Cap1 = DIASPROPOR
                    CONCEPTOS.Item("30").Total = DIASPROPOR * TRABAJADOR.SueldoDiario
                End If
            End If

            Dim vEXENTO As Double = 0
            ' The annual exemption is 30 daily units. Example: a unit of 100 gives 3000.
            vEXENTO = IIf(CONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            'ESTO ES PARA LOS ABONISTAS PROPORCION - ISR
            vEXENTO -= mANUALES.Item("EX30").AcumuladoAnual
            vEXENTO = IIf(vEXENTO < 0, 0, vEXENTO)

            If CONCEPTOS.Item("30").Total > vEXENTO And vEXENTO > 0 Then
                CONCEPTOS.Item("EX30").Total = vEXENTO
                CONCEPTOS.Item("30").Exento = vEXENTO
                CONCEPTOS.Item("30").Gravado = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("30").Exento
            ElseIf CONCEPTOS.Item("30").Total <= vEXENTO And vEXENTO > 0 Then
                CONCEPTOS.Item("EX30").Total = CONCEPTOS.Item("30").Total
                CONCEPTOS.Item("30").Exento = CONCEPTOS.Item("30").Total
                CONCEPTOS.Item("30").Gravado = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("30").Exento
            ElseIf vEXENTO = 0 Then
                CONCEPTOS.Item("EX30").Total = 0
                CONCEPTOS.Item("30").Exento = 0
                CONCEPTOS.Item("30").Gravado = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"


#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Computes indemnity concept 32 and its day count in Cap1, without touching Exento or Gravado.
    ''' Outside key "F05", a captured concept uses Cap1 days at SueldoDiario, or Cap2 or Cap3 as
    ''' amounts. Uncaptured, the settlement supplies, in priority order, an amount
    ''' (AntiguedadMonto), months (× 30 days), days (IndeminizacionDias) or seniority days
    ''' (AntiguedadDias). For "F05" the capture flag is ignored and the same fields are priced at
    ''' concept 32's Cap3 instead of SueldoDiario.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO) As Integer
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("32")
            ' ClaveFiniquito is compared without Trim here, so a key padded with spaces does not
            ' equal "F05".
            If CONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                '---------------------------------------------------------------------------------------------------
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' The days are derived back from the amount. Example: AntiguedadMonto
                        ' 12000 and SueldoDiario 400 give Cap1 = 30 days and Total = 12000.
                        CONCEPTO.Cap1 = (mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario)
                        CONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' This branch is chosen by IndemnizacionMeses, and the days are
                        ' IndemnizacionMeses × 30. Example: 3 months give 90 days.
                        CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        CONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        ' Example: 45 days at SueldoDiario 400 give 18000.
                        CONCEPTO.Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        ' If all four settlement fields are 0, no branch runs and the concept
                        ' keeps its earlier Cap1 and Total.
                        CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        CONCEPTO.Total = (mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario)
                    End If
                Else 'F05
                    ' For "F05", Cap3 acts as the daily rate. Example: AntiguedadMonto 9000 and
                    ' Cap3 300 give Cap1 = 30 days.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        CONCEPTO.Cap1 = (mFINIQUITO.AntiguedadMonto / CONCEPTO.Cap3)
                        CONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        ' Example: 2 months and Cap3 300 give 60 days and a total of 18000.
                        CONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * CONCEPTO.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        CONCEPTO.Total = (mFINIQUITO.IndeminizacionDias * CONCEPTO.Cap3)
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        CONCEPTO.Total = (mFINIQUITO.AntiguedadDias * CONCEPTO.Cap3)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Computes concept 32A from years of service and the worker's Antiguedad, and marks it fully
    ''' taxable. When captured, years come from Cap1 and the amount from Cap2. Otherwise years are
    ''' AntiguedadDias / 365, rounded up to the next whole year when the fraction reaches 0.49 and
    ''' left fractional below that. For key "F03", or when Antiguedad is 15 or more, Cap1 and Total
    ''' are then recomputed, replacing any captured amount. Declared without a return type, the
    ''' function returns Nothing.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mFINIQUITO As CLS_FINIQUITO)
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uma As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim ANIOS As Double

            If mCONCEPTOS.Item("32A").Capturado Then
                ANIOS = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                ANIOS = mFINIQUITO.AntiguedadDias
                ANIOS = ANIOS / 365
                ' Example: 2010 days give 5.507 years; the fraction 0.507 ≥ 0.49 makes it 6. 2000
                ' days give 5.479; the fraction 0.479 keeps the value at 5.479.
                If ANIOS - Decimal.Truncate(ANIOS) >= 0.49 Then
                    ANIOS = (Decimal.Truncate(ANIOS) + 1)
                Else
                    ANIOS = mFINIQUITO.AntiguedadDias / 365
                End If
            End If


            ' Zero or negative years leave the captured or earlier Total in place, and only Exento
            ' is reset to 0.
            If ANIOS > 0 Then

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Example: ANIOS 6 and Antiguedad 16 give Cap1 = 6 × 16 × 365 = 35040 and
                    ' Total = SueldoDiario × 35040. Both conditions apply the same formula, so
                    ' when both hold the second repeats the first.
                    mCONCEPTOS.Item("32A").Cap1 = ANIOS * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = ANIOS * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario) * mCONCEPTOS.Item("32A").Cap1
                End If

            End If
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the retirement gratuity, concept 32B, to the captured Cap1 amount. When it is not
    ''' captured the concept is left as it is, and Exento and Gravado are never set here. Returns
    ''' Nothing.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("32B").Capturado Then CONCEPTOS.Item("32B").Total = CONCEPTOS.Item("32B").Cap1
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Computes the seniority premium, concept 33, with the daily wage limited to twice the daily
    ''' unit (UMA when AplicaUma is "SI", else minimum wage). When captured, Cap1 days are paid at
    ''' the limited wage, else Cap2 is taken as an amount. Uncaptured, the premium is paid only for
    ''' key "F03" or an Antiguedad of 15 or more, as PrimaAntiguedad days per year × rounded years ×
    ''' limited wage. Exento and Gravado are not set here; c_EXENTOS_INDEMNIZACION_ runs after this
    ''' in the settlement sequence.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            Dim uma As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then

                    ' Example: with a unit of 100, SueldoDiario 500 exceeds 200, so each day is
                    ' paid at 200; SueldoDiario 150 is used as is.
                    If mTRABAJADOR.SueldoDiario > uma * 2 Then
                        mCONCEPTOS.Item("33").Total = (mCONCEPTOS.Item("33").Cap1 * (uma * 2))
                    Else
                        mCONCEPTOS.Item("33").Total = (mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario)
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                Dim ANIOS As Double
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ANIOS = mFINIQUITO.Antiguedad
                    ' Years round up when the fraction reaches 0.49 and are truncated otherwise.
                    ' Example: 7.6 gives 8 and 7.3 gives 7.
                    If ANIOS - Decimal.Truncate(ANIOS) >= 0.49 Then
                        ANIOS = (Decimal.Truncate(ANIOS) + 1)
                    Else
                        ANIOS = Decimal.Truncate(ANIOS)
                    End If
                    If mTRABAJADOR.SueldoDiario > uma * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: a limited wage of 200, PrimaAntiguedad 12 and 8 years give 200
                        ' × 12 × 8 = 19200, with Cap1 holding 12.
                        mCONCEPTOS.Item("33").Total = (uma * 2) * mFINIQUITO.PrimaAntiguedad * ANIOS
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * ANIOS
                    End If
                End If
                ' This block repeats the F03 computation for long-service workers, so when both
                ' conditions hold it writes the same values again. When neither holds, an
                ' uncaptured concept keeps its earlier Total.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    ANIOS = mFINIQUITO.Antiguedad
                    If ANIOS - Decimal.Truncate(ANIOS) >= 0.49 Then
                        ANIOS = (Decimal.Truncate(ANIOS) + 1)
                    Else
                        ANIOS = Decimal.Truncate(ANIOS)
                    End If
                    If mTRABAJADOR.SueldoDiario > uma * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (uma * 2) * mFINIQUITO.PrimaAntiguedad * ANIOS
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * ANIOS
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Sets the punctuality bonus, concept 40B, from a captured Cap1 amount and marks its whole
    ''' total taxable. The current Total is added to PGR1 whether or not it was captured, so any
    ''' value it already holds is counted too. p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs after this in
    ''' the settlement sequence and rewrites 40B's Total, Exento and Gravado without touching PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            'PREMIO DE PUNTUALIDAD
            '---------------------------------------------------------------------------------
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            '---------------------------------------------------------------------------------
            If CONCEPTOS.Item("40B").Capturado Then
                CONCEPTOS.Item("40B").Total = CONCEPTOS.Item("40B").Cap1
            End If

            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("40B").Total
            CONCEPTOS.Item("40B").Exento = 0
            CONCEPTOS.Item("40B").Gravado = CONCEPTOS.Item("40B").Total - CONCEPTOS.Item("40B").Exento
            '---------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Sets attendance bonus 41A from Cap2, or from Cap1 when Cap2 is 0, and copies it into concept
    ''' 53E. 41A's total is added to PGR1 as fully taxable. That addition also happens when the
    ''' concept is not captured, using whatever Total it already has.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            'PREMIO DE asistencia
            '---------------------------------------------------------------------------------
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            '---------------------------------------------------------------------------------

            If CONCEPTOS.Item("41A").Capturado Then
                If CONCEPTOS.Item("41A").Cap2 <> 0 Then
                    CONCEPTOS.Item("41A").Total = CONCEPTOS.Item("41A").Cap2
                Else
                    CONCEPTOS.Item("41A").Total = CONCEPTOS.Item("41A").Cap1
                End If
                CONCEPTOS.Item("53E").Total = CONCEPTOS.Item("41A").Total
            End If

            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("41A").Total
            CONCEPTOS.Item("41A").Exento = 0
            CONCEPTOS.Item("41A").Gravado = CONCEPTOS.Item("41A").Total - CONCEPTOS.Item("41A").Exento
            '---------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Pays attendance bonus 41C as Cap1 days × SueldoDiario and mirrors the amount into 40B with
    ''' Exento 0. Example: 2 days at 400 give 800 in both concepts, but only 41C's 800 is added to
    ''' PGR1 here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            'PREMIO DE asistencia
            '---------------------------------------------------------------------------------
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            '---------------------------------------------------------------------------------
            If CONCEPTOS.Item("41C").Capturado Then
                CONCEPTOS.Item("41C").Total = (CONCEPTOS.Item("41C").Cap1) * TRABAJADOR.SueldoDiario

                CONCEPTOS.Item("40B").Total = CONCEPTOS.Item("41C").Total
                CONCEPTOS.Item("40B").Exento = 0
                CONCEPTOS.Item("40B").Gravado = CONCEPTOS.Item("40B").Total - CONCEPTOS.Item("40B").Exento
            End If

            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("41C").Total
            CONCEPTOS.Item("41C").Exento = 0
            CONCEPTOS.Item("41C").Gravado = CONCEPTOS.Item("41C").Total - CONCEPTOS.Item("41C").Exento
            '---------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Returns the worker's savings fund, concept 44, entirely as exempt income, and writes the
    ''' exempt amount to EX44 by plain assignment. When captured, the first non-zero of Cap1, Cap2
    ''' and Cap3 is used. Otherwise it is the fund balance "54" from mSALDOS plus this period's
    ''' concept 42 total. p_44A_LiquidacionFondoAhorroEmpresa adds to EX44 with +=, so p_44 has to
    ''' run before it or that share is replaced.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            'DEVOLUCION FONDO AHORRO TRABAJADOR
            '--------------------------------------------------------------------------------------------------------------------
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("44")
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
                CONCEPTO.Exento = CONCEPTO.Total
                mCONCEPTOS.Item("EX44").Total = CONCEPTO.Exento 'OBVIO...
            Else
                ' When there is no balance "54", Total and Exento keep their previous values and
                ' concept 42 is added on top. Example: a balance of 5000 and a concept 42 of 300
                ' give Total = Exento = EX44 = 5300.
                If Not mSALDOS.Item("54") Is Nothing Then
                    CONCEPTO.Total = mSALDOS.Item("54").Saldo
                    CONCEPTO.Exento = mSALDOS.Item("54").Saldo
                End If
                CONCEPTO.Total += mCONCEPTOS.Item("42").Total
                CONCEPTO.Exento += mCONCEPTOS.Item("42").Total

                mCONCEPTOS.Item("EX44").Total = CONCEPTO.Exento 'OBVIO...
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Employer counterpart of p_44_LiquidacionFondoAhorroTrabajador for concept 44A. It uses
    ''' balance "54A" plus concept 42, also fully exempt, and adds its exempt amount to EX44 instead
    ''' of replacing it. Example: EX44 at 5300 from concept 44, a balance of 4000 and a concept 42
    ''' of 300 leave EX44 at 9600.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            'DEVOLUCION FONDO AHORRO EMPRESA
            '--------------------------------------------------------------------------------------------------------------------
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
                CONCEPTO.Exento = CONCEPTO.Total
                mCONCEPTOS.Item("EX44").Total += CONCEPTO.Exento
            Else
                If Not mSALDOS.Item("54A") Is Nothing Then
                    CONCEPTO.Total = mSALDOS.Item("54A").Saldo
                    CONCEPTO.Exento = mSALDOS.Item("54A").Saldo
                End If
                CONCEPTO.Total += mCONCEPTOS.Item("42").Total
                CONCEPTO.Exento += mCONCEPTOS.Item("42").Total

                mCONCEPTOS.Item("EX44").Total += CONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Computes grocery vouchers, concept 45, as SueldoDiario × days × a rate from gPARAMS02. The
    ''' same amount is reported in concept 49, split into an exempt part limited to daily units for
    ''' the paid days and a taxable rest. Days are DNOM when it is non-zero, otherwise DVIG, plus
    ''' SEPD and DPEND. A captured Cap1 amount is used as is and is fully exempt.
    ''' d_53_VALES_DESPENSA_FIN later copies 45 into deduction 53.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS

            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES

            Dim vVAC As Double = 0

            'Guardamos los dias vigentes del mes anterior
            vVAC = TRABAJADOR.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            'Sumamos los dias vigentes del mes actual para las altas
            vVAC += TRABAJADOR.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)

            Dim nDias As Integer

            ' DNOM wins whenever it is non-zero, and DVIG is used only when DNOM is 0. With both
            ' at 0, nDias stays 0. Example: DVIG 10 and DNOM 15 give 15.
            If CONCEPTOS.Item("DVIG").Total <> 0 And CONCEPTOS.Item("DNOM").Total = 0 Then
                nDias = CONCEPTOS.Item("DVIG").Total
            ElseIf CONCEPTOS.Item("DVIG").Total = 0 And CONCEPTOS.Item("DNOM").Total <> 0 Then
                nDias = CONCEPTOS.Item("DNOM").Total
            ElseIf CONCEPTOS.Item("DVIG").Total <> 0 And CONCEPTOS.Item("DNOM").Total <> 0 Then
                nDias = CONCEPTOS.Item("DNOM").Total
            End If

            ' nDias is Integer, so the sum of the Double totals is rounded. Example: 15 + SEPD 2 +
            ' DPEND 0 gives 17.
            nDias = nDias + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total

            'Buscamos el tope de los vales de despensa
            Dim mTope As Double

            '----------------------------
            Dim mImpMax As Double
            Dim mImpMen As Double

            ' The monthly limit is 30 daily units, and mImpMax scales it back to the paid days.
            ' Example: a unit of 100 and 17 days give mImpMax = 3000 / 30 × 17 = 1700.
            mTope = IIf(CONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            mImpMax = (mTope / 30) * nDias

            mImpMen = 0
            ' Total is cleared first, so an uncaptured run that fails before the assignment below
            ' leaves 0 rather than an older value.
            CONCEPTOS.Item("45").Total = mImpMen

            If CONCEPTOS.Item("45").Capturado Then
                mImpMen = CONCEPTOS.Item("45").Cap1
                CONCEPTOS.Item("45").Total = mImpMen
                CONCEPTOS.Item("49").Total = CONCEPTOS.Item("45").Total 'CENTAVOS
                CONCEPTOS.Item("EX49").Total = mImpMen
                CONCEPTOS.Item("49").Exento = mImpMen
                CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento
            Else
                ' Worker types starting with "S" use ValesDespensaSp; all others use
                ' ValesDespensaCp.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mImpMen = gPARAMS02.ValesDespensaSp
                Else 'UNICAMENTE PARA COMERCIAL 
                    mImpMen = gPARAMS02.ValesDespensaCp
                End If

                ' Example: SueldoDiario 400, 17 days and a rate of 0.1 give 680, which is under
                ' 1700, so all of it is exempt. A result of 2000 would give Exento 1700 and
                ' Gravado 300 in concept 49.
                mImpMen = TRABAJADOR.SueldoDiario * nDias * mImpMen
                CONCEPTOS.Item("45").Total = mImpMen
                mImpMen = IIf(CONCEPTOS.Item("45").Total <= mImpMax, CONCEPTOS.Item("45").Total, mImpMax)
                CONCEPTOS.Item("49").Total = CONCEPTOS.Item("45").Total 'CENTAVOS
                CONCEPTOS.Item("EX49").Total = mImpMen
                CONCEPTOS.Item("49").Exento = mImpMen

                CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Computes the voucher complement, concept 45A, fully taxable and added to PGR1. Only a
    ''' captured concept yields an amount: Cap2 is paid as is. Otherwise, for company "003", Cap1 is
    ''' a monthly amount prorated over the period's effective days and limited to 30 daily units.
    ''' When uncaptured, or captured for another company with Cap2 = 0, the total stays at the 0 set
    ''' on entry.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO

            CONCEPTOS.Item("45A").Total = 0

            TRABAJADOR.LoadKardexBasico()
            Dim empDinamico As Double
            Dim lcDiasDelMes As Double = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            ' The effective days of this period are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO.
            ' Example: 12 + 3 + 0 + 0 − 1 + 1 = 15.
            empDinamico = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total
            empDinamico = empDinamico - CONCEPTOS.Item("DAUS").Total
            empDinamico = empDinamico + CONCEPTOS.Item("DIASO").Total

            Dim fijo As Double
            fijo = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual
            fijo = fijo - ANUALES.Item("DAUS").AcumuladoMensual
            fijo = fijo + ANUALES.Item("DIASO").AcumuladoMensual

            Dim Dias_Complemento As Double
            Dias_Complemento = empDinamico + fijo

            Dim mUMA As Double = IIf(CONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mTopeMensual As Double = mUMA * 30
            ' The monthly limit is rounded to a whole amount. Example: a unit of 100.57 gives
            ' 3017.1, which becomes 3017.
            mTopeMensual = Math.Round(mTopeMensual, 0)
            If CONCEPTOS.Item("45A").Capturado Then

                If Not CONCEPTOS.Item("45A").Cap2 = 0 Then
                    CONCEPTOS.Item("45A").Total = CONCEPTOS.Item("45A").Cap2
                Else

                    If TRABAJADOR.ClaveCompania.Trim = "003" Then
                        ' CategoriaFactor "C" prorates over a fixed 30 days; other categories
                        ' prorate over the actual days in the month of FechaInicial. Example: Cap1
                        ' 3000 and 15 days give 1500 for "C", and 3000 / 31 × 15 ≈ 1451.61 in a
                        ' 31-day month otherwise.
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            CONCEPTOS.Item("45A").Total = CONCEPTOS.Item("45A").Cap1 / 30 * empDinamico
                        Else
                            CONCEPTOS.Item("45A").Total = CONCEPTOS.Item("45A").Cap1 / lcDiasDelMes * empDinamico
                        End If
                    End If
                    ' Only this prorated amount is limited; a Cap2 amount is paid even above the
                    ' limit.
                    If CONCEPTOS.Item("45A").Total > mTopeMensual Then CONCEPTOS.Item("45A").Total = mTopeMensual
                End If
            Else

            End If

            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("45A").Total
            CONCEPTOS.Item("45A").Exento = 0
            CONCEPTOS.Item("45A").Gravado = CONCEPTOS.Item("45A").Total - CONCEPTOS.Item("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"


#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Sets savings box concept 49Y from the first non-zero captured Cap1, Cap2 or Cap3. When not
    ''' captured it uses balance "64" from mSALDOS; without that balance the concept keeps its
    ''' previous Total. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            'Liquidacion saldo acumular Vales de despensa
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("49Y")
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                If Not mSALDOS.Item("64") Is Nothing Then
                    CONCEPTO.Total = mSALDOS.Item("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Sets concept 49Z only when captured, from the first non-zero of Cap1, Cap2 and Cap3;
    ''' otherwise the concept is left untouched.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            'Liquidacion Intereses acumular Vales de despensa
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("49Z")
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"


#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Hands the settlement income tax to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, together with
    ''' the AplicaPagoSubs flag that ProcesarCalculoFiniquito takes from the settlement record. In
    ''' that sequence it runs after c_PERC_PERCEPCIONES_, c_EXEN_EXENTOS_NOMINA_,
    ''' c_PGR1_PERCEPCION_GRAVADA_ and fnAplicaSaldoSyDeducciones. It is Overridable, so a derived
    ''' class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            '---------------------------------------------------------------------------------
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Sets deduction 53 from a captured Cap1, or else from voucher concept 45 with a negative
    ''' value replaced by 0. It therefore has to run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        '---------------------------------------------------------------------------------
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("53").Capturado Then
                CONCEPTOS.Item("53").Total = CONCEPTOS.Item("53").Cap1
            Else
                If CONCEPTOS.Item("45").Total < 0 Then
                    CONCEPTOS.Item("53").Total = 0
                Else
                    CONCEPTOS.Item("53").Total = CONCEPTOS.Item("45").Total
                End If
                '-------------------------------------------------------------------------
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Computes savings fund deduction 54B from a captured amount (the first non-zero Cap).
    ''' Otherwise, when balance "54" exists, it is that balance plus balance "54A" (0 if absent)
    ''' plus twice concept 42, minus what 54B has accumulated this year. Example: 5000 + 4000 + 2 ×
    ''' 300 − 1000 = 8600. Without balance "54", the concept keeps its Total even if "54A" exists.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            'DEVOLUCION FONDO AHORRO TRABAJADOR
            '--------------------------------------------------------------------------------------------------------------------
            Dim vAcu As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If

            Else
                If Not mSALDOS.Item("54") Is Nothing Then
                    CONCEPTO.Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + CONCEPTOS.Item("42").Total * 2 - vAcu
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Computes union fee 58, starting from 0. A captured Cap1 is charged as is. Otherwise nothing
    ''' is charged unless DVIG is non-zero. In that case the fee is the fixed CuotaSindicalMonto, or
    ''' 3 % of wage for company "003", or a monthly top-up for company "009".
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim uma As Double
            'Una compania es quincenal y el fideicomiso mensual. Cada una paga: por ello se valida con este parametro
            uma = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            CONCEPTOS.Item("58").Total = 0
            If mCONCEPTOS.Item("58").Capturado = True Then
                '-------------------------------------------------------------
                CONCEPTOS.Item("58").Total = CONCEPTOS.Item("58").Cap1
            Else
                If CONCEPTOS.Item("DVIG").Total <> 0 Then
                    ' And binds tighter than Or, so this reads as (category "S", a non-zero fixed
                    ' amount and a company outside the listed keys) Or (company "005" with a
                    ' branch other than "005"). The second part alone charges the fixed amount,
                    ' regardless of category or whether that amount is zero.
                    If TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                        (TRABAJADOR.ClaveCompania.Trim <> "001" And TRABAJADOR.ClaveCompania.Trim <> "002" And TRABAJADOR.ClaveCompania.Trim <> "003" And _
                    TRABAJADOR.ClaveCompania.Trim <> "004" And TRABAJADOR.ClaveCompania.Trim <> "006" And TRABAJADOR.ClaveCompania.Trim <> "012" And TRABAJADOR.ClaveCompania.Trim <> "009") _
                        Or (TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        CONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                            ' Example: SueldoDiario 400 and DNOM 15 give 400 × 0.03 × 15 = 180.
                            If TRABAJADOR.ClaveCompania.Trim = "003" Then CONCEPTOS.Item("58").Total = TRABAJADOR.SueldoDiario * 0.03 * CONCEPTOS.Item("DNOM").Total

                            If TRABAJADOR.ClaveCompania.Trim = "009" And CONCEPTOS.Item("DNOM").Total > 0 Then
                                ' The fee is twice the fixed amount minus what concept 58A, not
                                ' 58, has accumulated this month. Example: a fixed amount of 50
                                ' and 30 accumulated on 58A give 70.
                                CONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - ANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                Else
                    CONCEPTOS.Item("58").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Charges concept 58A only for companies "009" and "012", category "S" and at least one
    ''' payroll day in DNOM. A captured Cap1 is charged as is; otherwise the charge tops the month's
    ''' accumulated 58A up to 69. Example: 40 already accumulated gives 29. At 69 or more the
    ''' concept is not written and keeps its earlier Total.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And (CONCEPTOS.Item("DNOM").Total >= 1) Then
                    '-------------------------------------------------------------
                    If CONCEPTOS.Item("58A").Capturado = True Then
                        CONCEPTOS.Item("58A").Total = CONCEPTOS.Item("58A").Cap1
                    Else
                        If ANUALES.Item("58A").AcumuladoMensual < 69 Then
                            CONCEPTOS.Item("58A").Total = 69 - ANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Applies the same rule as d_58A_SEGURO_VIDA_CROC_FIN_ to concept 58B, with a monthly target
    ''' of 5. Example: 2 already accumulated gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And (CONCEPTOS.Item("DNOM").Total >= 1) Then
                    '-------------------------------------------------------------
                    If CONCEPTOS.Item("58B").Capturado = True Then
                        CONCEPTOS.Item("58B").Total = CONCEPTOS.Item("58B").Cap1
                    Else
                        If ANUALES.Item("58B").AcumuladoMensual < 5 Then
                            CONCEPTOS.Item("58B").Total = 5 - ANUALES.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

    ''' <summary>
    ''' Charges concept 66 only when concept 56 has a non-zero total; otherwise 66 is set to 0. When
    ''' captured, it takes the first non-zero Cap, else Cap1, which is then 0. Uncaptured, it tops
    ''' the bimonthly accumulated 66 up to gPARAMS02.PolizaSeguroInfonavit; for example, a policy
    ''' amount of 100 with 60 accumulated gives 40. The settlement sequence calls it only when DVIG
    ''' &gt; 0, after d_56_CreditoInfonavit.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        'CREDITO INFONAVIT
        '--------------------------------------------------------------------
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES

            If CONCEPTOS.Item("56").Total <> 0 Then
                '-----------------------------------------------------------------------
                If CONCEPTOS.Item("66").Capturado Then
                    If CONCEPTOS.Item("66").Cap1 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap1
                    ElseIf CONCEPTOS.Item("66").Cap2 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap2
                    ElseIf CONCEPTOS.Item("66").Cap3 <> 0 Then
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap3
                    Else
                        CONCEPTOS.Item("66").Total = CONCEPTOS.Item("66").Cap1
                    End If
                Else
                    If mANUAL.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        CONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUAL.Item("66").AcumuladoBimestral
                    Else
                        CONCEPTOS.Item("66").Total = 0
                    End If
                    '-----------------------------------------------------------------------
                End If
            Else
                CONCEPTOS.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets deduction 99 to a captured Cap1 and otherwise leaves it untouched.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        'SOBRE GIRO
        '----------------------------------------------------------------------------------------
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            If CONCEPTOS.Item("99").Capturado Then CONCEPTOS.Item("99").Total = CONCEPTOS.Item("99").Cap1
            '----------------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Counts days of general illness incapacity, concept DINCAP, from a captured Cap1 or as the
    ''' number of absence rows of type 'I' in a date window. The window is the period's cut-off
    ''' dates when gPARAMS02.TipoCorteIncapacidades is "A", else its calendar dates. The window
    ''' starts at FechaUltimoMov when that date falls inside it. The function returns Nothing.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        'DIAS DE INCAPACIDAD ENFERMEDAD GENERAL
        '--------------------------------------------------------------------------------------------------------------------
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDiasAnterior As Integer = 0
            Dim mDiasPosterior As Integer = 0
            Dim wSQL As String
            Dim dTabDias() As DataRow

            If CONCEPTOS.Item("DINCAP").Capturado Then
                CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1
            Else
                'INCAPACIDAD POSTERIOR
                Dim fechaini As Date
                Dim fechafin As Date
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    fechaini = PERIODO.FechaCorteInicial
                    fechafin = PERIODO.FechaCorteFinal
                Else
                    fechaini = PERIODO.FechaInicial
                    fechafin = PERIODO.FechaFinal
                End If
                'Fecha inicio de calculo
                If TRABAJADOR.FechaUltimoMov >= fechaini And TRABAJADOR.FechaUltimoMov <= fechafin Then
                    fechaini = TRABAJADOR.FechaUltimoMov
                End If
                '----------------------------------------------------------------------------------------------------------------
                'BUSCAMOS EN TABLA DE AUSENTISMOS de control
                Dim dAus As DataTable = TRABAJADOR.GetAusentismos
                If Not dAus Is Nothing Then
                    ' Each matching row counts as one day, and without an absences table the count
                    ' stays 0.
                    wSQL = "(fecha_ausentismo>=#" + Format(fechaini, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(fechafin, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('I'))"
                    dTabDias = dAus.Select(wSQL)
                    mDiasPosterior = dTabDias.Length
                End If
                CONCEPTOS.Item("DINCAP").Total = mDiasPosterior
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try


    End Function

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Counts unjustified absences, concept DIASF, from a captured Cap1. Otherwise, when
    ''' gPARAMS02.PagoVigencia is "NO", it counts the rows in the global gdtFALTAS whose cve146
    ''' equals the worker key. With any other PagoVigencia the concept is not written.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            'DIAS DE FALTAS INJUSTIFICADAS
            '-----------------------------------------------------------------------------
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDiasFaltas As Integer = 0

            If CONCEPTOS.Item("DIASF").Capturado Then
                CONCEPTOS.Item("DIASF").Total = CONCEPTOS.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fechaini As Date
                    Dim fechafin As Date
                    Dim wSQL As String
                    Dim dTabDias() As DataRow
                    'Fechas de inicio y fin
                    'CODIGO PARA NO COINCIDIR CON CAPTURA DE AUSENTISMOS EN OTROS PROCESOS
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaini = PERIODO.FechaCorteInicial
                        fechafin = PERIODO.FechaCorteFinal
                    Else
                        fechaini = PERIODO.FechaInicial
                        fechafin = PERIODO.FechaFinal
                    End If

                    'Fecha inicio de calculo
                    If TRABAJADOR.FechaUltimoMov >= fechaini And TRABAJADOR.FechaUltimoMov <= fechafin Then
                        fechaini = TRABAJADOR.FechaUltimoMov
                    End If
                    'Consultamos los dias de ausentismos
                    wSQL = "(cve146='" + Replace(TRABAJADOR.Clave.Trim, "'", "''") + "')" '15008 Faltas_
                    dTabDias = gdtFALTAS.Select(wSQL) '15008 Faltas_
                    mDiasFaltas = dTabDias.Length

                    ' Workers of payroll type "1" are counted for at most 6 days. Example: 8 rows
                    ' give 6.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mDiasFaltas > 6 Then
                        mDiasFaltas = 6
                    End If

                    CONCEPTOS.Item("DIASF").Cap1 = mDiasFaltas
                    CONCEPTOS.Item("DIASF").Total = mDiasFaltas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Computes worked days, concept DVIG, as TRABAJADOR.DiasTrabajados minus vacation days DVAC,
    ''' floored at 0, unless Cap1 is set or the concept is captured. With gPARAMS02.PagoConfianza
    ''' set, a worker whose type is not "SA", in a month-end period of 15 or more days, with more
    ''' than 15 worked days, is counted at 15. Example: 16 worked days and 3 vacation days give 15 −
    ''' 3 = 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        'DIAS VIGENTES --> DIAS TRABAJADOS Checa
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim i24Mensual = 0

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' A non-zero Cap1 overrides the computation even without the capture flag.
            If CONCEPTOS.Item("DVIG").Cap1 <> 0 Or CONCEPTOS.Item("DVIG").Capturado Then
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
            Else

                If gPARAMS02.PagoConfianza Then
                    '--------------------------------------------------------------------------------
                    If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin Then
                        If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                            CONCEPTOS.Item("DVIG").Total = 15 - CONCEPTOS.Item("DVAC").Total
                        Else
                            CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                        End If
                    Else
                        CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                    End If
                    '--------------------------------------------------------------------------------
                Else
                    CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                End If

            End If
            ' The floor stops vacation days larger than worked days from producing a negative
            ' count.
            If CONCEPTOS.Item("DVIG").Total < 0 Then CONCEPTOS.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates into
    ''' DAUS, then subtracts them from DVIG, floored at 0. Because it subtracts from DVIG each time
    ''' it runs, DVIG must already be computed, and a second call would subtract the days again.
    ''' Example: DVIG 15 and 2 rows give DAUS 2 and DVIG 13.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            'DIAS DE Ausentismos
            'SE MODIFICA LA CONSULTA DE AUSENTISMOS 24 FEBRERO 2011
            '-----------------------------------------------------------------------------
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim dtAusentismos As DataTable
            Dim AusentismosRow() As DataRow
            Dim mWhere As String
            Dim mDiasAusentismos As Integer

            'OBTENEMOS LAS FECHAS DEL SIGUIENTE PERIODO DE ACUERDO AL MES DE ESTE PERIODO -1
            Dim MesRest As Integer = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim AnoActualRest As Integer = CInt(PERIODO.FechaCorteFinal.Year.ToString)

            ' Month 1 wraps to month 12 of the previous year. Example: a cut-off end in month 1
            ' gives MesRest 12 and the year minus one.
            If MesRest <= 0 Then
                MesRest = 12
                AnoActualRest -= 1
            End If 'CORRECCION MESES YMPOSIBLES 25ABRIL2022

            Dim UltimosDiasSemMesAnterior = CDate("23/" + CStr(MesRest) + "/" + CStr(AnoActualRest)) '18/12/
            Dim PrimerosDiasSemMesActual = CDate("22/" + PERIODO.FechaCorteFinal.Month.ToString + "/" + PERIODO.FechaCorteFinal.Year.ToString) '17/01/
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------
            'daus para periodos aleatorios ejemplo 10-9 de diciembre
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------
            dtAusentismos = TRABAJADOR.GetAusentismos
            If Not dtAusentismos Is Nothing Then
                ' The filter uses the cut-off dates in the month-first form that DataTable
                ' expressions read, and each matching row is one absence day.
                mWhere = "(fecha_ausentismo>=#" + Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") + "#) AND " & _
                         "(fecha_ausentismo<=#" + Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") + "#) AND " & _
                         "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                AusentismosRow = dtAusentismos.Select(mWhere)
                mDiasAusentismos = AusentismosRow.Length
            End If
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------
            CONCEPTOS.Item("DAUS").Total = 0
            ' When no absences table exists, mDiasAusentismos keeps its default of 0, so DAUS
            ' becomes 0 and DVIG is unchanged.
            CONCEPTOS.Item("DAUS").Total = mDiasAusentismos

            CONCEPTOS.Item("DVIG").Total -= CONCEPTOS.Item("DAUS").Total

            If CONCEPTOS.Item("DVIG").Total < 0 Then CONCEPTOS.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

#Disable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
    ''' <summary>
    ''' Sets net pay TOTA to perceptions PERC minus deductions DEDU, rounded to a whole unit. The
    ''' rounding difference is stored in REDO and added to DEDU, so that PERC − DEDU equals the
    ''' rounded TOTA. Example: 1234.56 rounds to 1235, REDO is −0.44 and DEDU drops by 0.44.
    ''' Math.Round rounds halves to even, so 1234.5 gives 1234. The function returns 0 on both
    ''' paths.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"
        Try
            'TOTAL DE NOMINA EN EFECTIVO
            '--------------------------------------------------------------------------
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            CONCEPTOS.Item("TOTA").Total = CONCEPTOS.Item("PERC").Total - CONCEPTOS.Item("DEDU").Total
            Dim NValor As Double = Math.Round(CONCEPTOS.Item("TOTA").Total, 0)
            Dim Redondeo As Double = CONCEPTOS.Item("TOTA").Total - NValor
            Redondeo = Math.Round(Redondeo, 2)
            CONCEPTOS.Item("REDO").Total = Redondeo
            CONCEPTOS.Item("TOTA").Total = NValor
            CONCEPTOS.Item("DEDU").Total += CONCEPTOS.Item("REDO").Total
            Return 0
            '-------------------------------------------------------------------------
        Catch Err As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & Err.Message)
            Return 0
        End Try
    End Function
#Enable Warning BC42105 ' Los valores devueltos de las funciones no se pueden convertir en "Integer"

    ''' <summary>
    ''' Passes the collection to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_ for the exempt parts of the
    ''' indemnity concepts. In ProcesarCalculoFiniquito it runs right after concepts 32, 32A, 32B
    ''' and 33 are computed. The function returns Nothing.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '----------------------------------------------------------------------------------------------
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '----------------------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the whole settlement for one worker in a fixed order on the shared concept collection.
    ''' Day counts come first, then perceptions, where concepts that feed others run before their
    ''' readers: 20A before 21, 45 before 45A, indemnities before their exemptions. Next come the
    ''' totals PERC, EXEN and PGR1, other deductions and saved balances, income tax, the remaining
    ''' deductions and provisions. Last come the recomputed totals and the closing steps.
    ''' LiqPrestamos goes only to fnAplicaSaldoSyDeducciones, and several shared steps receive the
    ''' literal "F".
    ''' </summary>
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mFINIQUITO As CLS_FINIQUITO, _
                                 ByVal LiqPrestamos As Boolean)
        Try
            'Calculamos los dias del trabajador NUEVO
            Me.c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The sequence calls c_DVIG_DiasTrabajados and c_DAUS_DiasDeAusentismos, not the _FIN
            ' variants in this class.
            Me.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Seventh-day days are counted only for the "SEMANAL" category with a TipoNomina other
            ' than "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '<<<<< INICIO DE PERCEPCIONES >>>>> 
            Me.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F") 'Sueldo
            Me.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Septimo Dia
            Me.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' Pago por Faltas Injust.
            Me.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Pago por Incapacidades 
            Me.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Pago por Incapacidades 
            Me.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Pago por Incapacidades 
            Me.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Dias de permiso
            Me.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Dias de permiso
            Me.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Retardos
            Me.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Suspensiones
            Me.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Dias de permiso
            Me.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Comisiones
            Me.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Cuartos Extras
            Me.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F") 'Dias Pendientes de Pago
            Me.p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Comp de Retardos
            Me.p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Comp por Extras
            Me.p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Comp por CCT
            ' Overtime receives the extra-hours collection as its mCONCEPTOSHrs argument.
            Me.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS) 'Horas Extras
            Me.p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Me.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ADDENDUM
            Me.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'CIRCULAR 1
            Me.p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'COMPENSACION_TEMPORAL
            Me.p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A runs before 20B and 21, so DVAC and concept 21's days are already set when the
            ' premium route is chosen.
            Me.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            Me.p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concepts 32, 32A, 32B and 33 are computed before c_EXENTOS_INDEMNIZACION_, which
            ' works on their totals.
            Me.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            'Exentos
            Me.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B runs before 41C, which then rewrites 40B's amount.
            Me.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Me.p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vouchers 45 are computed before 45A and before d_53_VALES_DESPENSA_FIN, which copies
            ' 45 into the deduction.
            Me.p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'CORRECCION SUBSIDIOS
            Me.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Me.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            'PAGO DE AJUSTE DE SUELDOS NETOS
#Disable Warning BC42016 ' Conversión de "Double" a "Integer".
            Me.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'CORRECCIONES INFONAVIT 06JUL2022
            Me.fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            'PERCEPCIONES MANUALES 
            Me.p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' With every perception set, the totals of perceptions, exempt and taxable amounts are
            ' computed before the deductions and the tax step use them.
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'CORRECCION 11/DICIEMBRE EN EL CUAL AGREGAMOS OTRAS DEDUCCIONES AL PRINCIPIO
            Me.fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            'Colocamos el subsidio al empleo en el apartado de deducciones
            Me.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Me.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Me.d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'CORREGIDO 30 JUN 2014

            Me.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Credit deduction 56 and its insurance 66 are applied only while worked days remain;
            ' d_66_SEGURO_VIVIENDA_FIN_ also needs a non-zero 56.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Me.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            Me.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'FINIQUITOS

            Me.d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Me.d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            Me.d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'DEDUCCIONES POR PRESTAMOS DIVERSOS
            Me.d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PROVISIONES ESTADISTICAS
            Me.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perceptions are totalled again after the deductions and provisions, then deductions,
            ' before c_CHEQ_NOMINA_ELECTRONICA_ runs.
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'AGREGADO EL 22 JUNIO 2023
            Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'FIN DE AGREGADO

            Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Each method in this class catches its own errors. An exception that still reaches
            ' this point stops the remaining steps and is only shown in a message box.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
