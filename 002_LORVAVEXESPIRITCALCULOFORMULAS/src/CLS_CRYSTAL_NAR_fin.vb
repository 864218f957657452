' Computes one worker's final-settlement amounts by reading and writing entries of a shared
' concept collection keyed by code strings such as "10", "EX10", "PGR1" and "DVIG". Each entry
' carries captured inputs (Capturado, Cap1 to Cap3) and results (Total, Exento, Gravado).
' ProcesarCalculoFiniquito drives the run in this order: day counts, earnings, indemnity
' exemptions, earning totals, deductions and tax, provisions and the net. Order matters because
' later methods read totals that earlier ones wrote, and many methods add with += into running
' sums such as PGR1, PGR2, PGR3, EXEN and EX44. Each method catches its own exceptions and shows a
' message box, so a failing step leaves partial values and the run goes on.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CONFIG
Imports LORVAVEX.ESPIRIT.COMUN
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_NAR_fin
    Inherits CLS_CRYSTAL_NAR

    Private OPERACION As String
#Region " METODOS "
    ''' <summary>
    ''' Splits double time (10), triple time (11) and the fixed overtime concepts 17 and 18 into
    ''' exempt and taxable parts. The exempt allowance TOPE_EXENTO is shared: 17 may only use what
    ''' 10 left, and 18 only what 10 and 17 left, so the three blocks must keep this order. Taxable
    ''' parts are added to PGR1. Exempt parts are stored in EX10, EX17 and EX18 and summed into EXEN
    ''' at the end. A worker whose daily wage does not exceed the minimum wage has the whole amount
    ''' exempt.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim FACTOR As Integer
            Dim SALARIO_MIN As Double
            Dim TOPE_EXENTO As Double
            mCONCEPTO = mCONCEPTOS
            'INICIALIZAR INCONSISTENCIAS
            With mTRABAJADOR
                ' Zeroing these first means a rerun over the same collection recomputes 10, 11 and
                ' EX10 from nothing instead of keeping an earlier result. When 10 is not captured,
                ' EX10 stays 0, and 17 and 18 then get the full allowance.
                mCONCEPTO("10").Total = 0
                mCONCEPTO("11").Total = 0
                mCONCEPTO("EX10").Total = 0

                ' FACTOR doubles the allowance once 10's Cap1 reaches 9. With a minimum wage of
                ' 100, Cap1 = 6 gives FACTOR 1 and TOPE_EXENTO = 100 * 5 * 1 = 500, while Cap1 = 9
                ' gives FACTOR 2 and 1000. Cap1 is read even when 10 is not captured, and the same
                ' FACTOR is reused for 17 and 18.
                FACTOR = IIf(mCONCEPTO("10").Cap1 < 9, 1, 2)
                ' PROCESAR DOBLES
                If mCONCEPTO("10").Capturado Then
                    SALARIO_MIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    TOPE_EXENTO = SALARIO_MIN * 5 * FACTOR
                    If mCONCEPTO("10").Cap1 <> 0 Then
                        ' Cap1 is hours: the hourly rate is the daily wage over 8 hours, paid
                        ' twice. With SueldoDiario 400 and Cap1 4 the total is 400 / 8 * 2 * 4 =
                        ' 400. When Cap1 is 0, Cap2 is taken as a ready amount instead.
                        mCONCEPTO("10").Total = (.SueldoDiario / 8) * 2 * mCONCEPTO("10").Cap1
                    Else
                        mCONCEPTO("10").Total = mCONCEPTO("10").Cap2
                    End If
                    ' Three cases are tested in order. A daily wage at or below the minimum makes
                    ' the whole total exempt. Otherwise half the total is exempt if that half fits
                    ' under TOPE_EXENTO. Otherwise exactly TOPE_EXENTO is exempt. With TOPE_EXENTO
                    ' 500, a total of 400 gives 200 exempt and 200 to PGR1, while a total of 1400
                    ' gives 500 exempt and 900 to PGR1.
                    If .SueldoDiario <= SALARIO_MIN Then
                        ' In this case nothing is added to PGR1 and Gravado comes out as 0.
                        mCONCEPTO("EX10").Total = mCONCEPTO("10").Total
                        mCONCEPTO("10").Exento = mCONCEPTO("10").Total
                        mCONCEPTO("10").Gravado = mCONCEPTO("10").Total - mCONCEPTO("10").Exento
                    ElseIf (mCONCEPTO("10").Total / 2) <= TOPE_EXENTO Then
                        mCONCEPTO("EX10").Total = mCONCEPTO("10").Total / 2
                        mCONCEPTO("PGR1").Total += (mCONCEPTO("10").Total / 2)
                        mCONCEPTO("10").Exento = mCONCEPTO("10").Total / 2
                        mCONCEPTO("10").Gravado = mCONCEPTO("10").Total - mCONCEPTO("10").Exento
                    Else
                        mCONCEPTO("EX10").Total = TOPE_EXENTO
                        mCONCEPTO("PGR1").Total += (mCONCEPTO("10").Total - TOPE_EXENTO)
                        mCONCEPTO("10").Exento = TOPE_EXENTO
                        mCONCEPTO("10").Gravado = mCONCEPTO("10").Total - mCONCEPTO("10").Exento
                    End If
                End If

                ' PROCESAR TRIPLES
                If mCONCEPTO("11").Capturado Then
                    ' Triple time is fully taxable: Cap1 hours at three times the hourly rate,
                    ' with no Cap2 fallback. With SueldoDiario 400 and Cap1 2 the total is 50 * 3
                    ' * 2 = 300, all of it added to PGR1.
                    mCONCEPTO("11").Total = (.SueldoDiario / 8) * 3 * mCONCEPTO("11").Cap1
                    mCONCEPTO("PGR1").Total += mCONCEPTO("11").Total
                    mCONCEPTO("11").Exento = 0
                    mCONCEPTO("11").Gravado = mCONCEPTO("11").Total - mCONCEPTO("11").Exento
                End If

                ' PROCESAR HORAS EXTRAS FIJAS
                If mCONCEPTO("17").Capturado Then
                    ' Fixed overtime uses Cap1 as days rather than hours, at twice the full daily
                    ' wage: SueldoDiario 300 with Cap1 1 gives 600. The cap is recomputed here
                    ' with the same FACTOR, so it exists even when 10 was not captured.
                    SALARIO_MIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    TOPE_EXENTO = SALARIO_MIN * 5 * FACTOR
                    If mCONCEPTO("17").Cap1 <> 0 Then
                        mCONCEPTO("17").Total = .SueldoDiario * 2 * mCONCEPTO("17").Cap1
                    Else
                        mCONCEPTO("17").Total = mCONCEPTO("17").Cap2
                    End If
                    ' The half-exempt test counts EX10 as already used. With TOPE_EXENTO 500 and
                    ' EX10 200, a 17 total of 600 gives 300 + 200 = 500, which fits, so 300 is
                    ' exempt. A total of 800 gives 400 + 200 = 600, which does not fit, so the
                    ' last branch grants only 500 - 200 = 300 exempt and adds the other 500 to
                    ' PGR1.
                    If .SueldoDiario <= SALARIO_MIN Then
                        mCONCEPTO("EX17").Total = mCONCEPTO("17").Total
                        mCONCEPTO("17").Exento = mCONCEPTO("17").Total
                        mCONCEPTO("17").Gravado = mCONCEPTO("17").Total - mCONCEPTO("17").Exento

                    ElseIf ((mCONCEPTO("17").Total / 2) + mCONCEPTO("EX10").Total) <= TOPE_EXENTO Then
                        mCONCEPTO("EX17").Total = mCONCEPTO("17").Total / 2
                        mCONCEPTO("PGR1").Total += (mCONCEPTO("17").Total / 2)
                        mCONCEPTO("17").Exento = mCONCEPTO("17").Total / 2
                        mCONCEPTO("17").Gravado = mCONCEPTO("17").Total - mCONCEPTO("17").Exento

                    Else
                        mCONCEPTO("EX17").Total = TOPE_EXENTO - mCONCEPTO("EX10").Total
                        ' The taxable part here is the total minus the exempt amount just stored,
                        ' so PGR1 receives exactly the share above the remaining allowance.
                        mCONCEPTO("PGR1").Total += (mCONCEPTO("17").Total - mCONCEPTO("EX17").Total)
                        mCONCEPTO("17").Exento = TOPE_EXENTO - mCONCEPTO("EX10").Total
                        mCONCEPTO("17").Gravado = mCONCEPTO("17").Total - mCONCEPTO("17").Exento
                    End If
                End If

                'PROCESAR HORAS EXTRAS UIW FIJAS
                If mCONCEPTO("18").Capturado Then
                    SALARIO_MIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    TOPE_EXENTO = SALARIO_MIN * 5 * FACTOR
                    If mCONCEPTO("18").Cap1 <> 0 Then
                        mCONCEPTO("18").Total = .SueldoDiario * 2 * mCONCEPTO("18").Cap1
                    Else
                        mCONCEPTO("18").Total = mCONCEPTO("18").Cap2
                    End If
                    ' For 18 the remaining allowance is whatever 10 and 17 have not used. With
                    ' TOPE_EXENTO 1000, EX10 300 and EX17 400, an 18 total of 800 gives 400 + 700
                    ' = 1100, which is over the limit. So only 1000 - 300 - 400 = 300 is exempt,
                    ' and 500 is added to PGR1.
                    If .SueldoDiario <= SALARIO_MIN Then

                        mCONCEPTO("EX18").Total = mCONCEPTO("18").Total
                        mCONCEPTO("18").Exento = mCONCEPTO("18").Total
                        mCONCEPTO("18").Gravado = mCONCEPTO("18").Total - mCONCEPTO("18").Exento

                    ElseIf ((mCONCEPTO("18").Total / 2) + mCONCEPTO("EX10").Total + mCONCEPTO("EX17").Total) <= TOPE_EXENTO Then

                        mCONCEPTO("EX18").Total = mCONCEPTO("18").Total / 2
                        mCONCEPTO("PGR1").Total += (mCONCEPTO("18").Total / 2)
                        mCONCEPTO("18").Exento = mCONCEPTO("18").Total / 2
                        mCONCEPTO("18").Gravado = mCONCEPTO("18").Total - mCONCEPTO("18").Exento

                    Else
                        mCONCEPTO("EX18").Total = TOPE_EXENTO - mCONCEPTO("EX10").Total - mCONCEPTO("EX17").Total
                        mCONCEPTO("PGR1").Total += (mCONCEPTO("18").Total - mCONCEPTO("EX18").Total)
                        mCONCEPTO("18").Exento = TOPE_EXENTO - mCONCEPTO("EX10").Total - mCONCEPTO("EX17").Total
                        mCONCEPTO("18").Gravado = mCONCEPTO("18").Total - mCONCEPTO("18").Exento
                    End If
                End If
                ' EXEN is added to, not assigned, so it has to hold its proper starting value
                ' before this method runs. All three exempt entries are added whether or not their
                ' concept was captured in this call, each contributing its current Total.
                mCONCEPTO("EXEN").Total += mCONCEPTO("EX10").Total    ' ACUMULAR EXENTO HORAS EXTRAS
                mCONCEPTO("EXEN").Total += mCONCEPTO("EX17").Total    ' ACUMULAR EXENTO HORAS EXTRAS FIJAS
                mCONCEPTO("EXEN").Total += mCONCEPTO("EX18").Total    ' ACUMULAR EXENTO HORAS EXTRAS UIW FIJAS
            End With

        Catch ex As Exception
            ' The error is shown to the user and swallowed. The function returns no value, and the
            ' caller moves on with whatever totals were written before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ' Corregido el 05 de Abril del 2010
    ' CORREGIDO PRIMA DOMINICAL PARA INTEGRAR LA PARTIDA
    ' SE INVESTIGO Y SOLO CUADRABA A TRES CIFRAS
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim TRAB_DIAS_EXENTOS As Double
            Dim SALARIO_MIN As Double
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS
                TRAB_DIAS_EXENTOS = mCONCEPTO("DVIG").Total - mCONCEPTO("DAUS").Total
                ' The Sunday premium has three sources, tried in order. Cap3 is a ready amount.
                ' Cap2 is a count of Sundays priced at the daily wage times
                ' gPARAMS02.PrimaDominical. Cap1 is a count priced the same way but subject to the
                ' exclusion checks below. In each branch the exempt part is at most one minimum
                ' wage per Sunday counted, and the rest goes to PGR1. The outer test lets a
                ' nonzero capture field start the calculation even when Capturado is False.
                If mCONCEPTO("19").Cap1 <> 0 Or mCONCEPTO("19").Cap2 <> 0 Or mCONCEPTO("19").Cap3 <> 0 Or mCONCEPTO("19").Capturado Then
                    If mCONCEPTO("19").Cap3 <> 0 Then
                        mCONCEPTO("19").Total = mCONCEPTO("19").Cap3
                        SALARIO_MIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' With a Cap3 amount, the Sunday count for the limit still comes from
                        ' Cap2. Cap3 500, Cap2 2 and a minimum wage of 100 give a limit of 200, so
                        ' 200 is exempt and 300 is added to PGR1. With Cap2 at 0 the limit is 0
                        ' and the whole amount is taxable.
                        If mCONCEPTO("19").Total > (SALARIO_MIN * mCONCEPTO("19").Cap2) Then
                            mCONCEPTO("EX19").Total = (SALARIO_MIN * mCONCEPTO("19").Cap2)
                            mCONCEPTO("PGR1").Total += (mCONCEPTO("19").Total - (SALARIO_MIN * mCONCEPTO("19").Cap2))
                            mCONCEPTO("19").Exento = SALARIO_MIN * mCONCEPTO("19").Cap2
                            mCONCEPTO("19").Gravado = mCONCEPTO("19").Total - mCONCEPTO("19").Exento
                        Else
                            mCONCEPTO("EX19").Total = mCONCEPTO("19").Total
                            mCONCEPTO("19").Exento = mCONCEPTO("19").Total
                            mCONCEPTO("19").Gravado = mCONCEPTO("19").Total - mCONCEPTO("19").Exento
                        End If
                    ElseIf mCONCEPTO("19").Cap2 <> 0 Then

                        ' Example: Cap2 of 2 Sundays, SueldoDiario 300 and a PrimaDominical rate
                        ' of 0.25 give 150. Against a limit of 2 * 100 = 200 it is fully exempt,
                        ' and PGR1 gets nothing.
                        mCONCEPTO("19").Total = mCONCEPTO("19").Cap2 * .SueldoDiario * gPARAMS02.PrimaDominical
                        SALARIO_MIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        If mCONCEPTO("19").Total > (SALARIO_MIN * mCONCEPTO("19").Cap2) Then
                            mCONCEPTO("EX19").Total = (SALARIO_MIN * mCONCEPTO("19").Cap2)
                            mCONCEPTO("PGR1").Total += (mCONCEPTO("19").Total - (SALARIO_MIN * mCONCEPTO("19").Cap2))
                            mCONCEPTO("19").Exento = SALARIO_MIN * mCONCEPTO("19").Cap2
                            mCONCEPTO("19").Gravado = mCONCEPTO("19").Total - mCONCEPTO("19").Exento
                        Else
                            mCONCEPTO("EX19").Total = mCONCEPTO("19").Total
                            mCONCEPTO("19").Exento = mCONCEPTO("19").Total
                            mCONCEPTO("19").Gravado = mCONCEPTO("19").Total - mCONCEPTO("19").Exento
                        End If

                    ElseIf mCONCEPTO("19").Cap1 <> 0 Then
                        ' The gPARAMS02 lists are matched by whole entry: the code and the list
                        ' are wrapped in commas, and a blank code never matches. These exits leave
                        ' the method before EX19 is added to EXEN.
                        If .TipoTrabajador.Trim() <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & .TipoTrabajador.Trim() & ",") <> 0 Then Exit Function
                        If .ClaveDepartamento.Trim() <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & .ClaveDepartamento.Trim() & ",") <> 0 Then Exit Function
                        If .ClavePuesto.Trim() <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & .ClavePuesto.Trim() & ",") <> 0 Then Exit Function
                        ' A worker whose first or second rest day reads DOMINGO after trimming
                        ' gets no premium from Cap1. The match is on exact text, so any other
                        ' spelling or letter case does not exclude the worker.
                        If .Descanso1.Trim() = "DOMINGO" Or .Descanso2.Trim() = "DOMINGO" Then Exit Function
                        ' The exclusion lists and the rest-day check guard only this Cap1 path;
                        ' the Cap3 and Cap2 captures above are priced without them.
                        mCONCEPTO("19").Total = mCONCEPTO("19").Cap1 * .SueldoDiario * gPARAMS02.PrimaDominical
                        SALARIO_MIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' The split works as above, but the limit uses Cap1 Sundays. Cap1 3,
                        ' SueldoDiario 500, rate 0.25 and minimum 100 give a total of 375 against
                        ' a limit of 300, so 300 is exempt and 75 goes to PGR1.
                        If mCONCEPTO("19").Total > (SALARIO_MIN * mCONCEPTO("19").Cap1) Then
                            mCONCEPTO("EX19").Total = (SALARIO_MIN * mCONCEPTO("19").Cap1)
                            mCONCEPTO("PGR1").Total += (mCONCEPTO("19").Total - (SALARIO_MIN * mCONCEPTO("19").Cap1))
                            mCONCEPTO("19").Exento = SALARIO_MIN * mCONCEPTO("19").Cap1
                            mCONCEPTO("19").Gravado = mCONCEPTO("19").Total - mCONCEPTO("19").Exento

                        Else
                            mCONCEPTO("EX19").Total = mCONCEPTO("19").Total
                            mCONCEPTO("19").Exento = mCONCEPTO("19").Total
                            mCONCEPTO("19").Gravado = mCONCEPTO("19").Total - mCONCEPTO("19").Exento
                        End If
                    End If
                End If
                ' This sum runs on every path that reaches it. That includes the case where no
                ' capture field is set, in which EX19 is added with its current Total.
                mCONCEPTO("EXEN").Total += mCONCEPTO("EX19").Total  ' ACUMULAR EXENTO PRIMA DOMINICAL

            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try

    End Function
#Region " METODOS VACACIONES "

#Region " METODOS PRIMA VACACIONES "
    ' CALCULA EL PAGO DE LAS VACACIONES PARA UN FINIQUITO
    ' SEGUN EL NUMERO DE ANTIGUEDAD DEL TRABAJADOR
    ' LAS PRESTACIONES CONTIENEN EL VALOR DE VACACIONES POR SEMESTRE
    ' SE DIVIDE ENTRE 365 PARA OBTENER EL VALOR PROPORCIONAL DE LOS DIAS
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
  ByVal mPERIODO As CLS_PERIODO, _
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
  ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Pays proportional vacation (20A). A captured 20A takes Cap1 as days at the daily wage,
        ' or Cap2 as an amount, all taxable into PGR1. Otherwise the days come either from the
        ' time since the last work anniversary (any ClaveFiniquito other than "F09") or from the
        ' FactoresDiferentes table ("F09"). Afterwards the days are copied to DVAC and used to
        ' seed 21.Cap1. p_21_PRIMA_VACACIONAL_FIN_ relies on that seeding, so this method has to
        ' run before it.
        Try
            Dim FACTOR As Integer
            Dim DIAS_PROPORCION As Double
            Dim DIAS_TRABAJADOS As Integer
            Dim FACTORCALCULO As Double
            Dim PAGO_VACACIONES As Double
            Dim PRIMA_VACACIONAL As Double
            Dim FECHA_ULTIMO_ANIVERSARIO As Date
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR_
                If mCONCEPTOS_.Item("20A").Capturado Then
                    If mCONCEPTOS_.Item("20A").Cap1 <> 0 Then
                        ' Captured vacation is fully taxable. Cap1 of 5 days at 300 adds 1500 to
                        ' PGR1. Cap2 is used as an amount only when Cap1 is 0.
                        mCONCEPTOS_.Item("20A").Total = mCONCEPTOS_.Item("20A").Cap1 * mTRABAJADOR_.SueldoDiario
                    Else
                        mCONCEPTOS_.Item("20A").Total = mCONCEPTOS_.Item("20A").Cap2
                    End If
                    mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("20A").Total
                    mCONCEPTOS_.Item("20A").Exento = 0
                    mCONCEPTOS_.Item("20A").Gravado = mCONCEPTOS_.Item("20A").Total - mCONCEPTOS_.Item("20A").Exento
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then ' SI FINIQUITO ES POR RENUNCIA TOME EL VALOR ABSOLUTO
                        DIAS_PROPORCION = 0
                        ' fnUltimoAniversario gives an anniversary of the hiring date. If
                        ' termination falls before it, one year is taken off, so the span starts
                        ' at the anniversary that precedes termination.
                        FECHA_ULTIMO_ANIVERSARIO = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < FECHA_ULTIMO_ANIVERSARIO Then
                            FECHA_ULTIMO_ANIVERSARIO = DateAdd(DateInterval.Year, -1, FECHA_ULTIMO_ANIVERSARIO)
                        End If
                        ' The + 1 counts both ends, so a termination on the anniversary itself
                        ' counts as one day.
                        DIAS_TRABAJADOS = DateDiff(DateInterval.Day, FECHA_ULTIMO_ANIVERSARIO, mFINIQUITO.FechaBaja) + 1
                        FACTORCALCULO = mTRABAJADOR_.PrestacionVacaciones / 365  ' FACTOR PROPORCIONAL (TABLA ANUAL DE PRESTACIONES POR ANTIG. A LEY) 
                        ' Example: 100 days in the span and PrestacionVacaciones 12 give 12 / 365
                        ' * 100 = 3.29 days, which at SueldoDiario 300 pays 986.30.
                        ' DIAS_PROPORCION starts at 0, so += gives the same result as a plain
                        ' assignment.
                        DIAS_PROPORCION += FACTORCALCULO * DIAS_TRABAJADOS
                        PAGO_VACACIONES = DIAS_PROPORCION * mTRABAJADOR_.SueldoDiario
                        PRIMA_VACACIONAL = (PAGO_VACACIONES + mCONCEPTOS_.Item("20A").Total) * (mTRABAJADOR_.PrestacionPrimaVacacional / 100)

                        ' Cap1 is overwritten with the computed days so that DVAC and concept 21
                        ' below read the same figure.
                        mCONCEPTOS_.Item("20A").Cap1 = DIAS_PROPORCION
                        mCONCEPTOS_.Item("20A").Total = PAGO_VACACIONES
                        mCONCEPTOS_.Item("PGR1").Total += PAGO_VACACIONES
                        mCONCEPTOS_.Item("20A").Exento = 0
                        mCONCEPTOS_.Item("20A").Gravado = mCONCEPTOS_.Item("20A").Total - mCONCEPTOS_.Item("20A").Exento
                        ' Clearing 21 here makes the seeding block at the end copy these new days
                        ' into 21.Cap1 and mark it captured, unless 21.Cap3 is nonzero.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False


                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then ' SI FINIQUITO ES POR RENUNCIA TOME EL VALOR ABSOLUTO
                        ' SI RENUNCIA PERSONNEL ASIGNO VACACIONES N VECES
                        ' TOMA LOS FACTORES -> YA QUE O ESTAN ASIGNADOS
                        Dim ANOS As Integer
                        Dim FACTORES_DIF As DataTable
                        Dim dr As DataRow
                        ' Whole years of service are the inclusive day count divided by 365 with
                        ' integer division, raised to at least 1. For example, 1000 days give 2,
                        ' and 200 days give 0, which becomes 1.
                        ANOS = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ANOS = ANOS \ 365
                        ANOS = IIf(ANOS <= 0, 1, ANOS)
                        DIAS_PROPORCION = 0
                        ' The lookup is keyed by company, the literal codes "SAE" and "SA", and
                        ' the year count. Only the first row is read, and a DBNull VACACIONES_DIF
                        ' counts as 0 days. A Nothing result leaves 0 days. A table with no rows
                        ' makes Rows(0) raise, which ends the method through the Catch.
                        FACTORES_DIF = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", ANOS)

                        If Not FACTORES_DIF Is Nothing Then
                            dr = FACTORES_DIF.Rows(0)
                            DIAS_PROPORCION = IIf(Not IsDBNull(dr("VACACIONES_DIF")), dr("VACACIONES_DIF"), 0)
                        End If
                        mCONCEPTOS_.Item("20A").Cap1 = DIAS_PROPORCION
                        ' In this branch the table days are priced at the daily wage: 6 days at
                        ' 300 give 1800, recorded as fully taxable.
                        mCONCEPTOS_.Item("20A").Total = DIAS_PROPORCION * mTRABAJADOR_.SueldoDiario
                        mCONCEPTOS_.Item("20A").Exento = 0
                        mCONCEPTOS_.Item("20A").Gravado = mCONCEPTOS_.Item("20A").Total - mCONCEPTOS_.Item("20A").Exento
                    End If
                End If

                ' DVAC mirrors 20A.Cap1 on every path. When 20A was captured with Cap2 as an
                ' amount, DVAC follows whatever Cap1 holds, which is 0 in that case.
                mCONCEPTOS("DVAC").Total = mCONCEPTOS_.Item("20A").Cap1

                ' 21 is seeded only when it has neither a Cap3 nor a capture flag, so a value
                ' entered by the user is kept. After the proportional branch above cleared 21,
                ' seeding happens whenever Cap3 is 0. The inner test repeats the Capturado check
                ' and also requires Cap1 to be 0.
                If mCONCEPTOS("21").Cap3 = 0 And Not mCONCEPTOS("21").Capturado Then
                    If mCONCEPTOS("21").Cap1 = 0 And Not mCONCEPTOS("21").Capturado Then
                        mCONCEPTOS("21").Cap1 = mCONCEPTOS_.Item("20A").Cap1
                        mCONCEPTOS("21").Capturado = True
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ' PROCESA LAS PRIMAS VACACIONALES EN EL FINIQUITO
    ' POR PRIMA VACACIONAL 
    ' POR PRIMA VACACIONAL EJERCICIO ANTERIOR
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' The choice between the captured and proportional prima vacacional helpers depends on
        ' 21.Capturado alone. p_20A_VacacionesProporcion may have set that flag and filled 21.Cap1
        ' with the proportional vacation days. So the captured helper can be reached without any
        ' user entry, and a change to either method has to keep this hand-off intact.
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCONCEPTOANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            With mTRABAJADOR
                If mCONCEPTO("21").Capturado Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
#End Region

#End Region ' METODOS VACACIONES

#Region " METODOS AGUINALDO "
    ' CALCULA EL AGUINALDO (PRESTACION DE LEY EN MEXICO)
    ' SE DETERMINA EL NUMERO DE DIAS A PAGARSE DE ACUERDO A LOS DIAS PROPORCIONALES

    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Pays the year-end bonus (30) for the settlement and splits it against an exempt limit:
        ' 30 minimum wages, less the exempt bonus already accumulated in the year. A captured 30
        ' takes Cap1 or Cap2 as an amount. For codes other than "F09", the days run from January 1
        ' of the termination year (or from hiring, if later), less absences. For "F09" they come
        ' from the FactoresDiferentes table. The taxable excess goes to PGR2, not PGR1.
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADOR = mTRABAJADOR
            Dim DIAS_TRABAJADOR As Integer
            Dim AUSENTISMOS As DataTable
            Dim DIAS_AUSENTISMO As Integer
            Dim DIAS_AGUINALDO As Integer
            Dim PAGO_AGUINALDO As Double
            Dim FACTOR_CALCULO As Double
            Dim SALARIO_MIN As Double
            Dim TOPE_EXENTO As Double
            Dim FECHA_INI As New Date

            With mTRABAJADOR
                If mCONCEPTO("30").Capturado Then
                    If mCONCEPTO("30").Cap1 <> 0 Then
                        mCONCEPTO("30").Total = mCONCEPTO("30").Cap1
                    ElseIf mCONCEPTO("30").Cap2 <> 0 Then
                        mCONCEPTO("30").Total = mCONCEPTO("30").Cap2
                    Else
                        mCONCEPTO("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then ' SI FINIQUITO ES POR RENUNCIA TOME EL VALOR ABSOLUTO
                        ' ESTABLECE FECHA INICIAL DE COMO DESDE ENERO O INGRESO DEL TRABAJADOR
                        FECHA_INI = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        ' Hiring inside the termination year moves the start to the hiring date.
                        ' If hiring is later than the termination date, the start passes it and
                        ' the day count below ends at 0.
                        If mFINIQUITO.FechaIngreso >= FECHA_INI Then
                            ' SI EL TRABAJADOR ENTRO EL AÑO
                            FECHA_INI = mFINIQUITO.FechaIngreso
                        End If
                        ' OBTIENE LOS DIAS DE AUSENTISMOS
                        AUSENTISMOS = .GetAusentismos()
                        ' Absences are counted only when the worker's absence table exists;
                        ' without it DIAS_AUSENTISMO stays 0.
                        If Not AUSENTISMOS Is Nothing Then
                            ' OBTIENE LOS DIAS DE AUSENTISMO
                            Dim FILTRO As String = "(fecha_ausentismo>=#" & Format(FECHA_INI, "MM/dd/yyyy") & "#) AND " & _
                                                   "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                                   "(tipo_ausentismo IN ('F','P','X','S'))"
                            Dim WHERE() As DataRow
                            ' Select returns one row per matching record in the inclusive window
                            ' with types F, P, X or S. Each row counts as one day, so two records
                            ' on the same date count twice.
                            WHERE = AUSENTISMOS.Select(FILTRO)
                            DIAS_AUSENTISMO = WHERE.Length
                        End If

                        ' DETERMINA SI TOMA EN CUENTA EL DIA DE SU BAJA
                        DIAS_TRABAJADOR = DateDiff(DateInterval.Day, FECHA_INI, mFINIQUITO.FechaBaja)
                        ' RESTA AUSENTISMOS AL DIAS INGRESADOS
                        DIAS_TRABAJADOR = DIAS_TRABAJADOR - DIAS_AUSENTISMO
                        ' SI EXISTIO EL DIA BAJA
                        If mFINIQUITO.FechaBaja >= FECHA_INI Then DIAS_TRABAJADOR += 1 Else DIAS_TRABAJADOR = 0
                        ' DIAS POR DERECHO DE AGUINALDO EN PROPORCION
                        FACTOR_CALCULO = mTRABAJADOR_.PrestacionAguinaldo / 365
                        ' DIAS PROPORCIONAL POR DIAS TRABAJADOS * DIAS PROPORCION 
                        DIAS_AGUINALDO = DIAS_TRABAJADOR
                        ' CALCULA EL PAGO DEL AGUINALDO
                        PAGO_AGUINALDO = FACTOR_CALCULO * DIAS_AGUINALDO * mTRABAJADOR_.SueldoDiario
                        ' ACTUALIZA EL REGISTRO POR PAGAR
                        mCONCEPTO("30").Cap1 = FACTOR_CALCULO * DIAS_AGUINALDO
                        ' Worked example: a start 199 days before termination gives DateDiff 199.
                        ' Minus 4 absence days that is 195, and plus 1 for the termination day it
                        ' is 196. With PrestacionAguinaldo 15, Cap1 becomes 15 / 365 * 196 = 8.05
                        ' days, and at SueldoDiario 300 the total is 2416.44.
                        mCONCEPTO("30").Total = PAGO_AGUINALDO
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then ' SI FINIQUITO ES POR RENUNCIA TOME EL VALOR ABSOLUTO
                        ' SI RENUNCIA PERSONNEL ASIGNO VACACIONES N VECES
                        ' TOMA LOS FACTORES -> YA QUE O ESTAN ASIGNADOS
                        Dim ANOS As Integer
                        Dim FACTORES_DIF As DataTable
                        Dim dr As DataRow
                        ' The year count works as in p_20A_VacacionesProporcion: inclusive days
                        ' divided by 365 with integer division, and at least 1.
                        ANOS = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ANOS = ANOS \ 365
                        ANOS = IIf(ANOS <= 0, 1, ANOS)
                        DIAS_AGUINALDO = 0
                        FACTORES_DIF = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", ANOS)

                        If Not FACTORES_DIF Is Nothing Then
                            dr = FACTORES_DIF.Rows(0)
                            ' The table value goes into an Integer, so a fractional AGUINALDO_DIF
                            ' is rounded to whole days (ties go to the even number) before it is
                            ' priced at the daily wage.
                            DIAS_AGUINALDO = IIf(Not IsDBNull(dr("AGUINALDO_DIF")), dr("AGUINALDO_DIF"), 0)
                        End If
                        mCONCEPTO("30").Cap1 = DIAS_AGUINALDO
                        mCONCEPTO("30").Total = DIAS_AGUINALDO * mTRABAJADOR_.SueldoDiario
                    End If

                End If

                ' Example: a minimum wage of 100 gives 3000. With 1000 already exempt this year,
                ' the remaining limit is 2000, so a bonus of 2416.44 is split into 2000 exempt and
                ' 416.44 added to PGR2. The floor at 0 keeps the limit from turning negative once
                ' the year's exemption is used up.
                SALARIO_MIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                SALARIO_MIN = SALARIO_MIN - mANUALES("EX30").AcumuladoAnual
                SALARIO_MIN = IIf(SALARIO_MIN < 0, 0, SALARIO_MIN)  ' SE AGREGO

                TOPE_EXENTO = SALARIO_MIN

                If mCONCEPTO("30").Total > TOPE_EXENTO Then
                    mCONCEPTO("EX30").Total = TOPE_EXENTO
                    mCONCEPTO("PGR2").Total += (mCONCEPTO("30").Total - mCONCEPTO("EX30").Total)    ' PGR2 
                    mCONCEPTO("30").Exento = TOPE_EXENTO
                    mCONCEPTO("30").Gravado = mCONCEPTO("30").Total - mCONCEPTO("30").Exento
                Else
                    ' Under the limit the whole bonus is exempt, and PGR2 receives 0.
                    mCONCEPTO("EX30").Total = mCONCEPTO("30").Total
                    mCONCEPTO("PGR2").Total += (mCONCEPTO("30").Total - mCONCEPTO("EX30").Total)    ' PGR2 
                    mCONCEPTO("30").Exento = mCONCEPTO("30").Total
                    mCONCEPTO("30").Gravado = mCONCEPTO("30").Total - mCONCEPTO("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function
#End Region ' METODOS AGUINALDO


    ''' <summary>
    ''' Sets the indemnity concept 32 from captured values or from the settlement record. It writes
    ''' only Cap1 and Total; Exento and Gravado are left to c_EXENTOS_INDEMNIZACION_, which the
    ''' driver calls after all indemnity methods. With ClaveFiniquito "F05" the captured branch is
    ''' never used, and Cap3 serves as the daily rate instead of the worker's daily wage.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("32")

            ' A captured 32 under "F05" falls through to the Else branch, where the "F05" pricing
            ' applies. In the captured branch, Cap1 is days at the daily wage, and Cap2 and Cap3
            ' are ready amounts, tried in that order.
            If mCONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario

                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' The settlement record fields are tried in a fixed order: an amount, then
                    ' months, then indemnity days, then seniority days. The first nonzero one
                    ' wins. When all are 0, Total and Cap1 keep their prior values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' With an amount, Cap1 is worked back into days: 9000 at SueldoDiario 300
                        ' gives 30 days.
                        mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        mCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each: 3 months give Cap1 90 and, at 300 a day, a
                        ' total of 27000.
                        mCONCEPTO.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        mCONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        mCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        mCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Under "F05" the daily rate is Cap3. An amount of 9000 with Cap3 450
                        ' gives Cap1 20 days, and 3 months give 90 days and 90 * 450 = 40500.
                        mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mCONCEPTO.Cap3
                        mCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mCONCEPTO.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        mCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mCONCEPTO.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        mCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mCONCEPTO.Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 32A from a captured amount (Cap1, then Cap2). Without a capture, it uses
    ''' seniority days for "F03" settlements or for workers whose Antiguedad is 15 or more. The
    ''' result is fully taxable and is added to PGR3. When not captured and neither condition holds,
    ''' Total keeps its prior value, and that value is still added to PGR3.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim salMin As Double
            mCONCEPTO = mCONCEPTOS
            salMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            Dim ANOS As Double
            If mCONCEPTOS("32A").Capturado = True Then
                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ANOS = mFINIQUITO.AntiguedadDias
                    ANOS = ANOS / 365
                    ' Years are AntiguedadDias over 365. They round up to the next whole year when
                    ' the fraction is 0.49 or more and stay fractional otherwise. For example,
                    ' 2010 days give 5.507, which becomes 6, while 1990 days give 5.452, which
                    ' stays 5.452.
                    If (ANOS - Decimal.Truncate(ANOS)) >= 0.49 Then
                        ANOS = Decimal.Truncate(ANOS) + 1
                    Else
                        ANOS = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS("32A").Cap1 = ANOS * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
                ' This block uses the same formula and inputs as the "F03" block, so a worker
                ' meeting both conditions ends with the same figures.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    ANOS = mFINIQUITO.AntiguedadDias
                    ANOS = ANOS / 365
                    If (ANOS - Decimal.Truncate(ANOS)) >= 0.49 Then
                        ANOS = Decimal.Truncate(ANOS) + 1
                    Else
                        ANOS = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS("32A").Cap1 = ANOS * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If

            End If
            ' PGR3 is added to on every path, captured or not. Exento 0 here is provisional:
            ' c_EXENTOS_INDEMNIZACION_ later reassigns Exento and Gravado for 32A.
            mCONCEPTOS("PGR3").Total += mCONCEPTOS("32A").Total
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes a captured retirement gratuity (Cap1, then Cap2, as amounts) and adds 32B's Total to
    ''' PGR2 as fully taxable. When 32B is not captured, its existing Total is still added.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            mCONCEPTO = mCONCEPTOS
            If mCONCEPTOS("32B").Capturado = True Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If
            mCONCEPTOS("PGR2").Total += mCONCEPTOS("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the seniority premium (33), with the daily base limited to twice
    ''' gPARAMS02.SalarioMinimoZona. A captured Cap1 counts days at that base, and Cap2 is an
    ''' amount. Without a capture, "F03" settlements and workers with Antiguedad of 15 or more get
    ''' PrimaAntiguedad days per year of service at the base; the two blocks use identical formulas.
    ''' Exempt and taxable parts are left to c_EXENTOS_INDEMNIZACION_, and no running sum is touched
    ''' here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim SALARIO_MIN As Double
            Dim ANOS As Double
            SALARIO_MIN = gPARAMS02.SalarioMinimoZona
            With mTRABAJADOR
                If mCONCEPTOS("33").Capturado = True Then
                    If mCONCEPTOS("33").Cap1 <> 0 Then
                        ' Example: with a zone minimum of 100 the base is at most 200. A worker
                        ' earning 350 a day with Cap1 12 gets 12 * 200 = 2400, while one earning
                        ' 180 gets 12 * 180 = 2160.
                        If .SueldoDiario > (SALARIO_MIN * 2) Then
                            mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (SALARIO_MIN * 2)
                        Else
                            mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * .SueldoDiario
                        End If
                    ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                    Else
                        mCONCEPTOS("33").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        ANOS = mFINIQUITO.Antiguedad
                        ' Years round up at a fraction of 0.49 or more and are truncated below it,
                        ' unlike 32A, which keeps the fraction. For example, 7.6 becomes 8 and 7.3
                        ' becomes 7.
                        If (ANOS - Decimal.Truncate(ANOS)) >= 0.49 Then
                            ANOS = Decimal.Truncate(ANOS) + 1
                        Else
                            ANOS = Decimal.Truncate(ANOS)
                        End If
                        If .SueldoDiario > (SALARIO_MIN * 2) Then
                            mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            ' Example: base 200, PrimaAntiguedad 12 and 8 years give 200 * 12 * 8
                            ' = 19200, with Cap1 holding the 12 days per year.
                            mCONCEPTOS("33").Total = (SALARIO_MIN * 2) * mFINIQUITO.PrimaAntiguedad * ANOS
                        Else
                            mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS("33").Total = .SueldoDiario * mFINIQUITO.PrimaAntiguedad * ANOS
                        End If
                    End If
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        ANOS = mFINIQUITO.Antiguedad
                        If (ANOS - Decimal.Truncate(ANOS)) >= 0.49 Then
                            ANOS = Decimal.Truncate(ANOS) + 1
                        Else
                            ANOS = Decimal.Truncate(ANOS)
                        End If
                        If .SueldoDiario > (SALARIO_MIN * 2) Then
                            mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS("33").Total = (SALARIO_MIN * 2) * mFINIQUITO.PrimaAntiguedad * ANOS
                        Else
                            mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS("33").Total = .SueldoDiario * mFINIQUITO.PrimaAntiguedad * ANOS
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 40B takes Cap1 as its amount. Its Total, captured or not, is then added to PGR1
    ''' as fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            mCONCEPTO = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR

            ' PROCESA EL PREMIO DE PUNTUALIDAD
            If mCONCEPTO("40B").Capturado Then
                mCONCEPTO("40B").Total = mCONCEPTO("40B").Cap1
            End If
            mCONCEPTO("PGR1").Total += mCONCEPTO("40B").Total
            mCONCEPTO("40B").Exento = 0
            mCONCEPTO("40B").Gravado = mCONCEPTO("40B").Total - mCONCEPTO("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ' 26/08/2006 :  PREMIO DE ASISTENCIA PARA EL ADMIN
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 41A prefers Cap2 as the amount, falls back to Cap1, and copies the result
        ' into 53E. The Total, captured or not, goes to PGR1 as fully taxable.
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            mCONCEPTO = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR

            ' PROCESA EL PREMIO DE ASISTENCIA
            If mCONCEPTO("41A").Capturado Then
                If mCONCEPTO("41A").Cap2 <> 0 Then
                    mCONCEPTO("41A").Total = mCONCEPTO("41A").Cap2
                Else
                    mCONCEPTO("41A").Total = mCONCEPTO("41A").Cap1
                End If
                mCONCEPTO("53E").Total = mCONCEPTO("41A").Total
            End If
            mCONCEPTO("PGR1").Total += mCONCEPTO("41A").Total
            mCONCEPTO("41A").Exento = 0
            mCONCEPTO("41A").Gravado = mCONCEPTO("41A").Total - mCONCEPTO("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ' 19/01/2008 :  PREMIO DE ASISTENCIA PARA EL ADMIN
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 41C is Cap1 days at the daily wage, and the same amount replaces 40B's Total
        ' with a zero exempt part. Only 41C's Total is added to PGR1 here; the copy in 40B is not
        ' added again by this method.
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            mCONCEPTO = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR

            ' PROCESA EL PREMIO DE ASISTENCIA
            If mCONCEPTO("41C").Capturado Then
                mCONCEPTO("41C").Total = mCONCEPTO("41C").Cap1 * mTRABAJADOR_.SueldoDiario
                mCONCEPTO("40B").Total = mCONCEPTO("41C").Total
                mCONCEPTO("40B").Exento = 0
                mCONCEPTO("40B").Gravado = mCONCEPTO("40B").Total - mCONCEPTO("40B").Exento
            End If
            mCONCEPTO("PGR1").Total += mCONCEPTO("41C").Total
            mCONCEPTO("41C").Exento = 0
            mCONCEPTO("41C").Gravado = mCONCEPTO("41C").Total - mCONCEPTO("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the worker's savings fund (44). A captured value takes the first nonzero of Cap1 to
    ''' Cap3 as a fully exempt amount. Otherwise the balance "54", when present, plus 42's Total for
    ''' this run becomes both Total and Exento. This method assigns EX44, while
    ''' p_44A_LiquidacionFondoAhorroEmpresa adds to it on its computed path, so for EX44 to hold
    ''' both parts this one must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("44")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
                mCONCEPTO.Exento = mCONCEPTO.Total
                mCONCEPTOS("EX44").Total = mCONCEPTO.Exento
            Else
                ' A missing balance leaves Total and Exento at their prior values, and 42's Total
                ' is then added on top. Example: a balance of 5000 with 42 at 200 gives 5200, all
                ' exempt.
                If Not mSALDOS("54") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS("54").Saldo
                    mCONCEPTO.Exento = mSALDOS("54").Saldo
                End If
                mCONCEPTO.Total += mCONCEPTOS("42").Total 'PR
                mCONCEPTO.Exento += mCONCEPTOS("42").Total 'PR
                mCONCEPTOS("EX44").Total = mCONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the same calculation for the company's share (44A) from balance "54A". Its captured
    ''' branch assigns EX44 and so replaces any worker part, while its computed branch adds to EX44.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("44A")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
                mCONCEPTO.Exento = mCONCEPTO.Total
                mCONCEPTOS("EX44").Total = mCONCEPTO.Exento
            Else
                If Not mSALDOS("54A") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS("54A").Saldo
                    mCONCEPTO.Exento = mSALDOS("54A").Saldo
                End If
                mCONCEPTO.Total += mCONCEPTOS("42").Total 'PR
                mCONCEPTO.Exento += mCONCEPTOS("42").Total 'PR
                mCONCEPTOS("EX44").Total += mCONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes grocery vouchers (45) and their exempt share, limited to one minimum wage per day
    ''' counted. The day count prefers DNOM over DVIG and adds SEPD and DPEND. A captured 45 takes
    ''' Cap1 as the amount; otherwise the amount is the daily wage times the days times a rate
    ''' chosen by worker type. The exempt part goes to EX49, 49.Exento and EXEN, and the part of
    ''' 45's Total above it goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS
            Dim FACTOR As Double
            Dim mPERIODO_ As CLS_PERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim PERIODO As Double
            Dim TOPE As Double
            Dim SALARIO_MIN As Double
            Dim TOT_MES As Double
            Dim DIAS_CALCULO As Integer
            Dim MONTO As Double
            Dim MONTO_MES As Double
            ' CALCULAR CONCEPTOS ACUMULADOS DEL MES EN CURSO
            Dim FACTOR_VALES As Double
            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR

            ' ACUMULADOS MES ANTERIOR
            FACTOR = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR_.Clave.Trim(), _
                                                                    mPERIODO_.Ejercicio, _
                                                                    mPERIODO_.MesAcumula)
            ' ACUMULADOS MES ACTUAL
            FACTOR += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR_.Clave.Trim(), _
                                                                   mPERIODO_.Ejercicio, _
                                                                   mPERIODO_.MesAcumula)

            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS
                mACUMULADOS = mANUALES
                ' DNOM wins whenever it is nonzero. DVIG is used only when DNOM is 0, and with
                ' both at 0 DIAS_CALCULO stays 0.
                If mCONCEPTO("DVIG").Total <> 0 And mCONCEPTO("DNOM").Total = 0 Then DIAS_CALCULO = mCONCEPTO("DVIG").Total
                If mCONCEPTO("DVIG").Total = 0 And mCONCEPTO("DNOM").Total <> 0 Then DIAS_CALCULO = mCONCEPTO("DNOM").Total
                If mCONCEPTO("DVIG").Total <> 0 And mCONCEPTO("DNOM").Total <> 0 Then DIAS_CALCULO = mCONCEPTO("DNOM").Total
                ' DETERMINA LOS DIAS LABORADOS
                DIAS_CALCULO = DIAS_CALCULO + mCONCEPTO("SEPD").Total + mCONCEPTO("DPEND").Total

                '20090914
                SALARIO_MIN = gPARAMS02.SalarioMinimoZona
                ' Multiplying by 30 and then dividing by 30 leaves one minimum wage per day: a
                ' minimum of 100 and 15 days give TOPE 1500.
                TOPE = SALARIO_MIN * 30
                ' CALCULA FACTOR DIARIO VALES : 53
                TOPE = TOPE / 30 * DIAS_CALCULO
                '20090914

                MONTO = 0
                mCONCEPTO("45").Total = MONTO
                If mCONCEPTO("45").Capturado Then
                    MONTO = mCONCEPTO("45").Cap1
                Else
                    Dim FACTOR_PRD As Double
                    ' Worker types whose first letter is "S" use ValesDespensaSp, and all others
                    ' use ValesDespensaCp. Example: SueldoDiario 300, 15 days and a rate of 0.1
                    ' give 450.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                        FACTOR_PRD = gPARAMS02.ValesDespensaSp
                    Else
                        FACTOR_PRD = gPARAMS02.ValesDespensaCp
                    End If

                    MONTO = .SueldoDiario * DIAS_CALCULO * FACTOR_PRD
                End If
                mCONCEPTO("45").Total = MONTO
                ' The limit and the exempt split run only for a nonzero amount with no Cap2.
                ' Otherwise EX49, 49, EXEN and PGR1 are left untouched.
                If MONTO <> 0 And mCONCEPTO("45").Cap2 = 0 Then
                    ' VERIFICAR SI TIENE TOPE DE VALES
                    ' VERIFICA EL MONTO DE LO ACUMULADO CONTRA EL TOPE
                    If TOPE > 0 Then
                        ' When this amount plus the month's accumulated vouchers passes TOPE, the
                        ' amount is replaced by TOPE itself.
                        If MONTO + mACUMULADOS("45").AcumuladoMensual > TOPE Then MONTO = TOPE ' topar vales
                    End If
                    'TOPADO
                    If MONTO - Decimal.Truncate(MONTO) > 0.5 Then
                        MONTO = Decimal.Truncate(MONTO) + 1
                    Else
                        MONTO = Decimal.Truncate(MONTO)
                    End If
                    ' SI VALE ES EXENTO
                    FACTOR_VALES = IIf(mCONCEPTO("45").Total + mACUMULADOS("45").AcumuladoMensual <= TOPE, mCONCEPTO("45").Total, TOPE)

                    ' The exempt amount is the full Total while Total plus the month's
                    ' accumulation stays within TOPE. With Total 450, 900 accumulated and TOPE
                    ' 1500, the sum 1350 fits, so 450 is exempt and PGR1 gets 0. Past the limit,
                    ' TOPE itself is recorded as exempt.
                    mCONCEPTO("EX49").Total = FACTOR_VALES
                    mCONCEPTO("EXEN").Total += mCONCEPTO("EX49").Total ' VALES DE DESPENSA EXENTOS
                    mCONCEPTO("PGR1").Total += (mCONCEPTO("45").Total - mCONCEPTO("EX49").Total)
                    mCONCEPTO("49").Exento = FACTOR_VALES ' VALES DE DESPENSA EXENTOS
                    mCONCEPTO("49").Gravado = mCONCEPTO("49").Total - mCONCEPTO("49").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    ' AGREGADO EL 3 FEBRERO DEL 2009
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes the voucher complement (45A) only when captured. Cap2 is a ready amount;
        ' otherwise Cap1 is a monthly amount prorated over 30 days by this run's days and limited
        ' to 30 minimum wages rounded to whole units. The days are DVIG, DVAC, SEPD and DPEND,
        ' less DAUS, plus DIASO. Without a capture, Total stays 0 after the reset. The result goes
        ' to PGR1 as fully taxable.
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim DIAS_LABORADOS_AC As Double
            Dim DIAS_LABORADOS_ACTUALES As Double
            Dim DIAS_LABORADOS_MES As Double
            Dim SALARIO_MIN As Double
            Dim DIAS_MES As Double
            Dim TOPE As Double
            mCONCEPTO = mCONCEPTOS
            With mTRABAJADOR
                mCONCEPTO("45A").Total = 0
                .LoadKardexBasico()
                DIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' CALCULA FACTOR DIARIO VALES
                DIAS_LABORADOS_ACTUALES = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                DIAS_LABORADOS_ACTUALES -= mCONCEPTOS("DAUS").Total ' RESTAR LOS DIAS DE AUSENTISMO
                DIAS_LABORADOS_ACTUALES += mCONCEPTOS("DIASO").Total ' SUMAR LOS DIAS DE PERMISO SOLIDARIO
                DIAS_LABORADOS_AC = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                DIAS_LABORADOS_AC -= mANUALES("DAUS").AcumuladoMensual ' RESTAR LOS DIAS DE AUSENTISMO
                DIAS_LABORADOS_AC += mANUALES("DIASO").AcumuladoMensual ' SUMAS LOS DIAS SOLIDARIOS
                DIAS_LABORADOS_MES = DIAS_LABORADOS_ACTUALES + DIAS_LABORADOS_AC
                SALARIO_MIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                TOPE = SALARIO_MIN * 30
                TOPE = Math.Round(TOPE, 0)
                If mCONCEPTOS("45A").Capturado Then
                    If mCONCEPTOS("45A").Cap2 <> 0 Then
                        mCONCEPTOS("45A").Total = mCONCEPTOS("45A").Cap2
                    Else
                        ' Example: Cap1 600 and 12 days give 600 / 30 * 12 = 240. With a minimum
                        ' of 100 the limit is 3000, so nothing is cut.
                        mCONCEPTOS("45A").Total = (mCONCEPTOS("45A").Cap1 / 30) * DIAS_LABORADOS_ACTUALES
                        If mCONCEPTOS("45A").Total > TOPE Then
                            mCONCEPTOS("45A").Total = TOPE
                        End If
                    End If
                Else

                End If

                mCONCEPTOS("PGR1").Total += mCONCEPTOS("45A").Total
                mCONCEPTOS("45A").Exento = 0
                mCONCEPTOS("45A").Gravado = mCONCEPTOS("45A").Total - mCONCEPTOS("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    'SE AGREGO EL 08 DE MARZO
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Settles the savings box (49Y). When captured it takes the first nonzero of Cap1 to Cap3;
        ' otherwise it takes the balance "64" when that exists. No exempt amount or running sum is
        ' touched here.
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTO = mCONCEPTOS("49Y")
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' Without a "64" balance and without a capture, Total keeps its prior value.
                If Not mSALDOS("64") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    'SE AGREGO EL 08 DE MARZO
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Concept 49Z is set only from a capture, taking the first nonzero of Cap1 to Cap3.
        ' Without a capture its Total is left as it is.
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTO = mCONCEPTOS("49Z")
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ' CALCULA EL IMPUESTO SUSCEPTIBLE DE COMPENSAR
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the monthly tax to withhold (51) or the credit to pay (51A). The base is PGR1
        ' plus PGR1 accumulated in the month, unless PGR1 is captured. The tax comes from the
        ' GetTablaImpuestos113 row as (base - lower limit) * rate + fixed fee, less tax already
        ' withheld this month. The credit is the fixed fee from GetTablaImpuestos115, less credit
        ' already given. A positive difference is withheld; otherwise it is paid, prorated by
        ' days. Captures on IMP1, CRED, 51 and 51A override the computed values.
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim DIAS_TRABAJADOS As Double
            Dim DIFERENCIA_PAGAR As Double
            Dim PERIODO_DEPAGO As Integer
            Dim SUELDO_COTIZACION As Double
            Dim ISPT_ACUMULADO As Double
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS
                Dim TABLA_ISPT As CLS_TABLAS_IMPUESTOS
                Dim TABLA_SUBSIDIO As CLS_TABLAS_IMPUESTOS
                Dim TABLA_CREDITO As CLS_TABLAS_IMPUESTOS
                PERIODO_DEPAGO = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                ' PARA CALCULAR EL ISPT DEL MES
                ' CALCULAR EL SUELDO DIARIO X LOS DIAS TRABAJADOS Y GRABADO.
                DIAS_TRABAJADOS = mCONCEPTO("DVIG").Total + mCONCEPTO("DVAC").Total + mCONCEPTO("SEPD").Total + mCONCEPTO("DPEND").Total
                If PERIODO_DEPAGO <= 0 Then PERIODO_DEPAGO = 1
                If mCONCEPTOS("PGR1").Capturado Then
                    ' A captured PGR1 replaces both the concept's Total and the base, and the
                    ' month's accumulation is then not added.
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                    SUELDO_COTIZACION = mCONCEPTOS("PGR1").Total
                Else
                    SUELDO_COTIZACION = mCONCEPTOS("PGR1").Total + mANUALES("PGR1").AcumuladoMensual
                End If
                ' valor vigente del periodo
                TABLA_ISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SUELDO_COTIZACION)
                TABLA_SUBSIDIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SUELDO_COTIZACION)
                TABLA_CREDITO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SUELDO_COTIZACION)
                ' CALCULAR EL ISPT ENTERO DEL MES MES 
                If mCONCEPTOS("IMP1").Capturado Then
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                Else
                    Dim LIMITE_INFERIOR As Double
                    Dim CUOTA_FIJA As Double
                    Dim EXCEDENTE As Double
                    LIMITE_INFERIOR = TABLA_ISPT.LimiteInferior
                    CUOTA_FIJA = TABLA_ISPT.CuotaFija
                    EXCEDENTE = TABLA_ISPT.Excedente / 100
                    ' Example: a base of 10000, a lower limit of 8000, a rate of 20 (divided by
                    ' 100 to 0.2) and a fixed fee of 1000 give 1400. With 600 already withheld
                    ' this month, IMP1 is 800.
                    ISPT_ACUMULADO = ((SUELDO_COTIZACION - LIMITE_INFERIOR) * EXCEDENTE) + CUOTA_FIJA
                    mCONCEPTOS("IMP1").Total = ISPT_ACUMULADO - mANUALES("IMP1").AcumuladoMensual
                End If
                If mCONCEPTOS("CRED").Capturado Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                Else
                    ' SUBSIDIO
                    Dim CUOTA_FIJA As Double
                    CUOTA_FIJA = TABLA_CREDITO.CuotaFija
                    ' Example: a table fee of 200 with 50 already credited this month gives CRED
                    ' 150. Against IMP1 800, the difference of 650 goes to 51, and 51A is 0.
                    mCONCEPTOS("CRED").Total = CUOTA_FIJA - mANUALES("CRED").AcumuladoMensual
                End If
                DIFERENCIA_PAGAR = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
                If DIFERENCIA_PAGAR > 0 Then
                    mCONCEPTOS("51").Total = DIFERENCIA_PAGAR
                    mCONCEPTOS("51A").Total = 0
                Else
                    mCONCEPTOS("51").Total = 0
                    ' A zero or negative difference is spread over a 30-day month by the run's
                    ' days and stays negative in 51A. For example, IMP1 100 and CRED 250 give
                    ' -150, which over 15 days is -75.
                    DIFERENCIA_PAGAR = DIFERENCIA_PAGAR / 30 * DIAS_TRABAJADOS
                    mCONCEPTOS("51A").Total = DIFERENCIA_PAGAR
                End If
                If mCONCEPTOS("51").Capturado Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                    mCONCEPTOS("51A").Total = 0
                End If
                ' Captures on 51 and 51A are applied last, and each zeroes the other. If both are
                ' captured, 51A wins because it is checked second.
                If mCONCEPTOS("51A").Capturado Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                    mCONCEPTOS("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Deduction 53 takes a captured Cap1, or otherwise 45's Total, with a negative 45 giving 0. It
    ''' depends on p_45_ValesDespensa_FIN having run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS

            mCONCEPTO = mCONCEPTOS
            If mCONCEPTO("53").Capturado Then
                mCONCEPTO("53").Total = mCONCEPTO("53").Cap1
            ElseIf mCONCEPTO("45").Total < 0 Then
                mCONCEPTO("53").Total = 0
            Else
                mCONCEPTO("53").Total = mCONCEPTO("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
#Region " METODOS FONDO DE AHORRO "
    ' CALCULA LA LIQUIDACION DEL FONDO DE AHORRO AL TRABAJADOR (BAJAS)
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Concept 54B takes the first nonzero of Cap1 to Cap3 when captured. Otherwise it is the
        ' balances "54" and "54A" plus twice 42's Total, less the 54B already accumulated this
        ' year. The balances are read only when "54" exists; otherwise Total is left as it is.
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim APORT_ACTUAL As Double
            APORT_ACTUAL = mANUALES("54B").AcumuladoAnual
            mCONCEPTO = mCONCEPTOS("54B")
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                If Not mSALDOS("54") Is Nothing Then
                    ' Example: balances of 5000 and 5000, 42 at 200 and 1000 already accumulated
                    ' give 5000 + 5000 + 400 - 1000 = 9400.
                    mCONCEPTO.Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (mCONCEPTOS_("42").Total * 2) - APORT_ACTUAL
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

#End Region
    ' CALCULA LA CUOTA SINDICAL DE ACUERDO A LA CATEGORIA
    ' SI EL TRABAJADOR ES MAYOR ASIGNA LO ESTABLECIDO EN EL PARAMETRO DE CAPTURA
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the union fee (58) after resetting it to 0. A capture takes Cap1; otherwise a
        ' fee is set only when DVIG is nonzero. The flat gPARAMS02.CuotaSindicalMonto applies to
        ' category "S" workers outside the listed companies when that parameter is nonzero, and to
        ' company "005" outside branch "005". Remaining category "S" workers get 3 percent of the
        ' daily wage per DNOM day in company "003", or a top-up to twice the parameter in company
        ' "009". Any other case stays 0.
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS
            Dim SALARIO_MIN As Double
            mCONCEPTO = mCONCEPTOS
            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            mACUMULADOS = mANUALES
            SALARIO_MIN = gPARAMS02.SalarioMinimoZona
            ' Resetting first means a run that matches no rule leaves 58 at 0 rather than at an
            ' earlier value.
            mCONCEPTO("58").Total = 0
            ' IMPORTANTE APARTIR DE LA QUINCENA DE AGOSTO 2008, EL MONTO DE LA CAPTURA
            ' SERA EL MONTO DE LA CUOTA SINDICAL QUE SERA DESCONTADA 

            If mCONCEPTO("58").Capturado Then                                 ' SE CAPTURO
                mCONCEPTO("58").Total = mCONCEPTO("58").Cap1                  ' SE TOMA EL MONTO DE LA CAPTURA
            ElseIf mCONCEPTO("DVIG").Total <> 0 Then                          ' ALGO A TRABAJADO!
                ' And binds tighter than Or, so the test is (category, parameter and company
                ' exclusions) Or (company "005" with another branch). Both sides are always
                ' evaluated, because And and Or do not short-circuit.
                If (mTRABAJADOR_.CategoriaFactor.Trim() = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And mTRABAJADOR_.ClaveCompania.Trim() <> "001" And _
                                                                        mTRABAJADOR_.ClaveCompania.Trim() <> "002" And _
                                                                        mTRABAJADOR_.ClaveCompania.Trim() <> "003" And _
                                                                        mTRABAJADOR_.ClaveCompania.Trim() <> "004" And _
                                                                        mTRABAJADOR_.ClaveCompania.Trim() <> "006" And _
                                                                        mTRABAJADOR_.ClaveCompania.Trim() <> "012" And _
                                                                        mTRABAJADOR_.ClaveCompania.Trim() <> "009") Or _
                ((mTRABAJADOR_.ClaveCompania.Trim() = "005") And (mTRABAJADOR_.ClaveSucursal.Trim() <> "005")) Then
                    ' OBTIENE LA CUOTA SINDICAL DEL PARAMETRO Y REGISTRA
                    mCONCEPTO("58").Total = gPARAMS02.CuotaSindicalMonto

                ElseIf (mTRABAJADOR_.CategoriaFactor.Trim() = "S") Then  ' SINDICALIZADO
                    If mTRABAJADOR_.ClaveCompania.Trim() = "003" Then
                        ' Example: SueldoDiario 300 and DNOM 15 give 300 * 0.03 * 15 = 135.
                        mCONCEPTO("58").Total = (mTRABAJADOR_.SueldoDiario * 0.03) * mCONCEPTO("DNOM").Total
                    ElseIf (mTRABAJADOR_.ClaveCompania.Trim() = "009" And mCONCEPTO("DNOM").Total > 0) Then
                        ' Example: a parameter of 100 with 80 already deducted this month gives
                        ' 200 - 80 = 120.
                        mCONCEPTO("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mACUMULADOS("58").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

#Region " METODOS DESCUENTOS SINDICALES "
    ''' <summary>
    ''' Deduction 58A applies to companies "009" and "012", for category "S" workers with at least
    ''' one DNOM day. A capture takes Cap1; otherwise the month's deductions are topped up to 69.
    ''' With 40 already deducted, 29 is charged. At 69 or more nothing is written, and Total keeps
    ''' its prior value.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            mCONCEPTOS_ = mCONCEPTOS
            mACUMULADOS = mANUALES
            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR

            If mTRABAJADOR_.ClaveCompania.Trim() = "009" Or mTRABAJADOR_.ClaveCompania.Trim() = "012" Then
                If mTRABAJADOR_.CategoriaFactor.Trim() = "S" And mCONCEPTOS_("DNOM").Total >= 1 Then
                    If mCONCEPTOS_("58A").Capturado Then
                        mCONCEPTOS_("58A").Total = mCONCEPTOS_("58A").Cap1
                    ElseIf mACUMULADOS("58A").AcumuladoMensual < 69 Then
                        mCONCEPTOS_("58A").Total = 69 - mACUMULADOS("58A").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same top-up as 58A to 58B, with a monthly target of 5: with 2 already deducted,
    ''' 3 is charged.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            mCONCEPTOS_ = mCONCEPTOS
            mACUMULADOS = mANUALES
            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR

            If mTRABAJADOR_.ClaveCompania.Trim() = "009" Or mTRABAJADOR_.ClaveCompania.Trim() = "012" Then
                If mTRABAJADOR_.CategoriaFactor.Trim() = "S" And mCONCEPTOS_("DNOM").Total >= 1 Then
                    If mCONCEPTOS_("58B").Capturado Then
                        mCONCEPTOS_("58B").Total = mCONCEPTOS_("58B").Cap1
                    ElseIf mACUMULADOS("58B").AcumuladoMensual < 5 Then
                        mCONCEPTOS_("58B").Total = 5 - mACUMULADOS("58B").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region ' METODOS DESCUENTOS SINDICALES

    ''' <summary>
    ''' Deduction 66 applies only when 56 has a nonzero Total; otherwise it is 0. A capture takes
    ''' the first nonzero of Cap1 to Cap3. Without a capture, the bimonthly accumulation is topped
    ''' up to gPARAMS02.PolizaSeguroInfonavit. A parameter of 30 with 15 accumulated charges 15, and
    ''' an accumulation of 30 or more charges 0. The driver calls this only when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            mCONCEPTO = mCONCEPTOS
            mACUMULADOS = mANUALES
            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            If mCONCEPTO("56").Total <> 0 Then
                If mCONCEPTO("66").Capturado Then
                    If mCONCEPTO("66").Cap1 <> 0 Then
                        mCONCEPTO("66").Total = mCONCEPTO("66").Cap1
                    ElseIf mCONCEPTO("66").Cap2 <> 0 Then
                        mCONCEPTO("66").Total = mCONCEPTO("66").Cap2
                    ElseIf mCONCEPTO("66").Cap3 <> 0 Then
                        mCONCEPTO("66").Total = mCONCEPTO("66").Cap3
                    Else
                        mCONCEPTO("66").Total = mCONCEPTO("66").Cap1
                    End If
                Else
                    If mACUMULADOS("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        mCONCEPTO("66").Total = gPARAMS02.PolizaSeguroInfonavit - mACUMULADOS("66").AcumuladoBimestral
                    Else
                        mCONCEPTO("66").Total = 0
                    End If
                End If
            Else
                mCONCEPTO("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 99 is set only from a capture (Cap1). Without a capture its Total is not touched.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mPERIODO_ As CLS_PERIODO
            Dim TOTAL_DESCUENTOS As Double
            mCONCEPTO = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            If mCONCEPTO("99").Capturado Then
                mCONCEPTO("99").Total = mCONCEPTO("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " DIAS CONCEPTOS "

    ''' <summary>
    ''' Counts absence records of type 'I' into DINCAP. The window uses the cut-off dates when
    ''' gPARAMS02.TipoCorteIncapacidades is "A" and the period dates otherwise. Its start moves to
    ''' the worker's last movement date when that date lies inside the window. A capture takes Cap1
    ''' and ends the method before any counting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mPERIODO_ As CLS_PERIODO
            mCONCEPTO = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            Dim DIAS_CALCULO As Integer = 0
            Dim MES As Integer = 0
            Dim INCAPACIDADES As DataTable
            Dim DIAS_INCAPACIDAD As Integer = 0
            If mCONCEPTO("DINCAP").Capturado Then
                mCONCEPTO("DINCAP").Total = mCONCEPTO("DINCAP").Cap1
                Exit Function
            End If

            Dim FECHA_INICIO As Date
            Dim FECHA_FINAL As Date

            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                FECHA_INICIO = mPERIODO_.FechaCorteInicial
                FECHA_FINAL = mPERIODO_.FechaCorteFinal
            Else
                FECHA_INICIO = mPERIODO_.FechaInicial
                FECHA_FINAL = mPERIODO_.FechaFinal
            End If

            ' Moving the start keeps days before the worker's latest movement out of the count,
            ' while the end of the window stays fixed.
            If mTRABAJADOR_.FechaUltimoMov >= FECHA_INICIO And _
                   mTRABAJADOR_.FechaUltimoMov <= FECHA_FINAL Then
                FECHA_INICIO = mTRABAJADOR_.FechaUltimoMov
            End If

            INCAPACIDADES = mTRABAJADOR_.GetAusentismos()
            ' OBTIENE LOS DIAS DE INCAPACIDADES
            If Not INCAPACIDADES Is Nothing Then
                Dim filtro As String = "(fecha_ausentismo>=#" & Format(FECHA_INICIO, "MM/dd/yyyy") & "#) AND " & _
                                       "(fecha_ausentismo<=#" & Format(FECHA_FINAL, "MM/dd/yyyy") & "#) AND " & _
                                       "(tipo_ausentismo IN ('I'))"
                Dim where() As DataRow
                where = INCAPACIDADES.Select(filtro)
                ' Each matching record counts as one day, and with no absence table the count is
                ' 0.
                DIAS_INCAPACIDAD = where.Length
            End If

            mCONCEPTOS("DINCAP").Total = DIAS_INCAPACIDAD

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absence days for DIASF from the global gdtFALTAS table, matching rows by worker key
    ''' in column cve146. A capture takes Cap1. Counting happens only when gPARAMS02.PagoVigencia is
    ''' "NO"; with any other value, DIASF is left untouched.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mPERIODO_ As CLS_PERIODO
            Dim DIAS_CALCULO As Integer = 0

            mCONCEPTO = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO

            ' OBTENER LAS FALTAS
            If mCONCEPTO("DIASF").Capturado Then
                mCONCEPTO("DIASF").Total = mCONCEPTO("DIASF").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim FECHA_INICIO As Date
                Dim FECHA_FINAL As Date
                Dim DIAS_FALTA As DataRow()
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIO = mPERIODO_.FechaCorteInicial
                    FECHA_FINAL = mPERIODO_.FechaCorteFinal
                Else
                    FECHA_INICIO = mPERIODO_.FechaInicial
                    FECHA_FINAL = mPERIODO_.FechaFinal
                End If

                If mTRABAJADOR_.FechaUltimoMov >= FECHA_INICIO And _
                   mTRABAJADOR_.FechaUltimoMov <= FECHA_FINAL Then
                    FECHA_INICIO = mTRABAJADOR_.FechaUltimoMov
                End If
                ' Doubling single quotes keeps a key containing an apostrophe inside the filter's
                ' string literal, so Select matches it as written.
                Dim filtro As String = "(cve146='" & mTRABAJADOR_.Clave.Trim().Replace("'", "''") & "')"
                DIAS_FALTA = gdtFALTAS.Select(filtro)
                ' SI EXISTEN FALTAS
                DIAS_CALCULO = DIAS_FALTA.Length
                ' For payroll type "1" the count is capped at 6, so 8 matching rows give 6. Cap1
                ' and Total both receive the count.
                If mTRABAJADOR_.ClaveTipoNomina.Trim() = "1" And DIAS_CALCULO > 6 Then DIAS_CALCULO = 6
                mCONCEPTO("DIASF").Cap1 = DIAS_CALCULO
                mCONCEPTO("DIASF").Total = DIAS_CALCULO
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG to DiasTrabajados less DVAC, floored at 0, unless Cap1 or a capture provides the
    ''' value. With gPARAMS02.PagoConfianza on, a worker not of type "SA" in a month-end period of
    ''' at least 15 days who has more than 15 days worked is held to 15 - DVAC. Example:
    ''' DiasTrabajados 16 and DVAC 3 give 12 in that case and 13 otherwise. DVAC must already be
    ''' set.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim DIAS_MES As Integer = 0
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mPERIODO_ As CLS_PERIODO
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCONCEPTO = mCONCEPTOS
            ' INICIALIZA EN CERO LOS DIAS PAGADOS

            If mCONCEPTO("DVIG").Cap1 <> 0 Or mCONCEPTO("DVIG").Capturado Then
                mCONCEPTO("DVIG").Total = mCONCEPTO("DVIG").Cap1
            Else
                ' Validar si el pago es por vigencia o por periodo fijo
                If gPARAMS02.PagoConfianza Then
                    If mTRABAJADOR_.TipoTrabajador.Trim() <> "SA" And mPERIODO_.IsMesFin Then
                        If mPERIODO_.Dias >= 15 And mTRABAJADOR_.DiasTrabajados > 15 Then
                            mCONCEPTO("DVIG").Total = 15 - mCONCEPTO("DVAC").Total
                        Else
                            mCONCEPTO("DVIG").Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTO("DVAC").Total
                        End If
                    Else
                        mCONCEPTO("DVIG").Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTO("DVAC").Total
                    End If
                Else
                    mCONCEPTO("DVIG").Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTO("DVAC").Total
                End If
            End If
            ' The floor covers a DVAC larger than the available days: 10 days worked and 12
            ' vacation days give 0, not -2.
            If mCONCEPTO("DVIG").Total < 0 Then mCONCEPTO("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    ' CALCULA LOS DIAS DE AUSENTISMO
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Counts absence records of types F, I, O, P, R, S and PE between the period's cut-off
        ' dates and stores the count in DAUS. The count is then taken off DVIG, floored at 0. DVIG
        ' must be set before this runs, and running it twice on the same collection subtracts the
        ' absences twice.
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mPERIODO_ As CLS_PERIODO
            Dim mES As Integer
            Dim mANOS As Integer
            Dim AUSENTISMOS As DataTable
            Dim FECHA_INI As Date
            Dim FECHA_FIN As Date
            mCONCEPTO = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            With mTRABAJADOR_
                mES = mPERIODO_.FechaCorteFinal.Month.ToString() - 1
                mANOS = mPERIODO_.FechaCorteFinal.Year.ToString()
                If mES <= 0 Then mES = 12 : mANOS = mANOS - 1
                FECHA_INI = "23/" & CStr(mES) & "/" & CStr(mANOS)
                FECHA_FIN = "22/" & mPERIODO_.FechaCorteFinal.Month.ToString() & "/" & mPERIODO_.FechaCorteFinal.Year.ToString()
                Dim DIAS_AUSENTISMO As Integer = 0
                AUSENTISMOS = mTRABAJADOR_.GetAusentismos()
                If Not AUSENTISMOS Is Nothing Then
                    Dim filtro As String = "(fecha_ausentismo>=#" & Format(mPERIODO_.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                                           "(fecha_ausentismo<=#" & Format(mPERIODO_.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                           "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    Dim where() As DataRow
                    where = AUSENTISMOS.Select(filtro)
                    DIAS_AUSENTISMO = where.Length
                End If
                ' DAUS is replaced, not accumulated, so only this call's count is kept.
                mCONCEPTOS("DAUS").Total = 0
                mCONCEPTOS("DAUS").Total = DIAS_AUSENTISMO
                ' RESTAR LOS AUSENTISMOS A LOS DIAS TRABAJADOS
                mCONCEPTO("DVIG").Total -= mCONCEPTOS("DAUS").Total
                If mCONCEPTOS("DVIG").Total < 0 Then mCONCEPTOS("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay to whole units and moves the cents into REDO. REDO is then added to DEDU,
    ''' so PERC - DEDU still equals the rounded TOTA. Example: PERC 10000.40 and DEDU 2000 give
    ''' 8000.40, so TOTA is 8000, REDO 0.40 and DEDU 2000.40. Math.Round rounds halves to even:
    ''' 8001.50 becomes 8002 with REDO -0.50, which lowers DEDU.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim REDOND As Double
            Dim TOTALREDOND As Double
            mCONCEPTO = mCONCEPTOS
            mCONCEPTO("TOTA").Total = mCONCEPTO("PERC").Total - mCONCEPTO("DEDU").Total

            TOTALREDOND = Math.Round(mCONCEPTO("TOTA").Total, 0)
            REDOND = mCONCEPTO("TOTA").Total - TOTALREDOND
            REDOND = Math.Round(REDOND, 2)
            mCONCEPTO("REDO").Total = REDOND
            'debe ser REDONDO
            mCONCEPTO("TOTA").Total = TOTALREDOND
            mCONCEPTO("DEDU").Total += mCONCEPTO("REDO").Total
            '----------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

#End Region ' DIAS CONCEPTOS 

    ''' <summary>
    ''' Splits the combined indemnity 32, 32A and 33 into exempt and taxable parts. The limit is 90
    ''' times gPARAMS02.SalarioMinimoDf per year of service. The limit is used up in the order 32,
    ''' then 32A, then 33, so later concepts get only what earlier ones left. It replaces the Exento
    ''' and Gravado set by those methods and writes EX32, EX32A and EX33.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ANOS As Integer
            Dim SALARIO_MIN As Double
            Dim LIMITE_EXENTO As Double
            ' Math.Round on the seniority rounds halves to even, so 4.5 years become 4 and 5.5
            ' become 6. Zero years give a limit of 0, which leaves a positive indemnity fully
            ' taxable when 32 is not negative.
            ANOS = Math.Round(mTRABAJADOR.Antiguedad, 0)
            SALARIO_MIN = gPARAMS02.SalarioMinimoDf
            LIMITE_EXENTO = SALARIO_MIN * 90 * ANOS
            ' OBTENER LOS CONCEPTOS DE INDEMNIZACION
            ' ASIGNAR EXENTOS EN ORDEN: 32, 32A, 33.
            Dim TOTAL_32 As Double
            ' The sum only decides whether everything fits under the limit; the allocation below
            ' works concept by concept.
            TOTAL_32 = mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total
            Dim conc32 As Double
            Dim conc32a As Double
            Dim conc33 As Double
            conc32 = mCONCEPTOS("32").Total
            conc32a = mCONCEPTOS("32A").Total
            conc33 = mCONCEPTOS("33").Total
            Dim TOT_EXENTO32 As Double
            Dim TOT_EXENTO32A As Double
            Dim TOT_EXENTO33 As Double
            TOT_EXENTO32 = 0
            TOT_EXENTO32A = 0
            TOT_EXENTO33 = 0
            ' Example: a minimum of 100 and 5 years give 45000. With 32 at 30000, 32A at 10000 and
            ' 33 at 8000, the sum of 48000 exceeds it. So 32 is fully exempt, 32A takes 10000 of
            ' the remaining 15000, and 33 gets the last 5000 exempt with 3000 taxable. When 32
            ' alone reaches the limit, 32A and 33 are fully taxable.
            If TOTAL_32 > 0 Then
                'caso 1: si el total gravado es menor al limite exento, todo es exlento
                If TOTAL_32 <= LIMITE_EXENTO Then
                    TOT_EXENTO32 = conc32
                    TOT_EXENTO32A = conc32a
                    TOT_EXENTO33 = conc33
                Else
                    'caso 2 32 >= limite exento
                    If conc32 >= LIMITE_EXENTO Then
                        TOT_EXENTO32 = LIMITE_EXENTO
                    Else
                        'caso 3 32 y 32a > limite exento
                        TOT_EXENTO32 = conc32
                        If conc32a >= (LIMITE_EXENTO - TOT_EXENTO32) Then
                            TOT_EXENTO32A = (LIMITE_EXENTO - TOT_EXENTO32)
                            'caso 4 todos son mayores
                        Else
                            TOT_EXENTO32A = conc32a
                            If conc33 >= (LIMITE_EXENTO - TOT_EXENTO32 - TOT_EXENTO32A) Then
                                TOT_EXENTO33 = (LIMITE_EXENTO - TOT_EXENTO32 - TOT_EXENTO32A)
                            Else
                                TOT_EXENTO33 = conc33
                            End If
                        End If
                    End If
                End If
            Else
                TOT_EXENTO32 = 0
                TOT_EXENTO32A = 0
                TOT_EXENTO33 = 0
            End If
            ' Exento and Gravado are reassigned on all three concepts even when their totals are
            ' 0, so the provisional values set by the indemnity methods are always replaced here.
            mCONCEPTOS("EX32").Total = TOT_EXENTO32
            mCONCEPTOS("EX32A").Total = TOT_EXENTO32A
            mCONCEPTOS("EX33").Total = TOT_EXENTO33
            mCONCEPTOS("32").Exento = TOT_EXENTO32
            mCONCEPTOS("32A").Exento = TOT_EXENTO32A
            mCONCEPTOS("33").Exento = TOT_EXENTO33
            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement for one worker against one concept collection, in dependency
    ''' order. First come day counts, then earnings and indemnity exemptions. Next come the generic
    ''' earning pass and the earning totals with their exempt and taxable sums. Balances and
    ''' deductions follow, then tax, the remaining deductions and provisions, and finally the net.
    ''' The "F" argument to the generic passes and to p_42_FondoAhorro is handed on as given.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, _
                                        ByVal LiqPrestamos As Boolean)
        Try
            With Me
                ' CARGAR LOS DIAS DE LAS FALTAS 
                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' CARGAR LOS DIAS DE INCACIDAD 
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 20080811 PARA OBTENER LOS DIAS DE PERMISO SOLIDARIO
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 20080818 PARA OBTENER LOS DIAS DE PERMISO SSUELDO
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 20080818 PARA OBTENER LOS DIAS DE RETARDO
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 20080818 PARA OBTENER LOS DIAS DE SUSPENDIDO
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' CARGAR LOS DIAS DE AUSENTISMOS 
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' CARGAR LOS DIAS DE PERMISO CON SUELDO ( SI LOS HAY)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' CARGAR LOS DIAS DE DESCANSO CON SUELDO O INCAPACIDAD
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' CARGAR LOS DIAS DE DESCANSO POR VACACIONES PENDIENTES PAGOS 
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' CARGAR LOS DIAS DE VACACIONES PAGADOS (SI LOS HAY)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' CARGAR LOS DIAS DEL SALARIO DEVENGADO 
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' CARGAR LOS DIAS DE NOMINA 
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' CALCULA EL SEPTIMO DIA
                If mPERIODO.Categoria.Trim() = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim() <> "6" Then ' SEMANAL
                    ' Seventh-day counting runs only for periods whose category is "SEMANAL" and
                    ' whose payroll type is not "6".
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' PERCEPCIONES 
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' NORMAL DE LA VIDA
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '20080812
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '20080819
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
                ' p_10_HORAS_EXTRAS_FIN resets 10, 11 and EX10 itself and adds into PGR1 and EXEN,
                ' which the later total steps read.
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
                ' 10 MARZO 2008
                .p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_20A must come before p_21, because it fills DVAC and seeds 21.Cap1 and its
                ' capture flag, which p_21_PRIMA_VACACIONAL_FIN_ uses to choose its branch.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 20 Marzo 2008 PREMIOS
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERCEPCIONES 
                .p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 20100113
                .p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' FINIQUITO
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The indemnity methods for 32, 32A, 32B and 33 set totals, and 32A and 32B also
                ' add to PGR3 and PGR2. c_EXENTOS_INDEMNIZACION_ must follow them, because it
                ' reads 32, 32A and 33 and replaces their exempt and taxable parts.
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' RECALCULAR EXENTOS 
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERCEPCIONES 
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' ESTA SECCION DE PARTIDAS ES PARA CALCULAR EL FINIQUITO====

                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' FINIQUITO 
                ' SON LAS QUE SON PAGADAS
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Each premium method adds its own Total to PGR1 as it runs, so they all have to
                ' precede the total steps further down.
                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' 200804 PREMIO DE ASISTENCIA
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' 200903 PREMIO PRODUCTIVIDAD PARA COMPAÑIAS DIFERENTE AL GRUPO
                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' 200904 productividad ventas nextel
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' CALCULA LA PARTIDA DE FONDO DE AHORRO (PERCEPCION E IMPUESTO) 
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                '----------------------------------------------------------------------------------
                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Vouchers come before the complement and before d_53_VALES_DESPENSA_FIN, which
                ' copies 45's Total into the deduction.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 49Z and 49Y are set from captures or from the "64" balance and do not add to
                ' PGR1 or EXEN.
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)


                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' SE AGREGA
                '01 SEPTIEMBRE 2015
                ' SON LAS QUE SON PAGADAS
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                ' PROCESA LAS PERCEPCIONES 
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


                ' CALCULA EL RUBRO DE PERCEPCIONES (PERC)
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' CALCULA LOS EXENTOS (SE DEBEN CALCULAR A PARTIR DEL  NUEVO CALCULO DE INDEMNIZACIONES EXENTAS) 20080204
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' These run after every earning method above, each of which adds into EXEN and
                ' PGR1 as it goes.
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PROCESA LOS DESCUENTOS 
                ' SE DEBE PASAR EL CALENDARIO DE PAGOS 
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


                ' DEDUCCIONES 
                ' DESCUENTO AL IMPUESTO 
                Select Case gPARAMS02.ISPTProyectaPeriodo

                    ' PROYECTAR EL ISPT POR TODO EL SALDO PENDIENTE.
                    ' CALCULA EL IMPUESTO SOBRE REMANENTE A PAGAR
                    Case 1
                        ' YA SE SUMA EL 51A EN LOS NORMALES ENVIARLO FALSO
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    ' Values 1 and 3 of ISPTProyectaPeriodo both use
                    ' d_51_ISPT_ProyectaSUBSMen_FIN, and 2 uses d_51_ISPT_Proyecta. Any other
                    ' value skips the tax step, leaving 51 and 51A as they were.
                    Case 2

                        ' SE DEBE PASAR EL CALENDARIO DE PAGOS PARA PODER PROYECTAR HASTA EL FIN DEL AÑO
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select

                ' PROCESAR REGLAMENTO
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PROCESAR REGLAMENTO 79
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' PROCESAR AJUSTE AL CREDITO PARA SALTAR IMPUESTO (EXCEPCION GENERAL DE LA OPERACION)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' CONCEPTO PARA RETENER EL IMSS
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' This step needs 45's Total from p_45_ValesDespensa_FIN, which ran earlier.
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_56 and d_66 both run only with a positive DVIG. d_66_SEGURO_VIVIENDA_FIN_ also
                ' needs a nonzero 56 Total to charge anything.
                If mCONCEPTOS("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                ' PROCESAR AJUSTE DE INFONAVIT (EXCEPCION GENERAL DE LA OPERACION)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' FINIQUITO
                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' CROC / NO AGREGO EL 003
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' CROC / NO AGREGO EL 003
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mCONCEPTOS("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If
                ' DESCUENTOS NOTABLES POR LA ACTITUD DEL EMPLEADO
                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PROCESAR CONCEPTOS DE CONTROL DE IMSS
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PROCESAR CONCEPTOS DE CONTROL DE INFONAVIT
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PROCESAR CONCEPTOS DE CONTROL PARA AGUINALDO
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PROCESAR CONCEPTOS DE CONTROL PARA VACACIONES
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC is recomputed here, after every deduction and provision step, and is
                ' followed by DEDU and the closing steps.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' RESULTADOS NETO Y FINAL
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            ' An exception that escapes a called method stops the remaining steps and is only
            ' shown in a message box. Most called methods catch their own errors, so a single
            ' failure usually lets the run continue.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
