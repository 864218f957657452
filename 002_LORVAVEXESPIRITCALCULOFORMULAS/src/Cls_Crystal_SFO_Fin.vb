' Computes the settlement payroll for one worker. It fills a concept collection keyed by code
' strings such as "10", "EX10", "PGR1" or "DVIG". ProcesarCalculoFiniquito runs the steps in a
' fixed order, because each step reads concepts set before it: day counters, earnings, the exempt
' split of severance pay, totals, tax, other deductions and the net amount. Most earnings take
' their amount from captured fields (Capturado, Cap1 to Cap3) or derive it. They then split Total
' into Exento and Gravado, adding the taxable part to PGR1, PGR2 or PGR3 and the exempt part to an
' EX concept and EXEN. Each method here catches its own exceptions and shows them in a message
' box, so the run goes on with the next step.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Windows.Forms
Imports System.Data
''' <summary>
''' Settlement variant built on CLS_CRYSTAL_SFO. The methods defined here, and those
''' ProcesarCalculoFiniquito calls through Me, all work on the same concept, saldo and accumulation
''' collections handed in by the caller.
''' </summary>
Public Class CLS_CRYSTAL_SFO_fin
    Inherits CLS_CRYSTAL_SFO
    Dim OPERACION As String
#Region "PERCEPCIONES"

    ''' <summary>
    ''' Splits overtime into exempt and taxable parts. Concept 10 is paid per hour at double rate
    ''' and concept 11 per hour at triple rate, fully taxable. Concepts 17 and 18 are paid per day
    ''' at double rate and share one exempt cap with 10. Each block works only when its concept is
    ''' captured. At the end the exempt amounts of all three capped concepts are added to EXEN.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim miTrabajador As CLS_TRABAJADOR = mTRABAJADOR
            Dim miPeriodo As CLS_PERIODO = mPERIODO
            ' Zeroing 10, 11 and EX10 first makes an uncaptured 10 or 11 add nothing, and gives
            ' EX10 a clean start for the cap checks of 17 and 18.
            miConcepto("10").Total = 0
            miConcepto("11").Total = 0
            miConcepto("EX10").Total = 0
            Dim lnTipoHoraExtra As Integer
            Dim lnSalarioMinimo As Double
            Dim lnTopeExento As Double
            ' The hour count in concept 10's Cap1 sets the cap multiplier for all three capped
            ' blocks: under 9 hours gives 1, 9 or more gives 2. With a GetSalarioMinimo_ value of
            ' 200 the exempt cap is therefore 1000 or 2000.
            lnTipoHoraExtra = IIf(miConcepto("10").Cap1 < 9, 1, 2)

            With miConcepto("10")
                If .Capturado Then
                    lnSalarioMinimo = GetSalarioMinimo_(miTrabajador, miPeriodo)
                    lnTopeExento = lnSalarioMinimo * 5 * lnTipoHoraExtra
                    If miConcepto("10").Cap1 <> 0 Then
                        ' Cap1 holds hours, priced at the daily wage over 8 hours, times 2.
                        ' Example: SueldoDiario 400 and Cap1 6 give 50 x 2 x 6 = 600. With Cap1 at
                        ' 0, Cap2 is taken as a ready amount instead.
                        miConcepto("10").Total = (miTrabajador.SueldoDiario / 8) * 2 * miConcepto("10").Cap1
                    Else
                        miConcepto("10").Total = miConcepto("10").Cap2
                    End If
                    ' A daily wage at or below the GetSalarioMinimo_ value makes the whole amount
                    ' exempt with no cap, and nothing is added to PGR1.
                    If miTrabajador.SueldoDiario <= lnSalarioMinimo Then
                        miConcepto("EX10").Total = miConcepto("10").Total
                        miConcepto("10").Exento = miConcepto("10").Total
                        miConcepto("10").Gravado = miConcepto("10").Total - miConcepto("10").Exento
                    Else
                        ' Above that wage only half the amount may be exempt, and only up to the
                        ' cap. Example: total 600 and cap 1000 give a half of 300, which fits, so
                        ' EX10 and Exento are 300 and the other 300 goes to PGR1.
                        If miConcepto("10").Total / 2 <= lnTopeExento Then
                            miConcepto("EX10").Total = miConcepto("10").Total / 2
                            miConcepto("PGR1").Total += miConcepto("10").Total / 2
                            miConcepto("10").Exento = miConcepto("10").Total / 2
                            miConcepto("10").Gravado = miConcepto("10").Total - miConcepto("10").Exento
                        Else
                            ' Half the amount exceeds the cap, so the cap itself is exempt and the
                            ' rest is taxable. Example: total 2400 and cap 1000 give a half of
                            ' 1200, so 1000 is exempt and 1400 goes to PGR1.
                            miConcepto("EX10").Total = lnTopeExento
                            miConcepto("PGR1").Total += miConcepto("10").Total - lnTopeExento
                            miConcepto("10").Exento = lnTopeExento
                            miConcepto("10").Gravado = miConcepto("10").Total - miConcepto("10").Exento
                        End If

                    End If
                End If
            End With

            With miConcepto("11")
                If .Capturado Then
                    ' Triple-rate hours are fully taxable. Example: SueldoDiario 400 and Cap1 2
                    ' give 50 x 3 x 2 = 300, all added to PGR1.
                    miConcepto("11").Total = (miTrabajador.SueldoDiario / 8) * 3 * miConcepto("11").Cap1
                    miConcepto("PGR1").Total += miConcepto("11").Total
                    miConcepto("11").Exento = 0
                    miConcepto("11").Gravado = miConcepto("11").Total - miConcepto("11").Exento
                End If
            End With

            ' Concept 17 follows the rule of concept 10, with two differences: Cap1 counts days at
            ' twice the daily wage, and its exempt share is limited to the cap that EX10 has not
            ' used. Concept 10 must therefore be worked out first.
            With miConcepto("17")
                If .Capturado Then
                    lnSalarioMinimo = GetSalarioMinimo_(miTrabajador, miPeriodo)
                    lnTopeExento = lnSalarioMinimo * 5 * lnTipoHoraExtra
                    If miConcepto("17").Cap1 <> 0 Then
                        miConcepto("17").Total = miTrabajador.SueldoDiario * 2 * miConcepto("17").Cap1
                    Else
                        miConcepto("17").Total = miConcepto("17").Cap2
                    End If
                    If miTrabajador.SueldoDiario <= lnSalarioMinimo Then
                        miConcepto("EX17").Total = miConcepto("17").Total
                        miConcepto("17").Exento = miConcepto("17").Total
                        miConcepto("17").Gravado = miConcepto("17").Total - miConcepto("17").Exento
                    Else
                        ' EX10 counts against the same cap. Example: cap 1000, EX10 300 and a
                        ' total of 1600 give 800 + 300 = 1100, which exceeds the cap. The else
                        ' branch then makes 700 exempt and 900 taxable.
                        If miConcepto("17").Total / 2 + miConcepto("EX10").Total <= lnTopeExento Then
                            miConcepto("EX17").Total = miConcepto("17").Total / 2
                            miConcepto("PGR1").Total += miConcepto("17").Total / 2
                            miConcepto("17").Exento = miConcepto("17").Total / 2
                            miConcepto("17").Gravado = miConcepto("17").Total - miConcepto("17").Exento
                        Else
                            miConcepto("EX17").Total = lnTopeExento - miConcepto("EX10").Total
                            miConcepto("PGR1").Total += miConcepto("17").Total - miConcepto("EX17").Total
                            miConcepto("17").Exento = lnTopeExento - miConcepto("EX10").Total
                            miConcepto("17").Gravado = miConcepto("17").Total - miConcepto("17").Exento
                        End If
                    End If
                End If
            End With


            ' Concept 18 repeats the rule of 17 but counts both EX10 and EX17 against the shared
            ' cap, so it must come after both blocks above.
            With miConcepto("18")
                If .Capturado Then
                    lnSalarioMinimo = GetSalarioMinimo_(miTrabajador, miPeriodo)
                    lnTopeExento = lnSalarioMinimo * 5 * lnTipoHoraExtra
                    If miConcepto("18").Cap1 <> 0 Then
                        miConcepto("18").Total = miTrabajador.SueldoDiario * 2 * miConcepto("18").Cap1
                    Else
                        miConcepto("18").Total = miConcepto("18").Cap2
                    End If
                    If miTrabajador.SueldoDiario <= lnSalarioMinimo Then
                        miConcepto("EX18").Total = miConcepto("18").Total
                        miConcepto("18").Exento = miConcepto("18").Total
                        miConcepto("18").Gravado = miConcepto("18").Total - miConcepto("18").Exento
                    Else
                        ' Example: cap 1000, EX10 300, EX17 500 and a total of 600 give 300 + 800
                        ' = 1100 over the cap. EX18 then gets the 200 left, and 400 of the 600 is
                        ' taxable.
                        If miConcepto("18").Total / 2 + miConcepto("EX10").Total + miConcepto("EX17").Total <= lnTopeExento Then
                            miConcepto("EX18").Total = miConcepto("18").Total / 2
                            miConcepto("PGR1").Total += miConcepto("18").Total / 2
                            miConcepto("18").Exento = miConcepto("18").Total / 2
                            miConcepto("18").Gravado = miConcepto("18").Total - miConcepto("18").Exento
                        Else
                            miConcepto("EX18").Total = lnTopeExento - miConcepto("EX10").Total - miConcepto("EX17").Total
                            miConcepto("PGR1").Total += miConcepto("18").Total - miConcepto("EX18").Total
                            miConcepto("18").Exento = lnTopeExento - miConcepto("EX10").Total - miConcepto("EX17").Total
                            miConcepto("18").Gravado = miConcepto("18").Total - miConcepto("18").Exento
                        End If
                    End If
                End If
            End With
            ' EXEN is added to rather than set, so exempt amounts placed there by other steps are
            ' kept. All three EX values are added whether or not their block ran.
            miConcepto("EXEN").Total += miConcepto("EX10").Total
            miConcepto("EXEN").Total += miConcepto("EX17").Total
            miConcepto("EXEN").Total += miConcepto("EX18").Total
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out the Sunday premium, concept 19, from the first of three inputs that holds a value.
    ''' Cap3 is a ready amount, Cap2 is a number of Sundays, and Cap1 is a number of Sundays subject
    ''' to exclusion lists and rest days. In every branch at most one GetSalarioMinimo_ value per
    ''' Sunday is exempt, and anything above it goes to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lnTotalDiasTrabajados As Double
            Dim miConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim miTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim miPeriodo As CLS_PERIODO = mPERIODO
            lnTotalDiasTrabajados = miConcepto("DVIG").Total - miConcepto("DAUS").Total
            Dim lnSalarioMinimo As Double
            ' The block is entered when any Cap holds a value or the concept is flagged captured.
            ' When only the flag is set, no branch computes anything, because Cap1 is then 0.
            If miConcepto("19").Cap1 <> 0 Or miConcepto("19").Cap2 <> 0 Or miConcepto("19").Cap3 <> 0 Or miConcepto("19").Capturado Then
                If miConcepto("19").Cap3 <> 0 Then
                    miConcepto("19").Total = miConcepto("19").Cap3
                    lnSalarioMinimo = GetSalarioMinimo_(miTrabajador, miPeriodo)
                    ' The Sunday count for the cap comes from Cap2 here. Example: Cap3 900, Cap2 2
                    ' and a value of 300 give a cap of 600, so 600 is exempt and 300 goes to PGR1.
                    ' With Cap2 at 0 the cap is 0, and any positive amount is wholly taxable.
                    If miConcepto("19").Total > lnSalarioMinimo * miConcepto("19").Cap2 Then
                        miConcepto("EX19").Total = lnSalarioMinimo * miConcepto("19").Cap2
                        miConcepto("PGR1").Total += miConcepto("19").Total - (lnSalarioMinimo * miConcepto("19").Cap2)
                        miConcepto("19").Exento = lnSalarioMinimo * miConcepto("19").Cap2
                        miConcepto("19").Gravado = miConcepto("19").Total - miConcepto("19").Exento
                    Else
                        miConcepto("EX19").Total = miConcepto("19").Total
                        miConcepto("19").Exento = miConcepto("19").Total
                        miConcepto("19").Gravado = miConcepto("19").Total - miConcepto("19").Exento
                    End If
                ElseIf miConcepto("19").Cap2 <> 0 Then
                    'CALCULADO POR SISTEMA TIENDAS DEPARTAMENTALES...
                    miConcepto("19").Total = miConcepto("19").Cap2 * miTrabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    lnSalarioMinimo = GetSalarioMinimo_(miTrabajador, miPeriodo)
                    If miConcepto("19").Total > lnSalarioMinimo * miConcepto("19").Cap2 Then
                        miConcepto("EX19").Total = lnSalarioMinimo * miConcepto("19").Cap2
                        miConcepto("PGR1").Total += miConcepto("19").Total - (lnSalarioMinimo * miConcepto("19").Cap2)
                        miConcepto("19").Exento = lnSalarioMinimo * miConcepto("19").Cap2
                        miConcepto("19").Gravado = miConcepto("19").Total - miConcepto("19").Exento
                    Else
                        miConcepto("EX19").Total = miConcepto("19").Total
                        miConcepto("19").Exento = miConcepto("19").Total
                        miConcepto("19").Gravado = miConcepto("19").Total - miConcepto("19").Exento
                    End If
                Else
                    If miConcepto("19").Cap1 <> 0 Then
                        ' Only a whole entry of the configured list matches, and a blank key
                        ' never does. Leaving by Exit Function also skips the EXEN accumulation
                        ' at the end.
                        If miTrabajador.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & miTrabajador.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                        If miTrabajador.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & miTrabajador.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If miTrabajador.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & miTrabajador.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                        ' A worker whose first or second rest day is DOMINGO gets no premium. This
                        ' exit also skips the EXEN accumulation.
                        If miTrabajador.Descanso1.Trim = "DOMINGO" Or miTrabajador.Descanso2.Trim = "DOMINGO" Then Exit Function

                        ' The formula of the Cap2 branch, counted on Cap1 Sundays, reached only
                        ' after every exclusion check above has passed.
                        miConcepto("19").Total = miConcepto("19").Cap1 * miTrabajador.SueldoDiario * gPARAMS02.PrimaDominical
                            lnSalarioMinimo = GetSalarioMinimo_(miTrabajador, miPeriodo)
                            If miConcepto("19").Total > lnSalarioMinimo * miConcepto("19").Cap1 Then
                                miConcepto("EX19").Total = lnSalarioMinimo * miConcepto("19").Cap1
                                miConcepto("PGR1").Total += miConcepto("19").Total - (lnSalarioMinimo * miConcepto("19").Cap1)
                                miConcepto("19").Exento = lnSalarioMinimo * miConcepto("19").Cap1
                                miConcepto("19").Gravado = miConcepto("19").Total - miConcepto("19").Exento
                            Else
                                miConcepto("EX19").Total = miConcepto("19").Total
                                miConcepto("19").Exento = miConcepto("19").Total
                                miConcepto("19").Gravado = miConcepto("19").Total - miConcepto("19").Exento
                            End If
                    End If
                End If
            End If
            ' This runs after whichever branch was taken, or none. When nothing was computed, the
            ' value EX19 already held is what goes into EXEN.
            miConcepto("EXEN").Total += miConcepto("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the settlement vacation pay, concept 20A, and stores the vacation days in its Cap1,
    ''' which then feed DVAC and the days of concept 21. A captured 20A is paid as given and is
    ''' fully taxable. Otherwise the days accrue in proportion to the time since the last
    ''' anniversary, except for settlement key F09. For F09 the days are read from a benefit table
    ''' by whole years of service.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As Cls_Periodo,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mFINIQUITO As CLS_FINIQUITO)

        Dim mDiasTranscurridos As Integer
        Dim miConcepto As CLS_COLLECTION_CONCEPTOS
        Dim miTrabajador As CLS_TRABAJADORc
        Dim mDiasAcumulados As Double
        Dim mDiasProporcion As Double
        Dim mTotalDiasProporcion As Integer

        miTrabajador = mTRABAJADOR
        miConcepto = mCONCEPTOS
        Dim mTablaPrestaciones As DataTable
        Dim VacacionesPorTiempo As Double
        Dim VacacionesPorTiempoTotalImporte As Double
        Dim rwPrestaciones As DataRow

        Dim mUltimoAniversario As Date
        Try
            If miConcepto("20A").Capturado Then
                'Vacaciones Capturada en la tabla de anuales
                If miConcepto("20A").Cap1 <> 0 Then
                    ' Cap1 counts days at the daily wage, e.g. 6 x 300 = 1800. With Cap1 at 0,
                    ' Cap2 is taken as the amount.
                    miConcepto("20A").Total = miConcepto("20A").Cap1 * miTrabajador.SueldoDiario
                Else
                    miConcepto("20A").Total = miConcepto("20A").Cap2
                End If
                miConcepto("PGR1").Total += miConcepto("20A").Total
                miConcepto("20A").Exento = 0
                miConcepto("20A").Gravado = miConcepto("20A").Total - miConcepto("20A").Exento
            Else
                If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    mDiasProporcion = 0
                    ' fnUltimoAniversario is given FechaIngreso. If the leaving date falls before
                    ' the date it returns, the anniversary is moved one year back before the days
                    ' are counted.
                    mUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    'DEFINIR ULTIMO ANIVERSARIO:
                    'CUANDO EL TRABAJADOR INGRESA A MITAD DE AÑO...EJ. 10/AG/2011...
                    'SE LE PEGAN LOS DIAS DEL 10/AG AL 31/DIC...MAS LOS DEL 01/ENE/YYYY AL 09/AG/YYYY...
                    'Y LOS DIAS QUE SE ACUMULEN...ESTOS SE TIENEN QUE RESTAR...
                    If mFINIQUITO.FechaBaja < mUltimoAniversario Then mUltimoAniversario = DateAdd(DateInterval.Year, -1, mUltimoAniversario)

                    ' Both ends count, hence the + 1. Example: an anniversary on 1 March and a
                    ' leaving date of 30 March give 29 + 1 = 30 days.
                    mTotalDiasProporcion = DateDiff(DateInterval.Day, mUltimoAniversario, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

                    ' Days accrue at PrestacionVacaciones over 365 per day counted. Example: 12
                    ' days a year over 146 days give 4.8 days, worth 1440 at a daily wage of 300.
                    ' mDiasProporcion is 0 here, so the starting value adds nothing.
                    VacacionesPorTiempo = (miTrabajador.PrestacionVacaciones / 365)
                    mDiasAcumulados = mDiasProporcion
                    mDiasAcumulados += (VacacionesPorTiempo * mTotalDiasProporcion)

                    VacacionesPorTiempoTotalImporte = mDiasAcumulados * miTrabajador.SueldoDiario
                    'Calculo el valor de la prima Vacacional sobre vacaciones proporcionales
                    Dim PrimaVacacionalImporte As Double
                    PrimaVacacionalImporte = (VacacionesPorTiempoTotalImporte + miConcepto("20A").Total) * (miTrabajador.PrestacionPrimaVacacional / 100)

                    ' Cap1 now holds days, not money. DVAC and concept 21 read it after the If.
                    miConcepto("20A").Cap1 = mDiasAcumulados
                    miConcepto("20A").Total = VacacionesPorTiempoTotalImporte

                    ' The whole proportional amount is taxable and goes to PGR1.
                    miConcepto("PGR1").Total += VacacionesPorTiempoTotalImporte

                    miConcepto("20A").Exento = 0
                    miConcepto("20A").Gravado = miConcepto("20A").Total - miConcepto("20A").Exento

                    'Limpiar 21 por que la calculamos sobre este apartado
                    mCONCEPTOS("21").Cap1 = 0
                    ' With 21 cleared, the block after the If refills 21's Cap1 with these
                    ' vacation days, unless 21's Cap3 holds a value.
                    mCONCEPTOS("21").Capturado = False
                Else
                    'Baja por Termino de Contrato (como lo toco el finiquito en el calculo . . .
                    If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        'el Concepto 20A se definio en el finiquito
                        'Valor Propocional
                        mDiasTranscurridos = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        ' Integer division keeps only the whole years. So 548 days gives 1, and
                        ' the truncation on the next line only ever sees a whole number.
                        mDiasTranscurridos = mDiasTranscurridos \ 365
                        mDiasTranscurridos = Convert.ToInt32(Decimal.Truncate(System.Convert.ToDecimal(mDiasTranscurridos)))
                        ' Less than one full year counts as year 1, so the table lookup receives
                        ' at least 1.
                        mDiasTranscurridos = IIf(mDiasTranscurridos <= 0, 1, mDiasTranscurridos)
                        mDiasProporcion = 0
                        ' FactoresDiferentes is asked for the benefit row for the company and year
                        ' count. Only the first row is read, and a Nothing table or a null
                        ' VACACIONES_DIF leaves 0 days. Example: 1218 days of service give 3
                        ' years; 5 days found there are worth 1500 at a daily wage of 300.
                        mTablaPrestaciones = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDiasTranscurridos)
                        If Not mTablaPrestaciones Is Nothing Then
                            rwPrestaciones = mTablaPrestaciones.Rows(0)
                            mDiasProporcion = IIf(Not IsDBNull(rwPrestaciones.Item("VACACIONES_DIF")), rwPrestaciones.Item("VACACIONES_DIF"), 0)
                        End If
                        miConcepto("20A").Cap1 = mDiasProporcion
                        miConcepto("20A").Total = mDiasProporcion * miTrabajador.SueldoDiario
                        miConcepto("20A").Exento = 0
                        miConcepto("20A").Gravado = miConcepto("20A").Total - miConcepto("20A").Exento
                    End If
                End If
            End If
            ' DVAC takes its day count from 20A's Cap1 on every path. When a captured Cap2 amount
            ' is used, Cap1 may be 0. Later steps such as p_45A and d_51 add DVAC to the days
            ' worked.
            mCONCEPTOS("DVAC").Total = miConcepto("20A").Cap1
            'Calculando los Dias de aguinaldo Tb Proporcionales
            If mCONCEPTOS("21").Cap3 = 0 And Not mCONCEPTOS("21").Capturado Then
                If mCONCEPTOS("21").Cap1 = 0 And Not mCONCEPTOS("21").Capturado Then
                    mCONCEPTOS("21").Cap1 = miConcepto("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Picks one of two routines for the vacation premium, concept 21. A captured flag or a Cap3
    ''' value selects the captured routine; anything else selects the proportional one.
    ''' p_20A_VacacionesProporcion usually marks 21 captured with the vacation days in Cap1, so it
    ''' must run before this method for that to take effect.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As Cls_Periodo,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miConcepto As CLS_COLLECTION_CONCEPTOS
            Dim miTrabajador As CLS_TRABAJADORc
            Dim miPeriodo As CLS_PERIODO
            Dim miConceptoAnual As CLS_COLLECTION_CONCEPTOS
            miConcepto = mCONCEPTOS
            miTrabajador = mTRABAJADOR
            miPeriodo = mPERIODO
            miConceptoAnual = mCONCEPTOSANUALES
            If miConcepto("21").Capturado Or miConcepto("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(miTrabajador, miPeriodo, miConcepto, miConceptoAnual)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(miTrabajador, miPeriodo, miConcepto, miConceptoAnual)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out the Christmas bonus, concept 30. Its exempt limit is 30 times the
    ''' GetSalarioMinimo_ value, less the EX30 already counted this year, and the taxable part goes
    ''' to PGR2. A captured bonus takes Cap1, then Cap2, as an amount. Otherwise days accrue from 1
    ''' January, or from FechaIngreso when later, except for settlement key F09, where a benefit
    ''' table gives the days.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mDiasTranscurridos As Integer
            Dim miConcepto As CLS_COLLECTION_CONCEPTOS

            miConcepto = mCONCEPTOS
            Dim miTrabajador As CLS_TRABAJADOR = mTRABAJADOR

            Dim mDiasAcumulados As Double
            Dim mDiasProporcion As Integer
            Dim mTotalDiasProporcion As Integer
            Dim mTablaPrestaciones As DataTable
            Dim mPrimerDiaEjercicio As Date

            Dim mDiasTrabajadosTiempo As Double
            Dim mDiasTrabajadosTiempoTotalImporte As Double
            Dim rwPrestaciones As DataRow
            Dim mDiasAusentismo As Integer
            Dim mTablaAusentismos As DataTable

            If miConcepto("30").Capturado Then
                'Aguinaldo  Capturada en la tabla de anuales
                If miConcepto("30").Cap1 <> 0 Then
                    miConcepto("30").Total = miConcepto("30").Cap1
                ElseIf miConcepto("30").Cap2 <> 0 Then
                    miConcepto("30").Total = miConcepto("30").Cap2
                Else
                    miConcepto("30").Total = 0

                End If
            Else
                If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' The bonus is counted from 1 January of the year of FechaBaja.
                    mPrimerDiaEjercicio = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    ' A worker hired during the year counts from FechaIngreso instead.
                    If mFINIQUITO.FechaIngreso >= mPrimerDiaEjercicio Then mPrimerDiaEjercicio = mFINIQUITO.FechaIngreso
                    'DEFINIR ANTIGUEDAD DEL TRABAJADOR
                    'FECHA DE INGRESO - FECHA DE BAJA
                    mTablaAusentismos = miTrabajador.GetAusentismos()
                    If Not mTablaAusentismos Is Nothing Then
                        ' The DataTable filter selects absence types F, P, X and S dated inside
                        ' the span, with dates written as #MM/dd/yyyy# literals. It counts rows,
                        ' not distinct dates. With no table the count stays 0.
                        Dim lsCriterios As String = "(fecha_ausentismo>=#" & Format(mPrimerDiaEjercicio, "MM/dd/yyyy") & "#)" & " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN ('F','P','X','S'))"
                        Dim rwAusentismos As DataRow() = mTablaAusentismos.Select(lsCriterios)
                        mDiasAusentismo = rwAusentismos.Length
                    End If
                    ' Example: 1 January to 31 March of a non-leap year gives a DateDiff of 89.
                    ' Subtracting 2 absences leaves 87, and adding the leaving day gives 88. A
                    ' leaving date before the start gives 0 days.
                    mTotalDiasProporcion = DateDiff(DateInterval.Day, mPrimerDiaEjercicio, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    mTotalDiasProporcion = mTotalDiasProporcion - mDiasAusentismo
                    If mFINIQUITO.FechaBaja >= mPrimerDiaEjercicio Then mTotalDiasProporcion += 1 Else mTotalDiasProporcion = 0
                    ' With PrestacionAguinaldo 15, the 88 days become 15 / 365 x 88 = 3.62 days in
                    ' Cap1. At SueldoDiario 300 the total is about 1084.93.
                    mDiasTrabajadosTiempo = (miTrabajador.PrestacionAguinaldo / 365)
                    mDiasProporcion = mTotalDiasProporcion
                    mDiasTrabajadosTiempoTotalImporte = mDiasTrabajadosTiempo * mDiasProporcion * miTrabajador.SueldoDiario
                    miConcepto("30").Cap1 = mDiasTrabajadosTiempo * mDiasProporcion
                    miConcepto("30").Total = mDiasTrabajadosTiempoTotalImporte
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        'el Concepto 30 se definio en el finiquito
                        'Valor Propocional
                        mDiasTranscurridos = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        ' Integer division keeps only the whole years. So 548 days gives 1, and
                        ' the truncation below receives a whole number.
                        mDiasTranscurridos = mDiasTranscurridos \ 365
                        mDiasTranscurridos = Convert.ToInt32(Decimal.Truncate(System.Convert.ToDecimal(mDiasTranscurridos)))
                        mDiasTranscurridos = IIf(mDiasTranscurridos <= 0, 1, mDiasTranscurridos)
                        mDiasProporcion = 0
                        ' Same lookup as in p_20A, reading AGUINALDO_DIF from the first row. A
                        ' Nothing table or a null value leaves 0. mDiasProporcion is Integer, so
                        ' the value read is rounded to whole days.
                        mTablaPrestaciones = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDiasTranscurridos)
                        If Not mTablaPrestaciones Is Nothing Then
                            rwPrestaciones = mTablaPrestaciones.Rows(0)
                            mDiasProporcion = IIf(Not IsDBNull(rwPrestaciones.Item("AGUINALDO_DIF")), rwPrestaciones.Item("AGUINALDO_DIF"), 0)
                        End If
                        miConcepto("30").Cap1 = mDiasProporcion
                        miConcepto("30").Total = mDiasProporcion * miTrabajador.SueldoDiario
                    End If
                End If
            End If
            Dim mLimiteExento As Double
            ' Example: 250 x 30 = 7500, and 2000 already exempt this year leaves 5500. A result
            ' below zero becomes 0, which makes the whole bonus taxable.
            mLimiteExento = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)
            mLimiteExento -= mANUALES("EX30").AcumuladoAnual
            mLimiteExento = IIf(mLimiteExento < 0, 0, mLimiteExento)

            ' A total of 1084.93 under a limit of 5500 is fully exempt and adds 0 to PGR2. A total
            ' of 8000 would make 5500 exempt and put 2500 into PGR2.
            If miConcepto("30").Total > mLimiteExento Then
                miConcepto("EX30").Total = mLimiteExento
                miConcepto("PGR2").Total += miConcepto("30").Total - miConcepto("EX30").Total
                miConcepto("30").Exento = mLimiteExento
                miConcepto("30").Gravado = miConcepto("30").Total - miConcepto("30").Exento
            Else
                miConcepto("EX30").Total = miConcepto("30").Total
                miConcepto("PGR2").Total += miConcepto("30").Total - miConcepto("EX30").Total
                miConcepto("30").Exento = miConcepto("30").Total
                miConcepto("30").Gravado = miConcepto("30").Total - miConcepto("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the severance payment, concept 32, without splitting it; Exento and Gravado are left to
    ''' c_EXENTOS_INDEMNIZACION_, which runs later. Settlement key F05 always uses the settlement
    ''' fields priced at Cap3, even when the concept is captured. Other keys use captured values
    ''' when present, and otherwise the settlement fields at the daily wage.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As Cls_Periodo,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim miConcepto As CLS_CONCEPTO
            miConcepto = mCONCEPTOS("32")
            If miConcepto.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' Cap1 counts days at the daily wage. Cap2 and Cap3 are ready amounts, tried in
                ' that order.
                If miConcepto.Cap1 <> 0 Then
                    miConcepto.Total = miConcepto.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf miConcepto.Cap2 <> 0 Then
                    miConcepto.Total = miConcepto.Cap2
                ElseIf miConcepto.Cap3 <> 0 Then
                    miConcepto.Total = miConcepto.Cap3
                Else
                    miConcepto.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' The first non-zero settlement field wins: AntiguedadMonto, then
                    ' IndemnizacionMeses, IndeminizacionDias, AntiguedadDias. Example: 3 months
                    ' become 90 days, or 36000 at 400 a day. From a ready amount, Cap1 is worked
                    ' back to days, e.g. 36000 / 400 = 90. With all four at 0 the concept keeps
                    ' its earlier Total.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        miConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        miConcepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        miConcepto.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        miConcepto.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        miConcepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        miConcepto.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        miConcepto.Cap1 = mFINIQUITO.AntiguedadDias
                        miConcepto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' For F05 the daily rate is the value held in Cap3 instead of SueldoDiario.
                    ' Example: 90 days at a Cap3 of 350 give 31500, and a given amount of 31500
                    ' yields Cap1 = 90.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        miConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / miConcepto.Cap3
                        miConcepto.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        miConcepto.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        miConcepto.Total = (mFINIQUITO.IndemnizacionMeses * 30) * miConcepto.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        miConcepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        miConcepto.Total = mFINIQUITO.IndeminizacionDias * miConcepto.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        miConcepto.Cap1 = mFINIQUITO.AntiguedadDias
                        miConcepto.Total = mFINIQUITO.AntiguedadDias * miConcepto.Cap3
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the 20-days-per-year severance, concept 32A, adds all of it to PGR3 and sets Exento to
    ''' 0; c_EXENTOS_INDEMNIZACION_ later replaces Exento and Gravado. A captured value takes Cap1,
    ''' then Cap2, as an amount. Otherwise it is computed only for settlement key F03 or when
    ''' Antiguedad is 15 or more. In any other case Total keeps its earlier value, which is still
    ''' added to PGR3.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim miConcepto As CLS_COLLECTION_CONCEPTOS
        miConcepto = mCONCEPTOS
        Dim lnSalarioMinimo As Double
        Dim mAntiguedadFiniquito As Double

        Try
            lnSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            With mCONCEPTOS("32A")
                If mCONCEPTOS("32A").Capturado Then
                    If mCONCEPTOS("32A").Cap1 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                    ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                    Else
                        mCONCEPTOS("32A").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        mAntiguedadFiniquito = mFINIQUITO.AntiguedadDias
                        mAntiguedadFiniquito /= 365
                        ' Years are AntiguedadDias / 365. A fractional part of 0.49 or more rounds
                        ' up, so 2008 days give 5.501 and become 6. A smaller part is kept, not
                        ' truncated, so 1900 days stay 5.205.
                        If mAntiguedadFiniquito - Convert.ToDouble(Decimal.Truncate(System.Convert.ToDecimal(mAntiguedadFiniquito))) >= 0.49 Then
                            mAntiguedadFiniquito = Decimal.Add(Decimal.Truncate(System.Convert.ToDecimal(mAntiguedadFiniquito)), Decimal.One)
                        Else
                            mAntiguedadFiniquito = mFINIQUITO.AntiguedadDias / 365
                        End If
                        ' Cap1 is the years times Antiguedad times 365, and Total prices those
                        ' days at the daily wage.
                        mCONCEPTOS("32A").Cap1 = mAntiguedadFiniquito * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                    End If
                    ' This block repeats the F03 computation with the same inputs. A worker who
                    ' meets both conditions gets the same result, not a doubled one, since both
                    ' blocks assign rather than add.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mAntiguedadFiniquito = mFINIQUITO.AntiguedadDias
                        mAntiguedadFiniquito /= 365
                        If mAntiguedadFiniquito - Convert.ToDouble(Decimal.Truncate(System.Convert.ToDecimal(mAntiguedadFiniquito))) >= 0.49 Then
                            mAntiguedadFiniquito = Decimal.Add(Decimal.Truncate(System.Convert.ToDecimal(mAntiguedadFiniquito)), Decimal.One)
                        Else
                            mAntiguedadFiniquito = mFINIQUITO.AntiguedadDias / 365
                        End If
                        mCONCEPTOS("32A").Cap1 = mAntiguedadFiniquito * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                    End If
                End If
                miConcepto("PGR3").Total += miConcepto("32A").Total

                mCONCEPTOS("32A").Exento = 0
                mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the retirement bonus, concept 32B. A captured value takes Cap1, then Cap2, as an
    ''' amount. Captured or not, its Total goes in full to PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim miConcepto As CLS_COLLECTION_CONCEPTOS
        miConcepto = mCONCEPTOS
        Try
            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If
            miConcepto("PGR2").Total += miConcepto("32B").Total

            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the seniority premium, concept 33, with the daily base capped at twice
    ''' SalarioMinimoZona. It adds nothing to PGR; its exempt split is made by
    ''' c_EXENTOS_INDEMNIZACION_, which runs after it. When the concept is not captured, the key is
    ''' not F03 and Antiguedad is under 15, Total keeps its earlier value.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Dim mLimiteSueldo As Double
        Dim mAntiguedadFiniquito As Double
        Dim mAntiguedadFiniquitoInteger As Double
        Try
            mLimiteSueldo = gparams02.SalarioMinimoZona
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Captured days in Cap1 are priced at the lower of the daily wage and the cap.
                    ' Example: with SalarioMinimoZona 250 the cap is 500, so 12 days at a wage of
                    ' 600 give 12 x 500 = 6000.
                    If mTRABAJADOR.SueldoDiario > mLimiteSueldo * 2 Then
                        mCONCEPTOS("33").Total = (mCONCEPTOS("33").Cap1) * (mLimiteSueldo * 2)
                    Else
                        mCONCEPTOS("33").Total = (mCONCEPTOS("33").Cap1) * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mAntiguedadFiniquito = mFINIQUITO.Antiguedad
                    ' Unlike p_32A, a fractional part under 0.49 is truncated here. So 7.6 years
                    ' become 8, and 7.3 years become 7.
                    If mAntiguedadFiniquito - Convert.ToDouble(Decimal.Truncate(System.Convert.ToDecimal(mAntiguedadFiniquito))) >= 0.49 Then
                        mAntiguedadFiniquito = Decimal.Add(Decimal.Truncate(System.Convert.ToDecimal(mAntiguedadFiniquito)), Decimal.One)
                    Else
                        mAntiguedadFiniquito = Decimal.Truncate(System.Convert.ToDecimal(mAntiguedadFiniquito))
                    End If
                    ' Total is base x PrimaAntiguedad x years, and Cap1 records PrimaAntiguedad.
                    ' Example: a base capped at 500, PrimaAntiguedad 12 and 8 years give 48000.
                    If mTRABAJADOR.SueldoDiario > mLimiteSueldo * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mLimiteSueldo * 2) * mFINIQUITO.PrimaAntiguedad * mAntiguedadFiniquito
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAntiguedadFiniquito
                    End If
                End If
                ' Repeats the F03 computation. Meeting both conditions gives the same assigned
                ' result, not a sum.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mAntiguedadFiniquito = mFINIQUITO.Antiguedad
                    If mAntiguedadFiniquito - Convert.ToDouble(Decimal.Truncate(System.Convert.ToDecimal(mAntiguedadFiniquito))) >= 0.49 Then
                        mAntiguedadFiniquito = Decimal.Add(Decimal.Truncate(System.Convert.ToDecimal(mAntiguedadFiniquito)), Decimal.One)
                    Else
                        mAntiguedadFiniquito = Decimal.Truncate(System.Convert.ToDecimal(mAntiguedadFiniquito))
                    End If
                    If mTRABAJADOR.SueldoDiario > mLimiteSueldo * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mLimiteSueldo * 2) * mFINIQUITO.PrimaAntiguedad * mAntiguedadFiniquito
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAntiguedadFiniquito
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 40B takes Cap1 as its amount. Captured or not, its Total is added in full to PGR1
    ''' and is fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim miTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            If miConcepto("40B").Capturado Then
                miConcepto("40B").Total = miConcepto("40B").Cap1
            End If
            miConcepto("PGR1").Total += miConcepto("40B").Total
            miConcepto("40B").Exento = 0
            miConcepto("40B").Gravado = miConcepto("40B").Total - miConcepto("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 41A takes Cap2 when it is non-zero, else Cap1, and copies the amount to 53E.
    ''' Either way its Total is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim miTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            If miConcepto("41A").Capturado Then
                If miConcepto("41A").Cap2 <> 0 Then
                    miConcepto("41A").Total = miConcepto("41A").Cap2
                Else
                    miConcepto("41A").Total = miConcepto("41A").Cap1
                End If
                miConcepto("53E").Total = miConcepto("41A").Total
            End If
            miConcepto("PGR1").Total += miConcepto("41A").Total
            miConcepto("41A").Exento = 0
            miConcepto("41A").Gravado = miConcepto("41A").Total - miConcepto("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 41C counts Cap1 days at the daily wage and writes the same amount into 40B as
    ''' fully taxable. In the settlement run, p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already added 40B
    ''' to PGR1 before this runs. Only 41C's own Total is added here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim miTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            If miConcepto("41C").Capturado Then
                miConcepto("41C").Total = miConcepto("41C").Cap1 * miTrabajador.SueldoDiario
                miConcepto("40B").Total = miConcepto("41C").Total
                miConcepto("40B").Exento = 0
                miConcepto("40B").Gravado = miConcepto("40B").Total - miConcepto("40B").Exento

            End If
            miConcepto("PGR1").Total += miConcepto("41C").Total
            miConcepto("41C").Exento = 0
            miConcepto("41C").Gravado = miConcepto("41C").Total - miConcepto("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Pays out the worker's savings fund as concept 44, wholly exempt, and assigns that exempt
    ''' amount to EX44. Captured values take the first non-zero of Cap1, Cap2 and Cap3. Otherwise
    ''' the amount is the saldo 54 balance plus the period's concept 42. With no saldo 54, the
    ''' earlier Total and Exento are kept and concept 42 is added to them.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim miConcepto As CLS_CONCEPTO
        Try
            miConcepto = mCONCEPTOS("44")
            If miConcepto.Capturado Then
                If miConcepto.Cap1 <> 0 Then
                    miConcepto.Total = miConcepto.Cap1
                ElseIf miConcepto.Cap2 <> 0 Then
                    miConcepto.Total = miConcepto.Cap2
                ElseIf miConcepto.Cap3 <> 0 Then
                    miConcepto.Total = miConcepto.Cap3
                Else
                    miConcepto.Total = 0
                End If
                miConcepto.Exento = miConcepto.Total
                mCONCEPTOS("EX44").Total = miConcepto.Exento
            Else
                If mSALDOS("54") IsNot Nothing Then
                    miConcepto.Total = mSALDOS("54").Saldo
                    miConcepto.Exento = mSALDOS("54").Saldo
                End If

                miConcepto.Total += mCONCEPTOS("42").Total
                miConcepto.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total = miConcepto.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays out the company share of the fund as concept 44A, the same way as p_44 but from saldo
    ''' 54A, and is likewise wholly exempt.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim miConcepto As CLS_CONCEPTO
        Try
            miConcepto = mCONCEPTOS("44A")
            If miConcepto.Capturado Then
                If miConcepto.Cap1 <> 0 Then
                    miConcepto.Total = miConcepto.Cap1
                ElseIf miConcepto.Cap2 <> 0 Then
                    miConcepto.Total = miConcepto.Cap2
                ElseIf miConcepto.Cap3 <> 0 Then
                    miConcepto.Total = miConcepto.Cap3
                Else
                    miConcepto.Total = 0
                End If
                miConcepto.Exento = miConcepto.Total
                mCONCEPTOS("EX44").Total += miConcepto.Exento
            Else
                If mSALDOS("54A") IsNot Nothing Then
                    miConcepto.Total = mSALDOS("54A").Saldo
                    miConcepto.Exento = mSALDOS("54A").Saldo
                End If

                miConcepto.Total += mCONCEPTOS("42").Total
                miConcepto.Exento += mCONCEPTOS("42").Total
                ' Here EX44 is added to, as on the captured path, so running p_44 first keeps
                ' both shares in EX44.
                mCONCEPTOS("EX44").Total += miConcepto.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out grocery vouchers, concept 45, from the days of the period. Their exempt part is
    ''' capped at SalarioMinimoZona per day, counting vouchers already paid this month; the exempt
    ''' part goes to EX49 and EXEN, the rest to PGR1. When Cap2 holds a value or the amount is 0,
    ''' the cap, rounding and split are skipped and only Total is set.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miTrabajador As CLS_TRABAJADORc
            Dim miConcepto As CLS_COLLECTION_CONCEPTOS
            Dim lnTotalDiasTrabajados As Double
            Dim lnTotalDiasTrabajadosMem As Double
            miConcepto = mCONCEPTOS
            miTrabajador = mTRABAJADOR
            Dim miPeriodo As CLS_PERIODO = mPERIODO

            'DEFINIR LOS DIAS PROPORCIONALES PARA VALE DESPENSA DEL TRABAJADOR
            lnTotalDiasTrabajadosMem = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(miTrabajador.Clave.Trim, miPeriodo.Ejercicio, miPeriodo.MesAcumula)
            lnTotalDiasTrabajadosMem = lnTotalDiasTrabajadosMem + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(miTrabajador.Clave.Trim, miPeriodo.Ejercicio, miPeriodo.MesAcumula)


            Dim lnTotalDiasTrabajadosMemFalt As Integer

            ' DNOM is used whenever it is non-zero, and DVIG only when DNOM is 0. With both at 0
            ' the count stays 0. The variable is Integer, so fractional day counts are rounded.
            If miConcepto("DVIG").Total <> 0 And miConcepto("DNOM").Total = 0 Then
                lnTotalDiasTrabajadosMemFalt = miConcepto("DVIG").Total
            ElseIf miConcepto("DVIG").Total = 0 And miConcepto("DNOM").Total <> 0 Then
                lnTotalDiasTrabajadosMemFalt = miConcepto("DNOM").Total
            ElseIf miConcepto("DVIG").Total <> 0 And miConcepto("DNOM").Total <> 0 Then
                lnTotalDiasTrabajadosMemFalt = miConcepto("DNOM").Total
            End If

            'Agregando los ausentismos Septimo Dias y Descanso por Vacaciones x Vacaciones ..
            lnTotalDiasTrabajadosMemFalt = lnTotalDiasTrabajadosMemFalt + miConcepto("SEPD").Total + miConcepto("DPEND").Total

            Dim lnSalarioMinimoZona As Double
            Dim lnTopeValeDespensa As Double
            Dim lnValeDespensaProporcional As Double
            Dim lnValeDespensaCantidad As Double
            Dim lnValeDespensaTotaly As Double
            lnSalarioMinimoZona = gparams02.SalarioMinimoZona 'Obtener el Valor del Salario Minimo de Distrito Federal.

            ' Multiplying by 30 and then dividing by 30 leaves SalarioMinimoZona times the days.
            ' With 250 and 15 days the cap is 3750.
            lnTopeValeDespensa = lnSalarioMinimoZona * 30

            lnTopeValeDespensa = (lnTopeValeDespensa / 30) * lnTotalDiasTrabajadosMemFalt
            lnValeDespensaTotaly = 0
            miConcepto("45").Total = lnValeDespensaTotaly
            If miConcepto("45").Capturado Then
                ' A captured 45 takes Cap1 as the voucher amount.
                lnValeDespensaTotaly = miConcepto("45").Cap1
            Else
                ' Workers whose type starts with S use ValesDespensaSp as the factor, the rest use
                ' ValesDespensaCp. Example: 400 a day x 15 days x 0.1 = 600.
                If Mid(miTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                    'Decidir pagar vales completos al Personal Sindicalizado.
                    lnValeDespensaCantidad = gparams02.ValesDespensaSp
                Else
                    lnValeDespensaCantidad = gparams02.ValesDespensaCp
                End If

                lnValeDespensaTotaly = miTrabajador.SueldoDiario * lnTotalDiasTrabajadosMemFalt * lnValeDespensaCantidad

            End If
            miConcepto("45").Total = lnValeDespensaTotaly
            If lnValeDespensaTotaly <> 0 And miConcepto("45").Cap2 = 0 Then

                If lnTopeValeDespensa > 0 Then
                    ' When this amount plus the vouchers already paid this month exceeds the cap,
                    ' the amount is set to what remains of the cap, never below zero.
                    If lnValeDespensaTotaly + mANUALES("45").AcumuladoMensual > lnTopeValeDespensa Then lnValeDespensaTotaly = Math.Max(lnTopeValeDespensa - mANUALES("45").AcumuladoMensual, 0)
                End If

                'redondear sin centavos
                If lnValeDespensaTotaly - Convert.ToDouble(Decimal.Truncate(System.Convert.ToDecimal(lnValeDespensaTotaly))) > 0.5 Then
                    ' Rounds up only when the fraction is above 0.5. So 600.51 becomes 601, while
                    ' 600.5 or less is truncated to 600.
                    lnValeDespensaTotaly = Decimal.Add(Decimal.Truncate(System.Convert.ToDecimal(lnValeDespensaTotaly)), Decimal.One)
                Else
                    lnValeDespensaTotaly = Decimal.Truncate(System.Convert.ToDecimal(lnValeDespensaTotaly))
                End If
                miConcepto("45").Total = lnValeDespensaTotaly
                ' The exempt part is the whole 45 total while total plus monthly accumulated fits
                ' under the cap, otherwise what remains of the cap. Example: 600 + 500 <= 1500
                ' makes 600 exempt.
                lnValeDespensaProporcional = IIf((miConcepto("45").Total + mANUALES("45").AcumuladoMensual) <= lnTopeValeDespensa, miConcepto("45").Total, Math.Max(lnTopeValeDespensa - mANUALES("45").AcumuladoMensual, 0))

                ' EX49 is set first and then added to EXEN, so exempt amounts of other concepts
                ' already in EXEN are kept.
                mCONCEPTOS("EX49").Total = lnValeDespensaProporcional
                mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX49").Total
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("45").Total - mCONCEPTOS("EX49").Total

                mCONCEPTOS("45").Exento = lnValeDespensaProporcional
                mCONCEPTOS("45").Gravado = mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works out the voucher complement, concept 45A, which is fully taxable and added to PGR1. The
    ''' day counts combine DVIG, DVAC, SEPD and DPEND, minus DAUS, plus DIASO, for both this period
    ''' and the month's accumulations. The cap is 30 times the GetSalarioMinimo_ value, rounded to
    ''' whole units. Total starts at 0, so only the company keys and categories below produce an
    ''' amount.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim miAcumulado As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim miTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim miPeriodo As CLS_PERIODO = mPERIODO
            Dim lnDiasTrabajados As Double
            Dim lnDiasTrabajadosMem As Double
            Dim lnDiasTrabajadosMemFalt As Double
            Dim lnDiasMes As Double
            Dim lnValeDespensaProporcional As Double
            Dim lnTopeValeDespensa As Double
            Dim lnSalarioMinimoZona As Double

            miConcepto("45A").Total = 0
            miTrabajador.LoadKardexBasico()
            lnDiasMes = System.DateTime.DaysInMonth(Year(miPeriodo.FechaInicial), Month(miPeriodo.FechaInicial))

            ' Example for this period: 15 valid days + 2 vacation + 2 seventh days + 0 pending,
            ' minus 1 absence, plus 0 leave days give 18.
            lnDiasTrabajados = miConcepto("DVIG").Total + miConcepto("DVAC").Total + miConcepto("SEPD").Total + miConcepto("DPEND").Total
            lnDiasTrabajados = lnDiasTrabajados - miConcepto("DAUS").Total
            lnDiasTrabajados = lnDiasTrabajados + miConcepto("DIASO").Total

            ' The same sum over the month's accumulations. Added to the period days, it gives the
            ' day count used for company key 006.
            lnDiasTrabajadosMem = miAcumulado("DVIG").AcumuladoMensual + miAcumulado("DVAC").AcumuladoMensual + miAcumulado("SEPD").AcumuladoMensual + miAcumulado("DPEND").AcumuladoMensual
            lnDiasTrabajadosMem = lnDiasTrabajadosMem - miAcumulado("DAUS").AcumuladoMensual
            lnDiasTrabajadosMem = lnDiasTrabajadosMem + miAcumulado("DIASO").AcumuladoMensual
            'Agregando los ausentismos Septimo Dias y Descanso por Vacaciones x Vacaciones ..
            lnDiasTrabajadosMemFalt = lnDiasTrabajados + lnDiasTrabajadosMem


            lnSalarioMinimoZona = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)    'Obtener el Valor del Salario Minimo de Distrito Federal
            lnTopeValeDespensa = lnSalarioMinimoZona * 30
            ' Example: 248.37 x 30 = 7451.1, which rounds to a cap of 7451.
            lnTopeValeDespensa = Math.Round(lnTopeValeDespensa, 0)
            'redondear sin centavos
            With miConcepto("45A")
                If .Capturado Then
                    ' A captured Cap2 is paid as given and is not capped.
                    If .Cap2 <> 0 Then
                        miConcepto("45A").Total = miConcepto("45A").Cap2
                    Else
                        ' Only company key 004 prorates Cap1: category C divides it by 30, others
                        ' by the days in the month of FechaInicial. Example: Cap1 900 and 15 days
                        ' give 450 for C, and 435.48 in a 31-day month otherwise. For other
                        ' companies a captured Cap1 leaves 0.
                        If miTrabajador.ClaveCompania.Trim = "004" Then
                            If miTrabajador.CategoriaFactor.Trim = "C" Then
                                'TIPO DE PAGO FIJO MENSUAL
                                miConcepto("45A").Total = (miConcepto("45A").Cap1 / 30) * lnDiasTrabajados
                            Else
                                miConcepto("45A").Total = (miConcepto("45A").Cap1 / lnDiasMes) * lnDiasTrabajados
                            End If
                        End If
                        If miConcepto("45A").Total > lnTopeValeDespensa Then miConcepto("45A").Total = lnTopeValeDespensa

                    End If
                Else
                    ' Uncaptured, only company key 006 in category C gets an amount: 10 % of the
                    ' daily wage over the period and month days together, then capped. Example:
                    ' 400 x 0.1 x 20 = 800.
                    If miTrabajador.ClaveCompania.Trim = "006" Then
                        If miTrabajador.CategoriaFactor.Trim = "C" Then
                            miConcepto("45A").Total = (miTrabajador.SueldoDiario * 0.1) * lnDiasTrabajadosMemFalt
                            If miConcepto("45A").Total > lnTopeValeDespensa Then miConcepto("45A").Total = lnTopeValeDespensa

                        End If
                    End If
                End If
            End With
            miConcepto("PGR1").Total += miConcepto("45A").Total
            miConcepto("45A").Exento = 0
            miConcepto("45A").Gravado = miConcepto("45A").Total - miConcepto("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays out the savings account as concept 49Y. A captured concept takes the first non-zero of
    ''' Cap1, Cap2 and Cap3; otherwise the amount is saldo 64. With no saldo 64, Total is left as it
    ''' was. No exempt or taxable split is set here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim miConcepto As CLS_CONCEPTO
        Dim miConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            miConcepto = mCONCEPTOS("49Y")
            miConceptos = mCONCEPTOS
            If miConcepto.Capturado Then
                If miConcepto.Cap1 <> 0 Then
                    miConcepto.Total = miConcepto.Cap1
                ElseIf miConcepto.Cap2 <> 0 Then
                    miConcepto.Total = miConcepto.Cap2
                ElseIf miConcepto.Cap3 <> 0 Then
                    miConcepto.Total = miConcepto.Cap3
                Else
                    miConcepto.Total = 0
                End If
            Else
                If mSALDOS("64") IsNot Nothing Then
                    miConcepto.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 49Z is set, from the first non-zero of Cap1, Cap2 and Cap3. Otherwise its
    ''' Total is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim miConcepto As CLS_CONCEPTO
        Dim miConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            miConcepto = mCONCEPTOS("49Z")
            miConceptos = mCONCEPTOS
            If miConcepto.Capturado Then
                If miConcepto.Cap1 <> 0 Then
                    miConcepto.Total = miConcepto.Cap1
                ElseIf miConcepto.Cap2 <> 0 Then
                    miConcepto.Total = miConcepto.Cap2
                ElseIf miConcepto.Cap3 <> 0 Then
                    miConcepto.Total = miConcepto.Cap3
                Else
                    miConcepto.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the monthly income tax for the settlement. It projects the month's taxable income,
    ''' applies tables 113 and 115, and subtracts the tax and credit already applied this month. A
    ''' positive result becomes tax in concept 51. A negative one becomes a subsidy in 51A, prorated
    ''' by the period's days. Captured PGR1, IMP1, CRED, 51 and 51A replace the computed values.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miConcepto As CLS_COLLECTION_CONCEPTOS
            Dim miTrabajador As CLS_TRABAJADORc
            Dim miAcumulado As CLS_COLLECTION_CONCEPTOS
            Dim miPeriodo As CLS_PERIODO
            Dim lnTotalPercepciones As Double
            Dim lnCreditoAnterior As Double
            Dim mCreditoTotal As Double
            Dim mTablaImpuesto113 As CLS_TABLAS_IMPUESTOS
            Dim mTablaImpuesto114 As CLS_TABLAS_IMPUESTOS
            Dim mTablaImpuesto115 As CLS_TABLAS_IMPUESTOS
            Dim mISPTCorrecto As Double
            Dim lnSecuenciasRestantes As Integer
            Dim TopeMax1 As Double
            Dim lnTotalDiasTrabajados As Double

            miTrabajador = mTRABAJADOR
            miConcepto = mCONCEPTOS
            miPeriodo = mPERIODO
            miAcumulado = mANUALES

            lnSecuenciasRestantes = (miPeriodo.SecuenciasMes - miPeriodo.SecuenciaActual) + 1

            ' The subsidy proration uses this period's DVIG, DVAC, SEPD and DPEND days.
            lnTotalDiasTrabajados = miConcepto("DVIG").Total + miConcepto("DVAC").Total + miConcepto("SEPD").Total + miConcepto("DPEND").Total

            If lnSecuenciasRestantes <= 0 Then lnSecuenciasRestantes = 1

            If miConcepto("PGR1").Capturado Then
                miConcepto("PGR1").Total = miConcepto("PGR1").Cap1
                lnTotalPercepciones = miConcepto("PGR1").Total
            Else
                ' Without a captured PGR1 the income is month-to-date. For example, 6000 now plus
                ' 4000 accumulated gives 10000.
                lnTotalPercepciones = miConcepto("PGR1").Total + miAcumulado("PGR1").AcumuladoMensual
            End If

            mTablaImpuesto113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(lnTotalPercepciones)
            mTablaImpuesto114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(lnTotalPercepciones)
            mTablaImpuesto115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lnTotalPercepciones)

            If miConcepto("IMP1").Capturado Then
                miConcepto("IMP1").Total = miConcepto("IMP1").Cap1
            Else
                ' Tax = (income - LimiteInferior) x Excedente / 100 + CuotaFija, minus the IMP1
                ' already charged this month. Example: (10000 - 7000) x 10 % + 500 = 800; with 300
                ' charged before, IMP1 is 500.
                TopeMax1 = mTablaImpuesto113.LimiteInferior
                lnCreditoAnterior = mTablaImpuesto113.CuotaFija
                Dim lnExcedente As Double
                lnExcedente = mTablaImpuesto113.Excedente / 100
                mISPTCorrecto = ((lnTotalPercepciones - TopeMax1) * lnExcedente) + lnCreditoAnterior
                miConcepto("IMP1").Total = mISPTCorrecto - miAcumulado("IMP1").AcumuladoMensual
            End If

            If miConcepto("CRED").Capturado Then
                miConcepto("CRED").Total = miConcepto("CRED").Cap1
            Else
                ' The credit is CuotaFija from table 115, less the CRED already applied this
                ' month.
                mCreditoTotal = mTablaImpuesto115.CuotaFija
                miConcepto("CRED").Total = mCreditoTotal - miAcumulado("CRED").AcumuladoMensual
            End If

            Dim isptDiario As Double
            isptDiario = miConcepto("IMP1").Total - miConcepto("CRED").Total
            ' Example: IMP1 500 and CRED 200 give a tax of 300 in 51. IMP1 200 and CRED 500 give
            ' -300, which is prorated as -300 / 30 x 15 days = -150 and stored in 51A as a
            ' negative amount.
            If isptDiario > 0 Then
                miConcepto("51").Total = isptDiario
                miConcepto("51A").Total = 0
            Else
                miConcepto("51").Total = 0
                isptDiario = (isptDiario / 30) * lnTotalDiasTrabajados
                miConcepto("51A").Total = isptDiario
            End If
            If miConcepto("51").Capturado Then
                miConcepto("51").Total = miConcepto("51").Cap1
                miConcepto("51A").Total = 0
            End If

            ' This check runs last, so when both 51 and 51A are captured, 51A wins and 51 ends at
            ' 0.
            If miConcepto("51A").Capturado Then
                miConcepto("51A").Total = miConcepto("51A").Cap1
                miConcepto("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 53 takes Cap1. Otherwise it mirrors concept 45's Total, with a negative Total
    ''' replaced by 0. It reads 45, so p_45_ValesDespensa_FIN must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As Cls_Periodo,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miConcepto As CLS_COLLECTION_CONCEPTOS
            miConcepto = mCONCEPTOS
            If miConcepto("53").Capturado Then
                miConcepto("53").Total = miConcepto("53").Cap1
            Else
                If miConcepto("45").Total < 0 Then
                    miConcepto("53").Total = 0
                Else
                    miConcepto("53").Total = miConcepto("45").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the savings fund as concept 54B. A captured concept takes the first non-zero of
    ''' Cap1, Cap2 and Cap3. Otherwise a saldo 54 is needed: the amount is that saldo plus twice
    ''' concept 42, less the 54B already paid this year, plus saldo 54A when present. Example: 5000
    ''' + 2 x 200 - 1000 + 4000 = 8400. With no saldo 54, saldo 54A is not added and Total keeps its
    ''' earlier value.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mTotalDeExento As Double
        Dim miConcepto As CLS_CONCEPTO
        Dim miConcepto1 As CLS_COLLECTION_CONCEPTOS
        Try
            mTotalDeExento = mANUALES("54B").AcumuladoAnual
            miConcepto = mCONCEPTOS("54B")
            miConcepto1 = mCONCEPTOS
            If miConcepto.Capturado Then
                If miConcepto.Cap1 <> 0 Then
                    miConcepto.Total = miConcepto.Cap1
                ElseIf miConcepto.Cap2 <> 0 Then
                    miConcepto.Total = miConcepto.Cap2
                ElseIf miConcepto.Cap3 <> 0 Then
                    miConcepto.Total = miConcepto.Cap3
                Else
                    miConcepto.Total = 0
                End If
            Else
                'SALDO DEL FONDO 54
                If mSALDOS("54") IsNot Nothing Then
                    miConcepto.Total = mSALDOS("54").Saldo + (miConcepto1("42").Total * 2) - mTotalDeExento
                    If mSALDOS("54A") IsNot Nothing Then miConcepto.Total += mSALDOS("54A").Saldo

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets the union fee, concept 58, starting from 0. A captured Cap1 is paid as given. Otherwise
    ''' a fee is charged only when DVIG is non-zero, depending on company key, branch and worker
    ''' category.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miConcepto As CLS_COLLECTION_CONCEPTOS
            Dim miAcumulado As CLS_COLLECTION_CONCEPTOS
            Dim miPeriodo As CLS_PERIODO
            Dim miTrabajador As CLS_TRABAJADORc
            Dim lnSalarioMinimoZona As Double

            miConcepto = mCONCEPTOS
            miPeriodo = mPERIODO
            miTrabajador = mTRABAJADOR
            miAcumulado = mANUALES
            lnSalarioMinimoZona = gparams02.SalarioMinimoZona

            miConcepto("58").Total = 0
            If miConcepto("58").Capturado Then
                miConcepto("58").Total = miConcepto("58").Cap1
            ElseIf miConcepto("DVIG").Total <> 0 Then


                'Agregando Condiciones para Omitir compaias en Configuracion...
                If miTrabajador.CategoriaFactor.Trim = "S" And gparams02.CuotaSindicalMonto <> 0 And miTrabajador.ClaveCompania.Trim <> "001" And miTrabajador.ClaveCompania.Trim <> "002" And miTrabajador.ClaveCompania.Trim <> "003" And miTrabajador.ClaveCompania.Trim <> "004" And miTrabajador.ClaveCompania.Trim <> "006" And miTrabajador.ClaveCompania.Trim <> "012" And miTrabajador.ClaveCompania.Trim <> "009" Or miTrabajador.ClaveCompania.Trim = "005" And miTrabajador.ClaveSucursal.Trim <> "005" Then
                    ' And binds tighter than Or. So the fixed CuotaSindicalMonto is charged when
                    ' the category is S, the amount is non-zero and the company is none of 001,
                    ' 002, 003, 004, 006, 009 and 012. It is also charged whenever the company is
                    ' 005 and the branch is not 005, whatever the category.
                    miConcepto("58").Total = gparams02.CuotaSindicalMonto
                ElseIf miTrabajador.CategoriaFactor.Trim = "S" Then
                    If miTrabajador.ClaveCompania.Trim = "003" Then

                        ' Company 003 pays 3 % of the daily wage per payroll day. Example: 400 x
                        ' 0.03 x 15 = 180.
                        miConcepto("58").Total = miTrabajador.SueldoDiario * 0.03 * miConcepto("DNOM").Total
                    End If
                    If miTrabajador.ClaveCompania.Trim = "009" And miConcepto("DNOM").Total > 0 Then
                        ' Company 009 pays twice the fixed fee less what was already charged this
                        ' month. Example: 2 x 50 - 50 = 50.
                        miConcepto("58").Total = gparams02.CuotaSindicalMonto * 2 - miAcumulado("58").AcumuladoMensual

                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies to company keys 009 and 012, category S, with at least one payroll day. A captured
    ''' Cap1 is paid as given; otherwise the month's charge is topped up to 69, so 30 already
    ''' charged gives 39. At 69 or more, or for any other worker, Total is not touched.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim miConcepto As CLS_COLLECTION_CONCEPTOS
        Dim miConceptoAnual As CLS_COLLECTION_CONCEPTOS
        Dim miPeriodo As CLS_PERIODO
        Dim miTrabajador As CLS_TRABAJADORc
        miConcepto = mCONCEPTOS
        miConceptoAnual = mANUALES
        miPeriodo = mPERIODO
        miTrabajador = mTRABAJADOR
        Try
            If miTrabajador.ClaveCompania.Trim = "009" Or miTrabajador.ClaveCompania.Trim = "012" Then
                If miTrabajador.CategoriaFactor.Trim = "S" And miConcepto("DNOM").Total >= 1 Then
                    'CONVENIO CLAVE FACTOR S, MENSUAL APROX.
                    If miConcepto("58A").Capturado Then
                        miConcepto("58A").Total = miConcepto("58A").Cap1
                    ElseIf miConceptoAnual("58A").AcumuladoMensual < 69 Then
                        miConcepto("58A").Total = 69 - miConceptoAnual("58A").AcumuladoMensual
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as d_58A, for concept 58B with a monthly amount of 5. For example, 2 already
    ''' charged gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim miConcepto As CLS_COLLECTION_CONCEPTOS
        Dim miConceptoAnual As CLS_COLLECTION_CONCEPTOS
        Dim miPeriodo As CLS_PERIODO
        Dim miTrabajador As CLS_TRABAJADORc
        miConcepto = mCONCEPTOS
        miConceptoAnual = mANUALES
        miPeriodo = mPERIODO
        miTrabajador = mTRABAJADOR
        Try
            If miTrabajador.ClaveCompania.Trim = "009" Or miTrabajador.ClaveCompania.Trim = "012" Then
                If miTrabajador.CategoriaFactor.Trim = "S" And miConcepto("DNOM").Total >= 1 Then
                    'CONVENIO CLAVE FACTOR S, MENSUAL APROX.
                    If miConcepto("58B").Capturado Then
                        miConcepto("58B").Total = miConcepto("58B").Cap1
                    ElseIf miConceptoAnual("58B").AcumuladoMensual < 5 Then
                        miConcepto("58B").Total = 5 - miConceptoAnual("58B").AcumuladoMensual
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Charges the housing insurance, concept 66, only when concept 56 has a Total, and sets it to
    ''' 0 otherwise. Captured values take the first non-zero of Cap1, Cap2 and Cap3, or 0.
    ''' Uncaptured, it tops the two-month accumulation up to PolizaSeguroInfonavit: with a policy of
    ''' 15 and 10 already charged, it charges 5.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim miTrabajador As CLS_TRABAJADORc
        Dim miPeriodo As CLS_PERIODO
        Dim miConcepto As CLS_COLLECTION_CONCEPTOS
        Dim miAcumulado As CLS_COLLECTION_CONCEPTOS
        miTrabajador = mTRABAJADOR
        miPeriodo = mPERIODO
        miConcepto = mCONCEPTOS
        miAcumulado = mANUALES
        Try
            If miConcepto("56").Total <> 0 Then
                If miConcepto("66").Capturado Then
                    If miConcepto("66").Cap1 <> 0 Then
                        miConcepto("66").Total = miConcepto("66").Cap1
                    ElseIf miConcepto("66").Cap2 <> 0 Then
                        miConcepto("66").Total = miConcepto("66").Cap2
                    ElseIf miConcepto("66").Cap3 <> 0 Then
                        miConcepto("66").Total = miConcepto("66").Cap3
                    Else
                        miConcepto("66").Total = miConcepto("66").Cap1
                    End If
                Else
                    If miAcumulado("66").AcumuladoBimestral < gparams02.PolizaSeguroInfonavit Then
                        miConcepto("66").Total = gparams02.PolizaSeguroInfonavit - miAcumulado("66").AcumuladoBimestral
                    Else
                        miConcepto("66").Total = 0
                    End If
                End If
            Else
                miConcepto("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "AUXILIARES"

    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim miConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            miConcepto = mCONCEPTOS
            Dim miTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim miPeriodo As CLS_PERIODO = mPERIODO
            ' Only a captured 99 is set, from Cap1. Otherwise Total keeps its earlier value.
            If miConcepto("99").Capturado Then
                miConcepto("99").Total = miConcepto("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim miConcepto As CLS_COLLECTION_CONCEPTOS
        Dim miPeriodo As CLS_PERIODO
        Dim miTrabajador As CLS_TRABAJADORc
        Dim mTablaAusentismos As DataTable
        Dim mFechaA As Date
        Dim mFechaB As Date
        Dim lnDiaA As Integer
        Dim lnDiaB As Integer
        Dim lnDia As Integer


        Try
            miTrabajador = mTRABAJADOR
            miConcepto = mCONCEPTOS
            miPeriodo = mPERIODO
            lnDiaA = 0
            lnDiaB = 0
            lnDia = 0

            If miConcepto("DINCAP").Capturado Then
                miConcepto("DINCAP").Total = miConcepto("DINCAP").Cap1
            Else

                If gparams02.TipoCorteIncapacidades = "A" Then
                    mFechaA = miPeriodo.FechaCorteInicial
                    mFechaB = miPeriodo.FechaCorteFinal
                Else
                    mFechaA = miPeriodo.FechaInicial
                    mFechaB = miPeriodo.FechaFinal
                End If

                If miTrabajador.FechaUltimoMov >= mFechaA And miTrabajador.FechaUltimoMov <= mFechaB Then
                    mFechaA = miTrabajador.FechaUltimoMov
                End If

                mTablaAusentismos = miTrabajador.GetAusentismos()
                If Not mTablaAusentismos Is Nothing Then
                    ' Rows are counted, not distinct dates. With no absence table, DINCAP becomes
                    ' 0.
                    Dim lsCriterios As String = "(fecha_ausentismo>=#" & Format(mFechaA, "MM/dd/yyyy") & "#)" & " AND (fecha_ausentismo<=#" & Format(mFechaB, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN ('I'))"
                    Dim rwAusentismos As DataRow() = mTablaAusentismos.Select(lsCriterios)
                    lnDia = rwAusentismos.Length
                End If
                miConcepto("DINCAP").Total = lnDia

            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unjustified absences into DIASF only when PagoVigencia is NO. Otherwise an uncaptured
    ''' DIASF is left untouched. A captured Cap1 replaces the count.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim miTrabajador As CLS_TRABAJADORc
        Dim miConcepto As CLS_COLLECTION_CONCEPTOS
        Dim miPeriodo As CLS_PERIODO
        Dim lnDIASF As Integer

        Dim mFechaBaja As Date
        Dim mFechaFinal As Date

        Try

            miTrabajador = mTRABAJADOR
            miConcepto = mCONCEPTOS
            miPeriodo = mPERIODO
            lnDIASF = 0
            Dim rwAusentismos As DataRow()
            Dim lsCriterios As String
            If miConcepto("DIASF").Capturado Then
                miConcepto("DIASF").Total = miConcepto("DIASF").Cap1
            Else
                If gparams02.PagoVigencia = "NO" Then

                    If gparams02.TipoCorteAusentismo = "A" Then
                        mFechaBaja = miPeriodo.FechaCorteInicial
                        mFechaFinal = miPeriodo.FechaCorteFinal
                    Else
                        mFechaBaja = miPeriodo.FechaInicial
                        mFechaFinal = miPeriodo.FechaFinal
                    End If
                    If miTrabajador.FechaUltimoMov >= mFechaBaja And miTrabajador.FechaUltimoMov <= mFechaFinal Then
                        mFechaBaja = miTrabajador.FechaUltimoMov
                    End If
                    'AUSENTISMOS 
                    lsCriterios = "(cve146='" & miTrabajador.Clave.Trim.Replace("'", "''") & "')"
                    ' Counts the rows of gdtFALTAS whose cve146 equals the worker key. Single
                    ' quotes in the key are doubled so they cannot end the string literal in the
                    ' filter. The rows are not filtered by date.
                    rwAusentismos = gdtFALTAS.Select(lsCriterios)
                    lnDIASF = rwAusentismos.Length

                    ' Payroll type 1 is capped at 6 days, so 8 rows give 6. Cap1 and Total both
                    ' keep the count.
                    If miTrabajador.ClaveTipoNomina.Trim = "1" And lnDIASF > 6 Then lnDIASF = 6
                    miConcepto("DIASF").Cap1 = lnDIASF
                    miConcepto("DIASF").Total = lnDIASF

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets days worked, DVIG, for the settlement, net of the vacation days in DVAC, so DVAC must
    ''' be set first. Any negative result is set to 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim miConcepto As CLS_COLLECTION_CONCEPTOS
        Dim lnDVIG As Integer = 0
        Dim miPeriodo As CLS_PERIODO
        Dim miTrabajador As CLS_TRABAJADORc
        Try
            miTrabajador = mTRABAJADOR
            miPeriodo = mPERIODO
            miConcepto = mCONCEPTOS
            'C/opcion baja se calculan dias trabajados cap1...
            With miConcepto
                ' A non-zero Cap1 replaces the computation even when the concept is not marked
                ' captured.
                If miConcepto("DVIG").Cap1 <> 0 Or miConcepto("DVIG").Capturado Then
                    miConcepto("DVIG").Total = miConcepto("DVIG").Cap1
                Else
                    ' With PagoConfianza, a worker whose type is not SA, in a month-end period, is
                    ' limited to 15 days. The limit applies when the period has 15 or more days
                    ' and more than 15 were worked. Example: 18 days worked with 3 of vacation
                    ' give 15 - 3 = 12, while 14 worked give 14 - 3 = 11.
                    If gparams02.PagoConfianza Then
                        If miTrabajador.TipoTrabajador.Trim <> "SA" And miPeriodo.IsMesFin Then
                            If miPeriodo.Dias >= 15 And miTrabajador.DiasTrabajados > 15 Then
                                miConcepto("DVIG").Total = 15 - miConcepto("DVAC").Total
                            Else
                                miConcepto("DVIG").Total = miTrabajador.DiasTrabajados - miConcepto("DVAC").Total
                            End If
                        Else
                            miConcepto("DVIG").Total = miTrabajador.DiasTrabajados - miConcepto("DVAC").Total
                        End If
                    Else
                        miConcepto("DVIG").Total = miTrabajador.DiasTrabajados - miConcepto("DVAC").Total
                    End If
                End If
                ' The floor at 0 keeps a vacation count larger than the days worked from producing
                ' negative days.
                If miConcepto("DVIG").Total < 0 Then miConcepto("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & miTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cutoff dates into
    ''' DAUS. It then subtracts them from DVIG, floored at 0. DVIG must already be set, and each
    ''' further run subtracts the count again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lnMesAnterior As Integer
        Dim miConcepto As CLS_COLLECTION_CONCEPTOS
        Dim mTablaAusentismos As DataTable
        Dim mFechaB As Date
        Dim mFechaA As Date
        Dim lnDiaB As Integer
        Dim miPeriodo As CLS_PERIODO
        Dim miTrabajador As CLS_TRABAJADORc
        Dim lnAyer As Integer
        Try
            miTrabajador = mTRABAJADOR
            miConcepto = mCONCEPTOS
            miPeriodo = mPERIODO
            'Calculo del Mes Anterior al que se esta dando de baja el trabajador
            lnMesAnterior = CInt(miPeriodo.FechaCorteFinal.Month.ToString) - 1
            lnAyer = miPeriodo.FechaCorteFinal.Year.ToString

            If lnMesAnterior <= 0 Then
                lnMesAnterior = 12
                lnAyer = lnAyer - 1
            End If
            mFechaA = "23/" & lnMesAnterior & "/" & lnAyer
            mFechaB = "22/" & miPeriodo.FechaCorteFinal.Month.ToString & "/" & miPeriodo.FechaCorteFinal.Year.ToString

            'AUSENTISMOS
            mTablaAusentismos = miTrabajador.GetAusentismos()
            If Not mTablaAusentismos Is Nothing Then
                Dim lsCriterios As String = "(fecha_ausentismo>=#" & Format(miPeriodo.FechaCorteInicial, "MM/dd/yyyy") & "#)" & " AND (fecha_ausentismo<=#" & Format(miPeriodo.FechaCorteFinal, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                Dim rwAusentismos As DataRow() = mTablaAusentismos.Select(lsCriterios)
                lnDiaB = rwAusentismos.Length
            End If
            miConcepto("DAUS").Total = 0
            miConcepto("DAUS").Total = lnDiaB
            miConcepto("DVIG").Total -= miConcepto("DAUS").Total

            If miConcepto("DVIG").Total < 0 Then miConcepto("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net pay, TOTA, to whole units and books the difference in REDO. REDO is added to
    ''' DEDU, so PERC minus DEDU still equals TOTA. Example: 1234.56 rounds to 1235, REDO is -0.44,
    ''' and DEDU drops by 0.44. Math.Round sends halves to the even number, so 1234.5 gives 1234.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim miConcepto As CLS_COLLECTION_CONCEPTOS
        Dim lnRedoAux As Double
        Dim lnRedo As Double
        Try
            miConcepto = mCONCEPTOS
            miConcepto("TOTA").Total = miConcepto("PERC").Total - miConcepto("DEDU").Total

            lnRedoAux = Math.Round(miConcepto("TOTA").Total, 0)
            lnRedo = miConcepto("TOTA").Total - lnRedoAux

            lnRedo = Math.Round(lnRedo, 2)
            miConcepto("REDO").Total = lnRedo
            miConcepto("TOTA").Total = lnRedoAux
            miConcepto("DEDU").Total += miConcepto("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits the severance payments 32, 32A and 33 into exempt and taxable parts against one
    ''' shared cap: 90 times SalarioMinimoDf per year of Antiguedad. The cap is handed out in order,
    ''' 32 first, then 32A, then 33, each taking what is left. It must run after p_32_Indemnizacion,
    ''' p_32A and p_33 have set their Totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As Cls_Periodo, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lnAntiguedad As Integer
        Dim mSalarioMinimoDistritoFederal As Double
        Dim mTopeMaximoExento As Double
        Dim mAXPercepcion As Double
        Dim mACPercepcion As Double
        Dim mANPercepcion As Double
        Dim mEXPercepcion As Double
        Dim mECPercepcion As Double
        Dim mENPercepcion As Double

        Try
            ' Years are rounded to an Integer with halves going to even, so 4.5 gives 4 and 5.5
            ' gives 6. Zero years make the cap 0, and all three payments become fully taxable.
            lnAntiguedad = Math.Round(mTRABAJADOR.Antiguedad, 0)
            mSalarioMinimoDistritoFederal = gparams02.SalarioMinimoDf
            mTopeMaximoExento = mSalarioMinimoDistritoFederal * 90 * lnAntiguedad


            mAXPercepcion = mCONCEPTOS("32").Total
            mACPercepcion = mCONCEPTOS("32A").Total
            mANPercepcion = mCONCEPTOS("33").Total


            mEXPercepcion = 0
            mECPercepcion = 0
            mENPercepcion = 0

            ' Example: a cap of 90000 with 32 at 60000, 32A at 20000 and 33 at 15000 gives a sum
            ' of 95000 over the cap. So 60000 and 20000 are exempt, 33 gets the 10000 left, and
            ' 5000 of it is taxable.
            If mAXPercepcion + mACPercepcion + mANPercepcion > 0 Then
                'TODAS LAS PERCEPCIONES SON MENORES AL EXENTO....
                If mAXPercepcion + mACPercepcion + mANPercepcion <= mTopeMaximoExento Then
                    mEXPercepcion = mAXPercepcion
                    mECPercepcion = mACPercepcion
                    mENPercepcion = mANPercepcion
                Else
                    'CONCEPTO MAYOR QUE EL TOTAL EXENTO
                    If mAXPercepcion >= mTopeMaximoExento Then
                        ' When 32 alone reaches the cap, 32A and 33 keep exempt parts of 0.
                        mEXPercepcion = mTopeMaximoExento
                    Else
                        mEXPercepcion = mAXPercepcion
                        'CONCEPTO ES MENOR QUE TOPE
                        If mACPercepcion >= mTopeMaximoExento - mEXPercepcion Then
                            mECPercepcion = mTopeMaximoExento - mEXPercepcion
                        Else
                            mECPercepcion = mACPercepcion
                            If mANPercepcion >= mTopeMaximoExento - mEXPercepcion - mECPercepcion Then
                                mENPercepcion = mTopeMaximoExento - mEXPercepcion - mECPercepcion
                            Else
                                mENPercepcion = mANPercepcion
                            End If
                        End If
                    End If
                End If
            Else
                ' A sum of 0 or less leaves all exempt parts at 0.
                mEXPercepcion = 0
                mECPercepcion = 0
                mENPercepcion = 0
            End If

            mCONCEPTOS("EX32").Total = mEXPercepcion
            mCONCEPTOS("EX32A").Total = mECPercepcion
            mCONCEPTOS("EX33").Total = mENPercepcion
            'indemnizacion
            mCONCEPTOS("32").Exento = mEXPercepcion
            'indeminzacion 20 Dias por Años
            mCONCEPTOS("32A").Exento = mECPercepcion
            'Prima de Antiguedad
            mCONCEPTOS("33").Exento = mENPercepcion

            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Runs the full settlement calculation for one worker in a fixed order, since each step reads
    ''' concepts set before it. Day counters come first, then earnings, the exempt split of
    ''' severance pay, the earnings totals, balances and deductions, tax, other deductions,
    ''' provisions and the recomputed totals. LiqPrestamos is passed to fnAplicaSaldoSyDeducciones.
    ''' The literal F goes to p_42_FondoAhorro, fnAplicaPercepciones and fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc,
                           mPERIODO As Cls_Periodo,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           mSALDOS As CLS_SALDOS_COLLECTION,
                           mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                           mFINIQUITO As CLS_FINIQUITO,
                           LiqPrestamos As Boolean)
        Try

            With Me
                'CALCULO DE DIAS PARA FINIQUITOS ~~~~~~~~~~~~~~

                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' SEPD is computed only for weekly periods whose payroll type is not 6. In any
                ' other run it keeps the value it already had.
                If (mPERIODO.Categoria.Trim = "SEMANAL") And (mPERIODO.TipoNomina.ToString.Trim <> "6") Then

                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                'GENERANDO/PRESENTANDO LOS DIAS DE PERCEPCIONES....(AUSENTISMOS REALES)
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'PROCESO DE SUELDOS AL 100 %
                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_20A must come before p_21, because it fills 21's Cap1 with the vacation days
                ' and marks 21 captured.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                ' Runs after 32, 32A and 33 are set, because it splits their Totals against one
                ' shared cap.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' p_40B comes before p_41C, which may overwrite 40B's Total after 40B has already
                ' been added to PGR1.
                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_45 runs before d_53, which takes 45's Total as its deduction.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

                ' The totals are built once every earning is in, and before the tax step reads
                ' PGR1.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' Settings 1 and 3 run d_51_ISPT_ProyectaSUBSMen_FIN, setting 2 runs
                ' d_51_ISPT_Proyecta, and any other value computes no tax in this run.
                Select Case gparams02.ISPTProyectaPeriodo
                    Case 1
                        'Cuando se Cierra la Nomina de la primera quincena, los dias de falta pasan completos al mes siguiente... por o tanto los dias de vigencia son proyectados completos con todo y faltas.
                        'DIAS DE FALTA PASAN COMPLETOS.
                        'ISPT PROYECTA TODOS LOS DIAS DEL MES...                        
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    Case 2
                        'Cuando se Cierra la Nomina de la primera quincerna ... los dias de la segunda quincena se proyectan y los dias de falta permanecen en la misma quincena (se chocan)
                        ' LO QUE SE PROYECTA  2 do Q = PROY VIGENCIA + PROY SEPTIMOS  - FALTAS
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select

                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The housing credit here and the housing insurance below are charged only when
                ' DVIG is positive.
                If mCONCEPTOS("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                If mCONCEPTOS("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If

                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC is computed a second time so it includes the amounts set since the first
                ' pass, before DEDU and the payment total are worked out.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End With

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
