' Computes payroll concept amounts for one worker, each public method filling the Total, Exento
' (exempt) and Gravado (taxable) fields of one item in a concept collection keyed by short codes
' such as "10C", "13" or "19". Inputs come from the item's captured values Cap1, Cap2 and Cap3,
' its Capturado flag, the worker's daily salary, and global parameters in gPARAMS02, which supply
' either the UMA daily value or the minimum wage as the base for exemption caps. Many methods add
' into shared accumulator items such as "PGR1", "EX10" and "EXEN" with +=, so running one twice in
' a calculation counts its amount twice. Call order matters where one method reads another's
' result: p_10C reads the Exento of items "10", "17" and "18", so those must be set first. The two
' private helpers return a five-slot array instead of writing to the collection, and every method
' catches its own errors and shows them in a message box instead of raising them.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math
Imports System.Convert

Partial Public Class CLS_CRYSTAL_DRANORO_550 : Implements I_FORMULARIO

    ''' <summary>
    ''' Splits double pay for worked rest days into exempt and taxable parts under a cap shared
    ''' across calls. Slot 0 is the pay, slot 1 the exempt part, slot 2 the taxable part, and slot 3
    ''' the running exempt total after this call, which the caller can pass back as AcumEx next
    ''' time. Slot 4 is never assigned here, so it stays 0.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal Dias As Double, _
                                 ByVal MontoAnterior As Double, _
                                 ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            ' Double(4) gives five slots, all starting at 0, so a call with Dias of 0 or less
            ' returns an all-zero array.
            Dim xPRINCIPALES() As Double = New Double(4) {}
            Dim MontoEx, UMASM As Double
            If Dias > 0 Then
                ' IIf returns Object, and the chosen value is converted to Double on assignment.
                UMASM = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Cap is five times the base per exempt unit; for example, a base of 100 and
                ' nExentos of 2 give a cap of 1000.
                MontoEx = UMASM * 5 * nExentos
                xPRINCIPALES(0) = xTRABAJADOR.SueldoDiario * 2 * Dias
                ' The minimum-wage test compares against SalarioMinimoDf even when ExentoUMA
                ' selects the UMA base. In this branch the whole pay is exempt, and slot 2 keeps
                ' its default of 0.
                If xTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    xPRINCIPALES(1) = xPRINCIPALES(0)
                    xPRINCIPALES(3) = xPRINCIPALES(0)
                Else
                    ' Half the pay is exempt up to the cap. With a daily salary of 500 and Dias of
                    ' 1, the pay is 1000; against a cap of 500, half (500) fits, so exempt and
                    ' taxable are each 500.
                    If xPRINCIPALES(0) / 2 <= MontoEx Then
                        xPRINCIPALES(1) = xPRINCIPALES(0) / 2
                        xPRINCIPALES(2) = xPRINCIPALES(0) / 2
                        xPRINCIPALES(3) = xPRINCIPALES(0) / 2
                    Else
                        xPRINCIPALES(1) = MontoEx
                        xPRINCIPALES(2) = xPRINCIPALES(0) - MontoEx
                        xPRINCIPALES(3) = MontoEx
                    End If
                End If
                ' Applies the cap across calls, with AcumEx holding the exempt amount already
                ' granted. Continuing the example with AcumEx 200: 200 + 500 exceeds 500, so the
                ' exempt part becomes 300, the taxable part 700, and slot 3 is set to the cap of
                ' 500.
                If AcumEx + xPRINCIPALES(3) > MontoEx Then
                    xPRINCIPALES(1) = MontoEx - AcumEx
                    ' The floor at 0 covers an AcumEx that already exceeds the cap, in which case
                    ' the whole pay becomes taxable.
                    If xPRINCIPALES(1) < 0 Then xPRINCIPALES(1) = 0
                    xPRINCIPALES(2) = xPRINCIPALES(0) - xPRINCIPALES(1)
                    xPRINCIPALES(3) = MontoEx
                Else
                    xPRINCIPALES(3) = AcumEx + xPRINCIPALES(3)
                End If
            End If
            Return xPRINCIPALES
        Catch ex As Exception
            ' After the message the function reaches its end without a Return, so the caller
            ' receives Nothing instead of an array.
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same split and running cap as SUB_DESCANSO_, except that the number of exempt units comes
    ''' from Dias itself; the incoming nExentos value is overwritten.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal Dias As Double, _
                                 ByVal MontoAnterior As Double, _
                                 ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim xPRINCIPALES() As Double = New Double(4) {}
            Dim MontoEx, UMASM As Double
            If Dias > 0 Then
                UMASM = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up to a whole number of units. For 2.5, Fix gives 2 and the fraction
                ' 0.5 is above 0, so nExentos is 3; for 2.0 it stays 2. Dias is known to be
                ' positive here.
                nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                MontoEx = UMASM * 5 * nExentos
                xPRINCIPALES(0) = xTRABAJADOR.SueldoDiario * 2 * Dias
                If xTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    xPRINCIPALES(1) = xPRINCIPALES(0)
                    xPRINCIPALES(3) = xPRINCIPALES(0)
                Else
                    If xPRINCIPALES(0) / 2 <= MontoEx Then
                        xPRINCIPALES(1) = xPRINCIPALES(0) / 2
                        xPRINCIPALES(2) = xPRINCIPALES(0) / 2
                        xPRINCIPALES(3) = xPRINCIPALES(0) / 2
                    Else
                        xPRINCIPALES(1) = MontoEx
                        xPRINCIPALES(2) = xPRINCIPALES(0) - MontoEx
                        xPRINCIPALES(3) = MontoEx
                    End If
                End If
                ' Same cross-call cap step as in SUB_DESCANSO_, so AcumEx above the cap leaves the
                ' exempt part at 0.
                If AcumEx + xPRINCIPALES(3) > MontoEx Then
                    xPRINCIPALES(1) = MontoEx - AcumEx
                    If xPRINCIPALES(1) < 0 Then xPRINCIPALES(1) = 0
                    xPRINCIPALES(2) = xPRINCIPALES(0) - xPRINCIPALES(1)
                    xPRINCIPALES(3) = MontoEx
                Else
                    xPRINCIPALES(3) = AcumEx + xPRINCIPALES(3)
                End If
            End If
            Return xPRINCIPALES
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces the total; if nothing was captured, whatever Total already held is
    ''' kept and still added to PGR1. The whole amount is taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime: Cap1 is a count paid at double the hourly rate, taken as the daily salary
    ''' divided by 7. For a daily salary of 700 and Cap1 of 3, the total is 3 × 100 × 2 = 600.
    ''' Nothing changes unless the item is captured.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                Dim xTRABAJADOR As CLS_TRABAJADORc
                With mCONCEPTOS
                    xTRABAJADOR = mTRABAJADOR
                    If .Item("10C").Capturado Then
                        ' Exento and Gravado are reset right after the total, so a zero total
                        ' leaves both at 0 and skips the accumulators.
                        .Item("10C").Total = .Item("10C").Cap1 * (xTRABAJADOR.SueldoDiario / 7) * 2
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0
                        ' Unlike SUB_DESCANSO_, the base here is chosen by the item's AplicaUma
                        ' text, and the cap is a single five-times-base amount with no day count.
                        Dim UMASM As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim MontoEx As Double = UMASM * 5
                        If .Item("10C").Total <> 0 Then
                            ' A worker earning at or below the selected base gets the whole amount
                            ' exempt, and the check on items 10, 17 and 18 below is skipped.
                            If xTRABAJADOR.SueldoDiario <= UMASM Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                ' With a base of 100 the cap is 500: a total of 600 gives 300
                                ' exempt, while a total of 1400 gives 500 exempt and 900 taxable.
                                If .Item("10C").Total / 2 <= MontoEx Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = MontoEx
                                    .Item("10C").Gravado = .Item("10C").Total - MontoEx
                                End If
                                ' Reads exemptions already stored on items 10, 17 and 18, so their
                                ' methods must have run earlier in the same calculation. When the
                                ' sum is at or below the cap, 10C keeps its own split unchanged.
                                Dim exTe As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                If exTe > MontoEx Then
                                    ' 10, 17 and 18 already take the whole cap, so none of 10C is exempt.
                                    .Item("10C").Exento = 0
                                    .Item("10C").Gravado = .Item("10C").Total
                                End If
                            End If
                            ' Accumulates rather than assigns, so these running totals must be
                            ' reset elsewhere before a new calculation.
                            .Item("EX10").Total += .Item("10C").Exento
                            .Item("EXEN").Total += .Item("10C").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-or-keep pattern as p_10A: the total is added to PGR1 and treated as fully
    ''' taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Executive compensation for item 13, worked out only for workers whose trimmed company key is
    ''' one of the five listed. The total starts at 0. A nonzero captured Cap1 is used as is. A zero
    ''' Cap1 with Cap3 of 1, or no capture at all, triggers a computed amount of 13% of the daily
    ''' salary per eligible day, capped by the exemption base. The result is always taxable.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Chosen from the item's AplicaUma text, as in p_10C.
            Dim UMASM As Double = IIf(xCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDias As Integer = xPERIODO.Dias
            Dim MontoEx, Dias As Double
            Dim C12 As Double
            Dim Total As Double
            Dim VtsAcum As Double = 0
            Dim C12Acum As Double = 0
            Dim fl As Boolean = False
            Total = 0
            ' Clearing Total first means a worker outside the listed companies, or one who is not
            ' flagged as executive, ends with a zero item 13 total.
            mCONCEPTOS.Item("13").Total = Total
            ' Outside these keys the method ends with Total at 0 but leaves Exento and Gravado as
            ' they were.
            If xTRABAJADOR.ClaveCompania.Trim = "001" Or xTRABAJADOR.ClaveCompania.Trim = "002" _
                Or xTRABAJADOR.ClaveCompania.Trim = "003" Or xTRABAJADOR.ClaveCompania.Trim = "004" Or _
                xTRABAJADOR.ClaveCompania.Trim = "005" Then
                If mCONCEPTOS.Item("13").Capturado Then
                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                        Total = mCONCEPTOS.Item("13").Total
                    Else
                        ' A capture with Cap1 of 0 acts as a request to compute only when Cap3 is
                        ' 1; any other Cap3 forces a zero total.
                        If mCONCEPTOS.Item("13").Cap3 = 1 Then
                            fl = True
                        Else
                            Total = 0
                            mCONCEPTOS.Item("13").Total = Total
                        End If
                    End If
                Else
                    fl = True
                End If
                If fl Then
                    ' Doubling single quotes keeps a worker key that contains an apostrophe from
                    ' breaking the filter expression. Only the first matching row is read.
                    Dim rxc() As System.Data.DataRow = gdtDATOSEXTRAS.Select("CLAVE_TRABAJADOR = '" & xTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    Dim Ejec As Boolean = False
                    If rxc.Length > 0 Then
                        ' A missing row or a null COMP_EJECUTIVA column leaves Ejec False, and the
                        ' total then stays 0.
                        Ejec = IIf(Not IsDBNull(rxc(0)("COMP_EJECUTIVA")), rxc(0)("COMP_EJECUTIVA"), False)
                    End If
                    If Ejec Then
                        ' Only a whole listed key excludes the worker; a blank key never does.
                        ' Exiting here skips the Exento/Gravado assignment below, so both are
                        ' cleared first.
                        mCONCEPTOS.Item("13").Exento = 0
                        mCONCEPTOS.Item("13").Gravado = 0
                        ' The list is wrapped in commas and stripped of spaces, so "A1, B2"
                        ' becomes ",A1,B2," and the key "A" searches for ",A," and does not match.
                        If xTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & xTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If xTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & xTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                        Dias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                        VtsAcum = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total
                        C12Acum = mCONCEPTOS.Item("DAUS").Total

                        ' Eligible days = DVIG + DVAC + DIASC + DPEND − DAUS + DIASO, floored at
                        ' 0. For example, DVIG 15 with DAUS 2 and the rest at 0 gives 13 days.
                        Dias = (mCONCEPTOS.Item("DVIG").Total + VtsAcum) - C12Acum
                        Dias += mCONCEPTOS.Item("DIASO").Total
                        If Dias <= 0 Then Dias = 0
                        C12 = 0.13
                        ' Reduces to base × 1.3 × days; with a base of 100 and 13 days the cap is
                        ' 1690.
                        MontoEx = (UMASM * 10) * 30 * 0.13 / 30 * Dias
                        ' With a daily salary of 800 this gives 104 × 13 = 1352, which is under
                        ' 1690 and kept. A salary of 1500 gives 2535, which is capped at 1690, so
                        ' salaries above ten times the base earn no more.
                        Total = (xTRABAJADOR.SueldoDiario * 0.13) * Dias
                        If Total > MontoEx Then Total = MontoEx
                        ' Cap2 stores the computed amount so it can be read back after the
                        ' calculation.
                        mCONCEPTOS.Item("13").Cap2 = Total
                        mCONCEPTOS.Item("13").Total = Total
                    End If
                End If
                ' Both captured and computed amounts end fully taxable here.
                mCONCEPTOS.Item("13").Exento = 0
                mCONCEPTOS.Item("13").Gravado = Total
            End If
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-or-keep pattern as p_10A for item 13A, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1
                    .Item("PGR1").Total += .Item("13A").Total
                    .Item("13A").Exento = 0
                    .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a nonzero Cap1 instead of the Capturado flag to decide whether to replace the total, so
    ''' a captured zero leaves the previous Total in place.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                    .Item("PGR1").Total += .Item("14").Total
                    .Item("14").Exento = 0
                    .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double shifts: Cap1 shifts at twice the daily salary, plus Cap2 as an extra amount. For a
    ''' daily salary of 400, a Cap1 of 1.5 and a Cap2 of 100, the total is 1200 + 100 = 1300, added
    ''' to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A capture with Cap1 of 0 sets the base part to 0 before Cap2 is added.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is added on every path, so it counts even when no shifts are entered.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is a number of days at the daily salary; if Cap1 is 0, Cap2 is used as
    ''' an amount instead. When not captured, the existing Total is kept.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    ' The whole amount is exempt, and unlike the other items it is not added to
                    ' PGR1.
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 replaces the total when captured, and Cap2 is then added on top in every case, so an
    ''' uncaptured item grows by Cap2 from whatever Total held. Fully taxable.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                    ' Running the method twice adds Cap2 twice, since the total is not reset when
                    ' the item is not captured.
                    .Item("16A").Total += .Item("16A").Cap2
                    .Item("PGR1").Total += .Item("16A").Total
                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same Cap1-then-Cap2 pattern as p_16A for item 16B, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1
                    .Item("16B").Total += .Item("16B").Cap2
                    .Item("PGR1").Total += .Item("16B").Total
                    .Item("16B").Exento = 0
                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same Cap1-then-Cap2 pattern as p_16A for item 17B, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
                    .Item("17B").Total += .Item("17B").Cap2
                    .Item("PGR1").Total += .Item("17B").Total
                    .Item("17B").Exento = 0
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday worked: the total is rebuilt on every call from Cap1 days at double the daily salary
    ''' plus Cap2, regardless of Capturado. Half is exempt up to a cap that depends on the day
    ''' count. The exemption stored here is later read by p_10C.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim X As CLS_TRABAJADORc = mTRABAJADOR
                    Dim Y As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    Dim xPeriodo As CLS_PERIODO = mPERIODO
                    Dim UMASM As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' With a daily salary of 600, a Cap1 of 1 and a Cap2 of 0, the total is 1200.
                    .Item("17").Total = (.Item("17").Cap1 * X.SueldoDiario * 2) + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' Fewer than two days, including fractions such as 1.5, use the
                    ' five-times-base cap; otherwise ten times. With a base of 100 and a total of
                    ' 1200, half (600) exceeds 500, so 500 is exempt and 700 taxable.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > (UMASM * 5) Then
                            .Item("17").Exento = UMASM * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > (UMASM * 10) Then
                            .Item("17").Exento = UMASM * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' Assigned rather than accumulated, so EX17 holds only this item's exemption.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_17 for item 18, with the same day-count rule for the five- or ten-times cap and
    ''' the same direct assignment to its exemption item, which p_10C also reads.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim X As CLS_TRABAJADORc = mTRABAJADOR
                    Dim Y As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    Dim xPeriodo As CLS_PERIODO = mPERIODO
                    Dim UMASM As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = (.Item("18").Cap1 * X.SueldoDiario * 2) + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > (UMASM * 5) Then
                            .Item("18").Exento = UMASM * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > (UMASM * 10) Then
                            .Item("18").Exento = UMASM * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' Assigned, not added, so repeat calls do not inflate EX18.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium: the total is days × daily salary × the PrimaDominical rate, and the exempt
    ''' part is limited to one base amount per day. Cap2 days take priority and bypass the exclusion
    ''' checks, while Cap1 days are subject to them.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' If Cap1 and Cap2 are both 0 but the item is captured, neither branch below runs and
            ' the item is left unchanged.
            If xCONCEPTOS.Item("19").Cap1 <> 0 Or xCONCEPTOS.Item("19").Cap2 <> 0 Or xCONCEPTOS.Item("19").Capturado Then
                ' The base here comes from the Boolean Exento_UMA, not from the AplicaUma text
                ' used by the other items.
                If xCONCEPTOS.Item("19").Cap2 <> 0 Then
                    xCONCEPTOS.Item("19").Total = xCONCEPTOS.Item("19").Cap2 * xTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim UMA As Double = IIf(xCONCEPTOS.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' For example, Cap2 2, a daily salary of 400 and a rate of 0.5 give a total of
                    ' 400; against a limit of 100 × 2 = 200, the exempt part is 200 and the
                    ' taxable part 200.
                    If xCONCEPTOS.Item("19").Total > UMA * xCONCEPTOS.Item("19").Cap2 Then
                        xCONCEPTOS.Item("EX19").Total = UMA * xCONCEPTOS.Item("19").Cap2
                        xCONCEPTOS.Item("19").Exento = UMA * xCONCEPTOS.Item("19").Cap2
                        xCONCEPTOS.Item("19").Gravado = xCONCEPTOS.Item("19").Total - xCONCEPTOS.Item("19").Exento
                    Else
                        xCONCEPTOS.Item("EX19").Total = xCONCEPTOS.Item("19").Total
                        xCONCEPTOS.Item("19").Exento = xCONCEPTOS.Item("19").Total
                        xCONCEPTOS.Item("19").Gravado = xCONCEPTOS.Item("19").Total - xCONCEPTOS.Item("19").Exento
                    End If
                Else
                    If xCONCEPTOS.Item("19").Cap1 <> 0 Then
                        ' InStr returns a position, which If treats as True when nonzero. The key
                        ' is wrapped in commas but the parameter list is not, so each listed key
                        ' must have a comma on both sides in the parameter string itself to match.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & xTRABAJADOR.TipoTrabajador.Trim & ",") Then
                            xCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & xTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                            xCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & xTRABAJADOR.ClavePuesto.Trim & ",") Then
                            xCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        ElseIf xTRABAJADOR.Descanso1.Trim = "DOMINGO" Or xTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            xCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Same calculation and per-day exemption limit as the Cap2 branch, using
                        ' Cap1 as the day count.
                        xCONCEPTOS.Item("19").Total = xCONCEPTOS.Item("19").Cap1 * xTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim UMA As Double = IIf(xCONCEPTOS.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If xCONCEPTOS.Item("19").Total > UMA * xCONCEPTOS.Item("19").Cap1 Then
                            xCONCEPTOS.Item("EX19").Total = UMA * xCONCEPTOS.Item("19").Cap1
                            xCONCEPTOS.Item("19").Exento = UMA * xCONCEPTOS.Item("19").Cap1
                            xCONCEPTOS.Item("19").Gravado = xCONCEPTOS.Item("19").Total - xCONCEPTOS.Item("19").Exento
                        Else
                            xCONCEPTOS.Item("EX19").Total = xCONCEPTOS.Item("19").Total
                            xCONCEPTOS.Item("19").Exento = xCONCEPTOS.Item("19").Total
                            xCONCEPTOS.Item("19").Gravado = xCONCEPTOS.Item("19").Total - xCONCEPTOS.Item("19").Exento
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

End Class
