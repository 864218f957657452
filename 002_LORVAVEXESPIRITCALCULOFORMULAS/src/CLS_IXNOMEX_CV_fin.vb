' Computes every concept of a settlement payroll for one worker by reading and writing entries of
' a keyed concept collection (Total, Exento, Gravado, Cap1 to Cap3, Capturado). The inputs are the
' worker, the period and the settlement record, plus the global parameters in gPARAMS02 and global
' tables. ProcesarCalculoFiniquito drives a fixed sequence: day counters, then perceptions, then
' exempt and taxable totals, tax and deductions, provisions and final sums. The collection is the
' shared state: many perception methods add their taxable share to PGR1 and write exempt mirrors
' such as EX10, and later steps read what earlier ones wrote, so reordering calls changes results.
' Each calculation method traps its own exceptions and shows a message box, so a failing step
' leaves its concepts partly set and the sequence carries on.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS


Partial Public Class CLS_IXNOMEX_CV_fin
    Inherits CLS_IXNOMEX_CV

    Dim OPERACION As String
    
    ''' <summary>
    ''' Prices four overtime concepts. Concept 10 is hours at twice the hourly rate, 11 is hours at
    ''' three times the rate, and 17 and 18 are days at twice the daily wage. It splits 10, 17 and
    ''' 18 into exempt and taxable parts under one shared cap, which they consume in the order 10,
    ''' 17, 18. Each later concept only gets the exempt room left by EX10 and EX17, so these blocks
    ''' must keep this order. Taxable parts are added to PGR1.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR2 As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPERIODO2 = mPERIODO

                ' Cleared first so a rerun does not stack on old values. When 10 is not captured,
                ' its Total and EX10 stay 0, which leaves the whole cap free for 17 and 18.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' Doubles the exempt cap when nine or more hours are captured in 10: Cap1 = 6
                ' gives 1 and Cap1 = 12 gives 2. The same factor also sizes the caps of 17 and 18.
                Dim FactorHrs10 As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Cap1 holds hours, priced at the daily wage over an eight-hour day, times
                    ' two. With SueldoDiario 400 and Cap1 6 this is (400/8)*2*6 = 600. When Cap1
                    ' and Cap2 are both non-zero, neither branch fires and Total stays 0.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = ((mTRABAJADOR2.SueldoDiario / 8) * 2) * .Item("10").Cap1
                    End If

                    ' Cap2 is an amount captured directly, and it is used only when no hours are
                    ' given.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' AQUI CAMBIA EL EXENTO DOBLE
                    Dim EXCEDENTE_DOBLE As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap is five days of the chosen base times the hour factor; Exento_UMA
                    ' picks UMA or the minimum wage as the base. A base of 100 gives 500 with
                    ' factor 1 and 1000 with factor 2.
                    Dim Exceso_Exento_Doble As Double = EXCEDENTE_DOBLE * 5 * FactorHrs10

                    ' Workers earning at most the minimum wage get the whole amount exempt and add
                    ' nothing to PGR1.
                    If mTRABAJADOR2.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half the amount is exempt, up to the cap. Total 600 with cap 500: the
                        ' half (300) fits, so EX10 = 300 and PGR1 gains 300. Total 1200 with cap
                        ' 500: the half (600) does not fit, so EX10 = 500 and PGR1 gains 700.
                        If .Item("10").Total / 2 <= Exceso_Exento_Doble Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' The exempt part is pinned to the cap, and everything above it
                            ' becomes taxable.
                            .Item("EX10").Total = Exceso_Exento_Doble
                            .Item("PGR1").Total += .Item("10").Total - Exceso_Exento_Doble
                            .Item("10").Exento = Exceso_Exento_Doble
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                ' Triple hours are fully taxable and use only Cap1. With SueldoDiario 400 and 2
                ' hours, (400/8)*3*2 = 300, all of it added to PGR1.
                If .Item("11").Capturado Then
                    .Item("11").Total = ((mTRABAJADOR2.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If

                ' Concept 17 is priced per day at twice the daily wage, so 1 day at 400 gives 800.
                ' Cap2 again stands for a direct amount.
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = (mTRABAJADOR2.SueldoDiario * 2) * .Item("17").Cap1
                    End If

                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' AQUI CAMBIA EL EXENTO DOBLE
                    Dim EXCEDENTE_DOBLE As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Exceso_Exento_Doble As Double = EXCEDENTE_DOBLE * 5 * FactorHrs10


                    If mTRABAJADOR2.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exempt room for 17 is whatever EX10 left. With cap 500, EX10 300 and
                        ' Total 800, the check is 400 + 300 = 700 > 500. So EX17 = 200, and the
                        ' other 600 is taxable and goes to PGR1.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= Exceso_Exento_Doble Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The remainder of the cap after EX10 becomes the exempt part; Exento
                            ' and EX17 carry the same value.
                            .Item("EX17").Total = Exceso_Exento_Doble - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = Exceso_Exento_Doble - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If

                End If

                ' Concept 18 follows the same pricing as 17: Cap1 days at twice the daily wage, or
                ' a Cap2 amount.
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (mTRABAJADOR2.SueldoDiario * 2) * .Item("18").Cap1
                    End If

                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    ' The base and cap are computed as for 10 and 17, with 18's own Exento_UMA
                    ' flag picking the base.
                    Dim EXCEDENTE_DOBLE As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Exceso_Exento_Doble As Double = EXCEDENTE_DOBLE * 5 * FactorHrs10


                    If mTRABAJADOR2.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The room left after both EX10 and EX17 is used here. With cap 1000, EX10
                        ' 500 and EX17 300, an 18 Total of 800 gives 400 + 800 = 1200 > 1000. So
                        ' EX18 = 1000 - 500 - 300 = 200 and the taxable part is 600.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= Exceso_Exento_Doble Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = Exceso_Exento_Doble - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = Exceso_Exento_Doble - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' The message names the step that failed; concepts keep whatever values were set
            ' before the exception.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium in 19 as Sundays times daily wage times
    ''' gPARAMS02.PrimaDominical. Up to one base day (UMA or minimum wage) per Sunday is exempt, and
    ''' the rest is added to PGR1. Cap2 Sundays are always paid; Cap1 Sundays are paid only after
    ''' the exclusion checks pass.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR2 = mTRABAJADOR
            Dim mPERIODO2 = mPERIODO
            With mCONCEPTOS

                ' The block runs when either count is non-zero or the concept is flagged as
                ' captured. With all three unset, Total, EX19 and PGR1 are left alone.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                    If .Item("19").Cap2 <> 0 Then
                        ' Example: Cap2 = 2, SueldoDiario 400 and a PrimaDominical rate of 0.25
                        ' give 200.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR2.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim EXCEDENTE_DOBLE As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' The exempt limit is one base day per Sunday. A base of 100 and 2 Sundays
                        ' allow 200, so a Total of 200 is fully exempt. At SueldoDiario 600 the
                        ' Total is 300, EX19 = 200 and 100 goes to PGR1.
                        If .Item("19").Total > EXCEDENTE_DOBLE * .Item("19").Cap2 Then
                            .Item("EX19").Total = EXCEDENTE_DOBLE * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (EXCEDENTE_DOBLE * .Item("19").Cap2)
                            .Item("19").Exento = (EXCEDENTE_DOBLE * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        End If

                    ' Cap1 is only reached when Cap2 is zero.
                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' The exclusion lists are plain strings tested with InStr, so a match
                        ' anywhere inside the list counts, including a code that sits inside a
                        ' longer one. A match clears Capturado, and Exit Try leaves the method
                        ' with 19's Total and EX19 untouched.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR2.TipoTrabajador.Trim()) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Try
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR2.ClaveDepartamento.Trim()) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Try
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR2.ClavePuesto.Trim()) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Try
                        End If
                        ' A worker whose first or second rest day is "DOMINGO" is excluded the
                        ' same way.
                        If mTRABAJADOR2.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR2.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Try
                        End If

                        ' Same formula and exempt split as the Cap2 path, driven by Cap1 instead.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR2.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim EXCEDENTE_DOBLE As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > EXCEDENTE_DOBLE * .Item("19").Cap1 Then
                            .Item("EX19").Total = EXCEDENTE_DOBLE * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - (EXCEDENTE_DOBLE * .Item("19").Cap1)
                            .Item("19").Exento = (EXCEDENTE_DOBLE * .Item("19").Cap1)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes proportional vacation pay in 20A by one of three routes. The first uses captured
    ''' days or a captured amount. For settlement keys other than "F09" it uses days accrued since
    ''' the last anniversary; for "F09" it uses a days figure read through FactoresDiferentes by
    ''' years of service. Afterwards 20A.Cap1 becomes the DVAC day count and, when 21 is still free,
    ''' seeds 21 with the same days.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim mTRABAJADOR2 = mTRABAJADOR
        With mCONCEPTOS

            Try
                'PROPORCIONAL AL AÑO ACTUAL
                If .Item("20A").Capturado Then
                    ' Either Cap1 days times the daily wage or the Cap2 amount is used. In both
                    ' cases the full amount is taxable and added to PGR1.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = (.Item("20A").Cap1 * mTRABAJADOR2.SueldoDiario)
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then

                    ' Concept 21 is reset here so that the seeding at the end copies this branch's
                    ' days into it, unless 21 carries a Cap3.
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False

                    Dim RestoVac As Double = 0
                    ' The date from fnUltimoAniversario is the start of the accrual span.
                    Dim UltAniv = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    ' When that date lies after FechaBaja it is moved back one year, so the span
                    ' never starts after the leave date.
                    If mFINIQUITO.FechaBaja < UltAniv Then
                        UltAniv = DateAdd(DateInterval.Year, -1, UltAniv)
                    End If
                    ' Inclusive day count: 1 March to 10 March gives 9 + 1 = 10 days. The
                    ' week-of-year argument has no effect on a day interval.
                    Dim Dias As Integer = CInt(DateDiff(DateInterval.Day, UltAniv, mFINIQUITO.FechaBaja,, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1)
                    ' The daily accrual is the annual vacation entitlement over 365. For example,
                    ' 12 days a year over 73 days gives 12/365*73 = 2.4 days, worth 960 at a daily
                    ' wage of 400.
                    Dim VacacionesDia = (mTRABAJADOR2.PrestacionVacaciones / 365)
                    Dim VacacionesDias As Double = RestoVac
                    VacacionesDias += (VacacionesDia * Dias)
                    Dim Monto As Double = (VacacionesDias * mTRABAJADOR2.SueldoDiario)
                    Dim PrimaVac As Double = (Monto + .Item("20A").Total) * (mTRABAJADOR2.PrestacionPrimaVacacional / 100)

                    ' Cap1 keeps the fractional days, which become DVAC below and seed 21.Cap1.
                    .Item("20A").Cap1 = VacacionesDias
                    .Item("20A").Total = Monto
                    ' In this branch the whole amount goes into PGR1 as taxable.
                    .Item("PGR1").Total += Monto
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                    'F09 RENUNCIA VOLUTARIA 
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False

                    ' Years of service come from the inclusive day count divided by 365. CInt
                    ' rounds to the nearest whole number, so 800 days (2.19) give 2 and 913 days
                    ' (2.50) give 3. A result of 0 or less is raised to 1.
                    Dim AnosF = CInt(DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja,, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1)
                    AnosF = CInt(AnosF / 365)
                    AnosF = Convert.ToInt32(Decimal.Truncate(AnosF))
                    AnosF = IIf(AnosF <= 0, 1, AnosF)

                    Dim VacacionesDias As Double = 0
                    ' FactoresDiferentes is asked with the company, the fixed codes "SAE" and
                    ' "SA", and the years. Only the first row's VACACIONES_DIF is read, with
                    ' DBNull taken as 0. A returned table with no rows makes Rows(0) throw; the
                    ' Catch reports it before DVAC and 21 are updated.
                    Dim MesSaldo As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", AnosF)
                    If MesSaldo IsNot Nothing Then
                        Dim R2 As DataRow = MesSaldo.Rows(0)
                        VacacionesDias = IIf(Not IsDBNull(R2("VACACIONES_DIF")), R2("VACACIONES_DIF"), 0)
                    End If

                    .Item("20A").Cap1 = VacacionesDias
                    ' Unlike the anniversary branch, this amount is not added to PGR1.
                    .Item("20A").Total = VacacionesDias * (mTRABAJADOR2.SueldoDiario)
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                End If

                ' DVAC carries the vacation days to later steps such as
                ' p_45A_ComplementoVales_FIN_, which adds it into its day total.
                .Item("DVAC").Total = .Item("20A").Cap1

                ' 21 must be uncaptured and have Cap3 and Cap1 at zero. Then it takes 20A's days
                ' and is marked captured, which sends p_21_PRIMA_VACACIONAL_FIN_ down its captured
                ' route.
                If .Item("21").Cap3 = 0 And .Item("21").Capturado = False Then
                    If .Item("21").Cap1 = 0 And .Item("21").Capturado = False Then
                        .Item("21").Cap1 = .Item("20A").Cap1
                        .Item("21").Capturado = True
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try

        End With
    End Function
    ''' <summary>
    ''' Pays the pending vacation balance in 20B as days times the daily wage; all of it is taxable
    ''' and none of it is added to PGR1. When captured, the days come from 20B.Cap1. Otherwise they
    ''' come from the global balance table gdtVACACIONESSALDOS, if the settlement's PagaVac is "SI".
    ''' With neither source, 20B ends at zero.
    ''' </summary>
    Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR2 = mTRABAJADOR
                Dim mPERIODO2 = mPERIODO
                Dim mFINIQUITO2 = mFINIQUITO
                Dim DiasDerechoAnterior As Integer = 0
                Dim DiasPrestacion As Integer = 0
                Dim DiasDuracion As Integer = 0
                Dim filters As DataRow()

                If .Item("20B").Capturado Then
                    ' CInt rounds a fractional captured Cap1 to a whole number, with halves going
                    ' to even (2.5 becomes 2).
                    DiasDerechoAnterior = CInt(.Item("20B").Cap1)
                Else
                    If mFINIQUITO2.PagaVac = "SI" Then
                        'OBTENER DIAS DE SALDO DE VACACIONES DEL TRABAJADOR
                        filters = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO2.ClaveTrabajador, "'", "''") & "'")
                        If filters.Length > 0 Then
                            ' Only the first matching row is used. A DBNull in SALDO, PRESTACION
                            ' or DURACION fails the integer conversion, and the Catch reports it.
                            DiasDerechoAnterior = filters(0)("SALDO")
                            DiasPrestacion = filters(0)("PRESTACION")
                            DiasDuracion = filters(0)("DURACION")
                            .Item("20B").Cap1 = DiasDerechoAnterior
                            .Item("20B").Cap2 = DiasPrestacion
                            .Item("20B").Cap3 = DiasDuracion
                        End If
                    End If
                End If

                ' Cap1 to Cap3 are rewritten from the locals on every path, so on the captured
                ' path Cap2 and Cap3 end up as 0.
                .Item("20B").Cap1 = DiasDerechoAnterior 'Saldo Vacaciones
                .Item("20B").Cap2 = DiasPrestacion      'PrestacionVaciones
                .Item("20B").Cap3 = DiasDuracion        'Duracion (tablas vaciones)
                ' Example: a balance of 6 days at a daily wage of 400 gives 2400.
                .Item("20B").Total = DiasDerechoAnterior * mTRABAJADOR2.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Routes the vacation premium in 21 to the captured or the proportional routine.
    ''' p_20A_VacacionesProporcion usually marks 21 as captured with its days, so this method has to
    ''' run after it for that seeding to take effect.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                Dim mTRABAJADOR2 = mTRABAJADOR
                Dim mPERIODO2 = mPERIODO
                Dim mCONCEPTOS2 = mCONCEPTOS
                Dim mCONCEPTOSANUALES2 = mCONCEPTOSANUALES

                ' Either the captured flag or a non-zero Cap3 selects the captured routine.
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then

                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR2,
                                                          mPERIODO2,
                                                          mCONCEPTOS2,
                                                          mCONCEPTOSANUALES2)

                Else

                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR2,
                                                             mPERIODO2,
                                                             mCONCEPTOS2,
                                                             mCONCEPTOSANUALES2)

                End If

            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Computes the year-end bonus in 30 by one of three routes: captured amounts; for settlement
    ''' keys other than "F09", days since 1 January (or the hire date) less absences; for "F09", a
    ''' days figure read through FactoresDiferentes. It then splits 30 into exempt and taxable. The
    ''' exempt limit is 30 days of the base minus what EX30 has already exempted this year.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim Inicio As Date
        With mCONCEPTOS
            Try
                Dim mTRABAJADOR2 As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPERIODO2 = mPERIODO
                If .Item("30").Capturado Then
                    ' On the captured path, Cap1 and Cap2 are both taken as amounts, Cap1 first.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    Dim DiasA As Integer
                    Dim Encontrados As Integer
                    Dim filtropp As String
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                        ' The year start comes from the system clock, not from the period. Day and
                        ' month are both 01, so the parse does not depend on the date order of the
                        ' culture.
                        Inicio = CDate("01/01/" & Now.Year.ToString())
                        ' A worker hired during this year counts from the hire date.
                        If mFINIQUITO.FechaIngreso >= Inicio Then
                            Inicio = mFINIQUITO.FechaIngreso
                        End If

                        Dim TblAusentismos As DataTable = mTRABAJADOR2.GetAusentismos()
                        Dim Rows() As DataRow
                        If TblAusentismos IsNot Nothing Then
                            ' DataTable filter literals use #MM/dd/yyyy#, so the dates are
                            ' formatted month first whatever the culture. Only absence types F, P,
                            ' X and S inside the span reduce the days.
                            filtropp = "(fecha_ausentismo>=#" & Format(Inicio, "MM/dd/yyyy") & "#) AND " &
                                        "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " &
                                        "(tipo_ausentismo IN ('F','P','X','S'))"

                            Rows = TblAusentismos.Select(filtropp)
                            ' When GetAusentismos returns Nothing, Encontrados stays 0 and no days
                            ' are deducted.
                            Encontrados = Rows.Length

                        End If
                        ' Inclusive days less absences: 1 January to 31 March of a non-leap year
                        ' is 90 days, and 5 absences leave 85.
                        DiasA = CInt(DateDiff(DateInterval.Day, Inicio, mFINIQUITO.FechaBaja,, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1)
                        DiasA = DiasA - Encontrados

                        ' This is the daily accrual of the annual bonus days. With 15 days a year,
                        ' 15/365*85 is about 3.49 days, worth about 1397 at a daily wage of 400.
                        Dim AguinaldoDia = (mTRABAJADOR2.PrestacionAguinaldo / 365)
                        Dim AguinaldoDias As Integer = DiasA
                        Dim Monto As Double = AguinaldoDia * AguinaldoDias * mTRABAJADOR2.SueldoDiario

                        ' Cap1 keeps the fractional days; Total holds the money amount.
                        .Item("30").Cap1 = AguinaldoDia * AguinaldoDias
                        .Item("30").Total = Monto
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then

                        ' Uses the same years-of-service rounding as the "F09" vacation branch,
                        ' with a minimum of 1.
                        DiasA = CInt(DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja,, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1)
                        DiasA = CInt(DiasA / 365)
                        DiasA = Convert.ToInt32(Decimal.Truncate(DiasA))
                        DiasA = IIf(DiasA <= 0, 1, DiasA)


                        Dim AguinaldoDiasPendiente As Integer = 0
                        ' AGUINALDO_DIF is read from the first row, with DBNull taken as 0, and is
                        ' stored as a whole number of days. An empty table throws into the Catch
                        ' before the exempt split runs.
                        Dim MesSaldo As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasA)
                        If MesSaldo IsNot Nothing Then
                            Dim R2 As DataRow = MesSaldo.Rows(0)
                            AguinaldoDiasPendiente = IIf(Not IsDBNull(R2("AGUINALDO_DIF")), R2("AGUINALDO_DIF"), 0)
                        End If

                        .Item("30").Cap1 = AguinaldoDiasPendiente
                        .Item("30").Total = AguinaldoDiasPendiente * mTRABAJADOR2.SueldoDiario

                    End If
                End If
                'EXENTO
                Dim EXENTO_AGUINALDO As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' This is the exempt room left for the year. With a base of 100 the limit is 3000;
                ' if EX30 has already accumulated 1000 this year, 2000 remains, and a Total of
                ' 1397 is then fully exempt.
                EXENTO_AGUINALDO -= mANUALES("EX30").AcumuladoAnual
                ' Once the year's exempt room is used up, the limit is 0 and the last branch makes
                ' the whole bonus taxable.
                EXENTO_AGUINALDO = IIf(EXENTO_AGUINALDO < 0, 0, EXENTO_AGUINALDO)
                ' Amounts above the remaining limit are exempt only up to that limit. None of
                ' these splits add anything to PGR1.
                If .Item("30").Total > EXENTO_AGUINALDO And EXENTO_AGUINALDO > 0 Then
                    .Item("EX30").Total = EXENTO_AGUINALDO
                    .Item("30").Exento = EXENTO_AGUINALDO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= EXENTO_AGUINALDO And EXENTO_AGUINALDO > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf EXENTO_AGUINALDO = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Sets the indemnity amount in 32 and, on computed paths, its day count in Cap1. Exento and
    ''' Gravado are left for c_EXENTOS_INDEMNIZACION_, which runs afterwards. For settlement key
    ''' "F05", the daily rate comes from 32.Cap3 instead of the worker's SueldoDiario, and a
    ''' captured 32 is not used.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            Dim RINDEMNIZACION As CLS_CONCEPTO = mCONCEPTOS("32")
            ' Captured values apply only outside "F05". Cap1 is days at the daily wage; otherwise
            ' Cap2, then Cap3, are taken as amounts.
            If RINDEMNIZACION.Capturado And Not mFINIQUITO.ClaveFiniquito = "F05" Then
                If RINDEMNIZACION.Cap1 <> 0 Then
                    RINDEMNIZACION.Total = RINDEMNIZACION.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf RINDEMNIZACION.Cap2 <> 0 Then
                    RINDEMNIZACION.Total = RINDEMNIZACION.Cap2
                ElseIf RINDEMNIZACION.Cap3 <> 0 Then
                    RINDEMNIZACION.Total = RINDEMNIZACION.Cap3
                Else
                    RINDEMNIZACION.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Settlement fields are tried in a fixed priority: a fixed amount, then months
                    ' (30 days each), then days, then seniority days. If all are 0, 32 keeps its
                    ' earlier values. Example: 3 months at 400 give Cap1 90 and Total 36000.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 is derived back from the amount. If the divisor is 0, the Double
                        ' division yields infinity or NaN rather than an exception.
                        RINDEMNIZACION.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        RINDEMNIZACION.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        RINDEMNIZACION.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        RINDEMNIZACION.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        RINDEMNIZACION.Cap1 = mFINIQUITO.IndeminizacionDias
                        RINDEMNIZACION.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        RINDEMNIZACION.Cap1 = mFINIQUITO.AntiguedadDias
                        RINDEMNIZACION.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Same priority as above, with Cap3 as the daily rate. For example, 2 months
                    ' with Cap3 350 give Cap1 60 and Total 21000.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        RINDEMNIZACION.Cap1 = mFINIQUITO.AntiguedadMonto / RINDEMNIZACION.Cap3
                        RINDEMNIZACION.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        RINDEMNIZACION.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        RINDEMNIZACION.Total = mFINIQUITO.IndemnizacionMeses * 30 * RINDEMNIZACION.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        RINDEMNIZACION.Cap1 = mFINIQUITO.IndeminizacionDias
                        RINDEMNIZACION.Total = mFINIQUITO.IndeminizacionDias * RINDEMNIZACION.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        RINDEMNIZACION.Cap1 = mFINIQUITO.AntiguedadDias
                        RINDEMNIZACION.Total = mFINIQUITO.AntiguedadDias * RINDEMNIZACION.Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 32A from years of service. Captured values give the years in Cap1 and the amount in
    ''' Cap2. Otherwise the years are AntiguedadDias/365, rounded up to the next whole year when the
    ''' fraction is at least 0.49 and left fractional otherwise. For settlement key "F03", or a
    ''' worker Antiguedad of 15 or more, Cap1 and Total are recomputed from those years, replacing a
    ''' captured amount. The whole amount is taxable.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim SMDF As Double = IIf(.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DiasF As Double
                If mCONCEPTOS("32A").Capturado Then
                    DiasF = mCONCEPTOS("32A").Cap1
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    DiasF = mFINIQUITO.AntiguedadDias
                    DiasF = DiasF / 365
                    ' 1643 days give 4.501 years, whose fraction 0.501 rounds up to 5. 1600 days
                    ' give 4.38 years and stay 4.38.
                    If DiasF - Convert.ToDouble(Decimal.Truncate(DiasF)) >= 0.49 Then
                        DiasF = Convert.ToDouble(Decimal.Add(Decimal.Truncate(DiasF), 1))
                    Else
                        DiasF = (mFINIQUITO.AntiguedadDias) / 365
                    End If
                End If

                ' With zero or negative years nothing is recomputed, and 32A keeps its captured or
                ' earlier Total.
                If DiasF > 0 Then

                    ' Cap1 becomes years times Antiguedad times 365: with 5 years and Antiguedad
                    ' 2, Cap1 is 3650 and Total is 3650 times the daily wage. The second condition
                    ' applies the same formula, so meeting both gives the same result.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        mCONCEPTOS("32A").Cap1 = DiasF * ((mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                    End If

                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mCONCEPTOS("32A").Cap1 = DiasF * ((mTRABAJADOR.Antiguedad * 365))
                        mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                    End If
                End If
                mCONCEPTOS("32A").Exento = 0
                mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 32B changes anything: Cap1 is taken as the amount. Otherwise the Total is
    ''' left as it is, and Exento and Gravado are not touched here.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the seniority premium in 33, with the daily wage capped at twice the base (UMA when
    ''' AplicaUma is "SI", otherwise the minimum wage). A captured Cap1 is a day count priced at the
    ''' capped wage, and Cap2 is a direct amount. Otherwise, for settlement key "F03" or a worker
    ''' Antiguedad of 15 or more, it pays PrimaAntiguedad days per rounded year of the settlement's
    ''' Antiguedad.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Dim Antiguedad As Double
        Dim SMDF As Double
        Try
            SMDF = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Example: a base of 100 caps the rate at 200, so a daily wage of 300 prices
                    ' each day at 200, while a daily wage of 150 is used as is.
                    If mTRABAJADOR.SueldoDiario > (SMDF * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (SMDF * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Antiguedad = mFINIQUITO.Antiguedad
                    ' Years round up when the fraction is at least 0.49 and are truncated
                    ' otherwise: 4.6 gives 5 and 4.3 gives 4.
                    If Antiguedad - Convert.ToDouble(Decimal.Truncate(Antiguedad)) >= 0.49 Then
                        Antiguedad = Convert.ToDouble(Decimal.Add(Decimal.Truncate(Antiguedad), 1))
                    Else
                        Antiguedad = Convert.ToDouble(Decimal.Truncate(Antiguedad))
                    End If
                    If mTRABAJADOR.SueldoDiario > (SMDF * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: a capped rate of 200, PrimaAntiguedad 12 and 5 years give 200 *
                        ' 12 * 5 = 12000. Cap1 records the days per year, not the total days.
                        mCONCEPTOS("33").Total = (SMDF * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If

                ' The condition reads the worker's Antiguedad, while the years come from the
                ' settlement's. Both blocks compute the same figures, so a worker meeting both
                ' conditions gets the same result. When neither holds, 33 keeps its earlier Total.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Antiguedad = mFINIQUITO.Antiguedad
                    If Antiguedad - Convert.ToDouble(Decimal.Truncate(Antiguedad)) >= 0.49 Then
                        Antiguedad = Convert.ToDouble(Decimal.Add(Decimal.Truncate(Antiguedad), 1))
                    Else
                        Antiguedad = Convert.ToDouble(Decimal.Truncate(Antiguedad))
                    End If
                    If mTRABAJADOR.SueldoDiario > (SMDF * 2) Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (SMDF * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes a captured Cap1 as the 40B amount. It then adds whatever 40B holds, whether captured
    ''' or set by earlier steps, to PGR1 as fully taxable.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Dim mTRABAJADOR2 = mTRABAJADOR

            Try
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1

                End If

                ' This addition runs on every call, so calling the method twice counts 40B twice
                ' in PGR1.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            Catch ex As Exception
                MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Sets 41A from captured Cap2 (preferred) or Cap1 and copies the amount into 53E. It then adds
    ''' 41A's Total to PGR1 as fully taxable, even when 41A is not captured.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim mTRABAJADOR2 = mTRABAJADOR
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                    ' 53E mirrors the captured 41A amount only; uncaptured runs leave 53E as it
                    ' was.
                    .Item("53E").Total = .Item("41A").Total


                End If

                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Prices a captured 41C as Cap1 days at the daily wage and copies the amount over 40B as fully
    ''' taxable. It then adds 41C's Total to PGR1.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mCONCEPTOS
            Dim mTRABAJADOR2 = mTRABAJADOR

            Try

                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR2.SueldoDiario

                    ' In ProcesarCalculoFiniquito, p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs before
                    ' this method. So the amount written into 40B here is not added to PGR1 again;
                    ' only 41C's own addition below counts.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            Catch ex As Exception
                MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Settles the worker's savings fund in 44, all of it exempt, and writes EX44 from it.
    ''' p_44A_LiquidacionFondoAhorroEmpresa adds to EX44 afterwards, so this method has to run
    ''' first.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44")
                If .Capturado Then
                    ' Captured values are taken as amounts in the order Cap1, Cap2, Cap3; with all
                    ' three at 0 the Total is 0.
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

                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' The amount is the "54" balance plus the current 42 contribution. A balance
                    ' of 5000 and 42 of 200 give 5200, all exempt. Without a "54" balance, 42 is
                    ' added onto whatever 44 already held.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If

                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total

                    mCONCEPTOS("EX44").Total = .Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like the worker's savings fund, but for 44A from the "54A" balance. EX44 is increased
    ''' rather than replaced, so both exempt parts add up.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44A")
                If .Capturado Then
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
                    ' Because this adds to EX44, p_44_LiquidacionFondoAhorroTrabajador has to set
                    ' EX44 earlier in the same run; otherwise an older EX44 value is carried
                    ' along.
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If

                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total

                    mCONCEPTOS("EX44").Total += .Exento

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes grocery vouchers in 45 and mirrors them into 49. The exempt part is at most one
    ''' base day (UMA or minimum wage) per counted day. The days are DNOM when non-zero, else DVIG,
    ''' plus SEPD and DPEND.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Try
            Dim DiasValesX = mPERIODO
            mTRABAJADOR2 = mTRABAJADOR
            With mCONCEPTOS
                Dim oANUALES = mANUALES
                Dim DNOM As Double
                Dim DiasV As Double
                Dim SMDF As Double
                Dim EXENTOMENSUAL As Double
                Dim DIASA As Integer
                Dim VigenciaMesAnterior As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR2.Clave.Trim, DiasValesX.Ejercicio, DiasValesX.MesAcumula)
                Dim VigenciaMesActual As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR2.Clave.Trim, DiasValesX.Ejercicio, DiasValesX.MesAcumula)
                VigenciaMesAnterior = VigenciaMesAnterior + VigenciaMesActual

                ' DNOM wins whenever it is non-zero, and DVIG is used only when DNOM is 0; with
                ' both at 0, DIASA is 0. DIASA is an Integer, so fractional day counts are rounded
                ' on assignment.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    DIASA = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    DIASA = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    DIASA = .Item("DNOM").Total
                End If

                ' Example: DNOM 15, SEPD 2 and DPEND 0 give 17 days.
                DIASA = DIASA + .Item("SEPD").Total + .Item("DPEND").Total

                SMDF = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                EXENTOMENSUAL = SMDF * 30
                ' The monthly figure divided by 30 is one base day, so the exempt limit is the
                ' base times the days: 100 * 17 = 1700.
                Dim EXENTODIARIO As Double = (EXENTOMENSUAL / 30) * (DIASA)

                Dim VALORVALES As Double
                Dim VALETRACALCULADO As Double = 0
                Dim VALETRA As Double = 0
                Dim VALEEXE As Double = 0
                ' VALORVALES is still 0 here, so 45 starts from zero on every call.
                .Item("45").Total = VALORVALES

                If .Item("45").Capturado Then
                    ' A captured Cap1 is the voucher amount, and it is exempt in full in 49 and
                    ' EX49.
                    VALORVALES = .Item("45").Cap1
                    .Item("45").Total = VALORVALES
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = VALORVALES
                    .Item("49").Exento = VALORVALES
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else
                    Dim DespensaXtrabajador As Double
                    ' The first letter of the worker type picks the rate: "S" uses
                    ' ValesDespensaSp, and anything else uses ValesDespensaCp.
                    If Mid(mTRABAJADOR2.TipoTrabajador.Trim(), 1, 1) = "S" Then
                        DespensaXtrabajador = gPARAMS02.ValesDespensaSp
                    Else
                        DespensaXtrabajador = gPARAMS02.ValesDespensaCp
                    End If

                    ' The amount is daily wage times days times rate: 400 * 17 * 0.1 = 680.
                    VALORVALES = mTRABAJADOR2.SueldoDiario * DIASA * DespensaXtrabajador
                    .Item("45").Total = VALORVALES

                    ' The exempt part is the smaller of the amount and the limit. Here 680 against
                    ' 1700 is fully exempt; 49.Gravado carries any excess.
                    VALETRA = IIf(.Item("45").Total <= EXENTODIARIO, .Item("45").Total, EXENTODIARIO)
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = VALETRA
                    .Item("49").Exento = VALETRA
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If

            End With
        Catch ex As Exception
            ' The message includes the worker key so the failing record can be identified.
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR2.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the voucher complement in 45A from this period's paid days. It is capped at 30 base
    ''' days (rounded), fully taxable and added to PGR1. Only a captured 45A produces an amount:
    ''' Cap2 is a direct amount, otherwise Cap1 is a monthly amount prorated over the days.
    ''' Uncaptured, 45A stays 0.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                .Item("45A").Total = 0
                ' LoadKardexBasico is called on the worker before the day counts are read.
                mTRABAJADOR.LoadKardexBasico()

                Dim DIASA As Double

                Dim DiasMes As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim SalDias As Double = 0
                Dim TotDias As Double = 0

                '*****************************************************
                'INICIO
                'PRIMERO EN BASE A LOS DIAS ACUMULADOS DE LA QUINCENA 
                'ACTUAL, SE OBTIENEN LOS DIAS DE LA QUINCENA DEL 
                'EMPLEADO, LOS MISMOS PARA MANEJAR LOS DIAS DE VACACIONES, 
                'DESCANSO POR VACACIONES, AUSENTISMOS Y DIAS SOLIDARIOS.

                'SEGUNDO EN BASE A LA SUCESION DE MESES DEL EMPLEADO,
                'SE OBTIENEN LOS DIAS DEL MES ACUMULADOS DEL EMPLEADO, 
                'MISMOS PARA MANEJAR LOS DIAS DE VACACIONES, 
                'DESCANSO POR VACACIONES, AUSENTISMOS Y DIAS SOLIDARIOS.

                'FIN
                '*****************************************************

                'INICIO PRIMERO
                '******************************************************************************************************
                SalDias += .Item("DVIG").Total    ' Dias Trab - Ausentismos y Licencias por Accidente de Trabajo
                ' The period days are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO. With DVIG 13,
                ' DVAC 2 and the rest at 0, this gives 15.
                SalDias += .Item("DVAC").Total    ' Dias de Vacaciones
                SalDias += .Item("SEPD").Total    ' Días de Descanso por Vacaciones
                SalDias += .Item("DPEND").Total          ' Días Solidarios

                SalDias = SalDias - .Item("DAUS").Total  ' Ausentismos y Licencias por Accidente de Trabajo

                SalDias = SalDias + .Item("DIASO").Total   ' PERMISOS SOLIDARIOS PARA EL IMSS
                'FIN PRIMERO
                '******************************************************************************************************

                'INICIO SEGUNDO
                '******************************************************************************************************
                TotDias += mANUALES("DVIG").AcumuladoMensual    ' Dias Trab - Ausentismos y Licencias por Accidente de Trabajo
                ' The same sum over the monthly accumulations in mANUALES goes into TotDias and
                ' then into DIASA. The captured formula below prorates on SalDias alone.
                TotDias += mANUALES("DVAC").AcumuladoMensual    ' Dias de Vacaciones
                TotDias += mANUALES("SEPD").AcumuladoMensual    ' Días de Descanso por Vacaciones
                TotDias += mANUALES("DPEND").AcumuladoMensual          ' Días Solidarios

                TotDias = TotDias - mANUALES("DAUS").AcumuladoMensual  ' Ausentismos y Licencias por Accidente de Trabajo

                TotDias = TotDias + mANUALES("DIASO").AcumuladoMensual   ' PERMISOS SOLIDARIOS PARA EL IMSS
                'FIN SEGUNDO
                '******************************************************************************************************

                DIASA = SalDias + TotDias

                Dim SMDF As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim EXENTOMENSUAL As Double = SMDF * 30
                ' Math.Round to 0 digits rounds halves to even: a base of 103.75 gives 3112.5,
                ' which rounds to 3112.
                EXENTOMENSUAL = Math.Round(EXENTOMENSUAL, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2

                    Else
                        ' The monthly Cap1 is divided by 30 and multiplied by the period days:
                        ' 900/30*15 = 450, which is below a cap of 3000 and so is kept.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * (SalDias)

                        If .Item("45A").Total > EXENTOMENSUAL Then
                            .Item("45A").Total = EXENTOMENSUAL
                        End If
                    End If
                Else
                    'EN EL SISTEMA OPERATIVO, EL COMPLEMENTO LO CAPTURAN ELLOS MISOM    
                End If

                ' This addition runs even when 45A is 0, in which case PGR1 is unchanged.
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settles the savings box in 49Y from captured Cap1, Cap2 or Cap3 as the amount, or else from
    ''' a balance. Exento and Gravado are not set here.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO = mCONCEPTOS("49Y")
            Dim mCONCEPTOS2 = mCONCEPTOS
            With mCONCEPTO
                If mCONCEPTO.Capturado Then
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
                    If mSALDOS("49Y") IsNot Nothing Then
                        ' The amount comes from the "64" balance; the "49Y" entry only decides
                        ' whether it is read.
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 49Z gets an amount, taken from Cap1, Cap2 or Cap3 in that order; otherwise
    ''' 49Z keeps its value. ProcesarCalculoFiniquito calls it just before the 49Y settlement.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO = mCONCEPTOS("49Z")
            Dim mCONCEPTOS2 = mCONCEPTOS
            With mCONCEPTO
                If mCONCEPTO.Capturado Then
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
    ''' Overridable hook for the settlement income tax. It passes the inputs and the settlement's
    ''' AplicaPagoSubs flag to CalculaISRFiniquitoIncisoC, so a derived class can replace the whole
    ''' tax step. It runs after the perception, exempt and taxable totals have been built.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal AplicaPagoSubs As Boolean)
        Try
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR,
                                            mPERIODO,
                                            mCONCEPTOS,
                                            mANUALES,
                                            AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets deduction 53 from a captured Cap1, otherwise from the voucher Total in 45. It therefore
    ''' has to run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Por ahora, si el dia de ingresar el trabajador capturado, no reprocesar
                'los importes tomados por defecto
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    ' A negative voucher total becomes 0, so the uncaptured deduction is never
                    ' negative.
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
    ''' Computes the savings fund refund in 54B, either from captured Cap1, Cap2 or Cap3 or from a
    ''' formula. The formula is the "54" and "54A" balances plus twice the current 42 contribution,
    ''' minus 54B's annual accumulation.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Fondo42 As Double = mANUALES("54B").AcumuladoAnual

            With mCONCEPTOS("54B")
                Dim mCONCEPTOS2 = mCONCEPTOS
                If .Capturado Then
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
                    If mSALDOS("54") IsNot Nothing Then
                        ' Example: balances of 5000 and 5000, a 42 of 200 and 1000 already
                        ' accumulated give 5000 + 5000 + 400 - 1000 = 9400. Only "54" is checked
                        ' for presence, so a missing "54A" entry throws into the Catch.
                        .Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (mCONCEPTOS2("42").Total * 2) - Fondo42
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the union fee in 58, starting from 0. A captured Cap1 is used as is. Otherwise the
    ''' fee applies only to workers with DVIG days, as either a flat CuotaSindicalMonto or a
    ''' company-specific amount.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPERIODO2 = mPERIODO
                Dim mTRABAJADOR2 = mTRABAJADOR
                Dim mANUALES2 = mANUALES
                Dim SMDF As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If .Item("DVIG").Total <> 0 Then
                        ' VB evaluates And before Or. So the flat fee applies when category is
                        ' "S", the fee is non-zero and the company is outside the listed keys, or
                        ' when the company is "005" with a branch other than "005". And and Or do
                        ' not short-circuit, so every comparison is evaluated.
                        If mTRABAJADOR2.CategoriaFactor.Trim() = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR2.ClaveCompania.Trim() <> "001" And mTRABAJADOR2.ClaveCompania.Trim() <> "002" And mTRABAJADOR2.ClaveCompania.Trim() <> "003" And mTRABAJADOR2.ClaveCompania.Trim() <> "004" And mTRABAJADOR2.ClaveCompania.Trim() <> "006" And mTRABAJADOR2.ClaveCompania.Trim() <> "012" And mTRABAJADOR2.ClaveCompania.Trim() <> "009") Or (mTRABAJADOR2.ClaveCompania.Trim() = "005" And mTRABAJADOR2.ClaveSucursal.Trim() <> "005") Then

                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else

                            'FUNDIDORA (3% DE SUELDO DIARIO TOTAL)
                            If mTRABAJADOR2.CategoriaFactor.Trim() = "S" Then
                                ' Company "003" pays 3 percent of the daily wage per DNOM day: 400
                                ' * 0.03 * 15 = 180.
                                If mTRABAJADOR2.ClaveCompania.Trim() = "003" Then
                                    .Item("58").Total = mTRABAJADOR2.SueldoDiario * 0.03 * .Item("DNOM").Total
                                End If

                                If mTRABAJADOR2.ClaveCompania.Trim() = "009" And .Item("DNOM").Total > 0 Then
                                    ' Company "009" pays twice the flat fee less what 58A has
                                    ' accumulated this month: a fee of 50 with 30 accumulated
                                    ' gives 70.
                                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANUALES2("58A").AcumuladoMensual
                                End If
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
    ''' Tops up 58A for companies "009" and "012", for category "S" workers with at least one DNOM
    ''' day. A captured Cap1 is used as is; otherwise the deduction is the gap between this month's
    ''' accumulation and 69. With 40 accumulated the deduction is 29. At 69 or above, 58A keeps its
    ''' earlier Total rather than being set to 0.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim oANUALES = mANUALES
                Dim oPERIODO = mPERIODO
                Dim mTRABAJADOR2 = mTRABAJADOR

                If mTRABAJADOR2.ClaveCompania.Trim() = "009" Or mTRABAJADOR2.ClaveCompania.Trim() = "012" Then
                    If mTRABAJADOR2.CategoriaFactor.Trim() = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If oANUALES("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - oANUALES("58A").AcumuladoMensual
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
    ''' Same top-up rule as 58A but with a monthly total of 5: 2 accumulated gives 3.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oANUALES = mANUALES
                Dim oPERIODO = mPERIODO
                Dim mTRABAJADOR2 = mTRABAJADOR

                If mTRABAJADOR2.ClaveCompania.Trim() = "009" Or mTRABAJADOR2.ClaveCompania.Trim() = "012" Then
                    If mTRABAJADOR2.CategoriaFactor.Trim() = "S" And .Item("DNOM").Total >= 1 Then

                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If oANUALES("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - oANUALES("58B").AcumuladoMensual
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
    ''' Computes the housing insurance in 66 only when 56 has a non-zero Total; otherwise it sets 66
    ''' to 0. Captured Cap1, Cap2 or Cap3 are used in that order. Uncaptured, it charges the gap
    ''' between this bimester's accumulation and PolizaSeguroInfonavit, or 0 once the policy amount
    ''' is reached.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRABAJADOR2 = mTRABAJADOR
            Dim mPERIODO2 = mPERIODO
            With mCONCEPTOS
                If Not mCONCEPTOS("56").Total = 0 Then
                    If mCONCEPTOS("66").Capturado Then
                        If mCONCEPTOS("66").Cap1 <> 0 Then
                            mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap1
                        ElseIf mCONCEPTOS("66").Cap2 <> 0 Then
                            mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap2
                        ElseIf mCONCEPTOS("66").Cap3 <> 0 Then
                            mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap3
                        Else
                            mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap1
                        End If
                    Else
                        If mANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            ' Example: a policy of 15 with 6 already accumulated gives 9.
                            mCONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("66").AcumuladoBimestral
                        Else
                            mCONCEPTOS("66").Total = 0

                        End If
                    End If
                Else
                    mCONCEPTOS("66").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 99 changes: Cap1 becomes its Total.
    ''' </summary>
    Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mTRABAJADOR2 = mTRABAJADOR
                Dim mPERIODO2 = mPERIODO
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity days for DINCAP as absences of type 'I' within a date window, and a
    ''' captured Cap1 overrides the count. It is Overridable, so a derived class can change the
    ''' counting.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Inicio As Date, Fin As Date
        Dim Encontrados As Integer
        Dim FiltroG As String
        With mCONCEPTOS
            Try
                Dim mTRABAJADOR2 = mTRABAJADOR
                Dim mPERIODO2 = mPERIODO
                Dim DiasIncap As Integer = 0
                Dim sumaPermisos As Integer = 0

                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else

                    ' "A" selects the period's cut-off dates; any other value selects the period's
                    ' own start and end.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        Inicio = mPERIODO2.FechaCorteInicial
                        Fin = mPERIODO2.FechaCorteFinal
                    Else
                        Inicio = mPERIODO2.FechaInicial
                        Fin = mPERIODO2.FechaFinal
                    End If

                    ' A last movement inside the window moves the start to that date, so absences
                    ' before it are not counted.
                    If mTRABAJADOR2.FechaUltimoMov >= Inicio And mTRABAJADOR2.FechaUltimoMov <= Fin Then
                        Inicio = mTRABAJADOR2.FechaUltimoMov
                    End If
                    Dim TblAusentismos As DataTable = mTRABAJADOR2.GetAusentismos()

                    Dim Rows() As DataRow
                    If TblAusentismos IsNot Nothing Then
                        FiltroG = "(fecha_ausentismo>=#" & Format(Inicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(Fin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        Rows = TblAusentismos.Select(FiltroG)
                        Encontrados = Rows.Length
                    End If

                    ' With no absence table, Encontrados stays 0.
                    .Item("DINCAP").Total = Encontrados
                End If

            Catch ex As Exception
                MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
            End Try
        End With

    End Function
    ''' <summary>
    ''' Counts unjustified absence days in DIASF. A captured Cap1 is used as is. Otherwise, and only
    ''' when gPARAMS02.PagoVigencia is "NO", it counts the rows of the global gdtFALTAS table for
    ''' the worker key. With any other PagoVigencia value and no capture, DIASF is left as it was.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                           ByVal mPERIODO As CLS_PERIODO,
                                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR2 = mTRABAJADOR
            With mCONCEPTOS
                Dim mPERIODO2 = mPERIODO
                Dim DiasFaltas As Integer = 0


                'Si es Capturado  no hacer el proceso
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    'SOLO SI PERMITE NOMINA ININTERUMPIDA SE OPERA
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim Filtro As String, Rows() As DataRow
                        Dim Inicio As Date, Fin As Date

                        ' Inicio and Fin follow the same cut-off or period choice as the
                        ' incapacity count; the filter below selects by worker key only.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            Inicio = mPERIODO2.FechaCorteInicial
                            Fin = mPERIODO2.FechaCorteFinal
                        Else
                            Inicio = mPERIODO2.FechaInicial
                            Fin = mPERIODO2.FechaFinal
                        End If

                        If mTRABAJADOR2.FechaUltimoMov >= Inicio And mTRABAJADOR2.FechaUltimoMov <= Fin Then
                            Inicio = mTRABAJADOR2.FechaUltimoMov
                        End If

                        ' Quotes in the key are doubled to keep the filter expression valid.
                        Filtro = "(cve146='" & Replace(mTRABAJADOR2.Clave.Trim, "'", "''") & "')"
                        Rows = gdtFALTAS.Select(Filtro)

                        DiasFaltas = Rows.Length

                        ' Payroll type "1" is capped at 6 days, so 8 matching rows give 6.
                        If mTRABAJADOR2.ClaveTipoNomina.Trim = "1" And DiasFaltas > 6 Then
                            DiasFaltas = 6
                        End If

                        .Item("DIASF").Cap1 = DiasFaltas
                        .Item("DIASF").Total = DiasFaltas


                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets worked days in DVIG to Cap1 when Cap1 is non-zero or captured. Otherwise it uses the
    ''' worker's DiasTrabajados less DVAC. Under PagoConfianza, non-"SA" workers in month-end
    ''' periods of 15 days or more get at most 15 less DVAC. The result is never below 0.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Dim FactorQuincenaDVIG As Integer = 0

        Try
            mTRABAJADOR2 = mTRABAJADOR
            Dim mPERIODO2 = mPERIODO

            With mCONCEPTOS

                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        If mTRABAJADOR2.TipoTrabajador.Trim() <> "SA" And mPERIODO2.IsMesFin Then
                            ' Example: 16 days worked with 2 vacation days give 15 - 2 = 13, while
                            ' 14 days worked give 14 - 2 = 12. Negative results are floored at 0
                            ' below.
                            If mPERIODO2.Dias >= 15 And mTRABAJADOR2.DiasTrabajados > 15 Then

                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTRABAJADOR2.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR2.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTRABAJADOR2.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR2.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's cut-off dates into
    ''' DAUS and subtracts them from DVIG, floored at 0. DVIG is reduced on every call, so the
    ''' method must run once per calculation and after DVIG is set.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRABAJADOR2 = mTRABAJADOR
            Dim mPERIODO2 = mPERIODO

            Dim Inicio As Date, Fin As Date, FiltroG As String, Rows() As DataRow
            Dim AusentismosTot As Integer

            ' Steps one month back from the cut-off end, with January wrapping to December of the
            ' previous year. InicioM and FinM are built from it as the 23rd of that month and the
            ' 22nd of the cut-off month.
            Dim MesCorteF As Integer = CInt(mPERIODO2.FechaCorteFinal.Month.ToString()) - 1
            Dim AñoCorteF As Integer = mPERIODO2.FechaCorteFinal.Year.ToString()
            If Not MesCorteF > 0 Then
                MesCorteF = 12
                AñoCorteF = AñoCorteF - 1
            End If
            Dim InicioM As Date = New Date(AñoCorteF, MesCorteF, 23)
            Dim FinM As Date = New Date(mPERIODO2.FechaCorteFinal.Year, mPERIODO2.FechaCorteFinal.Month, 22)

            Dim TblAusentismos As DataTable = mTRABAJADOR2.GetAusentismos()
            If TblAusentismos IsNot Nothing Then
                FiltroG = "(fecha_ausentismo>=#" & Format(mPERIODO2.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " &
                        "(fecha_ausentismo<=#" & Format(mPERIODO2.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " &
                        "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                Rows = TblAusentismos.Select(FiltroG)
                AusentismosTot = Rows.Length
            End If
            With mCONCEPTOS

                .Item("DAUS").Total = 0
                .Item("DAUS").Total = AusentismosTot

                ' Example: DVIG 15 with 3 absences leaves 12.
                .Item("DVIG").Total -= .Item("DAUS").Total

                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes net pay TOTA as PERC minus DEDU, rounded to whole units. The rounding difference is
    ''' stored in REDO and added to DEDU, so PERC minus DEDU equals the rounded TOTA.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ImporteTotal2 As Double
        Dim Redondeo2 As Double

        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                ' Math.Round rounds halves to even, so 1234.50 becomes 1234. Example: 1234.56
                ' rounds to 1235, REDO is -0.44 and DEDU falls by 0.44.
                ImporteTotal2 = System.Math.Round(.Item("TOTA").Total, 0)
                Redondeo2 = .Item("TOTA").Total - ImporteTotal2

                Redondeo2 = System.Math.Round(Redondeo2, 2)

                .Item("REDO").Total = Redondeo2

                .Item("TOTA").Total = ImporteTotal2

                ' REDO is folded into DEDU only after TOTA has been rounded; otherwise the
                ' difference would be counted before it is known.
                .Item("DEDU").Total += .Item("REDO").Total

            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_ so its exceptions are reported under this step's name. It
    ''' runs after 32, 32A, 32B and 33 have been set.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR,
                                    mPERIODO,
                                    mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the whole settlement for one worker in dependency order. The order is day counters,
    ''' perceptions, exempt and taxable totals, balances and deductions, income tax, the remaining
    ''' deductions, provisions and final totals. Steps read what earlier ones wrote in mCONCEPTOS,
    ''' so inserting or moving a call must be checked against those reads.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
                                       ByVal LiqPrestamos As Boolean)
        Try
            ' Day counters come first because the perceptions below price days from DIASF, DVIG,
            ' DNOM and related totals.
            c_DIASF_DiasFaltaInjustificada_FIN(
                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(
                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(
                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(
                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(
                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(
                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(
                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(
                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(
                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(
                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(
                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(
                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(
                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The seventh-day count runs only for "SEMANAL" periods whose TipoNomina is not "6".
            If mPERIODO.Categoria.Trim() = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim() <> "6" Then
                c_SEPD_SeptimoDia(
                                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime adds its taxable share to PGR1, like many perceptions after it, before
            ' c_PGR1_PERCEPCION_GRAVADA_ runs.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A runs before 20B and 21 so that DVAC and the seeded 21 exist when the vacation
            ' premium is computed.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR,
                                  mPERIODO,
                                  mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Indemnity concepts 32 to 33 are set before c_EXENTOS_INDEMNIZACION_ computes their
            ' exempt split.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B is added to PGR1 here, before p_41C_PREMIO_ASISTENCIA_CC_FIN_ overwrites 40B.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vouchers 45 and 49 are set here and read again by d_53_VALES_DESPENSA_FIN further
            ' down.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' fnAplicaPercepciones runs after all the individual perceptions and before the PERC
            ' total is built.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is computed here for the exempt, taxable and tax steps, and again near the end
            ' after the deductions and adjustments.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_EXEN_EXENTOS_NOMINA_(
                mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Balances and deductions run before the tax step, with LiqPrestamos passed through.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The settlement's AplicaPagoSubs flag reaches the tax calculation here.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR,
                                                mPERIODO,
                                                mCONCEPTOS,
                                                mANUALES,
                                                mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR,
                             mPERIODO,
                             mCONCEPTOS)

            d_51xx_REGLAMENTO_79_(mTRABAJADOR,
                             mPERIODO,
                             mCONCEPTOS,
                             mSALDOS)

            d_52_Imss(mTRABAJADOR,
                              mPERIODO,
                              mCONCEPTOS,
                              mANUALES,
                              mSALDOS,
                              mHORAsEXTRAS,
                              "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR,
                                    mPERIODO,
                                    mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            'no hay conceptos supletorios para pensiones en finiquitos
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The housing credit deduction is skipped when the worker has no DVIG days left.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR,
                                 mPERIODO,
                                 mCONCEPTOS,
                                 mANUALES,
                                 mSALDOS,
                                 mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR,
                                    mPERIODO,
                                    mCONCEPTOS,
                                    mANUALES)

            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR,
                                            mPERIODO,
                                            mCONCEPTOS,
                                            mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR,
                                            mPERIODO,
                                            mCONCEPTOS,
                                            mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 66 is computed only when there are DVIG days, and inside only when 56 is non-zero.
            ' Without DVIG days, 66 keeps its earlier value.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR,
                                  mPERIODO,
                                  mCONCEPTOS,
                                  mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR,
                                  mPERIODO,
                                  mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Provisions are computed after every deduction step.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The totals are rebuilt last, after all perceptions, deductions and adjustments, so
            ' PERC and DEDU reflect every change above.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR,
                                 mPERIODO,
                                 mCONCEPTOS)


        Catch ex As Exception
            ' An exception that escapes one of the calls stops the remaining steps. The
            ' calculation methods above catch their own exceptions inside their Try blocks, so
            ' their failures are shown in their own messages instead.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
