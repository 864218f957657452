' Computes a termination settlement for one worker. ProcesarCalculoFiniquito calls day-count,
' earning, tax and deduction routines, defined here or inherited, in a fixed order against one
' concept collection. Many earning methods add their taxable share to the running entries PGR1,
' PGR2 or PGR3 and their exempt share to EX-prefixed entries and EXEN. PGR1 then becomes the base
' that d_51_ISPT_ProyectaSUBSMen_FIN taxes. Several methods read what an earlier one wrote:
' p_20A_VacacionesProporcion primes entry 21 for p_21_PRIMA_VACACIONAL_FIN_,
' c_EXENTOS_INDEMNIZACION_ needs 32, 32A and 33 already set, and d_53_VALES_DESPENSA_FIN copies
' 45.
Imports LORVAVEX.ESPIRIT.CONCEPTOS
Imports LORVAVEX.ESPIRIT.CONCEPTOS.CLS_COLLECTION_CONCEPTOS
Imports LORVAVEX.ESPIRIT.CONCEPTOS.COMISIONES
Imports LORVAVEX.ESPIRIT.CONCEPTOS.PERCEPCIONES
Imports LORVAVEX.ESPIRIT.CONCEPTOS.DEDUCCIONES

Imports LORVAVEX.ESPIRIT
Imports System.Math
Imports System.Data.OleDb
Imports System.Data
Imports System.Windows.Forms


