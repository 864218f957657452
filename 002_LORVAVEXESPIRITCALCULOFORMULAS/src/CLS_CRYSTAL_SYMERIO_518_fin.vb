' Works out one worker's settlement by filling concept entries in a collection keyed by concept
' code. It reuses the inherited payroll formulas and replaces the concepts that a settlement pays
' differently. ProcesarCalculoFiniquito drives the whole run: day counts first, then perceptions,
' premiums, savings returns and vouchers, then the PERC, EXEN and PGR1 totals, deductions starting
' with tax, provisions and the final totals. Many concept methods let captured input (Capturado
' with Cap1, Cap2 or Cap3) override their formula. They split amounts into Exento and Gravado, add
' taxable parts to the running PGR1 entry and keep exempt parts in EX entries. Entries such as
' DVAC, DVIG, EX10, EX17, EX44, 40B, 53E and 21 carry one method's output into a later one, and
' every method catches its own exceptions, shows the message and returns with whatever it had
' already written.
Imports LORVAVEX.ESPIRIT.CALCULO.VARIABLES

''' <summary>
''' Settlement-only versions of the payroll concepts; everything else comes from
''' CLS_CRYSTAL_SYMERIO_518. Every method reads and writes concept entries by key, so each one
''' depends on the order set in ProcesarCalculoFiniquito.
''' </summary>
Public Class CLS_CRYSTAL_SYMERIO_518_fin
    Inherits CLS_CRYSTAL_SYMERIO_518                 'Herencia de las formulas de la nomina de este mismo cliente

    Private OPERACION As String         'FINIQUITOS / LIQUIDACIONES

    '====================================================================================================
    'nuevos conceptos que entran solo en finiquitos 
    '====================================================================================================

    '====================================================================================================
    '   CONCEPTO 10       HORAS EXTRAS FINIQUITO
    '====================================================================================================
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' Concepts 10, 11, 17 and 18 are handled in one pass and in this order because 17 and 18
        ' measure their exemption against the same ceiling that concept 10 has already used, read
        ' back through EX10 and EX17. Concept 11 stands apart and is always fully taxable.
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADOR = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            'los inicializamos en 0
            mCONCEPTOS_("10").Total = 0
            ' Only the Totals of 10, 11 and EX10 are reset here. The Exento and Gravado fields of
            ' these concepts, and EX17 and EX18, are written only when the matching concept is
            ' captured, so an uncaptured concept keeps whatever those fields already held before
            ' this call.
            mCONCEPTOS_("11").Total = 0
            mCONCEPTOS_("EX10").Total = 0

            ' A single multiplier is used for the ceilings of 10, 17 and 18, and it is taken from
            ' concept 10's Cap1 alone: fewer than 9 gives 1, and 9 or more gives 2. With a base of
            ' 100, factorExento is then 100 * 5 * 1 = 500 or 100 * 5 * 2 = 1,000.
            Dim multiFact10 As Integer = IIf(mCONCEPTOS_("10").Cap1 < 9, 1, 2)

            'variables auxiliares
            Dim baseExento As Double
            Dim factorExento As Double

            'Primeras 9 horas dobles
            '-----------------------
            If mCONCEPTOS_("10").Capturado Then
                ' Cap1 holds hours and Cap2 a ready amount, and only one of them is expected to be
                ' non-zero. With both filled, or both empty, neither branch runs and Total stays
                ' at the 0 set above. Example: SueldoDiario 400 and Cap1 3 give 400 / 8 * 2 * 3 =
                ' 300.
                If mCONCEPTOS_("10").Cap1 <> 0 And mCONCEPTOS_("10").Cap2 = 0 Then
                    '9-HE-2T
                    mCONCEPTOS_("10").Total = (mTRABAJADOR_.SueldoDiario / 8) * 2 * mCONCEPTOS_("10").Cap1 '2/8
                End If
                If mCONCEPTOS_("10").Cap1 = 0 And mCONCEPTOS_("10").Cap2 <> 0 Then
                    '9-HE-2T
                    mCONCEPTOS_("10").Total = mCONCEPTOS_("10").Cap2
                End If

                ' Exento_UMA picks the base the ceiling is measured in. The all-exempt test just
                ' after this always compares the daily wage with SalarioMinimoDf, whichever base
                ' was picked here.
                baseExento = IIf(mCONCEPTOS_("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                factorExento = baseExento * 5 * multiFact10         '5 salarios minimos
                ' A worker earning the minimum or less has the whole amount exempt. In that case
                ' nothing is added to PGR1, because PGR1 only collects taxable parts.
                If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    '9- TODO EXENTO
                    mCONCEPTOS_("EX10").Total = mCONCEPTOS_("10").Total
                    mCONCEPTOS_("10").Exento = mCONCEPTOS_("10").Total
                    mCONCEPTOS_("10").Gravado = mCONCEPTOS_("10").Total - mCONCEPTOS_("10").Exento
                Else
                    ' Otherwise half of the amount is the candidate for exemption. Example: Total
                    ' 300 and factorExento 500 give 150 <= 500, so EX10 and Exento are 150 and the
                    ' other 150 goes to PGR1. With Total 1,200, half is 600 > 500, so the
                    ' exemption stops at 500 and PGR1 receives 700.
                    If mCONCEPTOS_("10").Total / 2 <= factorExento Then
                        mCONCEPTOS_("EX10").Total = mCONCEPTOS_("10").Total / 2
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("10").Total / 2
                        mCONCEPTOS_("10").Exento = mCONCEPTOS_("10").Total / 2
                        mCONCEPTOS_("10").Gravado = mCONCEPTOS_("10").Total - mCONCEPTOS_("10").Exento
                    Else
                        mCONCEPTOS_("EX10").Total = factorExento
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + (mCONCEPTOS_("10").Total - factorExento)
                        mCONCEPTOS_("10").Exento = factorExento
                        mCONCEPTOS_("10").Gravado = mCONCEPTOS_("10").Total - mCONCEPTOS_("10").Exento
                    End If
                End If
            End If

            'Horas triples siguientes (adicionales)
            ' 1. todo gravado
            '---------------------------------------
            If mCONCEPTOS_("11").Capturado Then
                ' siguientes 3 horas
                mCONCEPTOS_("11").Total = (mTRABAJADOR_.SueldoDiario / 8) * 3 * mCONCEPTOS_("11").Cap1        '3/8

                ' All of concept 11 is taxable and goes to PGR1. Its amount is 3/8 of the daily
                ' wage per hour in Cap1; for example, SueldoDiario 400 and 2 hours give 400 / 8 *
                ' 3 * 2 = 300.
                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("11").Total

                mCONCEPTOS_("11").Exento = 0
                mCONCEPTOS_("11").Gravado = mCONCEPTOS_("11").Total - mCONCEPTOS_("11").Exento
            End If


            'CONCEPTO 17
            '----------------------------------------------------------------------
            If mCONCEPTOS_("17").Capturado Then

                ' Concept 17 is paid at twice the daily wage per day in Cap1, or taken as an
                ' amount from Cap2; for example, 400 * 2 * 1 = 800 for one day. Concept 17 is not
                ' reset in this method, so with both fields filled or both empty its Total keeps
                ' its previous value.
                If mCONCEPTOS_("17").Cap1 <> 0 And mCONCEPTOS_("17").Cap2 = 0 Then
                    mCONCEPTOS_("17").Total = mTRABAJADOR_.SueldoDiario * 2 * mCONCEPTOS_("17").Cap1
                End If
                If mCONCEPTOS_("17").Cap1 = 0 And mCONCEPTOS_("17").Cap2 <> 0 Then
                    mCONCEPTOS_("17").Total = mCONCEPTOS_("17").Cap2
                End If

                ' The base comes from 17's own Exento_UMA flag, but the ceiling is still scaled by
                ' the multiplier taken from concept 10.
                baseExento = IIf(mCONCEPTOS_("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                factorExento = baseExento * 5 * multiFact10         '5 salarios minimo
                If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    'ES TODO EXENTO
                    mCONCEPTOS_("EX17").Total = mCONCEPTOS_("17").Total
                    mCONCEPTOS_("17").Exento = mCONCEPTOS_("17").Total
                    mCONCEPTOS_("17").Gravado = mCONCEPTOS_("17").Total - mCONCEPTOS_("17").Exento
                Else
                    ' The ceiling is shared, so what concept 10 already exempted (EX10) counts
                    ' against it. Example: factorExento 500, EX10 150 and Total 800 give 400 + 150
                    ' = 550 > 500. Only 500 - 150 = 350 is then exempt, and 800 - 350 = 450 goes
                    ' to PGR1.
                    If mCONCEPTOS_("17").Total / 2 + mCONCEPTOS_("EX10").Total <= factorExento Then
                        mCONCEPTOS_("EX17").Total = mCONCEPTOS_("17").Total / 2
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("17").Total / 2
                        mCONCEPTOS_("17").Exento = mCONCEPTOS_("17").Total / 2
                        mCONCEPTOS_("17").Gravado = mCONCEPTOS_("17").Total - mCONCEPTOS_("17").Exento
                    Else
                        mCONCEPTOS_("EX17").Total = factorExento - mCONCEPTOS_("EX10").Total
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + (mCONCEPTOS_("17").Total - mCONCEPTOS_("EX17").Total)
                        mCONCEPTOS_("17").Exento = factorExento - mCONCEPTOS_("EX10").Total
                        mCONCEPTOS_("17").Gravado = mCONCEPTOS_("17").Total - mCONCEPTOS_("17").Exento
                    End If
                End If
            End If


            'CONCEPTO 18
            '----------------------------------------------------------------------
            If mCONCEPTOS_("18").Capturado Then

                If mCONCEPTOS_("18").Cap1 <> 0 And mCONCEPTOS_("18").Cap2 = 0 Then
                    mCONCEPTOS_("18").Total = mTRABAJADOR_.SueldoDiario * 2 * mCONCEPTOS_("18").Cap1
                End If
                If mCONCEPTOS_("18").Cap1 = 0 And mCONCEPTOS_("18").Cap2 <> 0 Then
                    mCONCEPTOS_("18").Total = mCONCEPTOS_("18").Cap2
                End If

                baseExento = IIf(mCONCEPTOS_("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                factorExento = baseExento * 5 * multiFact10         '5 salarios minimo
                If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    'ES TODO EXENTO
                    mCONCEPTOS_("EX18").Total = mCONCEPTOS_("18").Total
                    mCONCEPTOS_("18").Exento = mCONCEPTOS_("18").Total
                    mCONCEPTOS_("18").Gravado = mCONCEPTOS_("18").Total - mCONCEPTOS_("18").Exento
                Else
                    ' Concept 18 follows the same pattern as 17, with both EX10 and EX17 charged
                    ' against the ceiling. EX17 is read as it stands, even when 17 was not
                    ' captured in this call.
                    If mCONCEPTOS_("18").Total / 2 + mCONCEPTOS_("EX10").Total + mCONCEPTOS_("EX17").Total <= factorExento Then
                        mCONCEPTOS_("EX18").Total = mCONCEPTOS_("18").Total / 2
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("18").Total / 2
                        mCONCEPTOS_("18").Exento = mCONCEPTOS_("18").Total / 2
                        mCONCEPTOS_("18").Gravado = mCONCEPTOS_("18").Total - mCONCEPTOS_("18").Exento
                    Else
                        ' Example: factorExento 1,000, EX10 300, EX17 500 and a Total of 800 give
                        ' 400 + 300 + 500 = 1,200 > 1,000. EX18 is then 1,000 - 300 - 500 = 200,
                        ' and 800 - 200 = 600 goes to PGR1.
                        mCONCEPTOS_("EX18").Total = factorExento - mCONCEPTOS_("EX10").Total - mCONCEPTOS_("EX17").Total
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + (mCONCEPTOS_("18").Total - mCONCEPTOS_("EX18").Total)
                        mCONCEPTOS_("18").Exento = factorExento - mCONCEPTOS_("EX10").Total - mCONCEPTOS_("EX17").Total
                        mCONCEPTOS_("18").Gravado = mCONCEPTOS_("18").Total - mCONCEPTOS_("18").Exento
                    End If
                End If
            End If

        Catch Exp As Exception
            ' Any failure above is shown and swallowed, and the values written before it stay in
            ' the entries for the steps that follow.
            MessageBox.Show("HORAS_EXTRAS_() : " + Exp.Message)
        End Try
    End Function

    '====================================================================================================
    '   CONCEPTO 19      PRIMA DOMINICAL
    '====================================================================================================
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODO_ As CLS_PERIODO = mPERIODO
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            ' The premium is worked out when either capture field is non-zero, even if Capturado
            ' is off. Cap2 is checked first and counts Sundays without the eligibility filters
            ' below; only the Cap1 route applies them.
            If mCONCEPTOS_("19").Cap1 <> 0 Or mCONCEPTOS_("19").Cap2 <> 0 Or mCONCEPTOS_("19").Capturado Then

                'aqui ya se determino si la capturo en pesos/horas o dias
                If mCONCEPTOS_("19").Cap2 <> 0 Then

                    ' Example: Cap2 2, SueldoDiario 500 and PrimaDominical 0.25 give 250. With a
                    ' base of 100 the exempt limit is 100 per Sunday, 200 here, so EX19 is 200 and
                    ' 50 goes to PGR1. At SueldoDiario 400 the 200 would be fully exempt, and
                    ' nothing would reach PGR1.
                    mCONCEPTOS_("19").Total = mCONCEPTOS_("19").Cap2 * mTRABAJADOR_.SueldoDiario * gPARAMS02.PrimaDominical

                    'ver si tiene saldo
                    Dim baseCalculo As Double
                    baseCalculo = IIf(mCONCEPTOS_("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mCONCEPTOS_("19").Total > baseCalculo * mCONCEPTOS_("19").Cap2 Then
                        mCONCEPTOS_("EX19").Total = baseCalculo * mCONCEPTOS_("19").Cap2
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + (mCONCEPTOS_("19").Total - baseCalculo * mCONCEPTOS_("19").Cap2)
                        mCONCEPTOS_("19").Exento = baseCalculo * mCONCEPTOS_("19").Cap2
                        mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                    Else
                        mCONCEPTOS_("EX19").Total = mCONCEPTOS_("19").Total
                        mCONCEPTOS_("19").Exento = mCONCEPTOS_("19").Total
                        mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                    End If
                ElseIf mCONCEPTOS_("19").Cap1 <> 0 Then 'aqui se determino que se capturo en dias
                    'validar que el tipo de trabajador tenga derecho
                    If mTRABAJADOR_.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR_.TipoTrabajador.Trim & ",") <> 0 Then
                        ' The test just above reads a comma-separated parameter list. Spaces are
                        ' stripped and commas are wrapped around both the list and the key, so
                        ' only whole entries match. For example, "A1, B2" becomes ",A1,B2,": key
                        ' B2 is found as ",B2,", while key B is not. An empty key skips the test.
                        mCONCEPTOS_("19").Capturado = False
                        ' Leaving here only turns the capture off. Total, Exento and EX19 are not
                        ' written, so they keep what they held before this call.
                        Exit Function
                    End If

                    ' The department and position lists are matched in the same way, and the first
                    ' list that contains the worker ends the method.
                    If mTRABAJADOR_.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR_.ClaveDepartamento.Trim & ",") <> 0 Then
                        'el departamento no tiene derecho a la prima dominical.
                        mCONCEPTOS_("19").Capturado = False
                        Exit Function
                    End If
                    'el puesto no tiene derecho a la prima dominical.
                    If mTRABAJADOR_.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR_.ClavePuesto.Trim & ",") <> 0 Then
                        mCONCEPTOS_("19").Capturado = False
                        Exit Function
                    End If

                    ' A worker whose first or second rest day is Sunday gets no premium. The
                    ' comparison is exact, so the day name must be stored exactly as "DOMINGO"
                    ' once trimmed.
                    If mTRABAJADOR_.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR_.Descanso2.Trim = "DOMINGO" Then
                        mCONCEPTOS_("19").Capturado = False
                        Exit Function
                    End If


                    ' This is the same split as the Cap2 route, with the day count taken from
                    ' Cap1: the amount is exempt up to the base times the number of days, and the
                    ' rest goes to PGR1.
                    mCONCEPTOS_("19").Total = mCONCEPTOS_("19").Cap1 * mTRABAJADOR_.SueldoDiario * gPARAMS02.PrimaDominical

                    'ver si tiene saldo
                    Dim baseCalculo As Double
                    baseCalculo = IIf(mCONCEPTOS_("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mCONCEPTOS_("19").Total > baseCalculo * mCONCEPTOS_("19").Cap1 Then
                        mCONCEPTOS_("EX19").Total = baseCalculo * mCONCEPTOS_("19").Cap1
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + (mCONCEPTOS_("19").Total - baseCalculo * mCONCEPTOS_("19").Cap1)
                        mCONCEPTOS_("19").Exento = baseCalculo * mCONCEPTOS_("19").Cap1
                        mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                    Else
                        mCONCEPTOS_("EX19").Total = mCONCEPTOS_("19").Total
                        mCONCEPTOS_("19").Exento = mCONCEPTOS_("19").Total
                        mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                    End If
                End If
            End If
        Catch Exp As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + Exp.Message)
        End Try
    End Function

    '==========================================================================================================================
    '   CONCEPTO 20       VACACIONES
    '   el finiquito maneja dos tipos de vacaciones:
    '           1. pago del proporcional de vacaciones
    '           2. liquidacion de vacaciones no disfrutadas
    '==========================================================================================================================
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        'variables para las vacaciones a pagar como proporcion de salario 'PVAC'
        Dim diasVacacionesPropo As Double
        Dim diasTranscurridos As Integer
        Dim fechaAniversario As Date
        Dim prestacionLey As Double
        Dim prestacionDiaria As Double
        Dim diasProporcionales As Double
        Dim importeVacaciones As Double
        Dim importeVacProp As Double

        Try

            ' Captured input wins over every formula below. In that case concept 21 is not
            ' cleared, so the hand-off at the end fills 21 only if it is still empty.
            If mCONCEPTOS_("20A").Capturado Then

                ' Cap1 is a number of days paid at the daily wage. When Cap1 is zero, Cap2 is
                ' taken as the amount, even if Cap2 is zero too.
                If mCONCEPTOS_("20A").Cap1 <> 0 Then
                    'si se capturaron dias
                    mCONCEPTOS_("20A").Total = mCONCEPTOS_("20A").Cap1 * mTRABAJADOR_.SueldoDiario
                Else
                    'se capturaron pesos
                    mCONCEPTOS_("20A").Total = mCONCEPTOS_("20A").Cap2
                End If

                'todo el importe es gravable
                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("20A").Total
                mCONCEPTOS_("20A").Exento = 0
                mCONCEPTOS_("20A").Gravado = mCONCEPTOS_("20A").Total - mCONCEPTOS_("20A").Exento

            Else

                'calcular las vacaciones proporcionales
                'si el Finiquito es F09 no se toma en cuenta solo se paga el proporcional normal

                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    'siempre a pagar proporcion de vacaciones no tendra
                    'dias de vacaciones a pagar en prima vacacional
                    mCONCEPTOS("21").Cap1 = 0
                    ' Concept 21 is emptied here so that the block after this If hands it the
                    ' proportional days computed below.
                    mCONCEPTOS("21").Capturado = False

                    'determinar los dias transcurridos desde el ultimo aniversario
                    'hasta la fecha de baja
                    diasVacacionesPropo = 0
                    fechaAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    ' The anniversary is stepped back one year when it falls after the termination
                    ' date, so the day count below starts from the previous anniversary instead of
                    ' a later one.
                    If mFINIQUITO.FechaBaja < fechaAniversario Then
                        fechaAniversario = DateAdd(DateInterval.Year, -1, fechaAniversario)
                    End If

                    'la fecha de aniversario mas cercano a la fecha de baja
                    diasTranscurridos = DateDiff(DateInterval.Day, fechaAniversario, mFINIQUITO.FechaBaja) + 1

                    'determinar la prestacion, proporcionales y el importe del proporcional de vacaciones
                    'segun Ley Federal del Trabajo
                    prestacionLey = mTRABAJADOR_.PrestacionVacaciones
                    ' The day count includes both ends. Example: PrestacionVacaciones 12 and 73
                    ' days give 12 / 365 * 73 = 2.4 days, and at SueldoDiario 400 that is 960, all
                    ' taxable and added to PGR1.
                    prestacionDiaria = prestacionLey / 365

                    'para saber los dias de vacaciones proporcionales
                    diasProporcionales = diasVacacionesPropo
                    diasProporcionales = diasProporcionales + prestacionDiaria * diasTranscurridos

                    'para saber el importe del proporcional de vacaciones
                    importeVacaciones = diasProporcionales * mTRABAJADOR_.SueldoDiario

                    'para saber el importe de prima vacacional
                    importeVacProp = (importeVacaciones + mCONCEPTOS_("20A").Total) * (mTRABAJADOR_.PrestacionPrimaVacacional / 100)

                    'cargarlos como conceptos
                    mCONCEPTOS_("20A").Cap1 = diasProporcionales
                    ' Cap1 keeps the fractional days, because it feeds DVAC and the hand-off to
                    ' concept 21 after this If.
                    mCONCEPTOS_("20A").Total = importeVacaciones
                    mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + importeVacaciones
                    mCONCEPTOS_("20A").Exento = 0
                    mCONCEPTOS_("20A").Gravado = mCONCEPTOS_("20A").Total - mCONCEPTOS_("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    'siempre a pagar proporcion de vacaciones no tendra
                    'dias de vacaciones a pagar en prima vacacional
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False

                    Dim elejerciciodebaja As Integer
                    Dim dvacacionesdif As DataRow
                    ' For this settlement key the days come from a table indexed by completed
                    ' years of service. The inclusive day count is divided with \ (integer
                    ' division) and raised to at least 1. Example: 800 days give 2, and 200 days
                    ' give 0, which becomes 1.
                    elejerciciodebaja = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                    '05.07.2013
                    'elejerciciodebaja = dias / 365 = N 
                    elejerciciodebaja = elejerciciodebaja \ 365

                    'N = TRUNCAR numero, NUMERO ENTERO
                    elejerciciodebaja = Convert.ToInt32(Decimal.Truncate(elejerciciodebaja))

                    'N=SI(N<=0;1;N)
                    elejerciciodebaja = IIf(elejerciciodebaja <= 0, 1, elejerciciodebaja)

                    'DIAS DE VACACIONES PROPORCIONAL
                    diasProporcionales = 0

                    'obtener los dias de vacaciones de la tabla factores diferentes
                    Dim dtProporcional As DataTable
                    ' The first row of the lookup for the company and the year count supplies
                    ' VACACIONES_DIF, and a null value gives 0 days. A missing table leaves 0,
                    ' while a table with no rows raises at Rows(0); the Catch then reports it, and
                    ' the DVAC and concept 21 updates below are skipped.
                    dtProporcional = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", elejerciciodebaja)
                    If dtProporcional IsNot Nothing Then
                        dvacacionesdif = dtProporcional.Rows(0)
                        diasProporcionales = IIf(Not IsDBNull(dvacacionesdif("VACACIONES_DIF")), dvacacionesdif("VACACIONES_DIF"), 0)
                    End If

                    'cargarlos como conceptos
                    mCONCEPTOS_("20A").Cap1 = diasProporcionales
                    ' Unlike the other uncaptured branch, this amount is not added to PGR1.
                    mCONCEPTOS_("20A").Total = diasProporcionales * mTRABAJADOR_.SueldoDiario
                    mCONCEPTOS_("20A").Exento = 0
                    mCONCEPTOS_("20A").Gravado = mCONCEPTOS_("20A").Total - mCONCEPTOS_("20A").Exento

                End If

            End If

            'actualizar el control de prima vacacional si es proporcional
            'solo se actualiza si no se capturo nada en el control
            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS_("20A").Cap1

            ' DVAC now holds 20A's day count whichever branch ran, replacing what the day stage
            ' put there earlier in ProcesarCalculoFiniquito. Concept 21 gets the same days and is
            ' marked captured while its Cap3, Cap1 and capture flag are all clear. Both uncaptured
            ' branches clear Cap1 and Capturado, so there only a non-zero Cap3 stops the hand-off.
            If mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False Then
                If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                    mCONCEPTOS("21").Cap1 = mCONCEPTOS_("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If

        Catch Exp As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + Exp.Message)
        End Try

    End Function


    ''' <summary>
    ''' Pays out the unused vacation balance as concept 20B, after p_20A_VacacionesProporcion in a
    ''' settlement run. Unlike 20A's uncaptured route, it never adds its amount to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try

            ' The balance in days comes from the capture, or, when the settlement pays vacations
            ' (PagaVac "SI"), from the first row for the worker in the global balance table. The
            ' worker key is placed in the filter with single quotes doubled, so it stays a valid
            ' literal. With neither source, the balance and the Total are 0.
            With mCONCEPTOS

                Dim rowvac As DataRow()
                ' These locals are Integer, so a fractional Cap1 or table value is rounded to a
                ' whole number when assigned.
                Dim saldoVac As Integer = 0
                Dim prestVac As Integer = 0
                Dim duracionVac As Integer = 0

                'prioridad
                ' 1. lo capturado en dias
                ' si no lo encuentra lo saca de la tabla de vacaciones 
                '-----------------------------------------------
                If .Item("20B").Capturado Then
                    'las vacaciones se capturan en dias 
                    '-------------------------------
                    saldoVac = .Item("20B").Cap1
                Else
                    'si se liquidan las vacaciones calcular el saldo
                    If mFINIQUITO.PagaVac = "SI" Then
                        'leer la tabla
                        rowvac = MOD_TABLAS.gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & _
                                                                   "'")
                        'si encontro en la tabla de pago de saldos 
                        '-----------------------------------------
                        If rowvac.Length > 0 Then
                            'obtener el saldo en dias
                            saldoVac = rowvac(0)("SALDO") 'los dias de saldo para calcular la prima vacacional
                            ' PRESTACION and DURACION are only stored in Cap2 and Cap3, and the
                            ' Total uses the balance days alone.
                            prestVac = rowvac(0)("PRESTACION")
                            duracionVac = rowvac(0)("DURACION")

                            'asignar el pago de saldo 
                            .Item("20B").Cap1 = saldoVac
                            .Item("20B").Cap2 = prestVac
                            .Item("20B").Cap3 = duracionVac

                        End If
                    End If
                End If

                'el total por el saldo
                .Item("20B").Cap1 = saldoVac
                ' The locals are written back unconditionally, so a captured run ends with Cap2
                ' and Cap3 at 0 and Cap1 in whole days. Example: 6 balance days at SueldoDiario
                ' 400 give 2,400, all taxable.
                .Item("20B").Cap2 = prestVac
                .Item("20B").Cap3 = duracionVac
                .Item("20B").Total = saldoVac * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
        End Try

    End Function

    '========================================================================================
    ' se calcula la prima vacacional que se paga en finiquitos
    ' si establecio el numero de dias de prima vacacional siempre se pagara 
    ' de lo contrario se calcula de manera proporcional 
    '========================================================================================
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODO_ As CLS_PERIODO = mPERIODO
        Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

        Try

            ' A capture or a non-zero Cap3 selects the captured routine; otherwise the
            ' proportional one runs. p_20A_VacacionesProporcion runs before this in
            ' ProcesarCalculoFiniquito and can mark 21 captured with its proportional days, which
            ' sends this call down the captured route.
            If mCONCEPTOS_("21").Capturado Or mCONCEPTOS_("21").Cap3 <> 0 Then
                'se paga la prima vacacional de los dias capturados 
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS_, mCONCEPTOSANUALES_)
            Else
                'se calcula de manera proporcional
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS_, mCONCEPTOSANUALES_)
            End If


        Catch Exp As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + Exp.Message)
        End Try

    End Function

    '================================================================================
    '   CONCEPTO 30   AGUINALDO
    ' 30.10.J
    '================================================================================ 
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)


        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADOR = mTRABAJADOR
        Dim mPERIODO_ As CLS_PERIODO = mPERIODO

        'para el calculo
        Dim fechaParaCalculo As Date
        Dim numDiasTrabajados As Integer
        Dim prestacionLey As Double
        Dim prestacionDiaria As Double
        Dim proporcionalDiasTra As Integer
        Dim importeVacaciones As Double

        'tope en importe
        Dim topeImporte As Double

        Try

            'prioridad
            'a) si hay conceptos capturados en dias o pesos
            'no sigue una formula automatica, se pone del total
            'util cuando se hacen ajustes
            '-------------------------------------------------------------------------
            If mCONCEPTOS_("30").Capturado Then
                If mCONCEPTOS_("30").Cap1 <> 0 Then
                    mCONCEPTOS_("30").Total = mCONCEPTOS_("30").Cap1
                ElseIf mCONCEPTOS_("30").Cap2 <> 0 Then
                    mCONCEPTOS_("30").Total = mCONCEPTOS_("30").Cap2
                Else
                    mCONCEPTOS_("30").Total = 0
                End If
            Else

                'si el Finiquito es F09 no se toma en cuenta solo se paga el proporcional normal
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then


                    'calcular el aguinaldo proporcional
                    fechaParaCalculo = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                    ' The count starts on 1 January of the termination year, or on the hire date
                    ' when the worker joined on or after that day.
                    If mFINIQUITO.FechaIngreso >= fechaParaCalculo Then
                        fechaParaCalculo = mFINIQUITO.FechaIngreso
                    End If


                    'calcular el numero de dias trabajados desde la fecha de ingreso o desde 1ro de enero del año de la baja
                    'hasta la fecha de baja del finiquito
                    '------------------------------------------------------------------------------------------------

                    'calcular el numero de dias de faltas al trabajador
                    '--------------------------------------------------
                    Dim listaAusentismos As DataTable = mTRABAJADOR_.GetAusentismos
                    Dim RecordsAusentismos As DataRow()
                    Dim filtroSeleccion As String
                    Dim numeroFaltas = 0
                    If listaAusentismos IsNot Nothing Then
                        ' Absences of types F, P, X and S inside the counted span are taken off
                        ' the days. The dates are written as #MM/dd/yyyy# literals, the form in
                        ' which DataTable.Select expressions read dates. A missing absence table
                        ' means nothing is taken off.
                        filtroSeleccion = "(fecha_ausentismo>=#" & Format(fechaParaCalculo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format$(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        RecordsAusentismos = listaAusentismos.Select(filtroSeleccion)
                        numeroFaltas = RecordsAusentismos.Length
                    End If


                    ' The day count includes both ends. Example: 1 January to 31 March of a
                    ' non-leap year is 90 days, and with 2 absences it becomes 88.
                    numDiasTrabajados = DateDiff(DateInterval.Day, fechaParaCalculo, mFINIQUITO.FechaBaja) + 1

                    'se restan los dias de faltas al trabajador
                    numDiasTrabajados = numDiasTrabajados - numeroFaltas


                    prestacionLey = mTRABAJADOR_.PrestacionAguinaldo
                    prestacionDiaria = prestacionLey / 365
                    proporcionalDiasTra = numDiasTrabajados
                    ' Example: PrestacionAguinaldo 15 and 88 days give 15 / 365 * 88 = 3.6164
                    ' days, kept with all decimals in Cap1, and at SueldoDiario 400 an amount of
                    ' 1,446.58.
                    importeVacaciones = prestacionDiaria * proporcionalDiasTra * mTRABAJADOR_.SueldoDiario

                    'los dias de aguinaldo proporcionales se guardan con todos sus decimales 13.06.2013
                    mCONCEPTOS_("30").Cap1 = prestacionDiaria * proporcionalDiasTra
                    mCONCEPTOS_("30").Total = importeVacaciones

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    Dim elejerciciodebaja As Integer
                    Dim dvacacionesdif As DataRow
                    ' This is the same completed-years lookup as in the vacation calculation, this
                    ' time reading AGUINALDO_DIF. The Integer local rounds a fractional table
                    ' value to whole days.
                    elejerciciodebaja = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                    '05.07.2013
                    'elejerciciodebaja = dias / 365 = N 
                    elejerciciodebaja = elejerciciodebaja \ 365

                    'N = TRUNCAR numero, NUMERO ENTERO
                    elejerciciodebaja = Convert.ToInt32(Decimal.Truncate(elejerciciodebaja))

                    'N=SI(N<=0;1;N)
                    elejerciciodebaja = IIf(elejerciciodebaja <= 0, 1, elejerciciodebaja)


                    'DIAS DE AGUINALDO PROPORCIONAL
                    Dim diasProporcionales As Integer = 0
                    'se obtienen de la tabla factores diferentes
                    Dim dtProporcional As DataTable
                    ' A table with no rows raises at Rows(0). The Catch then reports it, and the
                    ' exemption split below is skipped for this run.
                    dtProporcional = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", elejerciciodebaja)
                    If dtProporcional IsNot Nothing Then
                        dvacacionesdif = dtProporcional.Rows(0)
                        diasProporcionales = IIf(Not IsDBNull(dvacacionesdif("AGUINALDO_DIF")), dvacacionesdif("AGUINALDO_DIF"), 0)
                    End If

                    mCONCEPTOS_("30").Cap1 = diasProporcionales
                    mCONCEPTOS_("30").Total = diasProporcionales * mTRABAJADOR_.SueldoDiario

                End If

            End If

            'ver si tiene tope 30 VDF exento anual
            '-------------------------------------
            topeImporte = IIf(mCONCEPTOS_("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            'ver si ya se aplico en el departamento anterior (solo bd's remoto)
            ' y disminuir
            topeImporte = topeImporte - mANUALES.Item("EX30").AcumuladoAnual

            ' The exempt ceiling is 30 days of the chosen base, minus what EX30 has already
            ' accumulated this year, and it is floored at 0. Example: a base of 100 gives 3,000;
            ' with 1,000 already exempt, 2,000 remains.
            topeImporte = IIf(topeImporte < 0, 0, topeImporte)       'solo si no salio negativo

            ' An aguinaldo above the remaining ceiling is exempt up to it (case 1), one below it
            ' is fully exempt (case 2), and a used-up ceiling leaves it all taxable (case 3). A
            ' Total exactly equal to a positive ceiling matches none of the three, so EX30, Exento
            ' and Gravado keep their earlier values. None of the cases adds to PGR1.
            If mCONCEPTOS_("30").Total > topeImporte And topeImporte > 0 Then
                'CASO 1
                'si el aguinaldo es mayor al exento vdf 30 dias
                mCONCEPTOS_("EX30").Total = topeImporte
                mCONCEPTOS_("30").Exento = topeImporte
                mCONCEPTOS_("30").Gravado = mCONCEPTOS_("30").Total - mCONCEPTOS_("30").Exento
            ElseIf mCONCEPTOS_("30").Total < topeImporte And topeImporte > 0 Then
                'CASO 2
                mCONCEPTOS_("EX30").Total = mCONCEPTOS_("30").Total
                mCONCEPTOS_("30").Exento = mCONCEPTOS_("30").Total
                mCONCEPTOS_("30").Gravado = mCONCEPTOS_("30").Total - mCONCEPTOS_("30").Exento
            ElseIf topeImporte = 0 Then
                'el tope exento ya fue cubierto
                '------------------------------
                'CASO 3
                mCONCEPTOS_("EX30").Total = 0
                mCONCEPTOS_("30").Exento = 0
                mCONCEPTOS_("30").Gravado = mCONCEPTOS_("30").Total - mCONCEPTOS_("30").Exento
            End If

        Catch Exp As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + Exp.Message)
        End Try

    End Function

    '================================================================================
    '   CONCEPTO 32      INDEMNIZACION EN FINIQUITOS
    '================================================================================
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try
            ' This method sets only Cap1 and Total of concept 32; its Exento and Gravado are not
            ' written here.
            Dim mCONCEPTO_32 As CLS_CONCEPTO = mCONCEPTOS("32")

            ' A capture counts only outside the F05 key. Under F05 any capture is ignored and the
            ' amount is worked out from the settlement fields, with Cap3 standing in for the daily
            ' wage.
            If mCONCEPTO_32.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then

                'importe indemnizado capturado en dias o en pesos
                '-----------------------------------------------------------------------
                If mCONCEPTO_32.Cap1 <> 0 Then
                    ' For a capture, Cap1 is days at the daily wage; otherwise Cap2 or Cap3 is
                    ' taken as the amount, and the first non-zero one wins.
                    mCONCEPTO_32.Total = mCONCEPTO_32.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTO_32.Cap2 <> 0 Then
                    mCONCEPTO_32.Total = mCONCEPTO_32.Cap2
                ElseIf mCONCEPTO_32.Cap3 <> 0 Then
                    mCONCEPTO_32.Total = mCONCEPTO_32.Cap3
                Else
                    mCONCEPTO_32.Total = 0
                End If
            Else
                'calcular el importe de la liquidacion y lo convierte 
                ' en dias o proporcional
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Without a capture, the first non-zero settlement field decides, in this
                    ' order: amount, months, indemnity days, seniority days. Months count as 30
                    ' days each; for example, IndemnizacionMeses 3 at SueldoDiario 400 gives Cap1
                    ' 90 and Total 36,000. When all four fields are zero, Cap1 and Total keep what
                    ' they held.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' An amount is turned back into days by dividing it by the daily wage; for
                        ' example, 12,000 / 400 = 30 days.
                        mCONCEPTO_32.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        mCONCEPTO_32.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCONCEPTO_32.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCONCEPTO_32.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCONCEPTO_32.Cap1 = mFINIQUITO.IndeminizacionDias
                        mCONCEPTO_32.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCONCEPTO_32.Cap1 = mFINIQUITO.AntiguedadDias
                        mCONCEPTO_32.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    'F05: el salario base se toma del Cap3
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' The order of fields is the same, with Cap3 in place of the daily wage,
                        ' so Cap3 has to hold the wage before this runs.
                        mCONCEPTO_32.Cap1 = mFINIQUITO.AntiguedadMonto / mCONCEPTO_32.Cap3
                        mCONCEPTO_32.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCONCEPTO_32.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCONCEPTO_32.Total = mFINIQUITO.IndemnizacionMeses * 30 * mCONCEPTO_32.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCONCEPTO_32.Cap1 = mFINIQUITO.IndeminizacionDias
                        mCONCEPTO_32.Total = mFINIQUITO.IndeminizacionDias * mCONCEPTO_32.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCONCEPTO_32.Cap1 = mFINIQUITO.AntiguedadDias
                        mCONCEPTO_32.Total = mFINIQUITO.AntiguedadDias * mCONCEPTO_32.Cap3
                    End If
                End If

            End If

        Catch Exp As Exception
            MessageBox.Show("p_32_Indemnizacion : " + Exp.Message)
        End Try

    End Function

    '================================================================================
    '   CONCEPTO 32A    INDEMNIZACION
    '================================================================================
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try

            'variables
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'indemnizacion 20 dias
            Dim importeTopeSalario13500 As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim aniosTrabajados As Double
            'como el proceso de calculo se hace desde la fecha de alta hasta la fecha de baja
            'hay que calcular por lo menos con el año mas cercano
            If mCONCEPTOS("32A").Capturado Then
                ' A capture supplies the years in Cap1 and the ready amount in Cap2.
                aniosTrabajados = mCONCEPTOS("32A").Cap1
                mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
            Else
                'calculados segun la fecha de contratación
                aniosTrabajados = mFINIQUITO.AntiguedadDias
                ' Without a capture, the years are seniority days over 365. A fraction of 0.49 or
                ' more rounds up to the next whole year, and a smaller fraction is kept as it is.
                ' Example: 2,000 days is 5.479 years and becomes 6, while 1,900 days is 5.205 and
                ' stays 5.205.
                aniosTrabajados = aniosTrabajados / 365

                'a partir de medio año ya cuenta como uno completo
                If ((aniosTrabajados - Decimal.Truncate(aniosTrabajados)) >= 0.49) Then
                    aniosTrabajados = Decimal.Add(Decimal.Truncate(aniosTrabajados), 1)
                Else
                    aniosTrabajados = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            'ver si ya tiene antiguedad para que se le paguen los dias por año cumplido
            If aniosTrabajados > 0 Then
                ' The formula runs for the F03 key or for an Antiguedad of 15 or more; when both
                ' hold, the second block computes the same values again. It also replaces a
                ' captured amount. Example: 6 years, Antiguedad 1 and SueldoDiario 400 give Cap1 6
                ' * 365 = 2,190 and Total 876,000. When neither holds and nothing was captured,
                ' Total keeps its earlier value.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS("32A").Cap1 = aniosTrabajados * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS("32A").Cap1 = aniosTrabajados * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If

            ' Everything here is taxable, and this method does not add the amount to PGR1.
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try

    End Function

    '================================================================================
    '   CONCEPTO 32B      GRATIFICACION RETIRO
    '================================================================================
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'si se captura ya lo trae el total
            If mCONCEPTOS_("32B").Capturado Then
                ' Only a capture sets the amount, taken straight from Cap1. Otherwise the entry is
                ' left as it is, and no exempt or taxable split is written.
                mCONCEPTOS_("32B").Total = mCONCEPTOS_("32B").Cap1
            End If


        Catch Exp As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + Exp.Message)
        End Try

    End Function

    '================================================================================
    '   CONCEPTO 33       PRIMA DE ANTIGUEDAD
    ' 27.09.J
    '================================================================================
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        'variables auxiliares
        Dim importeTopeSMen As Double           'SALARIO MINIMO (el tope es 2 veces)
        Dim diasAntiguedad As Double            'años de antiguedad

        Try

            'para calculo de prima de antiguedad
            importeTopeSMen = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The daily wage used here is capped at twice the chosen base. A capture gives days in
            ' Cap1 at that capped wage, or otherwise an amount in Cap2. Example: base 100 and
            ' SueldoDiario 400 cap the wage at 200, so Cap1 12 gives 2,400.
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    'la sobre las veces a considerar
                    If mTRABAJADOR.SueldoDiario > importeTopeSMen * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (importeTopeSMen * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else

                'antiguedad en años
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' The years of seniority come from the settlement. A fraction of 0.49 or more
                    ' rounds up and anything less is truncated, so 7.6 becomes 8 and 7.3 becomes
                    ' 7.
                    diasAntiguedad = mFINIQUITO.Antiguedad
                    'a partir de medio año ya cuenta como uno completo
                    If ((diasAntiguedad - Decimal.Truncate(diasAntiguedad)) >= 0.49) Then
                        diasAntiguedad = Decimal.Add(Decimal.Truncate(diasAntiguedad), 1)
                    Else
                        diasAntiguedad = Decimal.Truncate(diasAntiguedad)
                    End If

                    ' Total is the capped wage times PrimaAntiguedad, which is also stored in
                    ' Cap1, times the years. Example: capped wage 200, PrimaAntiguedad 12 and 8
                    ' years give 19,200.
                    If mTRABAJADOR.SueldoDiario > importeTopeSMen * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = importeTopeSMen * 2 * mFINIQUITO.PrimaAntiguedad * diasAntiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * diasAntiguedad
                    End If

                End If
                ' The same calculation runs again for an Antiguedad of 15 or more, so either
                ' condition is enough. With neither, Total keeps its earlier value, and no exempt
                ' or taxable split is written in any case.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    'antiguedad en años
                    diasAntiguedad = mFINIQUITO.Antiguedad
                    'a partir de medio año ya cuenta como uno completo
                    If ((diasAntiguedad - Decimal.Truncate(diasAntiguedad)) >= 0.49) Then
                        diasAntiguedad = Decimal.Add(Decimal.Truncate(diasAntiguedad), 1)
                    Else
                        diasAntiguedad = Decimal.Truncate(diasAntiguedad)
                    End If

                    If mTRABAJADOR.SueldoDiario > importeTopeSMen * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = importeTopeSMen * 2 * mFINIQUITO.PrimaAntiguedad * diasAntiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * diasAntiguedad
                    End If
                End If

                '25.09.J
                'en los finiquitos la prima de antiguedad y la indemnizacion no manejan varias
                'antiguedades, solo se paga una sola antiguedad; si el salario pasa de 2 VDF,
                'el tope aplica solo en la PERCEPCION y NO en la deduccion fiscal.
                '-----------------------------

            End If

        Catch Exp As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + Exp.Message)
        End Try

    End Function


    '================================================================================
    '   CONCEPTO 40B      PREMIO PUNTUALIDAD FINIQUITO
    '================================================================================
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR


        Try

            ' Only a capture sets Total, taken from Cap1.
            If mCONCEPTOS_("40B").Capturado Then
                'aqui se carga el monto para imprimir cuando se captura
                '------------------------------------------------------
                mCONCEPTOS_("40B").Total = mCONCEPTOS_("40B").Cap1
            End If

            ' Whatever Total the entry holds at this point goes to PGR1, whether or not it was
            ' captured.
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("40B").Total

            'por default todo gravado
            '------------------------
            mCONCEPTOS_("40B").Exento = 0
            mCONCEPTOS_("40B").Gravado = mCONCEPTOS_("40B").Total - mCONCEPTOS_("40B").Exento

        Catch Exp As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + Exp.Message)
        End Try

    End Function

    '================================================================================
    '   CONCEPTO 41A      PREMIO DE ASISTENCIA DE FINIQUITOS
    '================================================================================
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTOS_("41A").Capturado Then
                'aqui se carga el monto para imprimir cuando se captura
                '------------------------------------------------------
                If mCONCEPTOS_("41A").Cap2 <> 0 Then
                    ' Cap2 wins over Cap1, and both are read as amounts.
                    mCONCEPTOS_("41A").Total = mCONCEPTOS_("41A").Cap2
                Else
                    mCONCEPTOS_("41A").Total = mCONCEPTOS_("41A").Cap1
                End If
                ' The captured amount is mirrored into 53E.
                mCONCEPTOS_("53E").Total = mCONCEPTOS_("41A").Total
            End If

            ' The Total is added to PGR1 even when nothing was captured, so a value already in the
            ' entry is counted as taxable.
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("41A").Total

            'por default todo gravado
            '------------------------
            mCONCEPTOS_("41A").Exento = 0
            mCONCEPTOS_("41A").Gravado = mCONCEPTOS_("41A").Total - mCONCEPTOS_("41A").Exento

        Catch Exp As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + Exp.Message)
        End Try

    End Function

    '================================================================================
    '   CONCEPTO 41C      PREMIO ASISTENCIA CC fin
    ' se debe pagar premio de asistencia si se trata de compensacion con calculo anual
    ' para un calculo mensualizado 09.09.J
    '================================================================================
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

        Try

            If mCONCEPTOS_("41C").Capturado Then

                ' Cap1 counts days at the daily wage; for example, 2 * 400 = 800.
                mCONCEPTOS_("41C").Total = mCONCEPTOS_("41C").Cap1 * mTRABAJADOR_.SueldoDiario

                ' The same amount overwrites 40B as fully taxable. p_40B_PREMIO_PUNTUALIDAD_A_FIN_
                ' runs earlier in ProcesarCalculoFiniquito and has already added its own 40B Total
                ' to PGR1, and that addition is not revised here.
                mCONCEPTOS_("40B").Total = mCONCEPTOS_("41C").Total
                mCONCEPTOS_("40B").Exento = 0
                mCONCEPTOS_("40B").Gravado = mCONCEPTOS_("40B").Total - mCONCEPTOS_("40B").Exento
            End If

            ' 41C's own Total goes to PGR1 even when it was not captured.
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("41C").Total

            'por default todo gravado
            '------------------------
            mCONCEPTOS_("41C").Exento = 0
            mCONCEPTOS_("41C").Gravado = mCONCEPTOS_("41C").Total - mCONCEPTOS_("41C").Exento

        Catch Exp As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + Exp.Message)
        End Try
    End Function

    '================================================================================
    '   CONCEPTO 44       LIQUIDACION FONDO DE AHORRO TRABAJADOR
    ' en finiquitos se devuelve el saldo acumulado del trabajador
    '================================================================================
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            'con el saldo actual del acumulado del trabajador se hace la devolucion
            With mCONCEPTOS("44")

                ' For a capture, the first non-zero of Cap1, Cap2 and Cap3 is the amount, and all
                ' of it is exempt.
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        'los puedo capturar en pesos, dias porcentaje
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    .Exento = .Total
                    ' EX44 is assigned here, not added to, so this method has to run before
                    ' p_44A_LiquidacionFondoAhorroEmpresa, which adds the company part on top.
                    mCONCEPTOS("EX44").Total = .Exento
                Else

                    'se toma el saldo acumulado mas la aportacion del periodo
                    If mSALDOS("54") IsNot Nothing Then
                        ' Without a capture, the amount is the worker balance 54 plus this run's
                        ' concept 42, all exempt. The check treats an absent balance as Nothing,
                        ' and then Total and Exento start from their current values. Example: a
                        ' balance of 5,000 and 42 of 200 give 5,200.
                        .Total = mSALDOS("54").Saldo      'lo que traiga
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total = .Total + mCONCEPTOS("42").Total
                    .Exento = .Exento + mCONCEPTOS("42").Total

                    'para que resten en deducciones en finiquitos
                    mCONCEPTOS("EX44").Total = .Exento

                End If


            End With

        Catch Exp As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + Exp.Message)
        End Try
    End Function

    '================================================================================
    '   CONCEPTO 44A       LIQUIDACION FONDO DE AHORRO EMPRESA
    ' en finiquitos se devuelve el saldo acumulado de la empresa
    '================================================================================
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            'con el saldo actual del acumulado se hace la devolucion
            With mCONCEPTOS("44A")

                If .Capturado Then

                    If .Cap1 <> 0 Then
                        'los puedo capturar en pesos, dias porcentaje
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    ' Everything is exempt and is added onto EX44, after the worker part written
                    ' by p_44_LiquidacionFondoAhorroTrabajador.
                    .Exento = .Total
                    'para que resten en deducciones en finiquitos
                    mCONCEPTOS("EX44").Total += .Exento
                Else

                    If mSALDOS("54A") IsNot Nothing Then
                        ' The company balance 54A is used with concept 42 added again, so the
                        ' period's 42 amount is counted in both 44 and 44A. Example: 5,000 + 200 =
                        ' 5,200, and EX44 grows from 5,200 to 10,400.
                        .Total = mSALDOS("54A").Saldo      'lo que traiga
                        .Exento = mSALDOS("54A").Saldo
                    End If

                    .Total = .Total + mCONCEPTOS("42").Total
                    .Exento = .Exento + mCONCEPTOS("42").Total
                    'para que resten en deducciones en finiquitos
                    mCONCEPTOS("EX44").Total = mCONCEPTOS("EX44").Total + .Exento

                End If

            End With
        Catch Exp As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + Exp.Message)
        End Try
    End Function

    '=======================================================================================================================
    '   CONCEPTO 45       VALES DE DESPENSA
    ' en finiquitos se calculan sobre los dias trabajados con tope exento de 30 dias 30.10.J
    '=======================================================================================================================
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mTRABAJADOR_ As CLS_TRABAJADORc = Nothing
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS

        'usados para el calculo del fiscal (exento)
        Dim baseCalculo As Double
        Dim ValetopeY As Double
        Dim diastrabajados As Integer

        'variables para el calculo
        Dim compensacion As Double
        Dim compensacionPro As Double
        Dim importeExento As Double

        Try

            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mANUALES_ = mANUALES

            'periodo vigente del mes anterior mas el del mes actual
            Dim PeriodoVigente As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR_.Clave.Trim, mPERIODO_.Ejercicio, mPERIODO_.MesAcumula)
            PeriodoVigente += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR_.Clave.Trim, mPERIODO_.Ejercicio, mPERIODO_.MesAcumula)

            'dias trabajados para el calculo de los vales
            If mCONCEPTOS_("DVIG").Total <> 0 And mCONCEPTOS_("DNOM").Total = 0 Then
                ' DNOM takes precedence whenever it is non-zero. DVIG is used only when DNOM is
                ' zero, and with both at zero the day count stays 0.
                diastrabajados = mCONCEPTOS_("DVIG").Total
            ElseIf mCONCEPTOS_("DVIG").Total = 0 And mCONCEPTOS_("DNOM").Total <> 0 Then
                diastrabajados = mCONCEPTOS_("DNOM").Total
            ElseIf mCONCEPTOS_("DVIG").Total <> 0 And mCONCEPTOS_("DNOM").Total <> 0 Then
                diastrabajados = mCONCEPTOS_("DNOM").Total
            End If
            ' SEPD and DPEND are added on top. diastrabajados is Integer, so a fractional day
            ' total is rounded when assigned.
            diastrabajados = diastrabajados + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total

            'tope exento de 30 dias
            baseCalculo = IIf(mCONCEPTOS_("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The exempt ceiling is 30 days of the chosen base; for example, 3,000 for a base of
            ' 100.
            ValetopeY = baseCalculo * 30

            compensacion = 0
            ' Total is cleared first, so an uncaptured worker with no days ends at 0.
            mCONCEPTOS_.Item("45").Total = compensacion

            If mCONCEPTOS_.Item("45").Capturado Then
                'capturado: todo exento
                compensacion = mCONCEPTOS_.Item("45").Cap1
                ' A captured amount from Cap1 is treated as fully exempt and mirrored into 49 and
                ' EX49. Concept 45's own Exento and Gravado are not written on this route.
                mCONCEPTOS_.Item("45").Total = compensacion
                mCONCEPTOS_("49").Total = mCONCEPTOS_.Item("45").Total
                mCONCEPTOS_("EX49").Total = compensacion
                mCONCEPTOS_("49").Exento = compensacion
                mCONCEPTOS_("49").Gravado = mCONCEPTOS_("49").Total - mCONCEPTOS_("EX49").Total
            Else
                'SOLO EVALUAR LA PRIMER LETRA DEL TIPO DE TRABAJADOR
                '------------------------------------------------------
                If Mid$(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ' The factor depends only on the first character of TipoTrabajador. "S"
                    ' selects ValesDespensaSp, and any other value, an empty type included,
                    ' selects ValesDespensaCp.
                    compensacionPro = gPARAMS02.ValesDespensaSp
                Else
                    compensacionPro = gPARAMS02.ValesDespensaCp
                End If

                ' Example: SueldoDiario 400, 15 days and a factor of 0.1 give 600.
                compensacion = mTRABAJADOR_.SueldoDiario * diastrabajados * compensacionPro

                mCONCEPTOS_.Item("45").Total = compensacion

                'exento hasta el tope
                importeExento = IIf(mCONCEPTOS_.Item("45").Total <= ValetopeY, mCONCEPTOS_.Item("45").Total, ValetopeY)

                ' The exempt part is capped at the 30-day ceiling: 600 against 3,000 is fully
                ' exempt, while 3,600 would split into 3,000 exempt and 600 taxable. Neither 45
                ' nor 49 is added to PGR1 here.
                mCONCEPTOS_("49").Total = mCONCEPTOS_.Item("45").Total
                mCONCEPTOS_("EX49").Total = importeExento
                mCONCEPTOS_("49").Exento = importeExento
                mCONCEPTOS_("49").Gravado = mCONCEPTOS_("49").Total - mCONCEPTOS_("49").Exento
                mCONCEPTOS_.Item("45").Exento = importeExento
                mCONCEPTOS_.Item("45").Gravado = mCONCEPTOS_.Item("45").Total - importeExento
            End If

        Catch Exp As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" + mTRABAJADOR_.Clave.Trim + "): " + Exp.Message)
        End Try

    End Function

    '================================================================================
    '   CONCEPTO 45A    COMPLEMENTO VALES DE DESPENSA
    ' en finiquito adicionalmente se paga el complemento capturado
    '   30.10.J
    '================================================================================
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            'inicializar el calculo
            '-----------------------
            mCONCEPTOS_("45A").Total = 0
            mTRABAJADOR_.LoadKardexBasico()

            '--------------------------------------------------------
            ' CASO DE BAJA DE DEPARTAMENTOS ANTERIORES 10.09.J
            '--------------------------------------------------------
            'tomar los conceptos de los acumulados
            '-------------------------------------
            Dim DiasTrabajados, DiasAcumulados, DiasTotales As Double

            Dim diasDelPeriodo As Double = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))

            'Para el departamento actual
            '-----------------------------------------
            DiasTrabajados = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total - mCONCEPTOS_("DAUS").Total + mCONCEPTOS_("DIASO").Total

            'para el departamento anterior
            '-----------------------------
            DiasAcumulados = mANUALES_("DVIG").AcumuladoMensual + mANUALES_("DVAC").AcumuladoMensual + mANUALES_("SEPD").AcumuladoMensual + mANUALES_("DPEND").AcumuladoMensual - mANUALES_("DAUS").AcumuladoMensual + mANUALES_("DIASO").AcumuladoMensual

            'Esta incluye el departamento anterior (si aplica) y el actual (origen)
            DiasTotales = DiasTrabajados + DiasAcumulados

            '------------------------------------------------------------------------------------------
            'NUEVO 17.08.J calculos proporcionales para vales

            Dim baseCalculo As Double
            'base para el calculo del tope de los vales
            baseCalculo = IIf(mCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The cap is 30 days of the chosen base, rounded to whole units by Math.Round, which
            ' sends a .5 to the nearest even number. For example, a base of 100.02 gives 3,000.6
            ' and a cap of 3,001.
            Dim ValetopeY = baseCalculo * 30        'vale tope por 30 dias laborados
            ValetopeY = Math.Round(ValetopeY, 0)


            ' Only a capture produces an amount. Cap2 is taken as is, without the cap. Otherwise
            ' Cap1 is a 30-day amount, prorated over the current days (DVIG + DVAC + SEPD + DPEND
            ' - DAUS + DIASO) and then capped; for example, Cap1 1,500 and 12 days give 600.
            ' Uncaptured, Total stays at the 0 set at the start.
            If mCONCEPTOS_("45A").Capturado = True Then
                If mCONCEPTOS_("45A").Cap2 <> 0 Then
                    'directamente el monto
                    mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap2
                Else
                    'dias a pagar 
                    mCONCEPTOS_("45A").Total = (mCONCEPTOS_("45A").Cap1 / 30) * DiasTrabajados

                    'MODIFICADO 05092013
                    'APLICAR TOPE EN CALCULO DEL VALE.

                    If mCONCEPTOS_("45A").Total > ValetopeY Then
                        mCONCEPTOS_("45A").Total = ValetopeY
                    End If
                End If
            End If

            'todo gravable
            mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + mCONCEPTOS("45A").Total

            'por default todo gravado
            '------------------------
            mCONCEPTOS_("45A").Exento = 0
            ' The whole amount is taxable and was already added to PGR1 just above.
            mCONCEPTOS_("45A").Gravado = mCONCEPTOS_("45A").Total - mCONCEPTOS_("45A").Exento

        Catch Exp As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + Exp.Message)
        End Try

    End Function

    '30.10.J
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS("49Y")
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


                ' For a capture, the first non-zero of Cap1, Cap2 and Cap3 is the amount, or 0
                ' when all are zero. This method writes no exempt or taxable split and adds
                ' nothing to PGR1.
                If .Capturado Then
                    'lo puedo capturar en pesos, dias porcentaje
                    If .Cap1 <> 0 Then
                        'total fijo
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    Else
                        .Total = 0
                    End If

                Else

                    If mSALDOS("64") IsNot Nothing Then
                        ' Without a capture, the amount comes from the balance read here, as
                        ' long as a 64 balance exists.
                        .Total = mSALDOS("64").Saldo      'lo que traiga
                    End If

                End If

            End With
        Catch Exp As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + Exp.Message)
        End Try
    End Function

    '10.10.J
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS("49Z")
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' Only a capture sets the amount; otherwise the entry is left unchanged. In
                ' ProcesarCalculoFiniquito this runs just before p_49Y_LiquidacionCajaAhorro.
                If .Capturado Then
                    'lo puedo capturar en pesos, dias porcentaje
                    If .Cap1 <> 0 Then
                        'total fijo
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
        Catch Exp As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + Exp.Message)
        End Try
    End Function
    '================================================================================
    '   CONCEPTO 51       ISPT de finiquitos y liquidaciones
    '================================================================================
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal AplicaPagoSubs As Boolean)

        Try
            ' The whole tax step is handed to CalculaISRFiniquitoIncisoC, together with the
            ' settlement's AplicaPagoSubs flag. Being Overridable, this method can be replaced in
            ' a derived class, while ProcesarCalculoFiniquito keeps calling it after PERC, EXEN
            ' and PGR1 have been totalled.
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch Exp As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + Exp.Message)
        End Try
    End Function
    '================================================================================
    '   CONCEPTO 53     COMPLEMENTO DE VALES DE DESPENSA
    '   se toma el valor de los vales calculados en el finiquito
    '================================================================================
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mCONCEPTOS_

                'prioridad
                ' 1. lo capturado
                ' si no, se toma de los vales de despensa 
                '-----------------------------------------------
                If .Item("53").Capturado Then
                    ' A capture sets the amount from Cap1.
                    .Item("53").Total = .Item("53").Cap1
                Else

                    ' Otherwise the amount is copied from concept 45, as computed by
                    ' p_45_ValesDespensa_FIN earlier in the run, and a negative 45 gives 0.
                    If mCONCEPTOS_("45").Total < 0 Then
                        'si el complemento es negativo no se considera creditable 
                        '--------------------------------------------------------
                        .Item("53").Total = 0
                    Else
                        'si el complemento es positivo o cero si se considera creditable
                        '---------------------------------------------------------------
                        .Item("53").Total = .Item("45").Total
                    End If

                End If

            End With

        Catch Exp As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + Exp.Message)
        End Try

    End Function

    '==============================================================================================================================================
    '   CONCEPTO 54B      DEVOLUCION FONDO DE AHORRO
    '   total = saldo trabajador + saldo empresa + aportaciones del periodo - acumulado anual
    ' 30.10.J
    '==============================================================================================================================================
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            ' The annual accumulated amount of 54B is subtracted from the computed return below.
            Dim acumuladoMensual As Double = mANUALES("54B").AcumuladoAnual

            With mCONCEPTOS("54B")

                'con el saldo actual del acumulado del trabajador se hace la devolucion
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' For a capture, the first non-zero of Cap1, Cap2 and Cap3 is the amount.
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        'los puedo capturar en pesos, dias porcentaje
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    'la devolucion de los conceptos 54 y 54A (empresa) se calcula con los saldos
                    'actuales mas una mensualizacion del concepto, menos lo ya acumulado
                    If mSALDOS("54") IsNot Nothing Then
                        ' Without a capture, the return is the worker balance 54 plus the company
                        ' balance 54A plus twice concept 42, less what 54B has accumulated this
                        ' year. Only the 54 balance is checked for presence. Example: 5,000 +
                        ' 5,000 + 2 * 200 - 1,000 = 9,400.
                        .Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (mCONCEPTOS_("42").Total * 2) - acumuladoMensual      'lo que traiga
                    End If

                End If

            End With

        Catch Exp As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + Exp.Message)
        End Try

    End Function


    '================================================================================
    '   CONCEPTO 58       CUOTA SINDICAL 
    '================================================================================
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim topeImporte As Double = IIf(mCONCEPTOS_("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Total is cleared first, so a worker with no capture and a DVIG of 0, or one who
            ' matches neither branch below, ends with 0.
            mCONCEPTOS_("58").Total = 0

            If mCONCEPTOS_("58").Capturado Then
                mCONCEPTOS_("58").Total = mCONCEPTOS_("58").Cap1
            Else
                'calculado para eventos extraordinarios 29.08.12
                If mCONCEPTOS_("DVIG").Total <> 0 Then

                    ' The fixed monthly amount applies in two cases. The first is category factor
                    ' "S" with a non-zero CuotaSindicalMonto and a company key outside the listed
                    ' ones. The second is company 005 with any branch other than 005, and this
                    ' case does not look at the category or the amount.
                    If ((mTRABAJADOR_.CategoriaFactor.Trim = "S") And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR_.ClaveCompania.Trim <> "001" And mTRABAJADOR_.ClaveCompania.Trim <> "002" And mTRABAJADOR_.ClaveCompania.Trim <> "003" And mTRABAJADOR_.ClaveCompania.Trim <> "004" And mTRABAJADOR_.ClaveCompania.Trim <> "006" And mTRABAJADOR_.ClaveCompania.Trim <> "012" And mTRABAJADOR_.ClaveCompania.Trim <> "009")) Or (mTRABAJADOR_.ClaveCompania.Trim = "005" And mTRABAJADOR_.ClaveSucursal.Trim <> "005") Then
                        'la sucursal 005 de la compañia 005 no aplica cuota sindical
                        'aplica cuota sindical mensual
                        mCONCEPTOS_("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRABAJADOR_.CategoriaFactor.Trim = "S" Then
                        'porcentaje sobre los dias vigentes
                        Dim cuentamayo As Double
                        ' Otherwise a category "S" worker pays 0.03 of the daily wage per day,
                        ' counting DVIG + DPEND - DAUS days. Example: 400 * 0.03 * 10 = 120.
                        cuentamayo = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DPEND").Total - mCONCEPTOS_("DAUS").Total

                        mCONCEPTOS_("58").Total = mTRABAJADOR_.SueldoDiario * 0.03 * cuentamayo

                    End If
                End If

            End If

        Catch Exp As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + Exp.Message)
        End Try

    End Function
    ''' <summary>
    ''' Adds a deduction that is limited per month for company keys 009 and 012 only; any other
    ''' worker leaves the 58A entry untouched.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

            If mTRABAJADOR_.ClaveCompania.Trim = "009" Or mTRABAJADOR_.ClaveCompania.Trim = "012" Then
                ' The deduction needs category factor "S" and at least one DNOM day; otherwise the
                ' entry is left unchanged.
                If mTRABAJADOR_.CategoriaFactor.Trim = "S" And mCONCEPTOS_("DNOM").Total >= 1 Then
                    'si se capturo el concepto considera las veces que se capturo
                    If mCONCEPTOS_("58A").Capturado Then
                        ' A capture takes Cap1 as the amount.
                        mCONCEPTOS_("58A").Total = mCONCEPTOS_("58A").Cap1
                    Else
                        'MODIFICADO 13.09.12
                        If mANUALES_("58A").AcumuladoMensual < 69 Then
                            ' Without a capture, the month is topped up to 69. With 40 already
                            ' accumulated, the deduction is 29; at 69 or more, Total is left as it
                            ' was.
                            mCONCEPTOS_("58A").Total = 69 - mANUALES_("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch Exp As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + Exp.Message)
        End Try
    End Function
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

            ' The rules match 58A, with a monthly limit of 5; for example, with 2 already
            ' accumulated the deduction is 3.
            If mTRABAJADOR_.ClaveCompania.Trim = "009" Or mTRABAJADOR_.ClaveCompania.Trim = "012" Then
                If mTRABAJADOR_.CategoriaFactor.Trim = "S" And mCONCEPTOS_("DNOM").Total >= 1 Then
                    'si se capturo el concepto considera las veces que se capturo
                    If mCONCEPTOS_("58B").Capturado Then
                        mCONCEPTOS_("58B").Total = mCONCEPTOS_("58B").Cap1
                    Else
                        'MODIFICADO 13.09.12
                        If mANUALES_("58B").AcumuladoMensual < 5 Then
                            mCONCEPTOS_("58B").Total = 5 - mANUALES_("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch Exp As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + Exp.Message)
        End Try
    End Function

    '================================================================================
    '   CONCEPTO 66     SEGURO DE VIVIENDA (PRIMA)
    ' solo se descuenta si existe el credito de infonavit
    '================================================================================
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' The deduction exists only while concept 56 has a non-zero Total in this run, so it
            ' depends on d_56_CreditoInfonavit having run first. ProcesarCalculoFiniquito calls
            ' both only when DVIG is above 0.
            If mCONCEPTOS_("56").Total <> 0 Then
                'existe el credito de infonavit
                If mCONCEPTOS_("66").Capturado Then
                    'capturado 
                    If mCONCEPTOS_("66").Cap1 <> 0 Then
                        'lo puedo capturar en pesos, dias porcentaje
                        mCONCEPTOS_("66").Total = mCONCEPTOS_("66").Cap1
                    ElseIf mCONCEPTOS_("66").Cap2 <> 0 Then
                        mCONCEPTOS_("66").Total = mCONCEPTOS_("66").Cap2
                    ElseIf mCONCEPTOS_("66").Cap3 <> 0 Then
                        mCONCEPTOS_("66").Total = mCONCEPTOS_("66").Cap3
                    Else
                        ' When every capture field is zero, Cap1 is used anyway, which gives 0.
                        mCONCEPTOS_("66").Total = mCONCEPTOS_("66").Cap1
                    End If
                Else
                    'si acumulo menos que la poliza del seguro en el bimestre
                    'lo termina de pagar
                    If mANUALES_("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        'aqui cubre el importe del seguro pendiente del periodo 
                        mCONCEPTOS_("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES_("66").AcumuladoBimestral
                    Else
                        ' Without a capture, the deduction completes the bimonthly policy; for
                        ' example, a policy of 15 with 10 already accumulated gives 5. Once the
                        ' accumulated amount reaches the policy, nothing is deducted.
                        mCONCEPTOS_("66").Total = 0
                    End If
                End If
            Else
                ' no se tiene credito de infonavit no se descuenta seguro de vivienda
                mCONCEPTOS_("66").Total = 0
            End If
        Catch Exp As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + Exp.Message)
        End Try

    End Function

    '================================================================================
    '   CONCEPTO 99       SOBREGIROS
    '================================================================================
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODO_ As CLS_PERIODO = mPERIODO

        Try
            'si se captura se toma el importe capturado
            '----------------------------------------------------------------------------
            If mCONCEPTOS_("99").Capturado Then
                ' Only a capture sets the amount, from Cap1; otherwise the entry keeps what
                ' earlier steps gave it.
                mCONCEPTOS_("99").Total = mCONCEPTOS_("99").Cap1
            End If

        Catch Exp As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + Exp.Message)
        End Try
    End Function


    '==============================================================================================================================================
    '   CONCEPTO DINCAP, dias de incapacidad por enfermedad general en el periodo
    '   proceso finiquitos 12.11.J
    '==============================================================================================================================================
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim IntYa As Integer = 0
            Dim IntNo As Integer = 0

            Dim fechainicial As DateTime        'nuevo 30.07.09
            Dim fechafinal As DateTime          'nuevo 30.07.09

            ' A capture takes Cap1 as the day count as it is.
            If mCONCEPTOS_("DINCAP").Capturado Then
                mCONCEPTOS_("DINCAP").Total = mCONCEPTOS_("DINCAP").Cap1
            Else

                ' TipoCorteIncapacidades "A" counts over the period's cut dates, and any other
                ' value counts over its regular dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    fechainicial = mPERIODO_.FechaCorteInicial
                    fechafinal = mPERIODO_.FechaCorteFinal
                Else
                    fechainicial = mPERIODO_.FechaInicial
                    fechafinal = mPERIODO_.FechaFinal
                End If

                'si la fecha del ultimo movimiento del trabajador cae dentro del periodo, 
                'se toma como fecha inicial
                If mTRABAJADOR_.FechaUltimoMov >= fechainicial And mTRABAJADOR_.FechaUltimoMov <= fechafinal Then
                    ' A last movement date inside the window moves the start to that date, so days
                    ' before it are not counted.
                    fechainicial = mTRABAJADOR_.FechaUltimoMov
                End If

                Dim incapacidades As DataTable = mTRABAJADOR_.GetAusentismos
                Dim RecordsIncap As DataRow()
                Dim filtroSeleccion As String
                Dim numeroIncap = 0
                If incapacidades IsNot Nothing Then
                    filtroSeleccion = "(fecha_ausentismo>=#" & Format(fechainicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format$(fechafinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    RecordsIncap = incapacidades.Select(filtroSeleccion)
                    numeroIncap = RecordsIncap.Length
                End If

                '23.10.J
                mCONCEPTOS_("DINCAP").Total = numeroIncap

            End If
        Catch Exp As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + Exp.Message)
        End Try

    End Function

    '==============================================================================================================================================
    '   CONCEPTO DIASF
    '   dias de faltas injustificadas capturadas del trabajador
    ' 01.10.J	
    '==============================================================================================================================================
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim intFaltasCapturadas As Integer = 0

            ' A capture is taken as the day count. Otherwise the count is computed only when
            ' PagoVigencia is "NO", and for any other value the entry is left unchanged.
            If mCONCEPTOS_("DIASF").Capturado Then
                mCONCEPTOS_("DIASF").Total = mCONCEPTOS_("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim filtroSeleccione As String
                    Dim RecordsAusentismos As DataRow()
                    Dim fechainicial As DateTime        'nuevo 30.07.09
                    Dim fechafinal As DateTime          'nuevo 30.07.09

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechainicial = mPERIODO_.FechaCorteInicial
                        fechafinal = mPERIODO_.FechaCorteFinal
                    Else
                        fechainicial = mPERIODO_.FechaInicial
                        fechafinal = mPERIODO_.FechaFinal
                    End If

                    'si la fecha del ultimo movimiento del trabajador cae dentro del periodo, 
                    'se toma como fecha inicial
                    If mTRABAJADOR_.FechaUltimoMov >= fechainicial And mTRABAJADOR_.FechaUltimoMov <= fechafinal Then
                        fechainicial = mTRABAJADOR_.FechaUltimoMov
                    End If

                    ' Every row of the global faults table with the worker's key counts, and no
                    ' date filter applies, so the count covers the whole employment. Single quotes
                    ' in the key are doubled to keep the filter literal valid.
                    filtroSeleccione = "(cve146='" & Replace(mTRABAJADOR_.Clave.Trim, "'", "''") & "')"

                    RecordsAusentismos = MOD_TABLAS.gdtFALTAS.Select(filtroSeleccione)

                    intFaltasCapturadas = RecordsAusentismos.Length

                    ' Workers whose ClaveTipoNomina is "1" are capped at 6 days.
                    If mTRABAJADOR_.ClaveTipoNomina.Trim = "1" And intFaltasCapturadas > 6 Then
                        intFaltasCapturadas = 6
                    End If

                    mCONCEPTOS_("DIASF").Cap1 = intFaltasCapturadas         'por toda la relacion laboral 28.06.J
                    mCONCEPTOS_("DIASF").Total = intFaltasCapturadas        'por toda la relacion laboral

                End If

            End If


        Catch Exp As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + Exp.Message)
        End Try
    End Function
    '==============================================================================================================================================
    '   CONCEPTO DVIG
    '   dias que se le debe pagar al trabajador, la finalidad es para poder calcular 
    '   los vales de despensa en base al sueldo diario
    '==============================================================================================================================================
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mTRABAJADOR_ As CLS_TRABAJADORc = Nothing
        Dim mPERIODO_ As CLS_PERIODO
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

        Dim dias As Integer = 0

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS

            ' A non-zero Cap1 counts as a capture even when Capturado is off.
            If mCONCEPTOS_("DVIG").Cap1 <> 0 Or mCONCEPTOS_("DVIG").Capturado Then
                mCONCEPTOS_("DVIG").Total = mCONCEPTOS_("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    ' With PagoConfianza on, a worker whose type is not "SA" in a period flagged
                    ' IsMesFin gets at most 15 days. This limit applies when the period has at
                    ' least 15 days and more than 15 were worked. Vacation days in DVAC are taken
                    ' off on every route. Example: 20 days worked, a 16-day period and 3 DVAC give
                    ' 15 - 3 = 12.
                    If mTRABAJADOR_.TipoTrabajador.Trim <> "SA" And mPERIODO_.IsMesFin Then

                        If mPERIODO_.Dias >= 15 And mTRABAJADOR_.DiasTrabajados > 15 Then
                            mCONCEPTOS_("DVIG").Total = 15 - mCONCEPTOS_("DVAC").Total
                        Else
                            mCONCEPTOS_("DVIG").Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTOS_("DVAC").Total
                        End If

                    Else
                        mCONCEPTOS_("DVIG").Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTOS_("DVAC").Total
                    End If
                Else
                    mCONCEPTOS_("DVIG").Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTOS_("DVAC").Total
                End If
            End If

            ' The result is floored at 0, for example when DVAC exceeds the days worked.
            If mCONCEPTOS_("DVIG").Total < 0 Then
                mCONCEPTOS_("DVIG").Total = 0
            End If

        Catch Exp As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADOR_.Clave.Trim + "): " + Exp.Message)
        End Try

    End Function


    '=========================================================================================================================================
    '   CONCEPTO DAUS
    '   se restan los dias de ausentismo que no son descanso ni vacaciones a los dias a pagar
    '=========================================================================================================================================
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim objtable As DataTable
        Dim objRow As DataRow()
        Dim filtroSeleccione As String
        Dim intDiasAux As Integer

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO

            Dim mesanterior As Integer
            Dim anoanterior As Integer
            ' This takes the month before the cut end date and wraps January to December of the
            ' year before: month 1 gives 0, which becomes 12 with the year reduced by one.
            mesanterior = CInt(mPERIODO_.FechaCorteFinal.Month.ToString) - 1
            anoanterior = mPERIODO_.FechaCorteFinal.Year.ToString

            If ((mesanterior <= 0)) Then
                mesanterior = 12
                anoanterior = anoanterior - 1
            End If

            '28.06.J
            Dim dias20 As Date
            Dim dias22 As Date

            dias20 = "23" + "/" + CStr(mesanterior) + "/" + CStr(anoanterior)   'el mes anterior
            dias22 = "22" + "/" + mPERIODO_.FechaCorteFinal.Month.ToString + "/" + mPERIODO_.FechaCorteFinal.Year.ToString

            'obtener ausentismos del trabajador 
            '26.07.J18

            objtable = mTRABAJADOR_.GetAusentismos

            If objtable IsNot Nothing Then
                ' Absence types F, I, O, P, R, S and PE inside the period's cut dates count one
                ' day per row. With no absence table the count stays at 0.
                filtroSeleccione = "(fecha_ausentismo>=#" & Format(mPERIODO_.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO_.FechaCorteFinal, _
                                                                                                                                "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                objRow = objtable.Select(filtroSeleccione)
                intDiasAux = objRow.Length
            End If

            mCONCEPTOS_("DAUS").Total = 0

            mCONCEPTOS_("DAUS").Total = intDiasAux

            'se restan de los dias vigentes
            mCONCEPTOS_("DVIG").Total = mCONCEPTOS_("DVIG").Total - mCONCEPTOS_("DAUS").Total
            ' The absences are subtracted from DVIG, so this has to run after DVIG is set and only
            ' once per run, because a second call would subtract them again. DVIG is floored at 0.
            If mCONCEPTOS_("DVIG").Total < 0 Then
                mCONCEPTOS_("DVIG").Total = 0
            End If


        Catch Exp As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + Exp.Message)
        End Try

    End Function
    '================================================================================
    '   CONCEPTO TOTA
    '   TOTAL DE NOMINA EN EFECTIVO
    '   TOTAL DE NOMINA EN CHEQUE
    '================================================================================
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Net pay is rounded to whole units, and the fraction is moved into REDO and onto
            ' DEDU, so PERC - DEDU still equals TOTA. Example: 10,000.00 - 1,234.60 = 8,765.40
            ' rounds to 8,765, giving REDO 0.40 and DEDU 1,235.00. A net of 8,765.60 rounds to
            ' 8,766, and REDO -0.40 lowers DEDU instead.
            mCONCEPTOS_("TOTA").Total = mCONCEPTOS_("PERC").Total - mCONCEPTOS_("DEDU").Total
            ' Math.Round without a mode sends a .5 to the nearest even number, so 8,764.50 becomes
            ' 8,764 and 8,765.50 becomes 8,766.
            Dim totaenteros As Double = Math.Round(mCONCEPTOS_("TOTA").Total, 0)
            Dim redondeofraccion As Double = mCONCEPTOS_("TOTA").Total - totaenteros

            redondeofraccion = Math.Round(redondeofraccion, 2)
            mCONCEPTOS_("REDO").Total = redondeofraccion
            mCONCEPTOS_("TOTA").Total = totaenteros
            mCONCEPTOS_("DEDU").Total += mCONCEPTOS_("REDO").Total

        Catch Exp As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + Exp.Message)
        End Try

    End Function


    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Hands the work to EXENTOS_INDEMNIZACION_G_. ProcesarCalculoFiniquito calls this
            ' right after concepts 32, 32A, 32B and 33, and 32 and 33 write no exempt part of
            ' their own.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch Exp As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + Exp.Message)
        End Try

    End Function


    ''' <summary>
    ''' Runs one settlement for one worker in a fixed order: day counts, perceptions, premiums,
    ''' savings and vouchers, the PERC, EXEN and PGR1 totals, then deductions starting with tax,
    ''' then provisions and the final totals. Several shared methods receive the flag "F". The order
    ''' carries data: PGR1 is built up by the perceptions before c_PGR1_PERCEPCION_GRAVADA_, 20A
    ''' feeds 21 and DVAC, 42 feeds 44 and 44A, and 45 feeds 53.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito( _
                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
                            ByVal LiqPrestamos As Boolean)

        'en las clases personalizadas solo customizamos los conceptos, en la base se definiran para el calculo

        Try
            '--------------------------------------------------------
            'A. LOS DIAS
            '--------------------------------------------------------
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' DVIG and DNOM are computed after every other day count. The vouchers in
            ' p_45_ValesDespensa_FIN and the gates around d_56 and d_66 read them later in the
            ' run.
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
            End If

            '***************************************************************
            'B CONCEPTOS DEL 01 AL 29
            '***************************************************************
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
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

            'FINIQUITOS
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

            ' p_20A_VacacionesProporcion has to come before p_21_PRIMA_VACACIONAL_FIN_, because it
            ' sets concept 21's days and capture flag, which decide the premium routine, and also
            ' rewrites DVAC.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)  'la proporcional y lo vacacional


            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'se calculan los premios de asistencia y puntualidad
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs before p_41C_PREMIO_ASISTENCIA_CC_FIN_, which
            ' may overwrite 40B afterwards.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '11.09.J
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'premios de productividad
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Concept 42 is computed before 44 and 44A, which both add it to the returned
            ' balances, and 44 runs before 44A because 44 assigns EX44 while 44A adds to it.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            '=====================================================================================
            'LOS VALES SIEMPRE ANTES QUE EL IMSS POR QUE PUEDE SER TOPADO 10.02.11
            '=====================================================================================

            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 45 has to be in place before d_53_VALES_DESPENSA_FIN copies it further down.
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' conceptos adicionales y/o nuevos conceptos asi como ajustes
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Totales de percepciones con todos los exentos y el total gravable
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' These totals come after every perception, including what fnAplicaPercepciones and
            ' p_890Z_AJUSTE_ add, and before d_51_ISPT_ProyectaSUBSMen_FIN and the other
            ' deductions.
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'saldos y deducciones
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The settlement's AplicaPagoSubs flag is passed through to the tax calculation.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'si tiene cargo de credito de infonavit
            If mCONCEPTOS("DVIG").Total > 0 Then        'nuevo 23.05.12
                ' Concept 56 is computed only when DVIG is above 0. d_66_SEGURO_VIVIENDA_FIN_
                ' below is gated the same way and also needs a non-zero 56.
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS("DVIG").Total > 0 Then        'nuevo 23.05.12
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PROVISIONES imss, infonavit, aguinaldo, vacaciones, sar y prima vacacional
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'ya totalizado 24.05.12
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'ya totalizado 24.05.12
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC and DEDU have just been totalled a second time, after every deduction and
            ' provision was written.
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)



        Catch Exp As Exception
            ' A failure that escapes a step stops all the steps after it; the message is shown,
            ' and the entries keep whatever had been written so far.
            MessageBox.Show("ProcesarCalculoFiniquito : " + Exp.Message)
        End Try

    End Sub

End Class
