' Computes the per-concept amounts of a worker's settlement payroll run, writing every result into
' one shared concept collection keyed by short codes. Each concept's amount comes either from
' captured values (Cap1, Cap2, Cap3) or from salary, dates, absence tables and balances, and many
' are split into exempt and taxable parts against caps built from the minimum wage. Those splits
' also feed running buckets such as EXEN, PGR1 and PGR2, and later steps read totals that earlier
' steps wrote, so call order matters. ProcesarCalculoFiniquito fixes that order and mixes these
' routines with inherited ones. Each routine catches its own exceptions and shows them in a
' message box, so a failing concept leaves partial totals and the run continues.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Settlement-specific concept routines layered on CLS_ZENROZO; ProcesarCalculoFiniquito calls both
''' these and inherited routines through Me, all working on the same concept collection instance
''' passed in by the caller.
''' </summary>
Public Class CLS_ZENROZO_fin
    Inherits CLS_ZENROZO
    Private OPERACION As String

    ''' <summary>
    ''' Overtime concepts 10 (hours, double rate), 11 (triple rate), 17 and 18. Items 10, 17 and 18
    ''' share one exempt budget, SDiario = minimum wage × 5 × fintemp. Each later item may only use
    ''' what the earlier ones left of that budget, so 10 must be evaluated before 17, and 17 before
    ''' 18. Taxable remainders accumulate into PGR1, and the final exempt amounts are added to EXEN.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim fintemp As Integer
        Dim SMZona As Double
        Dim PGR As Integer
        Dim SDiario As Double
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADOR

        Try
            c = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            With TRABAJADOR
                ' EX10 is zeroed here because items 17 and 18 subtract EX10 from the shared budget
                ' even when item 10 is not captured in this run.
                c.Item("10").Total = 0
                c.Item("11").Total = 0
                c.Item("EX10").Total = 0

                ' fintemp is 1 when Cap1 is below 9 and 2 otherwise, so for example 10 hours
                ' doubles the exempt budget; a zero or negative Cap1 also gives 1.
                fintemp = IIf(c.Item("10").Cap1 < 9, 1, 2)

                If c.Item("10").Capturado Then
                    SMZona = CDbl(GetSalarioMinimo_(TRABAJADOR, PERIODO))
                    ' SDiario is not a daily salary here but the exempt ceiling: with a minimum
                    ' wage of 100 it is 500 when fintemp is 1 and 1000 when fintemp is 2.
                    SDiario = SMZona * 5 * fintemp

                    If c.Item("10").Cap1 <> 0 Then
                        ' Cap1 counts hours: the hourly rate is SueldoDiario / 8, paid twice over.
                        ' With a daily salary of 400 that is 50 × 2 = 100 per hour, so 5 hours
                        ' give 500. A zero Cap1 means Cap2 holds a direct amount.
                        c.Item("10").Total = .SueldoDiario / 8 * 2 * c.Item("10").Cap1
                    Else
                        c.Item("10").Total = c.Item("10").Cap2
                    End If

                    ' A worker earning at or below the minimum wage gets the whole amount exempt,
                    ' and nothing is added to PGR1 for this item.
                    If .SueldoDiario <= SMZona Then
                        c.Item("EX10").Total = c.Item("10").Total
                        c.Item("10").Exento = c.Item("10").Total
                        c.Item("10").Gravado = c.Item("10").Total - c.Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt, up to SDiario. With a total of 500
                        ' and SDiario 500, half is 250, so 250 is exempt and 250 goes to PGR1.
                        ' With a total of 1200, half is 600 > 500, so 500 is exempt and 700 goes
                        ' to PGR1.
                        If (c.Item("10").Total / 2) <= SDiario Then
                            c.Item("EX10").Total = c.Item("10").Total / 2
                            c.Item("PGR1").Total += (c.Item("10").Total / 2)
                            c.Item("10").Exento = c.Item("10").Total / 2
                            c.Item("10").Gravado = c.Item("10").Total - c.Item("10").Exento
                        Else
                            c.Item("EX10").Total = SDiario
                            c.Item("PGR1").Total += (c.Item("10").Total - SDiario)
                            c.Item("10").Exento = SDiario
                            c.Item("10").Gravado = c.Item("10").Total - c.Item("10").Exento
                        End If
                    End If

                End If

                If c.Item("11").Capturado Then
                    ' Triple-rate hours: hourly rate × 3 × Cap1, with no capture alternative and
                    ' no exemption; the whole amount goes to PGR1.
                    c.Item("11").Total = .SueldoDiario / 8 * 3 * c.Item("11").Cap1
                    c.Item("PGR1").Total += c.Item("11").Total
                    c.Item("11").Exento = 0
                    c.Item("11").Gravado = c.Item("11").Total - c.Item("11").Exento
                End If

                If c.Item("17").Capturado Then
                    SMZona = CDbl(GetSalarioMinimo_(TRABAJADOR, PERIODO))
                    SDiario = SMZona * 5 * fintemp

                    If c.Item("17").Cap1 <> 0 Then
                        ' Item 17 multiplies the daily salary directly, without the /8 hourly
                        ' division, so Cap1 here is a count of whole days paid at double.
                        c.Item("17").Total = .SueldoDiario * 2 * c.Item("17").Cap1
                    Else
                        c.Item("17").Total = c.Item("17").Cap2
                    End If

                    If .SueldoDiario <= SMZona Then
                        c.Item("EX17").Total = c.Item("17").Total
                        c.Item("17").Exento = c.Item("17").Total
                        c.Item("17").Gravado = c.Item("17").Total - c.Item("17").Exento
                    Else
                        ' The budget check includes what item 10 already used. With SDiario 500,
                        ' EX10 300 and a total of 600, half is 300 and 300 + 300 = 600 > 500, so
                        ' EX17 = 500 − 300 = 200 and PGR1 gets 600 − 200 = 400.
                        If ((c.Item("17").Total / 2) + c.Item("EX10").Total) <= SDiario Then
                            c.Item("EX17").Total = c.Item("17").Total / 2
                            c.Item("PGR1").Total += (c.Item("17").Total / 2)
                            c.Item("17").Exento = c.Item("17").Total / 2
                            c.Item("17").Gravado = c.Item("17").Total - c.Item("17").Exento
                        Else
                            c.Item("EX17").Total = SDiario - c.Item("EX10").Total
                            c.Item("PGR1").Total += (c.Item("17").Total - c.Item("EX17").Total)
                            c.Item("17").Exento = SDiario - c.Item("EX10").Total
                            c.Item("17").Gravado = c.Item("17").Total - c.Item("17").Exento
                        End If
                    End If

                End If

                If c.Item("18").Capturado Then
                    SMZona = CDbl(GetSalarioMinimo_(TRABAJADOR, PERIODO))
                    SDiario = SMZona * 5 * fintemp

                    If c.Item("18").Cap1 <> 0 Then
                        c.Item("18").Total = .SueldoDiario * 2 * c.Item("18").Cap1
                    Else
                        c.Item("18").Total = c.Item("18").Cap2
                    End If

                    If .SueldoDiario <= SMZona Then
                        c.Item("EX18").Total = c.Item("18").Total
                        c.Item("18").Exento = c.Item("18").Total
                        c.Item("18").Gravado = c.Item("18").Total - c.Item("18").Exento
                    Else
                        ' Same check as item 17, now subtracting both EX10 and EX17 from the
                        ' shared budget before granting item 18 its exempt half.
                        If ((c.Item("18").Total / 2) + c.Item("EX10").Total + c.Item("EX17").Total) <= SDiario Then
                            c.Item("EX18").Total = c.Item("18").Total / 2
                            c.Item("PGR1").Total += (c.Item("18").Total / 2)
                            c.Item("18").Exento = c.Item("18").Total / 2
                            c.Item("18").Gravado = c.Item("18").Total - c.Item("18").Exento
                        Else
                            c.Item("EX18").Total = SDiario - c.Item("EX10").Total - c.Item("EX17").Total
                            c.Item("PGR1").Total += (c.Item("18").Total - c.Item("EX18").Total)
                            c.Item("18").Exento = SDiario - c.Item("EX10").Total - c.Item("EX17").Total
                            c.Item("18").Gravado = c.Item("18").Total - c.Item("18").Exento
                        End If
                    End If
                End If

                ' EXEN is accumulated with +=, so it must already hold the exempt sums of earlier
                ' steps. EX17 and EX18 are added with whatever values they hold; this method only
                ' sets them when item 17 or 18 is captured.
                c.Item("EXEN").Total += c.Item("EX10").Total
                c.Item("EXEN").Total += c.Item("EX17").Total
                c.Item("EXEN").Total += c.Item("EX18").Total
            End With

        Catch ex As Exception
            ' The exception is reported and swallowed; totals written before the failure stay in
            ' the collection.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium (19) with three input forms. Cap3 is a direct amount, exempt up to minimum
    ''' wage × Cap2. Cap2 is a day count paid at SueldoDiario × PrimaDominical. Cap1 is also a day
    ''' count, but is subject to worker exclusions first. For example, Cap3 = 300 with Cap2 = 1 and
    ''' a minimum wage of 100 gives 100 exempt and 200 added to PGR1. When Cap3 is used with a zero
    ''' Cap2, the exempt cap is zero and the whole amount is taxable.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc, c As CLS_COLLECTION_CONCEPTOS
        Dim DVIGDAUS As Double
        Dim SMZona As Double
        Dim PERIODO As CLS_PERIODO

        Try
            'Puede traer Cap1, Cap2 o Cap3
            TRABAJADOR = mTRABAJADOR : PERIODO = mPERIODO : c = mCONCEPTOS
            DVIGDAUS = c.Item("DVIG").Total - c.Item("DAUS").Total

            ' The item is processed when any of the three captures is non-zero or the concept is
            ' flagged as captured; otherwise only the EXEN addition at the end runs.
            If c.Item("19").Cap1 <> 0 Or c.Item("19").Cap2 <> 0 Or c.Item("19").Cap3 <> 0 Or c.Item("19").Capturado Then
                If c.Item("19").Cap3 <> 0 Then
                    'Monto directo
                    c.Item("19").Total = c.Item("19").Cap3
                    SMZona = CDbl(GetSalarioMinimo_(TRABAJADOR, PERIODO))
                    If c.Item("19").Total > SMZona * c.Item("19").Cap2 Then
                        'Dias gravables
                        c.Item("EX19").Total = SMZona * c.Item("19").Cap2
                        c.Item("PGR1").Total += (c.Item("19").Total - (SMZona * c.Item("19").Cap2))
                        c.Item("19").Exento = SMZona * c.Item("19").Cap2
                        c.Item("19").Gravado = c.Item("19").Total - c.Item("19").Exento
                    Else
                        c.Item("EX19").Total = c.Item("19").Total
                        c.Item("19").Exento = c.Item("19").Total
                        c.Item("19").Gravado = c.Item("19").Total - c.Item("19").Exento
                    End If
                Else
                    If c.Item("19").Cap2 <> 0 Then
                        'Dias gravables
                        c.Item("19").Total = c.Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        SMZona = CDbl(GetSalarioMinimo_(TRABAJADOR, PERIODO))
                        If c.Item("19").Total > SMZona * c.Item("19").Cap2 Then
                            'Dias gravables
                            c.Item("EX19").Total = SMZona * c.Item("19").Cap2
                            c.Item("PGR1").Total += (c.Item("19").Total - (SMZona * c.Item("19").Cap2))
                            c.Item("19").Exento = SMZona * c.Item("19").Cap2
                            c.Item("19").Gravado = c.Item("19").Total - c.Item("19").Exento
                        Else
                            c.Item("EX19").Total = c.Item("19").Total
                            c.Item("19").Exento = c.Item("19").Total
                            c.Item("19").Gravado = c.Item("19").Total - c.Item("19").Exento
                        End If
                    ElseIf c.Item("19").Cap1 <> 0 Then
                        ' InStr returns the match position, so any non-zero result counts as true.
                        ' These are substring matches: a key that appears anywhere inside the
                        ' parameter list matches. Exit Function returns before the EXEN addition,
                        ' so EX19 is not added to EXEN in these cases.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, TRABAJADOR.TipoTrabajador.Trim) Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, TRABAJADOR.ClaveDepartamento.Trim) Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, TRABAJADOR.ClavePuesto.Trim) Then Exit Function
                        ' A worker with Sunday as either rest day gets no premium through the Cap1
                        ' path, and the method also returns before adding EX19 to EXEN.
                        If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                        'Dia Directo
                        c.Item("19").Total = c.Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        SMZona = CDbl(GetSalarioMinimo_(TRABAJADOR, PERIODO))
                        If c.Item("19").Total > SMZona * c.Item("19").Cap1 Then
                            'Dias gravables
                            c.Item("EX19").Total = SMZona * c.Item("19").Cap1
                            c.Item("PGR1").Total += (c.Item("19").Total - (SMZona * c.Item("19").Cap1))
                            c.Item("19").Exento = SMZona * c.Item("19").Cap1
                            c.Item("19").Gravado = c.Item("19").Total - c.Item("19").Exento
                        Else
                            c.Item("EX19").Total = c.Item("19").Total
                            c.Item("19").Exento = c.Item("19").Total
                            c.Item("19").Gravado = c.Item("19").Total - c.Item("19").Exento
                        End If
                    End If
                End If
            End If
            ' EX19 is added with whatever value it holds, including a value from before this call
            ' when none of the branches above set it.
            c.Item("EXEN").Total += c.Item("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation pay (20A). A capture takes Cap1 days × daily salary, or Cap2 as an
    ''' amount. Without a capture and for settlement keys other than F09, the days are prorated
    ''' since the last anniversary. For F09, the days come from a factor table looked up by
    ''' completed years. The resulting day count is then written to DVAC and, when concept 21 has no
    ''' capture of its own, copied into 21 so the later vacation-premium routine treats it as
    ''' captured.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim mio As Integer, latemp As Integer, cantidad As Double
        Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TablaVacaciones As DataTable
        Dim MontoVacaciones As Double, MontoPrima As Double
        Dim r As DataRow
        Dim fechainiperiod As Date
        Dim dias As Integer, Fact As Double
        Dim DiasTrab As Integer
        Dim CantVacaciones As Double

        Try
            'Si cap1 <> 0 Def 0
            If c.Item("20A").Capturado Then
                If c.Item("20A").Cap1 <> 0 Then
                    c.Item("20A").Total = c.Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                Else
                    c.Item("20A").Total = c.Item("20A").Cap2
                End If
                c.Item("20A").Exento = 0 'TOMADO EN MOD_CALCULOS
                c.Item("20A").Gravado = c.Item("20A").Total - c.Item("20A").Exento
            ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then 'Faltas injustificadas ---- Por renuncia o Vol 19-feb-2010 @061
                DiasTrab = 0
                ' fnUltimoAniversario gives the start of the current service year. If the
                ' termination date falls before that date, the start moves back one year so the
                ' day span cannot go negative.
                fechainiperiod = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                If mFINIQUITO.FechaBaja < fechainiperiod Then
                    fechainiperiod = DateAdd(DateInterval.Year, -1, fechainiperiod)
                End If
                ' DateDiff counts whole days exclusively, so +1 makes the span inclusive:
                ' termination on the start day itself counts as 1 day.
                dias = DateDiff(DateInterval.Day, fechainiperiod, mFINIQUITO.FechaBaja) + 1
                ' Fact is the yearly vacation entitlement spread over 365 days. With 12 days a
                ' year and 73 days worked, 12 / 365 × 73 = 2.4 days; at a daily salary of 400 this
                ' gives 960.
                Fact = TRABAJADOR.PrestacionVacaciones / 365
                cantidad = DiasTrab
                cantidad += (Fact * dias)
                MontoVacaciones = (cantidad * TRABAJADOR.SueldoDiario)
                MontoPrima = ((MontoVacaciones + c.Item("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100))

                c.Item("20A").Cap1 = cantidad
                c.Item("20A").Total = MontoVacaciones
                c.Item("20A").Exento = 0 'TOMADO EN MOD_CALCULOS
                c.Item("20A").Gravado = c.Item("20A").Total - c.Item("20A").Exento

                ' Clearing 21's Cap1 and capture flag here lets the seeding step below always copy
                ' this fresh day count into concept 21, unless 21 has a Cap3.
                mCONCEPTOS.Item("21").Cap1 = 0
                mCONCEPTOS.Item("21").Capturado = False

            ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                ' Completed years of service use integer division of the inclusive day count by
                ' 365, with a floor of 1. For example, 800 days give 2 years and 100 days give 1.
                mio = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                mio = mio \ 365
                mio = CInt(Decimal.Truncate(mio))
                mio = IIf(mio <= 0, 1, mio)
                CantVacaciones = 0
                ' The first row of the returned table supplies VACACIONES_DIF. A null value, or a
                ' table that is Nothing, leaves the quantity at 0. An empty table makes
                ' Rows.Item(0) throw, which the Catch reports.
                TablaVacaciones = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mio)
                If Not TablaVacaciones Is Nothing Then
                    r = TablaVacaciones.Rows.Item(0)
                    CantVacaciones = IIf(Not IsDBNull(r.Item("VACACIONES_DIF")), r.Item("VACACIONES_DIF"), 0)
                End If
                c.Item("20A").Cap1 = CantVacaciones
                c.Item("20A").Total = (CantVacaciones * TRABAJADOR.SueldoDiario)
                c.Item("20A").Exento = 0
                c.Item("20A").Gravado = (c.Item("20A").Total) - (c.Item("20A").Exento)
            End If
            ' DVAC receives the day count, not the amount; later day-based routines in this class,
            ' such as p_45A and d_51, add DVAC to the worked days.
            mCONCEPTOS.Item("DVAC").Total = c.Item("20A").Cap1
            ' Concept 21 is seeded only when it has no Cap3, no capture flag and no Cap1 of its
            ' own, so a manual entry for 21 is never overwritten.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then ''<SOL_6542_IFFY>
                    mCONCEPTOS.Item("21").Cap1 = c.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium (21) dispatcher. A concept flagged as captured, or one with a non-zero
    ''' Cap3, is computed by the captured routine after Cap2 is loaded from the worker's f_pvaca.
    ''' Everything else goes to the proportional routine. Both routines receive the same
    ''' collections.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim A As CLS_COLLECTION_CONCEPTOS
        Try
            c = mCONCEPTOS : TRABAJADOR = mTRABAJADOR : PERIODO = mPERIODO : A = mCONCEPTOSANUALES
            'Si el concepto esta capturado o ingresa el porcentaje, es calculo normal
            If c.Item("21").Capturado Or c.Item("21").Cap3 <> 0 Then
                c.Item("21").Cap2 = TRABAJADOR.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, c, A)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, c, A)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Year-end bonus (30) for a settlement, plus its exempt/taxable split. The amount comes from a
    ''' capture, from days worked in the termination year, or, for F09, from a factor table. The
    ''' exempt cap is minimum wage × 30 less the exempt bonus already accumulated for the year
    ''' (EX30), never below zero. Any excess over that cap is added to PGR2, not PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim mio As Integer
        Dim latemp As Integer
        Dim cantidad As Double
        Dim rs As DataTable
        Dim cantidadaguinaldodif As Integer
        Dim TablaAguinaldo As DataTable
        Dim FechaInicioPeriodoNomina As Date
        Dim ad As Integer
        Dim r, adr() As DataRow
        Dim selausi As String
        Dim dias As Integer
        Dim MontoAguinaldoEnc As Double
        Dim TRABAJADOR As CLS_TRABAJADOR
        Dim PERIODO As CLS_PERIODO

        Try
            c = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            With TRABAJADOR

                If c.Item("30").Capturado Then
                    If c.Item("30").Cap1 <> 0 Then
                        c.Item("30").Total = .SueldoDiario * c.Item("30").Cap1
                    Else
                        If c.Item("30").Cap2 <> 0 Then
                            c.Item("30").Total = c.Item("30").Cap2
                        Else
                            c.Item("30").Total = 0
                        End If
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then 'Por renuncia o Vol  19-feb-2010 @061
                        'Este codigo respondia a la manera en la que decidieron sacar los aguinaldos proporcionales con el
                        'sistema asi que mientras siga igual se consideran las fechas de inicio de un siguiente periodo
                        'como fechas de cierre de el periodo anterior al mismo.
                        'Si cambian la manera en que definen el aguinaldo proporcional, se debe calcular directo viendo si
                        'La fecha de ingreso es posterior al 1 de enero del ejercicio del finiquito y en ese caso va con esa
                        'fecha, en caso contrario se va con el 1-enero de dicho ejercicio al 31 del mismo.
                        FechaInicioPeriodoNomina = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                        If mFINIQUITO.FechaIngreso >= FechaInicioPeriodoNomina Then
                            FechaInicioPeriodoNomina = mFINIQUITO.FechaIngreso
                        End If
                        ' Absences of types F, P, X and S inside the window reduce the days
                        ' counted. When GetAusentismos returns Nothing, ad stays 0. Dates are
                        ' written as MM/dd/yyyy between # marks, the literal form DataTable.Select
                        ' expects.
                        rs = .GetAusentismos
                        If Not rs Is Nothing Then
                            selausi = "(fecha_ausentismo>=#" & Format(FechaInicioPeriodoNomina, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            adr = rs.Select(selausi)
                            ad = adr.Length
                        End If
                        '<SOL_AGUINALDO_PROPORCIONAL_IDT_INICIO_23022015>
                        dias = DateDiff(DateInterval.Day, FechaInicioPeriodoNomina, mFINIQUITO.FechaBaja)
                        dias -= ad
                        If mFINIQUITO.FechaBaja >= FechaInicioPeriodoNomina Then
                            dias = dias + 1
                        Else
                            dias = 0
                        End If

                        ' The entitlement is prorated per day. With 15 days a year, 96 days give
                        ' 15 / 365 × 96 ≈ 3.945 days, stored in Cap1; at a daily salary of 400 the
                        ' amount is about 1578.
                        cantidad = .PrestacionAguinaldo / 365
                        latemp = dias
                        MontoAguinaldoEnc = (cantidad * latemp * .SueldoDiario)
                        c.Item("30").Cap1 = (cantidad * latemp)
                        c.Item("30").Total = MontoAguinaldoEnc
                    Else
                        If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            mio = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            mio = mio \ 365
                            mio = CInt(Decimal.Truncate(mio))
                            mio = IIf(mio <= 0, 1, mio)
                            latemp = 0
                            TablaAguinaldo = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mio)
                            If Not TablaAguinaldo Is Nothing Then
                                r = TablaAguinaldo.Rows.Item(0)
                                ' Assigning the table value to the Integer latemp rounds any
                                ' fractional AGUINALDO_DIF; a null value or a missing table leaves
                                ' 0.
                                latemp = IIf(Not IsDBNull(r.Item("AGUINALDO_DIF")), r.Item("AGUINALDO_DIF"), 0)
                            End If

                            c.Item("30").Cap1 = latemp
                            c.Item("30").Total = (latemp * .SueldoDiario)
                        End If
                    End If
                End If

                ' With a minimum wage of 100, the cap is 3000. If 1000 was already exempted this
                ' year, the cap becomes 2000, and a bonus of 2500 splits into 2000 exempt and 500
                ' added to PGR2.
                Dim mMONTO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mMONTO -= mANUALES.Item("EX30").AcumuladoAnual
                mMONTO = IIf(mMONTO < 0, 0, mMONTO)

                If c.Item("30").Total > mMONTO Then
                    c.Item("EX30").Total = mMONTO
                    c.Item("PGR2").Total += (c.Item("30").Total - c.Item("EX30").Total)
                    c.Item("30").Exento = mMONTO
                    c.Item("30").Gravado = c.Item("30").Total - c.Item("30").Exento
                Else
                    'Exento al 100
                    c.Item("EX30").Total = c.Item("30").Total
                    ' In this branch the whole amount is exempt, so the difference added to PGR2
                    ' is zero.
                    c.Item("PGR2").Total += (c.Item("30").Total - c.Item("EX30").Total)
                    c.Item("30").Exento = c.Item("30").Total
                    c.Item("30").Gravado = c.Item("30").Total - c.Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Indemnity (32). When the key is not F05, a capture gives Cap1 days × daily salary or Cap2 as
    ''' an amount. Otherwise the first non-zero settlement figure is used, in this order:
    ''' AntiguedadMonto, IndemnizacionMeses × 30 days, IndeminizacionDias, AntiguedadDias. For F05
    ''' the same order applies whether or not the concept is captured, but Cap3 replaces the daily
    ''' salary as the rate. Exento and Gravado are set later by c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim c As CLS_CONCEPTO

        Try
            c = mCONCEPTOS.Item("32")
            If c.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If c.Cap2 <> 0 Then
                        c.Total = c.Cap2
                    Else
                        c.Total = 0
                    End If
                End If
            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ' Cap1 is back-derived as days by dividing the amount by the daily salary;
                    ' Double division by a zero salary yields Infinity or NaN rather than an
                    ' exception.
                    c.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    c.Total = mFINIQUITO.AntiguedadMonto
                Else
                    If mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months are converted at 30 days each: 3 months give 90 days, or 36000 at
                        ' a daily salary of 400.
                        c.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        c.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        c.Cap1 = mFINIQUITO.IndeminizacionDias
                        c.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        c.Cap1 = mFINIQUITO.AntiguedadDias
                        c.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ' In this branch Cap3 acts as the daily rate, so Cap1 is the amount expressed
                    ' in Cap3 days.
                    c.Cap1 = mFINIQUITO.AntiguedadMonto / c.Cap3
                    c.Total = mFINIQUITO.AntiguedadMonto
                Else
                    If mFINIQUITO.IndemnizacionMeses <> 0 Then
                        c.Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        c.Total = (mFINIQUITO.IndemnizacionMeses * 30) * c.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        c.Cap1 = mFINIQUITO.IndeminizacionDias
                        c.Total = mFINIQUITO.IndeminizacionDias * c.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        c.Cap1 = mFINIQUITO.AntiguedadDias
                        c.Total = mFINIQUITO.AntiguedadDias * c.Cap3
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Indemnity of 32A. A capture gives Cap1 days × daily salary or Cap2 as an amount. Otherwise
    ''' Cap1 and Total are computed when the key is F03 and again when the worker's Antiguedad is 15
    ''' or more. Both blocks use the same formula, so when both conditions hold, the second simply
    ''' overwrites the first. The exempt part is left at 0 here, and c_EXENTOS_INDEMNIZACION_
    ''' replaces it later.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim SMZona As Double
        Dim antig As Double

        Try
            With mTRABAJADOR
                c = mCONCEPTOS
                SMZona = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))

                If c.Item("32A").Capturado Then
                    If c.Item("32A").Cap1 <> 0 Then
                        c.Item("32A").Total = .SueldoDiario * c.Item("32A").Cap1
                    Else
                        If c.Item("32A").Cap2 <> 0 Then
                            c.Item("32A").Total = c.Item("32A").Cap2
                        Else
                            c.Item("32A").Total = 0
                        End If
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        antig = mFINIQUITO.AntiguedadDias
                        antig = antig / 365

                        ' Years of service round up once the fraction reaches 0.49: 1000 days are
                        ' 2.74 years, which become 3, while 900 days are 2.47 years and stay
                        ' fractional.
                        If ((antig - Decimal.Truncate(antig)) >= 0.49) Then
                            antig = Decimal.Truncate(antig) + 1
                        Else
                            antig = (mFINIQUITO.AntiguedadDias / 365)
                        End If

                        ' Cap1 multiplies the rounded years by the worker's Antiguedad expressed
                        ' in days (× 365), and Total is that day count times the daily salary.
                        c.Item("32A").Cap1 = (antig * (mTRABAJADOR.Antiguedad * 365))
                        c.Item("32A").Total = .SueldoDiario * c.Item("32A").Cap1

                    End If

                    If .Antiguedad >= 15 Then

                        antig = mFINIQUITO.AntiguedadDias
                        antig = antig / 365

                        If ((antig - Decimal.Truncate(antig)) >= 0.49) Then
                            antig = Decimal.Truncate(antig) + 1
                        Else
                            antig = (mFINIQUITO.AntiguedadDias / 365)
                        End If

                        c.Item("32A").Cap1 = (antig * (mTRABAJADOR.Antiguedad * 365))
                        c.Item("32A").Total = .SueldoDiario * c.Item("32A").Cap1
                    End If

                End If
                c.Item("32A").Exento = 0
                c.Item("32A").Gravado = c.Item("32A").Total - c.Item("32A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B takes Cap1 as its amount when captured; otherwise Total keeps whatever value it
    ''' already holds. It is always marked fully taxable here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try
            c = mCONCEPTOS
            If mCONCEPTOS.Item("32B").Capturado Then
                mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
            End If
            mCONCEPTOS.Item("32B").Exento = 0 'TOMADO EN MOD_CALCULOS
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority premium (33). The daily base is capped at twice SalarioMinimoZona. A capture gives
    ''' Cap1 days × capped base, or Cap2 as an amount. Without a capture, only key F03 computes an
    ''' amount: capped base × PrimaAntiguedad × Antiguedad. For example, a minimum wage of 100 and a
    ''' daily salary of 300 give a base of 200, and 12 × 5 years × 200 = 12000. Other keys keep the
    ''' previous Total.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim antig As Double
        Dim SMZona As Double

        Try
            'PRIMA_ANTIGUEDAD= 12 x años laborados + (d/365) x SD. Para trabajadores asegurados en IMSS al 31-dic-1996, o 15 días por cada año laborado + (d/365) * SD para el resto        
            With mFINIQUITO
                ' This cap uses the global SalarioMinimoZona parameter, not GetSalarioMinimo_ as
                ' the other routines here do.
                SMZona = gPARAMS02.SalarioMinimoZona
                If mCONCEPTOS.Item("33").Capturado Then
                    If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                        If mTRABAJADOR.SueldoDiario > (SMZona * 2) Then
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (SMZona * 2)
                        Else
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        If mCONCEPTOS.Item("33").Cap2 <> 0 Then
                            mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                        Else
                            mCONCEPTOS.Item("33").Total = 0
                        End If
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        antig = mFINIQUITO.Antiguedad

                        If mTRABAJADOR.SueldoDiario > (SMZona * 2) Then
                            mCONCEPTOS.Item("33").Cap1 = antig
                            mCONCEPTOS.Item("33").Total = (SMZona * 2) * mFINIQUITO.PrimaAntiguedad * antig
                        Else
                            mCONCEPTOS.Item("33").Cap1 = antig
                            mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * antig
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality bonus 40B. A capture sets Total from Cap1; in every case the current Total,
    ''' whether captured or left over, is added to PGR1 and marked fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim SMZona As Double
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            c = mCONCEPTOS : TRABAJADOR = mTRABAJADOR
            If c.Item("40B").Capturado Then
                c.Item("40B").Total = c.Item("40B").Cap1
            End If
            c.Item("PGR1").Total += c.Item("40B").Total
            c.Item("40B").Exento = 0 'TOMADO EN MOD_CALCULOS
            c.Item("40B").Gravado = c.Item("40B").Total - c.Item("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus 41A. When captured, Cap2 takes precedence over Cap1, and the same amount is
    ''' mirrored into 53E. The Total is always added to PGR1, captured or not.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            c = mCONCEPTOS : TRABAJADOR = mTRABAJADOR

            If c.Item("41A").Capturado Then
                If c.Item("41A").Cap2 <> 0 Then
                    c.Item("41A").Total = c.Item("41A").Cap2
                Else
                    c.Item("41A").Total = c.Item("41A").Cap1
                End If
                c.Item("53E").Total = c.Item("41A").Total
            End If
            c.Item("PGR1").Total += c.Item("41A").Total
            c.Item("41A").Exento = 0 'TOMADO EN MOD_CALCULOS
            c.Item("41A").Gravado = c.Item("41A").Total - c.Item("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus 41C: captured days × daily salary. The amount is also written into 40B,
    ''' with 40B's exempt and taxable parts set, but only 41C's Total is added to PGR1 here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim SMZona As Double
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            c = mCONCEPTOS : TRABAJADOR = mTRABAJADOR

            If c.Item("41C").Capturado Then

                c.Item("41C").Total = c.Item("41C").Cap1 * TRABAJADOR.SueldoDiario
                c.Item("40B").Total = c.Item("41C").Total

                c.Item("40B").Exento = 0 'TOMADO EN MOD_CALCULOS
                c.Item("40B").Gravado = c.Item("40B").Total - c.Item("40B").Exento

            End If
            c.Item("PGR1").Total += c.Item("41C").Total
            c.Item("41C").Exento = 0 'TOMADO EN MOD_CALCULOS
            c.Item("41C").Gravado = c.Item("41C").Total - c.Item("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worker savings-fund payout (44), always fully exempt. A capture takes the first non-zero of
    ''' Cap1, Cap2 and Cap3. Otherwise the payout is the balance of saldo 54 plus this run's concept
    ''' 42. EX44 is assigned outright here, and p_44A adds to it afterwards, so this routine must
    ''' run before p_44A.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim c As CLS_CONCEPTO
        Try
            c = mCONCEPTOS.Item("44")
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                Else
                    If c.Cap2 <> 0 Then
                        c.Total = c.Cap2
                    Else
                        If c.Cap3 <> 0 Then
                            c.Total = c.Cap3
                        Else
                            c.Total = 0
                        End If
                    End If
                End If
                c.Exento = c.Total
                mCONCEPTOS.Item("EX44").Total = c.Exento
            Else
                ' Without a 54 balance, Total and Exento are not reset, so concept 42 is added on
                ' top of their previous values.
                If Not mSALDOS.Item("54") Is Nothing Then
                    c.Total = mSALDOS.Item("54").Saldo
                    c.Exento = mSALDOS.Item("54").Saldo
                End If
                c.Total += mCONCEPTOS.Item("42").Total
                c.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = c.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Employer savings-fund payout (44A), built like p_44 but from saldo 54A. It adds to EX44
    ''' rather than replacing it, so EX44 ends as the sum of both payouts when p_44 runs first.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim c As CLS_CONCEPTO
        Try
            c = mCONCEPTOS.Item("44A")
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                Else
                    If c.Cap2 <> 0 Then
                        c.Total = c.Cap2
                    Else
                        If c.Cap3 <> 0 Then
                            c.Total = c.Cap3
                        Else
                            c.Total = 0
                        End If
                    End If
                End If
                c.Exento = c.Total
                mCONCEPTOS.Item("EX44").Total += c.Exento
            Else
                If Not mSALDOS.Item("54A") Is Nothing Then
                    c.Total = mSALDOS.Item("54A").Saldo
                    c.Exento = mSALDOS.Item("54A").Saldo
                End If
                c.Total += mCONCEPTOS.Item("42").Total
                c.Exento += mCONCEPTOS.Item("42").Total
                mCONCEPTOS.Item("EX44").Total += c.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Grocery vouchers (45). The amount is either captured in Cap1 or computed as daily salary ×
    ''' days × a rate chosen by the worker type's first letter. It is capped against a monthly base
    ''' of minimum wage × days, rounded to a whole unit, and split so that the exempt part never
    ''' exceeds that base. The exempt part goes to EX49 and EXEN, and the rest goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim SintetizaExento As Double
        Dim c, mANUAL As CLS_COLLECTION_CONCEPTOS

        Dim dias As Integer
        Dim sueldodia As Double
        Dim tabla As DataTable
        Dim i, ii As Integer
        Dim fechaini As Date, fechafin As Date
        Dim mes As Integer, ejercicio As Integer
        Dim selausi As String
        Dim SumaDias As Double
        Dim SueldoBase As Double
        Dim PorcentajeZona As Double
        Dim cantidad As Double
        Dim SumaDiasNetos As Double
        Dim mio As String
        Dim TRABAJADOR As CLS_TRABAJADORc, PERIODO As CLS_PERIODO


        Try

            PERIODO = mPERIODO : TRABAJADOR = mTRABAJADOR
            c = mCONCEPTOS : mANUAL = mANUALES
            'Tomalos antes de moverle a las percepciones

            SumaDiasNetos = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            SumaDiasNetos += (CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula))

            ' DNOM is preferred whenever it is non-zero, and DVIG is used only when DNOM is zero.
            ' When both are zero, dias stays 0. Seventh-day and pending days (SEPD, DPEND) are
            ' then added.
            If c.Item("DVIG").Total <> 0 And c.Item("DNOM").Total = 0 Then : dias = c.Item("DVIG").Total
            ElseIf c.Item("DVIG").Total = 0 And c.Item("DNOM").Total <> 0 Then : dias = c.Item("DNOM").Total
            ElseIf c.Item("DVIG").Total <> 0 And c.Item("DNOM").Total <> 0 Then : dias = c.Item("DNOM").Total
            End If
            dias += c.Item("SEPD").Total + c.Item("DPEND").Total

            'Modificado 16-sep-09 @001
            PorcentajeZona = gPARAMS02.SalarioMinimoZona

            ' Multiplying by 30 and dividing by 30 cancels out, so SueldoBase is minimum wage ×
            ' days; for example, 100 × 15 = 1500.
            SueldoBase = PorcentajeZona * 30
            SueldoBase = SueldoBase / 30 * dias

            Dim Porcentaje2 As Double

            Dim ValeNumerario As Double = 0
            'Busca si el concepto esta capturado!
            c.Item("45").Total = ValeNumerario
            If c.Item("45").Capturado Then
                ValeNumerario = c.Item("45").Cap1
            Else
                'modificado 16-sep-2009
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    Porcentaje2 = gPARAMS02.ValesDespensaSp
                Else
                    Porcentaje2 = gPARAMS02.ValesDespensaCp
                End If
                ValeNumerario = TRABAJADOR.SueldoDiario * dias * Porcentaje2
            End If
            c.Item("45").Total = ValeNumerario

            'Si esta capturado el concepto
            If ValeNumerario <> 0 And c.Item("45").Cap2 = 0 Then 'vales de despensa

                'Limite mensual con o sin tope
                If SueldoBase > 0 Then
                    ' When this run plus the month's earlier vouchers exceed the base, the voucher
                    ' is set to the full base, not to the base minus what was already paid.
                    If ValeNumerario + mANUAL.Item("45").AcumuladoMensual > SueldoBase Then
                        ValeNumerario = SueldoBase
                    End If
                End If

                'lo redondeo debido a que el ISR no esta otorgando el redondeo al formatear el comprobante via el SAP.
                If ValeNumerario - Decimal.Truncate(ValeNumerario) > 0.5 Then
                    ValeNumerario = Decimal.Truncate(ValeNumerario) + 1
                Else : ValeNumerario = Decimal.Truncate(ValeNumerario)
                End If
                c.Item("45").Total = ValeNumerario

                ' Example with a base of 1500 and 300 already paid this month: a voucher of 1000
                ' gives 1300 ≤ 1500, so all 1000 is exempt. A voucher of 1400 is first set to
                ' 1500; then 1800 > 1500, so the exempt part is 1500 and PGR1 gets 0.
                SintetizaExento = IIf((c.Item("45").Total + mANUAL.Item("45").AcumuladoMensual <= SueldoBase), c.Item("45").Total, SueldoBase)
                c.Item("EX49").Total = SintetizaExento
                c.Item("EXEN").Total += c.Item("EX49").Total

                c.Item("PGR1").Total += (c.Item("45").Total - c.Item("EX49").Total)
                c.Item("45").Exento = SintetizaExento
                c.Item("45").Gravado = c.Item("45").Total - c.Item("45").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher complement (45A), paid only when captured. Cap2 is a direct amount. Otherwise Cap1
    ''' is treated as a monthly figure prorated over 30 days by this month's worked days and capped
    ''' at minimum wage × 30, rounded to a whole unit. Worked days are DVIG + DVAC + SEPD + DPEND −
    ''' DAUS + DIASO. The amount is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c, mANUAL As CLS_COLLECTION_CONCEPTOS


        Dim SueldoMensualAdicionalActual As Double
        Dim DiasTrabajadosAhoraMesBruto As Double
        Dim DiasTrabajadosMesAnteriorBruto As Double
        Dim limitemensualizado As Double
        Dim dias As Double
        Dim SumaDiasNetos As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            c = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            mANUAL = mANUALES
            PERIODO = mPERIODO
            ' Total is zeroed first, so an uncaptured 45A contributes 0 to PGR1 rather than a
            ' leftover value.
            c.Item("45A").Total = 0

            mTRABAJADOR.LoadKardexBasico()

            dias = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))


            DiasTrabajadosAhoraMesBruto = c.Item("DVIG").Total + c.Item("DVAC").Total + _
            c.Item("SEPD").Total + c.Item("DPEND").Total : DiasTrabajadosAhoraMesBruto -= c.Item("DAUS").Total
            'sumar dias incapacidad
            DiasTrabajadosAhoraMesBruto += c.Item("DIASO").Total

            DiasTrabajadosMesAnteriorBruto = mANUAL.Item("DVIG").AcumuladoMensual + mANUAL.Item("DVAC").AcumuladoMensual + _
            mANUAL.Item("SEPD").AcumuladoMensual + mANUAL.Item("DPEND").AcumuladoMensual : DiasTrabajadosMesAnteriorBruto -= mANUAL.Item("DAUS").AcumuladoMensual
            'sumar dias incapacidad
            DiasTrabajadosMesAnteriorBruto += mANUAL.Item("DIASO").AcumuladoMensual

            'Acumulado total dias
            SumaDiasNetos = DiasTrabajadosAhoraMesBruto + DiasTrabajadosMesAnteriorBruto

            SueldoMensualAdicionalActual = GetSalarioMinimo_(TRABAJADOR, PERIODO)
            limitemensualizado = SueldoMensualAdicionalActual * 30
            limitemensualizado = Math.Round(limitemensualizado, 0)


            If c.Item("45A").Capturado Then

                If c.Item("45A").Cap2 <> 0 Then
                    c.Item("45A").Total = c.Item("45A").Cap2
                Else


                    ' Example: Cap1 3000 and 12 worked days give 3000 / 30 × 12 = 1200. With a
                    ' minimum wage of 100 the limit is 3000, so no cap applies.
                    c.Item("45A").Total = (c.Item("45A").Cap1 / 30) * DiasTrabajadosAhoraMesBruto

                    If c.Item("45A").Total > limitemensualizado Then
                        c.Item("45A").Total = limitemensualizado
                    End If

                End If

            Else
            End If

            c.Item("PGR1").Total += c.Item("45A").Total
            c.Item("45A").Exento = 0 'TOMADO EN MOD_CALCULOS
            c.Item("45A").Gravado = c.Item("45A").Total - c.Item("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings box payout (49Y). A capture uses Cap1. Otherwise the Total is replaced only when a
    ''' 64 balance exists and keeps its previous value when none does.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim c As CLS_CONCEPTO
        Dim C1 As CLS_COLLECTION_CONCEPTOS
        Try
            c = mCONCEPTOS.Item("49Y")
            C1 = mCONCEPTOS
            If c.Capturado Then
                c.Total = c.Cap1
            Else
                If Not mSALDOS.Item("64") Is Nothing Then
                    c.Total = mSALDOS.Item("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-box interest (49Z) changes only when captured, taking Cap1; otherwise Total keeps
    ''' its previous value.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim c As CLS_CONCEPTO
        Dim C1 As CLS_COLLECTION_CONCEPTOS
        Try
            c = mCONCEPTOS.Item("49Z")
            C1 = mCONCEPTOS

            If c.Capturado Then
                c.Total = c.Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly income-tax projection for a settlement. The taxable base p1 is this run's PGR1 plus
    ''' what was already taxed this month. Tax is taken from the table returned by
    ''' GetTablaImpuestos113, and the fixed credit from GetTablaImpuestos115; both are net of this
    ''' month's earlier amounts. A positive difference becomes tax (51); a zero or negative one
    ''' becomes 51A, prorated by worked days over 30. Captures of PGR1, IMP1, CRED, 51 or 51A
    ''' override the computed values.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim a, c As CLS_COLLECTION_CONCEPTOS
        Dim ti1, ti2, ti3 As CLS_TABLAS_IMPUESTOS
        Dim lim_inf, cu_fija, cre_fija, porexcendente, isptcorr, impdet As Double
        Dim p1 As Double
        Dim DiasTrabajados As Double
        Dim SecuenciasPendientes As Integer
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            TRABAJADOR = mTRABAJADOR : c = mCONCEPTOS : PERIODO = mPERIODO : a = mANUALES
            SecuenciasPendientes = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            DiasTrabajados = c.Item("DVIG").Total + c.Item("DVAC").Total + c.Item("SEPD").Total + c.Item("DPEND").Total


            If SecuenciasPendientes <= 0 Then SecuenciasPendientes = 1

            ' A captured PGR1 replaces both this run's figure and the monthly accumulation, so p1
            ' is Cap1 alone.
            If c.Item("PGR1").Capturado Then
                c.Item("PGR1").Total = c.Item("PGR1").Cap1
                p1 = c.Item("PGR1").Total
            Else
                p1 = c.Item("PGR1").Total + a.Item("PGR1").AcumuladoMensual
            End If

            ti1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(p1)
            ti2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(p1)
            ti3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(p1)

            If c.Item("IMP1").Capturado Then
                c.Item("IMP1").Total = c.Item("IMP1").Cap1
            Else
                lim_inf = ti1.LimiteInferior
                cu_fija = ti1.CuotaFija
                porexcendente = ti1.Excedente / 100
                ' Example: p1 10000, lower limit 8000, 10% on the excess and a fixed fee of 500
                ' give 2000 × 0.1 + 500 = 700; with 200 already withheld this month, IMP1 becomes
                ' 500.
                isptcorr = (p1 - lim_inf) * porexcendente + cu_fija
                c.Item("IMP1").Total = isptcorr - a.Item("IMP1").AcumuladoMensual
            End If
            If c.Item("CRED").Capturado Then
                c.Item("CRED").Total = c.Item("CRED").Cap1
            Else
                cre_fija = ti3.CuotaFija
                c.Item("CRED").Total = cre_fija - a.Item("CRED").AcumuladoMensual
            End If

            impdet = c.Item("IMP1").Total - c.Item("CRED").Total
            If impdet > 0 Then
                c.Item("51").Total = impdet
                c.Item("51A").Total = 0
            Else
                c.Item("51").Total = 0
                ' The negative amount is prorated by worked days and stays negative: a difference
                ' of −300 with 15 days becomes −150 in 51A.
                impdet = impdet / 30 * DiasTrabajados
                c.Item("51A").Total = impdet
            End If

            ' In a single-line If, every statement separated by colons runs only when the
            ' condition holds. If both 51 and 51A are captured, the second line runs last, so 51A
            ' keeps its value and 51 ends at 0.
            If c.Item("51").Capturado Then c.Item("51").Total = c.Item("51").Cap1 : c.Item("51A").Total = 0
            If c.Item("51A").Capturado Then c.Item("51A").Total = c.Item("51A").Cap1 : c.Item("51").Total = 0

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher deduction (53): the captured Cap1, or otherwise the voucher perception 45 floored at
    ''' zero, so that a negative 45 never produces a negative deduction.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS

        Try
            c = mCONCEPTOS

            If c.Item("53").Capturado Then
                c.Item("53").Total = c.Item("53").Cap1
            Else
                If c.Item("45").Total < 0 Then
                    c.Item("53").Total = 0
                Else
                    c.Item("53").Total = c.Item("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    '@058
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim acumuladoanual As Double
        Dim c As CLS_CONCEPTO
        Dim c1 As CLS_COLLECTION_CONCEPTOS
        Try
            acumuladoanual = mANUALES.Item("54B").AcumuladoAnual
            c = mCONCEPTOS.Item("54B")
            c1 = mCONCEPTOS
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                Else
                    If c.Cap2 <> 0 Then
                        c.Total = c.Cap2
                    Else
                        If c.Cap3 <> 0 Then
                            c.Total = c.Cap3
                        Else
                            c.Total = 0
                        End If
                    End If
                End If
            Else
                If Not mSALDOS.Item("54") Is Nothing Then
                    c.Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + c1.Item("42").Total * 2 - acumuladoanual
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union fee (58). It is reset to 0, then taken from Cap1 when captured. Otherwise it is
    ''' charged only to workers with CategoriaFactor "S" who have vigent days: either the fixed
    ''' CuotaSindicalMonto when that parameter is non-zero, or 3% of the daily salary per day of
    ''' DVIG + DPEND − DAUS. For example, 400 × 0.03 × 15 = 180. All other workers end at 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Total_DVIG_DPEND_DAUS As Double
        Dim c, a As CLS_COLLECTION_CONCEPTOS
        Dim SMZona As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            c = mCONCEPTOS : PERIODO = mPERIODO : TRABAJADOR = mTRABAJADOR : a = mANUALES
            SMZona = gPARAMS02.SalarioMinimoZona

            c.Item("58").Total = 0

            If c.Item("58").Capturado Then
                c.Item("58").Total = c.Item("58").Cap1

            Else
                If c.Item("DVIG").Total <> 0 Then

                    If TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                        c.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" Then
                        Total_DVIG_DPEND_DAUS = c.Item("DVIG").Total + c.Item("DPEND").Total - c.Item("DAUS").Total
                        c.Item("58").Total = TRABAJADOR.SueldoDiario * (0.03) * Total_DVIG_DPEND_DAUS

                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 58A applies only for company keys 009 and 012, CategoriaFactor "S" and at least
    ''' one payroll day. It tops the month up to 69: with 40 already deducted, the amount is 29.
    ''' Once the month reaches 69, or when the conditions fail, Total is not touched.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim c, a As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            c = mCONCEPTOS : a = mANUALES : PERIODO = mPERIODO : TRABAJADOR = mTRABAJADOR
            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And c.Item("DNOM").Total >= 1 Then
                    If c.Item("58A").Capturado Then
                        c.Item("58A").Total = c.Item("58A").Cap1
                    Else
                        If a.Item("58A").AcumuladoMensual < 69 Then
                            c.Item("58A").Total = 69 - a.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 58B works like 58A with a monthly ceiling of 5: with 2 already deducted, the
    ''' amount is 3. At or above 5, Total keeps its previous value.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim c, a As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            c = mCONCEPTOS : a = mANUALES : PERIODO = mPERIODO : TRABAJADOR = mTRABAJADOR
            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" And c.Item("DNOM").Total >= 1 Then
                    If c.Item("58B").Capturado Then
                        c.Item("58B").Total = c.Item("58B").Cap1
                    Else
                        If a.Item("58B").AcumuladoMensual < 5 Then
                            c.Item("58B").Total = 5 - a.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing insurance (66), charged only when credit deduction 56 is non-zero. A capture takes
    ''' Cap1. Otherwise the charge tops the bimonthly amount up to PolizaSeguroInfonavit, giving 0
    ''' once that is reached. When 56 is zero, the charge is 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim c, a As CLS_COLLECTION_CONCEPTOS
        Try
            c = mCONCEPTOS : a = mANUALES

            If c.Item("56").Total <> 0 Then
                If c.Item("66").Capturado Then
                    c.Item("66").Total = c.Item("66").Cap1
                Else
                    'Modificacion Aplicacion Seguro Hipotecario C/Bim @003
                    If a.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        c.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - a.Item("66").AcumuladoBimestral
                    Else
                        c.Item("66").Total = 0
                    End If
                End If
            Else
                c.Item("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)

        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim dt As DataTable
        Dim fechaini, fechafin As Date
        Dim dias As Integer, ii As Integer, i As Integer
        Dim selausi As String
        Dim r() As DataRow
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            TRABAJADOR = mTRABAJADOR : c = mCONCEPTOS : PERIODO = mPERIODO
            ii = 0
            i = 0
            dias = 0

            If c.Item("DINCAP").Capturado Then
                c.Item("DINCAP").Total = c.Item("DINCAP").Cap1
            Else
                'Determinar los dias de Incapacidad y que no se sobrepongan
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    fechaini = PERIODO.FechaCorteInicial : fechafin = PERIODO.FechaCorteFinal
                Else
                    fechaini = PERIODO.FechaInicial : fechafin = PERIODO.FechaFinal
                End If
                ' A last movement inside the window moves the start to that date, so absences
                ' before it are not counted.
                If TRABAJADOR.FechaUltimoMov >= fechaini And TRABAJADOR.FechaUltimoMov <= fechafin Then
                    fechaini = TRABAJADOR.FechaUltimoMov
                End If

                dt = TRABAJADOR.GetAusentismos
                If Not dt Is Nothing Then
                    selausi = "(fecha_ausentismo>=#" & Format(fechaini, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(fechafin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    r = dt.Select(selausi)
                    dias = r.Length
                End If
                c.Item("DINCAP").Total = dias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified-absence days (DIASF). Returns the captured Cap1, or, when PagoVigencia is "NO",
    ''' the number of rows in the shared gdtFALTAS table for this worker. With any other
    ''' PagoVigencia value and no capture, the counts keep their previous values.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS

        Dim fechaini, fechafin As Date
        Dim dias As Integer
        Dim r() As DataRow, mio As String
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            TRABAJADOR = mTRABAJADOR : c = mCONCEPTOS : PERIODO = mPERIODO
            '<nuevo 6-Aug-2007>
            dias = 0
            If c.Item("DIASF").Capturado Then
                c.Item("DIASF").Total = c.Item("DIASF").Cap1
            Else
                '<Nuevo-1o-mAr-2007>Dias de Faltas de Otros Pagos
                If gPARAMS02.PagoVigencia = "NO" Then
                    'Determinar los dias de faltas y que no se sobrepongan
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaini = PERIODO.FechaCorteInicial : fechafin = PERIODO.FechaCorteFinal
                    Else
                        fechaini = PERIODO.FechaInicial : fechafin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fechaini And TRABAJADOR.FechaUltimoMov <= fechafin Then
                        fechaini = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Single quotes in the worker key are doubled so the key stays a valid literal
                    ' inside the Select filter.
                    mio = "(cve146='" & Replace(TRABAJADOR.Clave.Trim, "'", "''") & "')"
                    r = MOD_TABLAS.gdtFALTAS.Select(mio)
                    dias = r.Length

                    ' Payroll type "1" caps the count at 6 days; other types are not capped.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then dias = 6
                    c.Item("DIASF").Cap1 = dias
                    c.Item("DIASF").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vigent days (DVIG). Returns Cap1 when it is non-zero or captured. Otherwise it is the
    ''' worker's DiasTrabajados less the vacation days already in DVAC, so DVAC must be filled
    ''' first. Under PagoConfianza, a non-SA worker in a month-end period with at least 15 period
    ''' days and more than 15 worked days gets 15 − DVAC: for example, 16 worked days and 3 vacation
    ''' days give 12. The result is clamped at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim dias As Integer = 0
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO

        Try
            With TRABAJADOR
                c = mCONCEPTOS
                If c.Item("DVIG").Cap1 <> 0 Or c.Item("DVIG").Capturado Then
                    c.Item("DVIG").Total = c.Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        If Not .TipoTrabajador.Trim = "SA" And PERIODO.IsMesFin Then
                            If PERIODO.Dias >= 15 And .DiasTrabajados > 15 Then
                                c.Item("DVIG").Total = 15 - c.Item("DVAC").Total
                            Else
                                c.Item("DVIG").Total = .DiasTrabajados - c.Item("DVAC").Total
                            End If
                        Else
                            c.Item("DVIG").Total = .DiasTrabajados - c.Item("DVAC").Total
                        End If
                    Else
                        c.Item("DVIG").Total = .DiasTrabajados - c.Item("DVAC").Total
                    End If

                End If

                If c.Item("DVIG").Total < 0 Then c.Item("DVIG").Total = 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Absence days (DAUS). Counts the absence rows of types F, I, O, P, R, S and PE between the
    ''' period's cutoff dates and subtracts them from DVIG, clamping at 0. Because the subtraction
    ''' is applied to the current DVIG, this must run once, after DVIG is set; a second call would
    ''' subtract the absences again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dt As DataTable
        Dim fechaini, fechafin As Date
        Dim mes, ejercicio As Integer
        Dim dias As Integer
        Dim r() As DataRow
        Dim selausi As String
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            mes = PERIODO.FechaCorteFinal.Month.ToString - 1 : ejercicio = PERIODO.FechaCorteFinal.Year.ToString
            If mes <= 0 Then mes = 12 : ejercicio = ejercicio - 1
            fechaini = New Date(ejercicio, mes, 23)
            fechafin = New Date(PERIODO.FechaCorteFinal.Year, PERIODO.FechaCorteFinal.Month, 22)
            dt = TRABAJADOR.GetAusentismos
            If Not dt Is Nothing Then
                selausi = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                r = dt.Select(selausi)
                dias = r.Length
            End If
            c.Item("DAUS").Total = 0
            c.Item("DAUS").Total = dias
            c.Item("DVIG").Total -= c.Item("DAUS").Total
            If c.Item("DVIG").Total < 0 Then c.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net cash pay (TOTA) is rounded to a whole unit, and the rounding difference is booked as
    ''' REDO and added to DEDU, so PERC − DEDU equals the rounded TOTA. For example, 1234.56 becomes
    ''' 1235 with REDO −0.44. Math.Round without a mode rounds halves to even, so 1234.5 gives 1234
    ''' and 1235.5 gives 1236.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim dif, redo As Double
        Try
            c = mCONCEPTOS
            c.Item("TOTA").Total = c.Item("PERC").Total - c.Item("DEDU").Total
            redo = Math.Round(c.Item("TOTA").Total, 0)
            dif = c.Item("TOTA").Total - redo

            dif = Math.Round(dif, 2)

            c.Item("REDO").Total = dif
            c.Item("TOTA").Total = redo
            c.Item("DEDU").Total += c.Item("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Exempt split for the indemnity concepts 32, 32A and 33. The cap is SalarioMinimoDf × 90 ×
    ''' whole years of service. When the three totals together fit under the cap, all of them are
    ''' exempt. Otherwise the cap is spent in order, first on 32, then 32A, then 33. The resulting
    ''' exempt and taxable values overwrite the ones those routines wrote, so this must run after
    ''' all three.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim antiguedadInt As Integer
        Dim SMZona90 As Double
        Dim Zona_C_Salario_Minimo As Double
        Dim TotalGravable As Double
        Dim ExentoIndemnizacion As Double
        Dim ExentoIndemnizacion20Anios As Double
        Dim ExentoPrinaAntiguedad As Double
        Dim Indemnizacion As Double
        Dim Indemnizacion20Anios As Double
        Dim PrimaAntiguedad As Double

        Try

            ' Seniority is rounded to the nearest whole year, with halves going to even: 2.5 gives
            ' 2. Below half a year this gives 0, making the cap 0 and every positive amount
            ' taxable.
            antiguedadInt = Math.Round(mTRABAJADOR.Antiguedad, 0)

            Zona_C_Salario_Minimo = gPARAMS02.SalarioMinimoDf
            SMZona90 = Zona_C_Salario_Minimo * 90 * antiguedadInt

            TotalGravable = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            Indemnizacion = mCONCEPTOS.Item("32").Total
            Indemnizacion20Anios = mCONCEPTOS.Item("32A").Total
            PrimaAntiguedad = mCONCEPTOS.Item("33").Total

            ExentoIndemnizacion = 0
            ExentoIndemnizacion20Anios = 0
            ExentoPrinaAntiguedad = 0
            If TotalGravable > 0 Then
                If TotalGravable <= SMZona90 Then
                    ExentoIndemnizacion = Indemnizacion
                    ExentoIndemnizacion20Anios = Indemnizacion20Anios
                    ExentoPrinaAntiguedad = PrimaAntiguedad
                Else
                    ' Example with a cap of 45000: 32 = 40000 takes 40000, 32A = 10000 gets the
                    ' remaining 5000, and 33 gets 0. If 32 alone reaches the cap, 32A and 33 stay
                    ' fully taxable.
                    If Indemnizacion >= SMZona90 Then
                        ExentoIndemnizacion = SMZona90
                    Else
                        ExentoIndemnizacion = Indemnizacion
                        If Indemnizacion20Anios >= (SMZona90 - ExentoIndemnizacion) Then
                            ExentoIndemnizacion20Anios = SMZona90 - ExentoIndemnizacion
                        Else
                            ExentoIndemnizacion20Anios = Indemnizacion20Anios
                            If PrimaAntiguedad >= SMZona90 - ExentoIndemnizacion - ExentoIndemnizacion20Anios Then
                                ExentoPrinaAntiguedad = SMZona90 - ExentoIndemnizacion - ExentoIndemnizacion20Anios
                            Else
                                ExentoPrinaAntiguedad = PrimaAntiguedad
                            End If
                        End If
                    End If
                End If
            Else
                ExentoIndemnizacion = 0
                ExentoIndemnizacion20Anios = 0
                ExentoPrinaAntiguedad = 0
            End If

            mCONCEPTOS.Item("EX32").Total = ExentoIndemnizacion
            mCONCEPTOS.Item("EX32A").Total = ExentoIndemnizacion20Anios
            mCONCEPTOS.Item("EX33").Total = ExentoPrinaAntiguedad

            mCONCEPTOS.Item("32").Exento = ExentoIndemnizacion
            mCONCEPTOS.Item("32A").Exento = ExentoIndemnizacion20Anios
            mCONCEPTOS.Item("33").Exento = ExentoPrinaAntiguedad

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs one worker's settlement calculation in a fixed order. Day counts come first, because
    ''' the perceptions read them. Perception concepts, the indemnity exemption split, and the
    ''' perception, exempt and taxable totals follow; then balances and deductions, the income tax,
    ''' the remaining deductions and provisions, and finally the recomputed totals and the net pay.
    ''' Every step writes into the same mCONCEPTOS collection. An exception escaping any step skips
    ''' every later step; the steps defined in this class catch their own.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Dim reg As CLS_ZENROZO_fin

        Try
            reg = Me
            reg.c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vacation days are computed before the vigent days, because the vigent-day step
            ' subtracts DVAC.
            reg.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The seventh-day concept is computed only when the period category is exactly
            ' "SEMANAL" after trimming.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then : reg.c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            reg.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            reg.p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            reg.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '@042
            reg.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The proportional vacation step runs after the regular vacation step and before the
            ' vacation premium, so that the day count it seeds into concept 21 is seen by that
            ' premium.
            reg.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            reg.p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            reg.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            reg.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            reg.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            reg.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after 32, 32A and 33 have their totals, because it reads all three to split the
            ' exempt cap among them.
            reg.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            reg.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' Vouchers run after DVIG, DNOM, SEPD and DPEND are final, since both the voucher
            ' amount and its base depend on them.
            reg.p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'Solo para Aguascalientes
            reg.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            reg.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            reg.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perception adjustments are applied before the perception, exempt and taxable totals
            ' are summed, so the totals include them.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            reg.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Values 1 and 3 both run the settlement projection in this class, value 2 runs the
            ' inherited projection, and any other value computes no income tax here.
            Select Case gPARAMS02.ISPTProyectaPeriodo
                Case 1 : reg.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2 : reg.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3 : reg.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select

            reg.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            reg.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            reg.d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            reg.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The Infonavit credit runs only with vigent days; the housing insurance below has the
            ' same condition and also needs 56 to be non-zero.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                reg.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            reg.d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            reg.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then reg.d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            reg.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perceptions are summed again after deductions and provisions, then deductions are
            ' summed, before the final net-pay steps read both.
            reg.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            reg.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            reg = Nothing

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
End Class