''' <summary>
''' Settlement variant of CLS_RENBERO. Every method reads and writes entries of the shared
''' concept collection by code, and a captured entry (Capturado, Cap1 to Cap3) replaces the
''' calculated value. Each method catches its own exceptions, shows a message box and returns the
''' default value, so results live only in the collection and the returned value carries no status.
''' </summary>
Public Class CLS_RENBERO_fin
    Inherits CLS_RENBERO
    Dim OPERACION As String
    ''' <summary>
    ''' Prices captured entries 10, 11, 17 and 18 and splits each into exempt and taxable parts.
    ''' Entry 10 uses SueldoDiario / 8 times 2 per Cap1 unit and 11 uses the same rate times 3.
    ''' Entries 17 and 18 use SueldoDiario times 2 per Cap1 unit, and Cap2 is a fixed amount when
    ''' Cap1 is zero. When SueldoDiario is at or below the GetSalarioMinimo_ amount, all of 10, 17
    ''' and 18 is exempt. Otherwise half of each is exempt, and the three share one limit that is
    ''' used up in the order 10, 17, 18.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Try
            With mCONCEPTOS
                Dim mTOPE_DOBLE As Double
                Dim mTOPE_TRIPLE As Double
                Dim mPUNTOS_EX As Integer

                Dim mPERIODO_TOPE As CLS_PERIODO
                Dim mTRAB As CLS_TRABAJADOR
                mTRAB = mTRABAJADOR
                mPERIODO_TOPE = mPERIODO

                ' Zeroing these means an uncaptured 10 or 11 adds nothing, and 17 and 18 read an
                ' EX10 of zero when 10 was not captured.
                .Item("10").Total = 0

                .Item("11").Total = 0

                .Item("EX10").Total = 0

                'HORAS EXTRAS 10

                mPUNTOS_EX = IIf(.Item("10").Cap1 < 9, 1, 2)
                ' mPUNTOS_EX, set just above, is 1 when 10's Cap1 is below 9 and 2 otherwise, even
                ' when 10 is not captured; it scales the shared limit for 17 and 18 too. With a
                ' GetSalarioMinimo_ amount of 200 and Cap1 of 10, mTOPE_TRIPLE is 200 * 5 * 2 =
                ' 2000.
                If .Item("10").Capturado = True Then

                    ' The limit is recomputed inside each block, so 17 and 18 still get it when 10
                    ' was not captured.
                    mTOPE_DOBLE = GetSalarioMinimo_(mTRAB, mPERIODO_TOPE)
                    mTOPE_TRIPLE = mTOPE_DOBLE * 5 * mPUNTOS_EX

                    If .Item("10").Cap1 <> 0 Then
                        ' The hourly rate is a day's salary over 8, doubled: SueldoDiario 400 and
                        ' 10 hours give 400 / 8 * 2 * 10 = 1000.
                        .Item("10").Total = mTRAB.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' At or below the GetSalarioMinimo_ amount, all of 10 is exempt and nothing is
                    ' added to PGR1.
                    If mTRAB.SueldoDiario <= mTOPE_DOBLE Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above it, half of 10 is exempt up to the limit. With 1000 and a limit of
                        ' 2000, 500 is exempt and 500 goes to PGR1. With 6000 the half is 3000, so
                        ' 2000 is exempt and 4000 goes to PGR1.
                        If (.Item("10").Total / 2) <= mTOPE_TRIPLE Then
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = mTOPE_TRIPLE
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - mTOPE_TRIPLE)
                            .Item("10").Exento = mTOPE_TRIPLE
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                'HORAS EXTRAS 11
                If .Item("11").Capturado = True Then
                    ' Entry 11 is priced at three times the hourly rate and is wholly taxable, so
                    ' all of it goes to PGR1. Its Cap2 plays no part.
                    .Item("11").Total = mTRAB.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'HORAS EXTRAS DOBLES
                If .Item("17").Capturado = True Then

                    mTOPE_DOBLE = GetSalarioMinimo_(mTRAB, mPERIODO_TOPE)
                    mTOPE_TRIPLE = mTOPE_DOBLE * 5 * mPUNTOS_EX

                    If .Item("17").Cap1 <> 0 Then
                        ' Unlike 10, entry 17 multiplies SueldoDiario by 2 per Cap1 unit without
                        ' dividing by 8.
                        .Item("17").Total = mTRAB.SueldoDiario * 2 * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    If mTRAB.SueldoDiario <= mTOPE_DOBLE Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Half of 17 competes with what EX10 already used. With a limit of 2000
                        ' and EX10 of 500, 1500 remains, so a 17 of 4000 (half 2000) gets 1500
                        ' exempt and 2500 added to PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= mTOPE_TRIPLE Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = mTOPE_TRIPLE - .Item("EX10").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = mTOPE_TRIPLE - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                    End If
                End If

                'HORAS EXTRAS TRIPLES
                If .Item("18").Capturado = True Then

                    mTOPE_DOBLE = GetSalarioMinimo_(mTRAB, mPERIODO_TOPE)
                    mTOPE_TRIPLE = mTOPE_DOBLE * 5 * mPUNTOS_EX

                    If .Item("18").Cap1 <> 0 Then
                        ' Entry 18 uses the same per-unit price as 17.
                        .Item("18").Total = mTRAB.SueldoDiario * 2 * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    If mTRAB.SueldoDiario <= mTOPE_DOBLE Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Entry 18 gets only what EX10 and EX17 left of the limit. With a limit of
                        ' 2000, EX10 500 and EX17 1500, nothing remains, so EX18 is 0 and all of
                        ' 18 goes to PGR1.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= mTOPE_TRIPLE Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mTOPE_TRIPLE - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = mTOPE_TRIPLE - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If


                ' EXEN receives EX10, EX17 and EX18. Nothing is added for 11, which has no exempt
                ' part.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total

            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices entry 19 from the first nonzero capture, checked in the order Cap3 (a fixed amount),
    ''' Cap2, then Cap1. Amounts built from Cap2 or Cap1 are units × SueldoDiario ×
    ''' gPARAMS02.PrimaDominical. The exempt cap is the GetSalarioMinimo_ amount per unit, counted
    ''' in Cap2 units for the first two branches and in Cap1 units for the third. Anything above the
    ''' cap is added to PGR1, and EX19 is then added to EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try


            Dim mTOPE_DOMINICAL As Double


            With mCONCEPTOS
                Dim mDIAS_TRAB As Double

                mDIAS_TRAB = .Item("DVIG").Total - .Item("DAUS").Total
                ' The block runs when any capture field is nonzero, even with Capturado False.
                ' With all of them zero, 19 keeps its values.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado = True Then
                    If .Item("19").Cap3 <> 0 Then
                        .Item("19").Total = .Item("19").Cap3
                        mTOPE_DOMINICAL = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' With Cap3 of 1000, Cap2 of 2 and a GetSalarioMinimo_ amount of 200, the
                        ' cap is 400: 400 is exempt and 600 goes to PGR1. A Cap2 of zero makes the
                        ' cap zero, so the whole Cap3 amount is taxable.
                        If .Item("19").Total > mTOPE_DOMINICAL * .Item("19").Cap2 Then
                            .Item("EX19").Total = mTOPE_DOMINICAL * .Item("19").Cap2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - mTOPE_DOMINICAL * .Item("19").Cap2)
                            .Item("19").Exento = mTOPE_DOMINICAL * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap2 <> 0 Then
                        ' Cap2 of 2, SueldoDiario 300 and PrimaDominical 0.25 give 2 * 300 * 0.25
                        ' = 150. That is under a cap of 400, so all 150 is exempt.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        mTOPE_DOMINICAL = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If .Item("19").Total > mTOPE_DOMINICAL * .Item("19").Cap2 Then
                            .Item("EX19").Total = mTOPE_DOMINICAL * .Item("19").Cap2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - mTOPE_DOMINICAL * .Item("19").Cap2)
                            .Item("19").Exento = mTOPE_DOMINICAL * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' The exclusion lists are plain strings searched with InStr, so a code
                        ' matches wherever it appears inside the parameter text. Exit Function
                        ' skips the EXEN update at the end, so an excluded worker adds nothing
                        ' there. Only this Cap1 branch applies these exclusions.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then Exit Function
                        ' A worker whose first or second rest day, trimmed, reads DOMINGO gets no
                        ' amount from Cap1.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                        ' Cap1 of 3, SueldoDiario 300 and PrimaDominical 0.25 give 225. Against a
                        ' cap of 3 * 200 = 600, all 225 is exempt.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        mTOPE_DOMINICAL = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If .Item("19").Total > mTOPE_DOMINICAL * .Item("19").Cap1 Then
                            .Item("EX19").Total = mTOPE_DOMINICAL * .Item("19").Cap1
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - mTOPE_DOMINICAL * .Item("19").Cap1)
                            .Item("19").Exento = mTOPE_DOMINICAL * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If

                ' EX19 is added even when no branch ran, so it adds whatever that entry already
                ' held.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX19").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Fills 20A with a day count in Cap1 and an amount in Total, from captured values or by
    ''' settlement key. Any key other than F09 prorates the worker's PrestacionVacaciones over the
    ''' days since the last anniversary of the hire date. F09 reads a day count from
    ''' FactoresDiferentes by whole years of service. Afterwards DVAC takes the day count. Unless 21
    ''' has a Cap3, a capture or a Cap1, 21 is primed with that count and marked captured, which
    ''' steers p_21_PRIMA_VACACIONAL_FIN_.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Integer
        Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim DiasTrabajados As Integer

        Try


            With mCONCEPTOS

                If .Item("20A").Capturado = True Then

                    If .Item("20A").Cap1 <> 0 Then
                        ' When captured, Cap1 is a day count priced at SueldoDiario; otherwise
                        ' Cap2 is an amount. Either way the whole amount is taxable and added to
                        ' PGR1.
                        .Item("20A").Total = .Item("20A").Cap1 * mTRAB.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total

                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    'Vacaciones
                    'Si aplica un Periodo  COMPLETO de Vacaciones, se van a calcular los finiquitos fuera del Ejercicio...
                    'se le sumaran las vacaciones de Finqto (PREV SIGUIENTE EJERCICIO ), a las proporcionales, solo cuando
                    'sea en el mismo ejercicio

                    'Si es periodo de vacaciones completo se calculan sus vacaciones Y prima Vacacional Correspondientes ( Completas )
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        Dim DiasVacActuales As Double ' PARA SUMA LAS VACACIONES PREVISTAS DEL SIUIENTE EJERCICIO (391 vs 2009 ) 2008
                        Dim fechaInicio As Date
                        DiasVacActuales = 0

                        Dim DiasVacac As Double
                        Dim ImporteVac As Double
                        Dim Diasproporcion As Double ' DIAS PROPORCIONALES AL INICIO DEL EJERC    23 DIAS
                        Dim ImporteAcumulado As Double

                        ' fnUltimoAniversario gives the anniversary of FechaIngreso that starts
                        ' the count. When the leave date falls before it, the start moves back one
                        ' year so the count begins at the anniversary before leaving.
                        fechaInicio = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        If mFINIQUITO.FechaBaja < fechaInicio Then
                            fechaInicio = DateAdd(DateInterval.Year, -1, fechaInicio)
                        End If

                        ' The +1 makes the count inclusive, so starting and leaving on the same
                        ' day gives 1.
                        DiasTrabajados = DateDiff(DateInterval.Day, fechaInicio, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1


                        ' This is days earned per day worked. PrestacionVacaciones 12 over 146
                        ' days gives 12 / 365 * 146 = 4.8 days. At SueldoDiario 300 that is 1440,
                        ' all taxable and added to PGR1.
                        Diasproporcion = mTRAB.PrestacionVacaciones / 365

                        DiasVacac = DiasVacActuales

                        DiasVacac += Diasproporcion * DiasTrabajados

                        ImporteVac = DiasVacac * mTRAB.SueldoDiario
                        ImporteAcumulado = (ImporteVac + mCONCEPTOS.Item("20A").Total) * (mTRAB.PrestacionPrimaVacacional / 100) ' SACAR PORCENTAJE A 25% (JULIO) O 50% (DICIEMBRE)


                        ' Cap1 is overwritten with the computed day count, which the DVAC and 21
                        ' steps after this block read.
                        .Item("20A").Cap1 = DiasVacac
                        .Item("20A").Total = ImporteVac

                        .Item("PGR1").Total = .Item("PGR1").Total + ImporteVac

                        .Item("20A").Exento = 0

                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                        ' Clearing 21 here lets the check after this block prime it with this
                        ' run's day count, provided 21 has no Cap3.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        'este mTRAB.Antiguedad es el acumulado hásta el dia de hoy - 10 años de antiguedad-
                        Dim CONTADOR_DE_VACACIONES_PROPORCIONALES As Integer
                        ' Years of service are the inclusive days integer-divided by 365, with a
                        ' minimum of 1. For example, 1100 days give 1100 \ 365 = 3, and fewer than
                        ' 365 days give 0, which is raised to 1.
                        CONTADOR_DE_VACACIONES_PROPORCIONALES = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        CONTADOR_DE_VACACIONES_PROPORCIONALES = CONTADOR_DE_VACACIONES_PROPORCIONALES \ 365
                        CONTADOR_DE_VACACIONES_PROPORCIONALES = Decimal.Truncate(CONTADOR_DE_VACACIONES_PROPORCIONALES)
                        CONTADOR_DE_VACACIONES_PROPORCIONALES = IIf(CONTADOR_DE_VACACIONES_PROPORCIONALES <= 0, 1, CONTADOR_DE_VACACIONES_PROPORCIONALES)
                        'Si aplica todas SUS vacaciones VACACIONES Proporcionales



                        Dim DiasVacac As Double = 0
                        ' Only the first returned row is read, and a DBNull VACACIONES_DIF counts
                        ' as 0 days. With Nothing the day count stays 0. An empty table raises on
                        ' Rows(0), and the Catch reports it.
                        Dim MyTABLA As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", CONTADOR_DE_VACACIONES_PROPORCIONALES)
                        Dim drFactores As DataRow


                        If Not (MyTABLA Is Nothing) Then
                            drFactores = MyTABLA.Rows(0)
                            DiasVacac = IIf(Not IsDBNull(drFactores.Item("VACACIONES_DIF")), drFactores.Item("VACACIONES_DIF"), 0)
                        End If

                        .Item("20A").Cap1 = DiasVacac
                        .Item("20A").Total = DiasVacac * mTRAB.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If


                End If
                ' DVAC takes Cap1 on every path, so a captured amount in Cap2 (where Cap1 is zero)
                ' leaves DVAC at 0.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                ' Entry 21 is primed only when its Cap3 and Cap1 are zero and it is not captured.
                ' After priming, 21 reads as captured with 20A's day count.
                If (mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False) Then
                    If (mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False) Then

                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If


            End With

        Catch ex As Exception

            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses between the inherited routines for entry 21. A capture or a nonzero Cap3 selects
    ''' p_21_PRIMA_VACACIONAL_CAPTURADA_, and anything else selects
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_. Because p_20A_VacacionesProporcion can mark 21 as
    ''' captured with its own day count, which path runs depends on that method having run first.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        Try

            With mCONCEPTOS
                Dim mCONTRA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO_N As CLS_PERIODO = mPERIODO
                Dim mCONTRAA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then

                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRAB, mPERIODO_N, mCONTRA, mCONTRAA)
                Else

                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, mPERIODO_N, mCONTRA, mCONTRAA)

                End If

            End With
        Catch ex As Exception

            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills 30 and splits it against a yearly exemption of 30 times the GetSalarioMinimo_ amount,
    ''' less the EX30 already accumulated in the year; the taxable part goes to PGR2. Captured Cap1
    ''' or Cap2 are taken as amounts. Otherwise, any key but F09 prorates PrestacionAguinaldo over
    ''' the days from the year start, or a later hire date, to the leave date, less absences. F09
    ''' reads AGUINALDO_DIF days by whole years of service.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Integer

        Try
            With mCONCEPTOS
                Dim DiasAguinaldo As Integer
                Dim fechaInicioAguinaldo As Date
                Dim fechaBajaAguinaldo As Date

                fechaBajaAguinaldo = mFINIQUITO.FechaBaja

                If .Item("30").Capturado Then

                    If .Item("30").Cap1 <> 0 Then
                        ' Captured values are amounts here: Cap1 is not multiplied by SueldoDiario
                        ' as it is in p_20A_VacacionesProporcion.
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else

                    Dim Diasproporcion As Double
                    Dim ImporteAguinaldo As Double
                    Dim Tabla As DataTable

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' The start is the first day of the leave date's year, built as text and
                        ' converted to Date. Day and month are both 01, so either day-month order
                        ' reads it the same. A hire date later in that year replaces it.
                        fechaInicioAguinaldo = ("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                        If mFINIQUITO.FechaIngreso >= fechaInicioAguinaldo Then fechaInicioAguinaldo = mFINIQUITO.FechaIngreso

                        ' When GetAusentismos returns Nothing, DiasAusent keeps its default of 0.
                        Tabla = mTRABAJADOR.GetAusentismos()
                        Dim drAuses() As DataRow
                        Dim Filter As String
                        Dim DiasAusent As Integer

                        If Not (Tabla Is Nothing) Then
                            ' DataTable.Select reads #...# date literals month first, hence the
                            ' MM/dd/yyyy format. Only absence rows of types F, P, X and S inside
                            ' the span reduce the count, one day per row.
                            Filter = "(fecha_ausentismo>=#" & Format(fechaInicioAguinaldo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            drAuses = Tabla.Select(Filter)
                            DiasAusent = drAuses.Length
                        End If


                        ' A leave date 89 days after the start with 4 such absences gives 89 - 4 +
                        ' 1 = 86 days. A leave date before the start gives 0.
                        DiasAguinaldo = DateDiff(DateInterval.Day, fechaInicioAguinaldo, mFINIQUITO.FechaBaja)
                        DiasAguinaldo = DiasAguinaldo - DiasAusent

                        If mFINIQUITO.FechaBaja >= fechaInicioAguinaldo Then
                            DiasAguinaldo = DiasAguinaldo + 1
                        Else
                            DiasAguinaldo = 0
                        End If


                        Diasproporcion = mTRABAJADOR.PrestacionAguinaldo / 365
                        ImporteAguinaldo = Diasproporcion * DiasAguinaldo * mTRABAJADOR.SueldoDiario

                        ' Cap1 keeps the fractional days. With PrestacionAguinaldo 15 and 86 days
                        ' it is 15 / 365 * 86 ≈ 3.53, and at SueldoDiario 300 the Total is about
                        ' 1060.27.
                        .Item("30").Cap1 = Diasproporcion * DiasAguinaldo
                        .Item("30").Total = ImporteAguinaldo

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        Dim CONTADOR_DE_AGUINALDOS_PROPORCIONALES As Integer
                        ' Whole years of service, minimum 1, are computed as in
                        ' p_20A_VacacionesProporcion and used as the lookup key.
                        CONTADOR_DE_AGUINALDOS_PROPORCIONALES = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        CONTADOR_DE_AGUINALDOS_PROPORCIONALES = CONTADOR_DE_AGUINALDOS_PROPORCIONALES \ 365
                        CONTADOR_DE_AGUINALDOS_PROPORCIONALES = Decimal.Truncate(CONTADOR_DE_AGUINALDOS_PROPORCIONALES)
                        CONTADOR_DE_AGUINALDOS_PROPORCIONALES = IIf(CONTADOR_DE_AGUINALDOS_PROPORCIONALES <= 0, 1, CONTADOR_DE_AGUINALDOS_PROPORCIONALES)

                        Dim DiasAguinaldoDif As Integer = 0
                        Dim MyTABLA As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", CONTADOR_DE_AGUINALDOS_PROPORCIONALES)
                        Dim drFactores As DataRow

                        If Not (MyTABLA Is Nothing) Then
                            drFactores = MyTABLA.Rows(0)
                            ' A DBNull column gives 0 days. The value is held in an Integer, so a
                            ' fractional day count is rounded to a whole number before it is
                            ' priced at SueldoDiario.
                            DiasAguinaldoDif = IIf(Not IsDBNull(drFactores.Item("AGUINALDO_DIF")), drFactores.Item("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = DiasAguinaldoDif
                        .Item("30").Total = DiasAguinaldoDif * mTRABAJADOR.SueldoDiario

                    End If

                End If

                Dim SalarioMinimoMultiplos_d30 As Double

                ' A GetSalarioMinimo_ amount of 200 gives 6000 of room a year. With 1500 already
                ' exempt, 4500 remains, so a 30 of 5000 is 4500 exempt with 500 added to PGR2, and
                ' a 30 of 3000 is fully exempt. The room never drops below zero.
                SalarioMinimoMultiplos_d30 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                SalarioMinimoMultiplos_d30 = SalarioMinimoMultiplos_d30 - mANUALES.Item("EX30").AcumuladoAnual
                SalarioMinimoMultiplos_d30 = IIf(SalarioMinimoMultiplos_d30 < 0, 0, SalarioMinimoMultiplos_d30)
                If .Item("30").Total > SalarioMinimoMultiplos_d30 Then
                    .Item("EX30").Total = SalarioMinimoMultiplos_d30
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = SalarioMinimoMultiplos_d30
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets 32 as a count in Cap1 and an amount in Total without splitting it;
    ''' c_EXENTOS_INDEMNIZACION_ sets its exempt and taxable parts later. For keys other than F05, a
    ''' capture takes Cap1 days at SueldoDiario or a Cap2 or Cap3 amount. Without a capture, the
    ''' first nonzero of AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias
    ''' decides. Key F05 uses that same source order whether captured or not, but prices days at the
    ''' entry's own Cap3.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Integer
        Try

            With mCONCEPTOS.Item("32")

                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then

                    ' Cap1 is priced at SueldoDiario, while Cap2 and Cap3 are amounts taken in
                    ' that order. All three zero gives 0.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then

                    'Aqui y solo aqui si se le manda el cap1 como se le pidió y passse entonces las cifras de indemnizaciòn se calculan abajo. ....

                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' With an amount, Cap1 is derived back to days: 12000 at SueldoDiario 400
                        ' is 30 days. Months count 30 days each, so 3 months at 400 are 90 days
                        ' and 36000. When all four sources are zero, 32 keeps its previous values.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If

                Else

                    ' Under F05, Cap3 acts as the daily rate: 20 IndeminizacionDias with a Cap3 of
                    ' 350 give 7000.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                    End If

                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 32A, where a capture takes Cap1 or Cap2 as the amount. Otherwise it is computed only
    ''' for key F03 or a worker Antiguedad of 15 or more; in any other case its previous Total and
    ''' Cap1 remain. Whatever Total results is added to PGR3, and Exento is set to 0 until
    ''' c_EXENTOS_INDEMNIZACION_ recomputes the split.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Integer

        Try
            With mCONCEPTOS
                Dim Salario_Minimo As Double
                Salario_Minimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                If mCONCEPTOS.Item("32A").Capturado = True Then

                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If

                Else

                    ' Outside F03, this block leaves 32A as it is, and only the Antiguedad test
                    ' below can still set it.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        Dim Ejercicios_post As Double
                        Ejercicios_post = mFINIQUITO.AntiguedadDias
                        Ejercicios_post /= 365
                        ' Years from AntiguedadDias round up when the fraction is 0.49 or more;
                        ' otherwise they keep their fraction. For example, 1000 days are 2.74
                        ' years, which becomes 3, while 730 days stay 2.0.
                        If Ejercicios_post - CDbl(Decimal.Truncate(Ejercicios_post)) >= 0.49 Then
                            Ejercicios_post = Decimal.Truncate(Ejercicios_post) + 1
                        Else
                            Ejercicios_post = mFINIQUITO.AntiguedadDias / 365
                        End If


                        ' Cap1 multiplies those years by the worker's Antiguedad times 365, and
                        ' Total prices Cap1 at SueldoDiario. With 2 years and an Antiguedad of 2,
                        ' Cap1 is 2 * 730 = 1460, which is 438000 at 300.
                        mCONCEPTOS.Item("32A").Cap1 = Ejercicios_post * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                    End If

                    ' This repeats the F03 formula, so a worker meeting both conditions has the
                    ' same values written twice.
                    If mTRABAJADOR.Antiguedad >= 15 Then

                        Dim Ejercicios_post As Double
                        Ejercicios_post = mFINIQUITO.AntiguedadDias
                        Ejercicios_post /= 365
                        If Ejercicios_post - CDbl(Decimal.Truncate(Ejercicios_post)) >= 0.49 Then
                            Ejercicios_post = Decimal.Truncate(Ejercicios_post) + 1
                        Else
                            Ejercicios_post = mFINIQUITO.AntiguedadDias / 365
                        End If


                        mCONCEPTOS.Item("32A").Cap1 = Ejercicios_post * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                    End If

                End If

                .Item("PGR3").Total = .Item("PGR3").Total + .Item("32A").Total

                ' Exento 0 makes 32A wholly taxable until c_EXENTOS_INDEMNIZACION_ replaces its
                ' Exento and Gravado.
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento


            End With

        Catch ex As Exception

            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a capture sets 32B, from Cap1, else Cap2, else 0. Without one, its existing Total is
    ''' kept. The whole amount is taxable and added to PGR2, with Exento 0.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try


            With mCONCEPTOS

                If mCONCEPTOS.Item("32B").Capturado = True Then

                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If

                End If

                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 33 with the daily rate capped at twice gPARAMS02.SalarioMinimoZona. A capture's Cap1
    ''' counts days at that rate, and Cap2 is an amount. Otherwise 33 is computed for key F03 or a
    ''' worker Antiguedad of 15 or more, from mFINIQUITO.Antiguedad rounded to whole years times
    ''' PrimaAntiguedad. Nothing is added to PGR1, PGR2 or PGR3 here; c_EXENTOS_INDEMNIZACION_
    ''' splits 33 later.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Integer
        Try
            Dim Antiguedad As Double
            Dim Salario_Minimo As Double

            ' The cap uses the zone value from gPARAMS02, not the GetSalarioMinimo_ amount used
            ' elsewhere in this class.
            Salario_Minimo = gPARAMS02.SalarioMinimoZona

            If mCONCEPTOS.Item("33").Capturado = True Then

                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' With SalarioMinimoZona 200 the rate cap is 400, so SueldoDiario 500 is
                    ' priced at 400 and 350 stays 350.
                    If mTRABAJADOR.SueldoDiario > (Salario_Minimo * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (Salario_Minimo * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    ' A Cap2 amount is taken as given, without the rate cap.
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If

            Else

                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    Antiguedad = mFINIQUITO.Antiguedad

                    ' Years round up from a fraction of 0.49: 5.49 becomes 6 and 5.48 becomes 5.
                    If Antiguedad - CDbl(Decimal.Truncate(Antiguedad)) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If

                    'SE CAMBIO A NO PAGAR MAS DE 2 S.M. 2012 14/12/2011
                    If mTRABAJADOR.SueldoDiario > (Salario_Minimo * 2) Then
                        ' With the rate capped at 400, PrimaAntiguedad 12 and 6 years, the Total
                        ' is 400 * 12 * 6 = 28800. Cap1 keeps PrimaAntiguedad, not a day count.
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((Salario_Minimo * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad)
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If

                End If

                ' This repeats the F03 block, so when both conditions hold the second write gives
                ' the same values.
                If mTRABAJADOR.Antiguedad >= 15 Then

                    Antiguedad = mFINIQUITO.Antiguedad

                    If Antiguedad - CDbl(Decimal.Truncate(Antiguedad)) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If

                    'SE CAMBIO A NO PAGAR MAS DE 2 S.M. 2012 14/12/2011
                    If mTRABAJADOR.SueldoDiario > (Salario_Minimo * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((Salario_Minimo * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad)
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If


                End If

            End If

        Catch ex As Exception

            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A capture sets 40B from Cap1; otherwise its current Total stands. The whole Total is taxable
    ''' and added to PGR1 either way, with Exento 0.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer


        Try
            With mCONCEPTOS

                Dim mTRAB As CLS_TRABAJADORc
                mTRAB = mTRABAJADOR

                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A capture sets 41A from Cap2 when that is nonzero, else from Cap1. The whole Total is
    ''' taxable and added to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Try
            With mCONCEPTOS

                Dim mTRAB As CLS_TRABAJADORc
                mTRAB = mTRABAJADOR

                If .Item("41A").Capturado = True Then

                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    ' 53E mirrors 41A only on the captured path; otherwise 53E keeps its value.
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento


            End With

        Catch ex As Exception

            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A capture prices 41C at Cap1 days × SueldoDiario and writes the same amount into 40B, fully
    ''' taxable. This method adds only the 41C Total to PGR1, whether or not 41C was captured.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Try
            With mCONCEPTOS

                Dim mTRAB As CLS_TRABAJADORc
                mTRAB = mTRABAJADOR

                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRAB.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento


            End With

        Catch ex As Exception

            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A capture takes the first nonzero of Cap1, Cap2 and Cap3 as a fully exempt amount. Otherwise
    ''' the saved balance 54, when present, replaces Total and Exento, and this period's 42 is added
    ''' to both. EX44 ends equal to 44's exempt amount on both paths.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    ' Every captured amount is exempt, and EX44 is replaced, not added to.
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                Else
                    'si no martca saldo este...
                    If Not mSALDOS.Item("54") Is Nothing Then
                        ' A balance of 3000 and a 42 of 200 give 3200, all exempt. Without balance
                        ' 54, the previous Total and Exento grow by 42.
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Works like p_44_LiquidacionFondoAhorroTrabajador but uses balance 54A. The captured path
    ''' replaces EX44, while the uncaptured path adds to it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer

        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    'si no martca saldo este...
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total = .Total + mCONCEPTOS.Item("42").Total

                    .Exento = .Exento + mCONCEPTOS.Item("42").Total

                    ' EX44 holds both amounts only if p_44_LiquidacionFondoAhorroTrabajador set it
                    ' first: 3200 there plus 3200 here give 6400.
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes 45 over DiasLaborales: DNOM when nonzero, else DVIG, plus SEPD and DPEND. The
    ''' amount is Cap1 when captured, or else SueldoDiario times days times a percentage chosen by
    ''' worker type. The monthly limit is gPARAMS02.SalarioMinimoZona per day. When the amount is
    ''' nonzero and Cap2 is zero, the part the month still allows goes to EX49 and EXEN, and the
    ''' rest goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Try
            Dim Faltas As Double
            Faltas = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
            Faltas += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

            With mCONCEPTOS

                Dim DiasLaborales As Integer
                Dim PorcentajeVales As Double
                Dim TopeMesVales As Double
                Dim MontoDespensaDiario As Double



                ' DNOM wins whenever it is nonzero, and with both zero the days stay 0. Assigning
                ' the Double totals to an Integer rounds to the nearest whole number, with ties to
                ' even.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    DiasLaborales = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    DiasLaborales = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    DiasLaborales = .Item("DNOM").Total
                End If
                DiasLaborales = DiasLaborales + .Item("SEPD").Total + .Item("DPEND").Total


                PorcentajeVales = gPARAMS02.SalarioMinimoZona

                TopeMesVales = PorcentajeVales * 30
                ' With SalarioMinimoZona 200 and 15 days, the limit is 200 * 30 / 30 * 15 = 3000.
                TopeMesVales = TopeMesVales / 30 * DiasLaborales

                Dim tope_mes_vales_a_pagar As Double = 0

                ' Resetting 45 means a zero amount leaves it at 0 and skips the split below.
                .Item("45").Total = 0
                If .Item("45").Capturado = True Then
                    MontoDespensaDiario = .Item("45").Cap1
                Else
                    ' Worker types whose trimmed text starts with S use ValesDespensaSp, and all
                    ' others use ValesDespensaCp. SueldoDiario 300, 15 days and 0.1 give 450.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        PorcentajeVales = gPARAMS02.ValesDespensaSp
                    Else
                        PorcentajeVales = gPARAMS02.ValesDespensaCp

                    End If
                    MontoDespensaDiario = mTRABAJADOR.SueldoDiario * DiasLaborales * PorcentajeVales
                End If
                .Item("45").Total = MontoDespensaDiario
                ' A nonzero Cap2 skips the split, leaving 45's Exento and Gravado, EX49, EXEN and
                ' PGR1 untouched.
                If MontoDespensaDiario <> 0 And .Item("45").Cap2 = 0 Then
                    If TopeMesVales > 0 Then
                        If MontoDespensaDiario + mANUALES.Item("45").AcumuladoMensual > TopeMesVales Then
                            MontoDespensaDiario = TopeMesVales
                        End If
                    End If

                    ' Fractions above one half round up, and exactly one half rounds down: 10.5
                    ' stays 10 and 10.51 becomes 11.
                    If MontoDespensaDiario - CDbl(Decimal.Truncate(MontoDespensaDiario)) > 0.5 Then
                        MontoDespensaDiario = Decimal.Truncate(MontoDespensaDiario) + 1
                    Else
                        MontoDespensaDiario = Decimal.Truncate(MontoDespensaDiario)
                    End If

                    ' If this amount plus the month-to-date stays within the limit, all of it is
                    ' exempt. Otherwise the exempt part is what remains of the limit. For example, a limit
                    ' of 1500 with 1000 already paid and 450 now gives 450 exempt.
                    tope_mes_vales_a_pagar = IIf((.Item("45").Total + mANUALES.Item("45").AcumuladoMensual) <= TopeMesVales, .Item("45").Total, IIf(TopeMesVales > mANUALES.Item("45").AcumuladoMensual, TopeMesVales - mANUALES.Item("45").AcumuladoMensual, 0))

                    ' The exempt amount goes to EX49, not to an entry named after 45, and is added
                    ' to EXEN here. The remainder of 45's Total goes to PGR1.
                    .Item("EX49").Total = tope_mes_vales_a_pagar
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX49").Total
                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("45").Total - .Item("EX49").Total)
                    .Item("45").Exento = tope_mes_vales_a_pagar
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets 45A and sets it only when captured. A nonzero Cap2 is taken as the amount as given.
    ''' Otherwise, for company 003 only, Cap1 is prorated over this period's days and capped at 30
    ''' times the GetSalarioMinimo_ amount, rounded to whole. Any other company with Cap2 zero, or
    ''' no capture, leaves 0. LoadKardexBasico is called on the worker first, and the result is
    ''' fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer

        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

                Dim mCONTRAS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mCONTRAA As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODO_N As CLS_PERIODO = mPERIODO

                Dim Dias_Laborados_total As Double
                Dim Dias_Del_Mes As Double
                Dim Dias_Laborados_Anual As Double
                Dim salario_minimo_mes_real As Double

                Dim salario_minimo_mes As Double

                .Item("45A").Total = 0
                mTRAB.LoadKardexBasico()

                Dias_Del_Mes = Date.DaysInMonth(Year(mPERIODO_N.FechaInicial), Month(mPERIODO_N.FechaInicial))
                ' The period's days are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO; for example, 10
                ' + 2 + 0 + 0 - 1 + 0 = 11.
                Dias_Laborados_total = mCONTRAS.Item("DVIG").Total + mCONTRAS.Item("DVAC").Total + mCONTRAS.Item("SEPD").Total + mCONTRAS.Item("DPEND").Total
                Dias_Laborados_total -= mCONTRAS.Item("DAUS").Total
                Dias_Laborados_total += mCONTRAS.Item("DIASO").Total

                Dim f_Dias_Laborados_Anual As Double

                f_Dias_Laborados_Anual = mCONTRAA.Item("DVIG").AcumuladoMensual + mCONTRAA.Item("DVAC").AcumuladoMensual + mCONTRAA.Item("SEPD").AcumuladoMensual + mCONTRAA.Item("DPEND").AcumuladoMensual
                f_Dias_Laborados_Anual -= mCONTRAA.Item("DAUS").AcumuladoMensual
                f_Dias_Laborados_Anual += mCONTRAA.Item("DIASO").AcumuladoMensual

                Dias_Laborados_Anual = Dias_Laborados_total + f_Dias_Laborados_Anual

                ' A GetSalarioMinimo_ amount of 200 gives a monthly cap of 6000.
                salario_minimo_mes_real = GetSalarioMinimo_(mTRAB, mPERIODO_N)

                'TOPE SAL MINIMO X MES
                'Estable o  Provisional
                salario_minimo_mes = (salario_minimo_mes_real * 30)


                ' Math.Round sends halves to even: 6000.5 gives 6000 and 6001.5 gives 6002.
                salario_minimo_mes = Round(salario_minimo_mes, 0)

                If .Item("45A").Capturado = True Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        If mTRAB.ClaveCompania.Trim = "003" Then
                            If mTRAB.CategoriaFactor.Trim = "C" Then
                                ' Category C divides Cap1 by a fixed 30, and others divide it by
                                ' the calendar days of the period's starting month. Cap1 3000 over
                                ' 11 days gives 1100 under category C, or about 1064.52 in a
                                ' 31-day month.
                                .Item("45A").Total = (.Item("45A").Cap1 / 30 * (Dias_Laborados_total))
                            Else
                                .Item("45A").Total = (.Item("45A").Cap1 / Dias_Del_Mes * Dias_Laborados_total)
                            End If
                        End If
                        ' The monthly cap applies only on this Cap1 path; a Cap2 amount is kept
                        ' even above it.
                        If .Item("45A").Total > salario_minimo_mes Then
                            .Item("45A").Total = salario_minimo_mes
                        End If
                    End If
                Else

                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A capture takes the first nonzero of Cap1, Cap2 and Cap3. Otherwise the saved balance 64,
    ''' when present, becomes 49Y's Total. No exempt or taxable split is made and no accumulator is
    ''' updated here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        Try
            With mCONCEPTOS.Item("49Y")
                Dim mCONTRA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado = True Then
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
                    'si no martca saldo este...
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only a capture sets 49Z, from the first nonzero of Cap1, Cap2 and Cap3, or 0. Otherwise its
    ''' Total is left as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer

        Try
            With mCONCEPTOS.Item("49Z")
                Dim mCONTRA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Taxes the settlement on a month-to-date basis. It finds the tax on PGR1 plus the PGR1
    ''' already accumulated in the month and subtracts the IMP1 already charged, then treats the
    ''' subsidy the same way. A positive net goes to 51. A negative net, scaled by the period's
    ''' days, goes to 51A. Captured PGR1, IMP1, CRED, 51 or 51A override the matching step.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer


        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            Dim mANUAS As CLS_COLLECTION_CONCEPTOS = mANUALES


            Dim mCOLA As CLS_TABLAS_IMPUESTOS
            Dim mFLA As CLS_TABLAS_IMPUESTOS
            Dim mSUBSIDIO As CLS_TABLAS_IMPUESTOS

            Dim mPORCENTAJE As Double
            Dim mOPERANDO As Double
            Dim mEXCEDENTE As Double
            Dim mLIMITE_INF As Double
            Dim mCUOTA_FIJA As Double
            Dim mCUOTA_SUBSIDIO As Double
            Dim mISPT As Double
            Dim DiasRestantes As Integer

            Dim mBASE As Double

            Dim diasp As Double

            With mCONCEPTOS2

                DiasRestantes = mPERIODO2.SecuenciasMes - mPERIODO2.SecuenciaActual + 1

                ' diasp is DVIG + DVAC + SEPD + DPEND and serves only to scale a negative net.
                diasp = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                If DiasRestantes <= 0 Then DiasRestantes = 1



                'obtiene base
                If .Item("PGR1").Capturado = True Then
                    ' A captured PGR1 replaces both the entry's Total and the base, with no
                    ' monthly accumulation added.
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mBASE = .Item("PGR1").Total
                Else
                    ' Otherwise the base is this settlement's PGR1 plus the PGR1 accumulated in
                    ' the month: 4000 + 6000 = 10000.
                    mBASE = .Item("PGR1").Total + mANUAS.Item("PGR1").AcumuladoMensual
                End If

                'obtiene tablas isr y articulo 114
                mCOLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBASE)
                mFLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBASE)
                mSUBSIDIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBASE)

                'Inicia Calculo ISPT

                If .Item("IMP1").Capturado = True Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else
                    ' The table row found for the base supplies LimiteInferior, CuotaFija and
                    ' Excedente as a percentage. For a base of 10000, a limit of 8000, Excedente
                    ' 20 and CuotaFija 600, the tax is 2000 * 0.2 + 600 = 1000. With 700 already
                    ' charged this month, IMP1 is 300.
                    mLIMITE_INF = mCOLA.LimiteInferior
                    mCUOTA_FIJA = mCOLA.CuotaFija
                    mPORCENTAJE = (mCOLA.Excedente) / 100
                    mEXCEDENTE = mBASE - mLIMITE_INF
                    mOPERANDO = mEXCEDENTE * mPORCENTAJE
                    mISPT = mOPERANDO + mCUOTA_FIJA
                    .Item("IMP1").Total = mISPT - mANUAS.Item("IMP1").AcumuladoMensual
                End If

                If .Item("CRED").Capturado = True Then
                    .Item("CRED").Total = (.Item("CRED").Cap1)
                Else
                    ' The subsidy is the CuotaFija of the row for the same base, less the CRED
                    ' already accumulated in the month.
                    mCUOTA_SUBSIDIO = mSUBSIDIO.CuotaFija
                    .Item("CRED").Total = mCUOTA_SUBSIDIO - mANUAS.Item("CRED").AcumuladoMensual

                End If

                '' Le resta el subsidio

                Dim mAJUSTE As Double
                mAJUSTE = .Item("IMP1").Total - .Item("CRED").Total

                ' IMP1 300 and CRED 400 give -100. With diasp 15, 51A is -100 / 30 * 15 = -50,
                ' kept negative, and 51 is 0.
                If mAJUSTE > 0 Then
                    .Item("51").Total = mAJUSTE
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    mAJUSTE = (mAJUSTE / 30) * diasp 'se agrega 07/02/11 y se le quita el LORMEVIO oficial 
                    .Item("51A").Total = mAJUSTE
                End If

                ' Captures apply after the calculation, and 51A is checked last. Capturing both
                ' therefore leaves 51 at 0 and 51A at its Cap1.
                If .Item("51").Capturado = True Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado = True Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If

            End With


        Catch ex As Exception

            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies 45's Total into 53 unless 53 is captured, turning a negative 45 into 0. This needs
    ''' p_45_ValesDespensa_FIN to have run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A capture takes the first nonzero of Cap1, Cap2 and Cap3. Otherwise, when balance 54 exists,
    ''' 54B is balances 54 and 54A plus twice this period's 42, less the 54B accumulated in the
    ''' year: 5000 + 5000 + 2 * 200 - 1000 = 9400. Without balance 54 the Total stays as it was.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        Try
            Dim mANUAL As Double
            With mCONCEPTOS.Item("54B")
                mANUAL = mANUALES.Item("54B").AcumuladoAnual

                Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If .Capturado = True Then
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
                    'si no martca saldo este...
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = (mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCON.Item("42").Total * 2)) - mANUAL
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Resets 58, then takes Cap1 when captured. Uncaptured, it computes only when DVIG is nonzero.
    ''' A category S worker outside companies 001, 002, 003, 004, 006, 009 and 012 gets the flat
    ''' gPARAMS02.CuotaSindicalMonto when that is nonzero. Company 005 outside branch 005 also gets
    ''' the flat amount, whatever its category. Other category S workers get 3% of SueldoDiario per
    ''' DNOM day in company 003, or twice the flat amount less the month's 58A in company 009.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            Dim Salario_Minimo As Double

            With mCONCEPTOS

                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONTRA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODO_N As CLS_PERIODO = mPERIODO
                Dim mCONTRAA As CLS_COLLECTION_CONCEPTOS = mANUALES

                Salario_Minimo = gPARAMS02.SalarioMinimoZona
                ' The reset leaves 0 for any worker no branch below sets.
                .Item("58").Total = 0
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If .Item("DVIG").Total <> 0 Then
                        'validar con cada una de nom del 02 al 11...
                        If (mTRAB.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRAB.ClaveCompania.Trim <> "001" And mTRAB.ClaveCompania.Trim <> "002" And mTRAB.ClaveCompania.Trim <> "003" And mTRAB.ClaveCompania.Trim <> "004" And mTRAB.ClaveCompania.Trim <> "006" And mTRAB.ClaveCompania.Trim <> "012" And mTRAB.ClaveCompania.Trim <> "009")) Or (mTRAB.ClaveCompania.Trim = "005" And mTRAB.ClaveSucursal.Trim <> "005") Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf mTRAB.CategoriaFactor.Trim = "S" Then
                            If mTRAB.ClaveCompania.Trim = "003" Then
                                ' SueldoDiario 300 over 15 DNOM days gives 300 * 0.03 * 15 = 135.
                                .Item("58").Total = mTRAB.SueldoDiario * 0.03 * .Item("DNOM").Total
                            End If
                            If mTRAB.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                                ' A flat amount of 100, with 30 already accumulated in 58A this
                                ' month, gives 170.
                                .Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mCONTRAA.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Applies only to companies 009 and 012, category S, with at least one DNOM day. Uncaptured,
    ''' it tops the month's 58A up to 69: 40 accumulated gives 29. At or above 69 the Total is left
    ''' as it was rather than set to 0.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer

        Try

            With mCONCEPTOS

                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONTRA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODO_N As CLS_PERIODO = mPERIODO
                Dim mCONTRAA As CLS_COLLECTION_CONCEPTOS = mANUALES

                If mTRAB.ClaveCompania.Trim = "009" Or mTRAB.ClaveCompania.Trim = "012" Then
                    If mTRAB.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado = True Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If mCONTRAA.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mCONTRAA.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same rule as d_58A_SEGURO_VIDA_CROC_FIN_ with a monthly total of 5 for 58B: 2
    ''' accumulated gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer


        Try
            With mCONCEPTOS

                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONTRA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODO_N As CLS_PERIODO = mPERIODO
                Dim mCONTRAA As CLS_COLLECTION_CONCEPTOS = mANUALES

                If mTRAB.ClaveCompania.Trim = "009" Or mTRAB.ClaveCompania.Trim = "012" Then
                    If mTRAB.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado = True Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If mCONTRAA.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mCONTRAA.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets 66 only while 56 has a nonzero Total, and otherwise to 0. A capture takes the first
    ''' nonzero of Cap1, Cap2 and Cap3. Uncaptured, it tops the bimonthly 66 up to
    ''' gPARAMS02.PolizaSeguroInfonavit: a policy of 150 with 100 accumulated gives 50, and an
    ''' accumulation of 150 or more gives 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONTRA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODO_N As CLS_PERIODO = mPERIODO
                Dim mCONTRAA As CLS_COLLECTION_CONCEPTOS = mANUALES

                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado = True Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' With all three captures zero this assigns Cap1, which is itself
                            ' zero.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        If mCONTRAA.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mCONTRAA.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If

                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a capture sets 99, from Cap1; otherwise its Total is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            With mCONCEPTOS

                Dim mTRAB As CLS_TRABAJADORc
                mTRAB = mTRABAJADOR
                Dim mPERIOD As CLS_PERIODO
                mPERIOD = mPERIODO

                If .Item("99").Capturado = True Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTABLA As DataTable
            Dim Filter As String
            Dim mFECHA_INI As Date
            Dim mFECHA_FIN As Date

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            Dim drAuses() As DataRow
            Dim mDAUS As Integer
            Dim ACTIVOS As Integer
            Dim mError As Integer

            mDAUS = 0
            mError = 0 'Sin Error
            ACTIVOS = 0


            With mCONCEPTOS2
                If .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    ' TipoCorteIncapacidades A selects the period's cutoff dates; any other value
                    ' selects the period's own start and end.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFECHA_INI = mPERIODO2.FechaCorteInicial
                        mFECHA_FIN = mPERIODO2.FechaCorteFinal
                    Else
                        mFECHA_INI = mPERIODO2.FechaInicial
                        mFECHA_FIN = mPERIODO2.FechaFinal
                    End If

                    ' A last movement inside the window moves the start to it. A window of days 1
                    ' to 15 with a movement on day 6 counts days 6 to 15.
                    If (mTRAB.FechaUltimoMov >= mFECHA_INI) And (mTRAB.FechaUltimoMov <= mFECHA_FIN) Then
                        mFECHA_INI = mTRAB.FechaUltimoMov
                    End If

                    ' When GetAusentismos returns Nothing, DINCAP becomes 0.
                    myTABLA = mTRAB.GetAusentismos()
                    If Not (myTABLA Is Nothing) Then
                        ' DataTable.Select reads #...# literals month first, hence MM/dd/yyyy.
                        ' Each matching row counts as one day.
                        Filter = "(fecha_ausentismo>=#" & Format(mFECHA_INI, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFECHA_FIN, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        drAuses = myTABLA.Select(Filter)
                        mDAUS = drAuses.Length
                    End If

                    .Item("DINCAP").Total = mDAUS
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A capture sets DIASF from Cap1. Otherwise it counts only when gPARAMS02.PagoVigencia is NO,
    ''' selecting the rows of the shared gdtFALTAS table whose cve146 equals the worker's trimmed
    ''' Clave. The count is stored in both Cap1 and Total, limited to 6 for ClaveTipoNomina 1.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try


            Dim Filter As String
            Dim mFECHA_INI As Date
            Dim mFECHA_FIN As Date
            Dim mDAUS As Integer = 0
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            Dim drAuses() As DataRow

            With mCONCEPTOS2

                If .Item("DIASF").Capturado = True Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    ' With any other PagoVigencia value, DIASF keeps whatever it held.
                    If gPARAMS02.PagoVigencia = "NO" Then


                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFECHA_INI = mPERIODO2.FechaCorteInicial
                            mFECHA_FIN = mPERIODO2.FechaCorteFinal
                        Else
                            mFECHA_INI = mPERIODO2.FechaInicial
                            mFECHA_FIN = mPERIODO2.FechaFinal
                        End If

                        If (mTRAB.FechaUltimoMov >= mFECHA_INI) And (mTRAB.FechaUltimoMov <= mFECHA_FIN) Then
                            mFECHA_INI = mTRAB.FechaUltimoMov
                        End If

                        Filter = "(cve146='" & mTRAB.Clave.Trim & "')"
                        drAuses = gdtFALTAS.Select(Filter)

                        mDAUS = drAuses.Length

                        ' Eight matching rows store 6 for ClaveTipoNomina 1, but all 8 for any
                        ' other.
                        If mTRAB.ClaveTipoNomina.Trim = "1" And mDAUS > 6 Then
                            mDAUS = 6
                        End If


                        .Item("DIASF").Cap1 = mDAUS
                        .Item("DIASF").Total = mDAUS

                    End If
                End If

            End With

        Catch ex As Exception

            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A nonzero or captured Cap1 sets DVIG directly. Otherwise DVIG is DiasTrabajados less DVAC,
    ''' so DVAC must already be set. One exception applies with gPARAMS02.PagoConfianza set, a
    ''' worker type other than SA and an IsMesFin period: a period of 15 or more days caps worked
    ''' days at 15 when DiasTrabajados exceeds 15.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Try
            Dim Faltas As Integer = 0
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIOD As CLS_PERIODO = mPERIODO
            With mCONCEPTOS

                ' A nonzero Cap1 counts as captured even when Capturado is False.
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza = True Then
                        If mTRAB.TipoTrabajador.Trim <> "SA" And mPERIOD.IsMesFin Then

                            ' For example, 17 days worked and 3 of DVAC give 15 - 3 = 12, and 10
                            ' days worked give 10 - 3 = 7.
                            If mPERIOD.Dias >= 15 And mTRAB.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
                            End If

                        Else
                            .Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If
                ' Negative results, such as DVAC exceeding the days worked, become 0.
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception

            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cutoff dates into
    ''' DAUS and subtracts them from DVIG, floored at 0. Since it subtracts from the current DVIG,
    ''' it must run after DVIG is set and only once. For example, 12 DVIG days with 3 absences leave
    ''' 9, and a second run would leave 6.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Try
            Dim myTABLA As DataTable
            Dim Filter As String
            Dim mDAUS As Integer
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO

            Dim drAuses() As DataRow

            myTABLA = mTRAB.GetAusentismos()
            ' Without an absence table, mDAUS keeps its default of 0 and DVIG is unchanged.
            If Not (myTABLA Is Nothing) Then
                Filter = "(fecha_ausentismo>=#" & Format(mPERIODO2.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO2.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                drAuses = myTABLA.Select(Filter)
                mDAUS = drAuses.Length
            End If

            With mCONCEPTOS2

                .Item("DAUS").Total = 0

                .Item("DAUS").Total = mDAUS
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0


            End With

        Catch ex As Exception

            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Rounds net pay to whole units and books the difference as REDO inside DEDU, so PERC - DEDU
    ''' still equals TOTA. A net of 1234.56 becomes 1235 with REDO -0.44, so DEDU drops by 0.44. A
    ''' net of 1234.40 becomes 1234 with REDO 0.40. Math.Round sends exact halves to even, so
    ''' 1234.50 becomes 1234 with REDO 0.50.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            Dim TOTAL As Double
            Dim DEci As Double
            With mCONCEPTOS

                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                DEci = Math.Round(.Item("TOTA").Total, 0)
                TOTAL = .Item("TOTA").Total - DEci
                TOTAL = Math.Round(TOTAL, 2)
                .Item("REDO").Total = TOTAL
                .Item("TOTA").Total = DEci
                .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total

                Return 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Shares one exemption limit across 32, 32A and 33, filled in that order. The results are
    ''' written to EX32, EX32A and EX33 and to each entry's Exento and Gravado, replacing the split
    ''' p_32A_INDEMNIZACION_20_DIAS_AÑO_ set. The limit is gPARAMS02.SalarioMinimoDf times 90 times
    ''' the worker's Antiguedad rounded to whole years. With no positive total, all three exempt
    ''' parts are 0.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Sueldo Limite Supuesto
            Dim Care_Indem As Double
            Dim Care_Indem_Extra As Double
            Dim prim_Anti As Double
            Dim Anti As Integer
            Dim Tope As Double
            Dim DfSM As Double
            Dim Total_indem As Double
            ' Math.Round sends halves to even before the Integer assignment, so 2.5 years count as
            ' 2 and 3.5 as 4.
            Anti = Math.Round(mTRABAJADOR.Antiguedad, 0)

            DfSM = gPARAMS02.SalarioMinimoDf
            ' SalarioMinimoDf 200 and 5 years give a limit of 200 * 90 * 5 = 90000.
            Tope = (DfSM * 90 * Anti)


            'Obtiene la Suma de los Conceptos 32 ,32A Y 33    
            Total_indem = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total

            Care_Indem = mCONCEPTOS.Item("32").Total    'Carencias
            Care_Indem_Extra = mCONCEPTOS.Item("32A").Total
            prim_Anti = mCONCEPTOS.Item("33").Total    'Prima de Antigüedad

            Dim EXEN_32 As Double
            Dim EXEN_32A As Double
            Dim EXEN_33 As Double

            EXEN_32 = 0
            EXEN_32A = 0
            EXEN_33 = 0

            ' Within the limit each entry is exempt in full. Take amounts of 60000, 40000 and
            ' 10000, totalling 110000: 32 takes 60000, 32A takes the remaining 30000 and 33 gets
            ' nothing. Had 32 been 95000, it would take all 90000 and leave 0 for the others.
            If Total_indem > 0 Then

                If Total_indem <= Tope Then
                    EXEN_32 = Care_Indem
                    EXEN_32A = Care_Indem_Extra
                    EXEN_33 = prim_Anti
                Else

                    If Care_Indem >= Tope Then
                        EXEN_32 = Tope
                    Else
                        EXEN_32 = Care_Indem
                        If Care_Indem_Extra >= (Tope - EXEN_32) Then
                            EXEN_32A = Tope - EXEN_32
                        Else
                            EXEN_32A = Care_Indem_Extra

                            If prim_Anti >= (Tope - EXEN_32 - EXEN_32A) Then
                                EXEN_33 = Tope - EXEN_32 - EXEN_32A
                            Else
                                EXEN_33 = prim_Anti
                            End If

                        End If
                    End If

                End If
            Else
                EXEN_32 = 0
                EXEN_32A = 0
                EXEN_33 = 0
            End If
            ' Gravado is Total less the exempt part, so a 32A of 40000 with 30000 exempt leaves
            ' 10000 taxable.
            mCONCEPTOS.Item("EX32").Total = EXEN_32
            mCONCEPTOS.Item("EX32A").Total = EXEN_32A
            mCONCEPTOS.Item("EX33").Total = EXEN_33

            mCONCEPTOS.Item("32").Exento = EXEN_32
            mCONCEPTOS.Item("32A").Exento = EXEN_32A
            mCONCEPTOS.Item("33").Exento = EXEN_33

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception

            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Runs the whole settlement for one worker against mCONCEPTOS in a fixed order. First come day
    ''' counts, then earnings that build PGR1, PGR2, PGR3 and EXEN. Next come fnAplicaPercepciones,
    ''' the c_ total routines, fnAplicaSaldoSyDeducciones with LiqPrestamos and the tax, then the
    ''' remaining deductions, provisions and final PERC and DEDU totals. This file's methods catch
    ''' their own errors, so the sequence continues past them. An exception escaping any other call
    ''' stops the remaining steps and is shown by this method's Catch.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            'Verificar Indemnizacion si va anual 
            With Me

                ' Day counts go first because later amounts read counts such as DVIG, DVAC, DNOM,
                ' DAUS and SEPD.
                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Las Faltas rto Incap en el mesq Consultado
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_SEPD_SeptimoDia runs only for SEMANAL period categories whose TipoNomina is
                ' not 6.
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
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
                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Se agrego 12/10/2020 
                .p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Se agrego 12/10/2020 
                .p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Se agrego 12/10/2020 
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Se agrego 12/10/2020 
                .p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Se agrego 12/10/2020 
                .p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Se agrega 10/11/2020
                .p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Se agrega 10/11/2020
                .p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Se agrega 01/02/2022
                .p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This must stay ahead of p_21_PRIMA_VACACIONAL_FIN_, because it writes the Cap1
                ' and Capturado of entry 21 that choose the branch there.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Se agrego 12/10/2020 
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Se agrego 12/10/2020 
                .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Se agrego 12/10/2020 
                .p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'PARA DESCONTAR EN EXCESO VACACIONES Y FALTAS
                ' Se agrego 12/10/2020 
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Se agrego 12/10/2020 
                .p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Se agrego 12/10/2020 
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' This must follow 32, 32A and 33, because it reads their Totals and replaces
                ' their exempt and taxable parts.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Se agrega 09/03/2021 No Mostrar en Finiquitos 
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Se agrego 12/10/2020 
                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Se agrega 06/10/2020
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                'Se movio de lugar al procesar 10 y 11, 18 y 19 estan en el mismo FA 63,64,65 ya van independientes
                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Se Agrega  20/10/2016
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' ISPTProyectaPeriodo 1 and 3 both run d_51_ISPT_ProyectaSUBSMen_FIN, and 2 runs
                ' d_51_ISPT_Proyecta; any other value calls neither. This comes after the earning
                ' routines because PGR1 is its base.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' This copies 45, so p_45_ValesDespensa_FIN must have run earlier in the sequence.
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' d_56_CreditoInfonavit and d_66_SEGURO_VIVIENDA_FIN_ run only with a positive
                ' DVIG. d_66_SEGURO_VIVIENDA_FIN_ also reads 56's Total, so it must stay after
                ' d_56_CreditoInfonavit.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If

                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Provision IMSS GASTO proinfonavit, aguinaldo,vacaciones,sar
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
