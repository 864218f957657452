' Computes weekly overtime, worked holidays, worked rest days, fixed overtime, double shifts and
' bonus amounts for one worker in one period. Each amount is written into the
' CLS_COLLECTION_CONCEPTOS passed in under keys such as "10", "11", "17", "18", "10C", "15" and
' "16", and split into Exento and Gravado parts. p_10_HORAS_EXTRAS_ groups the captured
' CLS_TIEMPoEXTRA records by week, then calls the private SUB_ helpers for every week; each helper
' returns a Double array of total, exempt, taxed and running exempt amounts. Exempt portions are
' capped by multiples of the value from GetSalarioMinimo_ and mirrored into the EX10, EX17, EX18
' and EXEN collectors, while taxed parts flow into PGR1. p_10C_HORAS_EXTRAS_FIJAS_ reads the
' Exento already stored on 10, 17 and 18, so those must be filled first, and every method reports
' its own exceptions in a MessageBox instead of rethrowing them.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.CALCULO.MOD_FUNCIONES
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO

#Region "ATRIBUTOS"
    'DESCANSO SEMANAL, FESTIVO, HORAS EXTRAS, TURNOS DOBLES, BONO Y DESCANSOS/FESTIVOS TRABAJADOS   
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Record for the week being grouped. After the grouping loop it still holds the last week
        ' record built or reused, and that is the object whose IsSemanaTrunca the calculation loop
        ' checks.
        Dim mTIEMPoEXTRA As CLS_TIEMPoEXTRA
        ' Per-week totals keyed by the week number as text; filled by the first loop and walked by
        ' the second.
        Dim mTIEMPoEXTRAPADRE As CLS_TIEMPoEXTRA_COLLECTION

        ' Multiplier of the GetSalarioMinimo_ value for a week's exempt budget: 10 when the period
        ' Categoria starts with Q, otherwise 5.
        Dim mExentos As Integer
        ' Week of the previous record. It starts at 0 and drives both the merging of consecutive
        ' records in the first loop and the AcumExtrasPar reset in the second.
        Dim mNumerosSemanas As Integer
        Dim mHrsExDblExcedente As Double
        Dim mTotalHrsExtras As Double
        Dim mExentosActor As Double
        Dim mdblImporteExcedente As Double
        Dim mExcedentes As Double
        ' Remaining exempt budget in money for the week being processed. It is reset to mExentos
        ' times the reference value at the top of each week and consumed by the doubles, holidays
        ' and rest-day blocks, in that order.
        Dim mExentosRef As Double
        Dim mSemanaRef As Integer
        Dim mAcumExDES As Double
        Dim TotalHE As Double

        ' Exempt amount returned by the last helper call, compared against the remaining budget in
        ' mExentosRef.
        Dim mACUMULADORESExDES As Double

        'ACTUALIZACION PARA LO DE LAS HORAS DOBLES
        Dim AcumExtras() As Double
        ' Each helper result uses the same layout: index 0 is the full amount, 1 the exempt part
        ' for this call, 2 the taxed part and 3 the running exempt sum carried in AcumExtrasPar.
        Dim AcumExtras35() As Double
        Dim AcumFES() As Double
        Dim AcumDES() As Double
        Dim AcumHE_FIJAS() As Double

        'Validamos si existen los Conceptos de Horas extras.
        If mCONCEPTOSHrs Is Nothing Then
            ' Without captured time records nothing is reset or computed, so every concept keeps
            ' its previous values.
            Exit Function
        End If

        ' Any exception ends the whole calculation with a message box, including one raised by
        ' indexing a helper result that came back as Nothing after the helper's own error.
        ' Concepts already updated for earlier weeks keep their changes.
        Try
            With mPERIODO
                'Obtenemos los conceptos.
                With mCONCEPTOS

                    'Accedemos a los dato del trabajador seleccionado.
                    With mTRABAJADOR
                        ' Only 10, EX10 and 11 are zeroed here. 17, 18, 10C, EX17, EX18, PGR1 and
                        ' EXEN are added to below, so they must already hold the intended starting
                        ' values before this call.
                        mCONCEPTOS.Item("10").Total = 0
                        mCONCEPTOS.Item("EX10").Total = 0
                        mCONCEPTOS.Item("11").Total = 0

                        Dim ContaConceptos As Integer
                        ' Running exempt sum within a week, passed to every helper as AcumEx and
                        ' increased by each result's index 3.
                        Dim AcumExtrasPar As Double = 0
                        Dim AcumHEDiasDescan As Double
                        Dim SalarioMinimoGeneral As Double
                        Dim topHrsDob As Integer
                        Dim Topehoras3ratas As Integer

                        ' A fresh collection is built on each call, so week totals never carry
                        ' over between calls.
                        mTIEMPoEXTRAPADRE = New CLS_TIEMPoEXTRA_COLLECTION

                        ' Counts the raw records; the count is later handed to the helpers as
                        ' their nExentos argument.
                        ContaConceptos = 0

                        '*****************************************************************************************************************************************************
                        'Empezamos a crear la colección con las sumatorias de lo capturado.
                        '*****************************************************************************************************************************************************
                        For Each mCONCEPTOHRS As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            ContaConceptos = ContaConceptos + 1

                            ' Records merge only when they follow one another with the same
                            ' Semana. Input sorted by week therefore gives one entry per week,
                            ' while a week that reappears after another week starts a new record.
                            If mCONCEPTOHRS.Semana <> mNumerosSemanas Then
                                mTIEMPoEXTRA = New CLS_TIEMPoEXTRA
                                mTIEMPoEXTRA.ClaveConcepto = mCONCEPTOHRS.Semana.ToString
                            Else
                                ' Same week as the previous record: the existing entry is fetched
                                ' by its text key and summing continues into it.
                                mTIEMPoEXTRA = mTIEMPoEXTRAPADRE.Item(mCONCEPTOHRS.Semana.ToString)
                            End If

                            With mTIEMPoEXTRA
                                .DescansoActuales += mCONCEPTOHRS.DescansoActuales
                                .DescansoAnteriores += mCONCEPTOHRS.DescansoAnteriores
                                .DescansoTotal += mCONCEPTOHRS.DescansoTotal

                                .FestivoActual += mCONCEPTOHRS.FestivoActual
                                .FestivoAnteriores += mCONCEPTOHRS.FestivoAnteriores
                                .FestivoTotal += mCONCEPTOHRS.FestivoTotal

                                .HorasExtraActuales += mCONCEPTOHRS.HorasExtraActuales
                                .HorasExtraAnteriores += mCONCEPTOHRS.HorasExtraAnteriores
                                .HorasExtraTotales += mCONCEPTOHRS.HorasExtraTotales
                                .HorasExtra_fijas += mCONCEPTOHRS.HorasExtra_fijas

                                ' Period key and week are overwritten on each merge, so the entry
                                ' keeps those of the last record of its week.
                                .ClavePeriodo = mCONCEPTOHRS.ClavePeriodo
                                .Semana = mCONCEPTOHRS.Semana
                            End With
                            ' Added only once, on the first record of a new week; later records of
                            ' that week are summed into the same object already in the collection.
                            If mCONCEPTOHRS.Semana <> mNumerosSemanas Then mTIEMPoEXTRAPADRE.Add(mTIEMPoEXTRA)

                            mNumerosSemanas = mCONCEPTOHRS.Semana
                        Next

                        '*****************************************************************************************************************************************************
                        'Termina la creación de la llave por SEMANAS.
                        '*****************************************************************************************************************************************************
                        mNumerosSemanas = 0
                        ' The reference value is read once here and shared by every week; the
                        ' helpers fetch it again for their own caps.
                        SalarioMinimoGeneral = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        For Each Hrs As CLS_TIEMPoEXTRA In mTIEMPoEXTRAPADRE
                            ' Example: with a reference value of 200 and a Categoria starting with
                            ' Q, the weekly exempt budget is 10 × 200 = 2000; any other Categoria
                            ' gives 5 × 200 = 1000.
                            mExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            mExentosRef = mExentos * SalarioMinimoGeneral

                            ' mNumerosSemanas only advances when a week is fully processed, so the
                            ' running exempt sum restarts for each new week.
                            If Hrs.Semana <> mNumerosSemanas Then
                                AcumExtrasPar = 0
                            End If

                            ' The raw record count, not a per-week figure, becomes the nExentos
                            ' argument; only SUB_DESCANSO_ uses it, as a multiplier of its cap.
                            AcumHEDiasDescan = ContaConceptos
                            ' Hours up to this threshold are paid as doubles and the rest as
                            ' triples: 18 for a Categoria starting with Q, 9 otherwise.
                            topHrsDob = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            Topehoras3ratas = topHrsDob
                            With Hrs
                                ' Example: 12 actual extra hours with a threshold of 9 give 9
                                ' double hours and 3 triple hours, while 6 hours give 6 doubles
                                ' and 0 triples. Both results are added onto whatever the record
                                ' already held.
                                .HorasExtraDobles += IIf(Hrs.HorasExtraActuales >= Topehoras3ratas, Topehoras3ratas, Hrs.HorasExtraActuales)
                                .HorasExtraTriples += IIf(Hrs.HorasExtraActuales >= Topehoras3ratas, (Hrs.HorasExtraActuales - Topehoras3ratas), 0)
                            End With

                            ' The flag comes from mTIEMPoEXTRA, the record left over from the
                            ' grouping loop, not from Hrs. When it is set, nothing is computed for
                            ' this week and mNumerosSemanas is not advanced.
                            If Not mTIEMPoEXTRA.IsSemanaTrunca Then
                                '**************************************************************************************************************************************
                                'HORAS EXTRAS DOBLES
                                '**************************************************************************************************************************************
                                AcumExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs.HorasExtraDobles, 0, AcumHEDiasDescan, AcumExtrasPar)
                                ' Cap1 accumulates the double hours of every processed week, while
                                ' Total accumulates the money from index 0 of the helper result.
                                mCONCEPTOS.Item("10").Cap1 += Hrs.HorasExtraDobles
                                mCONCEPTOS.Item("10").Total += AcumExtras(0)

                                ' AcumExtrasPar grows by index 3, which the helper has already set
                                ' to AcumEx plus its own exempt amount, or to its cap.
                                AcumExtrasPar += AcumExtras(3)          '*****
                                mACUMULADORESExDES = AcumExtras(1)      '*****

                                ' When this call's exempt amount reaches the remaining weekly
                                ' budget, only the budget is booked as exempt and the budget drops
                                ' to 0. On this path the taxed index 2 is not added to PGR1.
                                If mACUMULADORESExDES >= mExentosRef Then
                                    mCONCEPTOS.Item("EX10").Total += mExentosRef
                                    mCONCEPTOS.Item("10").Exento += mExentosRef
                                    mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                                    mExentosRef = 0
                                Else
                                    ' Below the budget, the whole exempt amount is booked, the
                                    ' taxed part goes to PGR1, and the budget shrinks by the
                                    ' exempt amount, never below 0. Example: a budget of 1000 and
                                    ' an exempt amount of 450 leave 550 for the holiday and
                                    ' rest-day blocks.
                                    mCONCEPTOS.Item("EX10").Total += AcumExtras(1)
                                    mCONCEPTOS.Item("PGR1").Total += AcumExtras(2)
                                    mCONCEPTOS.Item("10").Exento += AcumExtras(1)
                                    mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                                    mExentosRef = mExentosRef - AcumExtras(1)
                                    mExentosRef = IIf(mExentosRef <= 0, 0, mExentosRef)
                                End If
                                'FIN HORAS EXTRAS DOBLES.

                                '**************************************************************************************************************************************
                                'HORAS EXTRAS TRIPLES.
                                '**************************************************************************************************************************************
                                AcumExtras35 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Hrs.HorasExtraTriples)
                                ' Triple hours have no exempt part: the whole amount is booked as
                                ' taxed in PGR1 and the Exento of 11 is forced to 0.
                                mCONCEPTOS.Item("11").Cap1 += Hrs.HorasExtraTriples

                                mCONCEPTOS.Item("11").Total += AcumExtras35(0)
                                mCONCEPTOS.Item("PGR1").Total += AcumExtras35(2)
                                mCONCEPTOS.Item("11").Exento = 0
                                mCONCEPTOS.Item("11").Gravado = mCONCEPTOS.Item("11").Total - mCONCEPTOS.Item("11").Exento
                                'FIN HORAS EXTRAS TRIPLES.

                                '**************************************************************************************************************************************
                                'DIAS FESTIVOS TRABAJADOS
                                '**************************************************************************************************************************************
                                AcumFES = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Hrs.FestivoActual, 0, AcumHEDiasDescan, AcumExtrasPar)
                                ' Worked holidays share the running sum and remaining weekly
                                ' budget with the double hours before them, so holidays only get
                                ' what the doubles left.
                                mCONCEPTOS.Item("17").Cap1 += Hrs.FestivoActual
                                mCONCEPTOS.Item("17").Total += AcumFES(0)
                                AcumExtrasPar += AcumFES(3)
                                mACUMULADORESExDES = AcumFES(1)

                                If mACUMULADORESExDES >= mExentosRef Then
                                    ' Budget left: exactly that remainder is booked as exempt and
                                    ' the budget is exhausted.
                                    If mExentosRef > 0 Then
                                        mCONCEPTOS.Item("EX17").Total += mExentosRef
                                        mCONCEPTOS.Item("17").Exento += mExentosRef
                                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                        mExentosRef = 0
                                    Else
                                        'Cambio..
                                        If mCONCEPTOS.Item("17").Total <> 0 Then
                                            ' With the budget already at 0 and a nonzero
                                            ' accumulated total on 17, a fixed 0.01 is booked as
                                            ' exempt on 17 and EX17.
                                            mCONCEPTOS.Item("EX17").Total += 0.01
                                            mCONCEPTOS.Item("17").Exento += 0.01
                                            mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                            mExentosRef = 0
                                        End If
                                    End If
                                Else
                                    ' Below the budget, the holiday exempt amount is booked and
                                    ' the budget is reduced, flooring at 0. Unlike the doubles
                                    ' block, the taxed index 2 is not sent to PGR1 here.
                                    If mACUMULADORESExDES <> 0 Then
                                        mCONCEPTOS.Item("EX17").Total += mACUMULADORESExDES
                                        mCONCEPTOS.Item("17").Exento += mACUMULADORESExDES
                                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                        mExentosRef = mExentosRef - mACUMULADORESExDES
                                        mExentosRef = IIf(mExentosRef <= 0, 0, mExentosRef)
                                    Else
                                        'Cambio..
                                        If mCONCEPTOS.Item("17").Total <> 0 And mACUMULADORESExDES > 0 Then
                                            mCONCEPTOS.Item("EX17").Total += 0.01
                                            mCONCEPTOS.Item("17").Exento += 0.01
                                            mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                            mExentosRef = 0
                                        End If
                                    End If
                                End If
                                'FIN DIAS FESTIVOS TRABAJADOS

                                '**************************************************************************************************************************************
                                'DESCANSOS TRABAJADOS
                                '**************************************************************************************************************************************
                                AcumDES = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Hrs.DescansoActuales, 0, AcumHEDiasDescan, AcumExtrasPar)
                                ' Rest days follow the doubles pattern. At or over the remaining
                                ' budget, only the budget is booked and PGR1 is untouched; below
                                ' it, the exempt part is booked, index 2 goes to PGR1 and the
                                ' budget shrinks.
                                mCONCEPTOS.Item("18").Cap1 += Hrs.DescansoActuales
                                mCONCEPTOS.Item("18").Total += AcumDES(0)
                                AcumExtrasPar += AcumDES(3)
                                mACUMULADORESExDES = AcumDES(1)

                                If mACUMULADORESExDES >= mExentosRef Then
                                    mCONCEPTOS.Item("EX18").Total += mExentosRef
                                    mCONCEPTOS.Item("18").Exento += mExentosRef
                                    mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                                    mExentosRef = 0
                                Else
                                    mCONCEPTOS.Item("EX18").Total += AcumDES(1)
                                    mCONCEPTOS.Item("PGR1").Total += AcumDES(2)
                                    mCONCEPTOS.Item("18").Exento += AcumDES(1)
                                    mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                                    mExentosRef = mExentosRef - AcumDES(1)
                                    mExentosRef = IIf(mExentosRef <= 0, 0, mExentosRef)
                                End If
                                'Fin DESCANSOS TRABAJADOS

                                '**************************************************************************************************************************************
                                'HORAS EXTRAS FIJAS
                                '**************************************************************************************************************************************
                                AcumHE_FIJAS = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Hrs.HorasExtra_fijas, 0, _
                                                                        AcumHEDiasDescan, AcumExtrasPar)

                                ' Fixed extra hours neither check nor consume the weekly budget:
                                ' the helper's exempt index 1 goes straight to EX10 and 10C, and
                                ' the taxed index 2 to PGR1. Their running sum still feeds
                                ' AcumExtrasPar.
                                mCONCEPTOS.Item("10C").Cap1 += Hrs.HorasExtra_fijas
                                mCONCEPTOS.Item("10C").Total += AcumHE_FIJAS(0)

                                mCONCEPTOS.Item("EX10").Total += AcumHE_FIJAS(1)
                                mCONCEPTOS.Item("PGR1").Total += AcumHE_FIJAS(2)
                                mCONCEPTOS.Item("10C").Exento += AcumHE_FIJAS(1)
                                mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - mCONCEPTOS.Item("10C").Exento
                                AcumExtrasPar += AcumHE_FIJAS(3)
                                '**************************************************************************************************************************************
                                'FIN HORAS EXTRAS FIJAS
                                '**************************************************************************************************************************************
                                mNumerosSemanas = Hrs.Semana
                            End If
                        Next
                        ' After all weeks, the exempt collectors for doubles (fixed hours
                        ' included), holidays and rest days are added into EXEN. EX17 and EX18
                        ' were not zeroed at the start, so any value they held before the call is
                        ' added too.
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX10").Total
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX17").Total
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX18").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' The error is shown and swallowed; the function returns nothing, and the caller gets
            ' no sign of failure beyond the message.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    'SUB_HORAS_EXTRAS_DOBLES()
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal Horas As Double, _
                                      ByVal MontoAnterior As Double, _
                                      ByVal nExentos As Integer, ByVal AcumEx As Double _
                                      ) As Double()

        ' Prices double overtime hours at SueldoDiario / 8 × 2 × Horas and splits them into exempt
        ' and taxed parts. At or below the reference value the amount is all exempt; otherwise
        ' half of it is exempt, up to TopePesos. The running sum AcumEx is then applied so that it
        ' plus this exempt part never passes TopePesos. MontoAnterior and nExentos are not read.
        Dim SalarioMinimoGeneral As Double
        Dim VecesSalMin, TopePesos As Double

        ' Five slots, 0 to 4: total, exempt, taxed, running exempt sum, with slot 4 left at 0.
        ' With Horas of 0 or less the array is returned all zeros.
        Dim mArray(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        SalarioMinimoGeneral = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        'Los gobiernos Lorvavex son exentos de 5 veces el salario minimo, en algunos casos son 10.
                        VecesSalMin = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        'Calculamos el tope de pesos antes del tope de las horas extras dobles.
                        TopePesos = SalarioMinimoGeneral * VecesSalMin
                        ' Example: a SueldoDiario of 400 and 9 hours give 400 / 8 × 2 × 9 = 900.
                        mArray(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        ' At or below the reference value the whole amount is exempt and index 2
                        ' stays 0.
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimoGeneral Then
                            mArray(1) = mArray(0)   'Exento.
                            mArray(3) = mArray(0)   'Exento.
                        Else
                            ' Example: reference 200 and multiplier 5 give a TopePesos of 1000.
                            ' For 900, the half of 450 is within it, so 450 is exempt and 450
                            ' taxed; for 2400, the half of 1200 exceeds it, so 1000 is exempt and
                            ' 1400 taxed.
                            If mArray(0) / 2 <= TopePesos Then
                                mArray(1) = mArray(0) / 2   'Exento.
                                mArray(2) = mArray(0) / 2   'Gravado.
                                mArray(3) = mArray(0) / 2   'Exento.
                            Else
                                mArray(1) = TopePesos       'Exento.
                                mArray(2) = mArray(0) - TopePesos 'Gravado
                                mArray(3) = TopePesos        'Exento.
                            End If
                        End If
                        ' Example: AcumEx 600 plus 450 is 1050, over 1000, so the exempt part
                        ' drops to 1000 − 600 = 400 and index 3 becomes the cap of 1000. Index 2
                        ' is not raised by the amount removed from the exempt part.
                        If AcumEx + mArray(3) > TopePesos Then
                            mArray(1) = TopePesos - AcumEx
                            If mArray(1) < 0 Then mArray(1) = 0
                            mArray(3) = TopePesos
                        Else
                            mArray(3) = AcumEx + mArray(3)
                        End If
                    End If
                    Return mArray
                End With
            End With
        Catch ex As Exception
            ' On error the message is shown and Nothing is returned, so the caller's indexing
            ' fails and is caught by its own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            Exit Function

        End Try
    End Function

    'SUB_HORAS_EXTRAS_TRIPLES()
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        ' Four slots. Only index 0, the amount SueldoDiario / 8 × 3 × Horas, and index 2, the same
        ' amount as taxed, are set, leaving the exempt index 1 at 0. Example: a SueldoDiario of
        ' 400 and 3 hours give 450.
        Dim mArray(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    mArray(0) = .SueldoDiario / 8 * 3 * Horas
                    mArray(2) = mArray(0)
                    mArray(2) = mArray(0)
                End If
            End With
            Return mArray
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    'SUB_FESTIVO()
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal Dias As Double, _
                                  ByVal MontoAnterior As Double, _
                                  ByVal nExentos As Double, _
                                  ByVal AcumEx As Double _
                                  ) As Double()
        ' Prices worked holidays at SueldoDiario × 2 per day and splits exempt from taxed like the
        ' double-hours helper. Its cap, however, is 5 times the reference value for each started
        ' day, whatever the Categoria. The nExentos argument is overwritten and MontoAnterior is
        ' not read.
        Dim SalarioMinimoGeneral As Double
        Dim TopePesos As Double

        Dim mArray(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        SalarioMinimoGeneral = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)   'LORVAVEX 8 HORAS
                        'Si los días son enteros, se quedan así; si hay decimales, solo tomamos los días y sumamos un día más para saber la cantidad de días a considerar para la fórmula.
                        nExentos = IIf((Dias - CDbl(Fix(CDec(Dias)))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                        ' Days are rounded up to whole days: 2.5 becomes 3 and 2 stays 2. With a
                        ' reference of 200, 3 days give a cap of 200 × 5 × 3 = 3000.
                        TopePesos = SalarioMinimoGeneral * 5 * nExentos
                        ' Example: a SueldoDiario of 400 and 1.5 days give 1200. The half of 600
                        ' is within a 2000 cap for 2 days, so 600 is exempt and 600 taxed.
                        mArray(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimoGeneral Then
                            mArray(1) = mArray(0)
                            mArray(3) = mArray(0)
                        Else
                            If mArray(0) / 2 <= TopePesos Then
                                mArray(1) = mArray(0) / 2
                                mArray(2) = mArray(0) / 2
                                mArray(3) = mArray(0) / 2
                            Else
                                mArray(1) = TopePesos
                                mArray(2) = mArray(0) - TopePesos
                                mArray(3) = TopePesos
                            End If
                        End If

                        ' The running sum AcumEx, which already includes the week's double hours,
                        ' limits this call's exempt part to what is left under the cap.
                        If AcumEx + mArray(3) > TopePesos Then
                            mArray(1) = TopePesos - AcumEx
                            If mArray(1) < 0 Then mArray(1) = 0
                            mArray(3) = TopePesos
                        Else
                            mArray(3) = AcumEx + mArray(3)
                        End If
                    End If
                    Return mArray
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    'SUB_DESCANSOS()
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal Dias As Double, _
                                  ByVal MontoAnterior As Double, _
                                  ByVal nExentos As Double, _
                                  ByVal AcumEx As Double _
                                  ) As Double()

        ' Prices worked rest days exactly as SUB_FESTIVO_ does, except that the cap uses the
        ' nExentos argument as given rather than the days rounded up.
        Dim SalarioMinimoGeneral As Double
        Dim TopePesos As Double

        Dim mArray(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        SalarioMinimoGeneral = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)   'Lorvavex 8 HORAS

                        ' The caller passes its raw record count here, so 4 records and a
                        ' reference of 200 give a cap of 200 × 5 × 4 = 4000; a count of 0 makes
                        ' the cap 0.
                        TopePesos = SalarioMinimoGeneral * 5 * nExentos
                        ' Example: a SueldoDiario of 400 and 1 day give 800. Over the reference
                        ' value, half of it, 400, is exempt if it fits within the cap.
                        mArray(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimoGeneral Then
                            mArray(1) = mArray(0)
                            mArray(3) = mArray(0)
                        Else
                            If mArray(0) / 2 <= TopePesos Then
                                mArray(1) = mArray(0) / 2
                                mArray(2) = mArray(0) / 2
                                mArray(3) = mArray(0) / 2
                            Else
                                mArray(1) = TopePesos
                                mArray(2) = mArray(0) - TopePesos
                                mArray(3) = TopePesos
                            End If
                        End If
                        ' Same running-sum limit as the other helpers: index 3 ends at either
                        ' AcumEx plus this exempt part or at the cap.
                        If AcumEx + mArray(3) > TopePesos Then
                            mArray(1) = TopePesos - AcumEx
                            If mArray(1) < 0 Then mArray(1) = 0
                            mArray(3) = TopePesos
                        Else
                            mArray(3) = AcumEx + mArray(3)
                        End If
                    End If
                    Return mArray
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    'SUB_HORAS_EXTRAS_FIJAS()
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal Horas As Double, _
                                      ByVal MontoAnterior As Double, _
                                      ByVal nExentos As Integer, ByVal AcumEx As Double _
                                      ) As Double()

        ' Prices fixed extra hours at SueldoDiario / 7 × 2 per hour, with a flat cap of 5 times
        ' the reference value regardless of Categoria. The split and running-sum logic match the
        ' other helpers; MontoAnterior and nExentos are not read.
        Dim SalarioMinimoGeneral As Double
        Dim TopePesos As Double

        Dim mArray(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then
                        SalarioMinimoGeneral = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        TopePesos = SalarioMinimoGeneral * 5
                        ' Example: a SueldoDiario of 350 and 4 hours give 350 / 7 × 2 × 4 = 400.
                        ' The divisor here is 7, not the 8 used by the double-hours helper.
                        mArray(0) = mTRABAJADOR.SueldoDiario / 7 * 2 * Horas
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimoGeneral Then
                            mArray(1) = mArray(0)   'Exento
                            mArray(3) = mArray(0)   'Exento
                        Else
                            If mArray(0) / 2 <= TopePesos Then
                                mArray(1) = mArray(0) / 2   'Exento
                                mArray(2) = mArray(0) / 2   'Gravado
                                mArray(3) = mArray(0) / 2   'Exento
                            Else
                                mArray(1) = TopePesos       'Exento
                                mArray(2) = mArray(0) - TopePesos 'Gravado
                                mArray(3) = TopePesos        'Exento
                            End If
                        End If

                        ' AcumEx already carries the week's doubles, holidays and rest days, so
                        ' fixed hours often reach the cap. With AcumEx 900, a half of 200 and a
                        ' cap of 1000, only 100 stays exempt.
                        If AcumEx + mArray(3) > TopePesos Then
                            mArray(1) = TopePesos - AcumEx

                            If mArray(1) < 0 Then mArray(1) = 0

                            mArray(3) = TopePesos
                        Else
                            mArray(3) = AcumEx + mArray(3)
                        End If
                    End If
                    Return mArray
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
            Exit Function

        End Try
    End Function

    'p_10C_HORAS_EXTRAS_FIJAS
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Recomputes concept 10C from its captured hours in Cap1 alone, independent of the weekly
        ' records; mCONCEPTOSHrs is not read. It must run after 10, 17 and 18 have their Exento
        ' set, because their sum decides whether 10C keeps any exemption. Nothing happens unless
        ' 10C is marked Capturado.
        Try
            With mPERIODO
                With mCONCEPTOS
                    '*****************************************************************************************************************************************************
                    'Comenzamos con las HORAS EXTRAS FIJAS
                    '*****************************************************************************************************************************************************
                    If .Item("10C").Capturado Then

                        'Calculamos el total... Sueldo diario /7 * 2 * horas.
                        .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                        ' Exento and Gravado start at 0, so a zero total leaves both at 0.
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0

                        'Creamos las variables de control necesarias.
                        Dim GReal As Double
                        Dim Gobierno_5 As Double

                        'Obtenemos el registro del salario mínimo.
                        GReal = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' Example: a reference value of 200 gives a cap of 1000.
                        Gobierno_5 = GReal * 5

                        'Validamos si tiene total para poder realizar esta operación.
                        If .Item("10C").Total Then

                            'Si el trabajador gana el salario mínimo o menos no verificamos la cantidad de exentos.
                            If mTRABAJADOR.SueldoDiario <= GReal Then
                                ' At or below the reference value the whole total is exempt.
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                'De ganar más del salario mínimo, verificamos...
                                If (.Item("10C").Total / 2) <= Gobierno_5 Then
                                    ' Example: a total of 800 gives 400 exempt and 400 taxed
                                    ' against a 1000 cap; a total of 3000 gives 1000 exempt and
                                    ' 2000 taxed.
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = Gobierno_5
                                    .Item("10C").Gravado = .Item("10C").Total - Gobierno_5
                                End If

                                'Verificamos que el monto exento no sea mayor al máximo de IMSS.
                                Dim Acum As Double
                                ' When the exemptions already booked on 10, 17 and 18 exceed the
                                ' cap, 10C loses its exemption entirely and all of it becomes
                                ' taxed, with no partial remainder.
                                Acum = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                If Acum > Gobierno_5 Then
                                    .Item("10C").Exento = 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                End If
                            End If

                            ' The exempt part is added to the EX10 and EXEN collectors, so calling
                            ' this method twice adds it twice.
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

    'p_15_TURNOS_DOBLES
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Prices double shifts at SueldoDiario × 2 for each shift captured in Cap1, adds Cap2,
        ' books everything as taxed and adds the total to PGR1.
        Try
            With mCONCEPTOS

                'p_15_TURNOS_DOBLES
                'CAP1 : TurnosDobles(5)
                'CAP2 : TurnosDoblesFaltasRet()
                'Colector : PGRAVAR(1)
                If .Item("15").Capturado Then
                    'Calculamos el dia de turno doble de acuerdo al sueldo diario del trabajador.
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' When 15 is not marked Capturado, the same formula is still applied to
                    ' whatever Cap1 holds, so both branches yield Cap1 × SueldoDiario × 2.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                'Mandamos a restar los dias faltantes por retardo.
                .Item("15").Total += .Item("15").Cap2
                ' Cap2 was added as is, so a reduction only shows when Cap2 is negative. Example:
                ' 2 shifts at a SueldoDiario of 300 plus a Cap2 of −100 give 1100, which PGR1
                ' accumulates on every run.
                .Item("PGR1").Total += .Item("15").Total

                'Todo a gravable.
                .Item("15").Exento = 0
                'Aunque no sea necesario, el Gravable es igual al total menos el exento.
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    Public Function p_16_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The bonus total comes from Cap2 only when 16 is Capturado; otherwise Total keeps its
        ' existing value. Either way it is all taxed, and unlike the other methods nothing is
        ' added to PGR1.
        Try
            With mCONCEPTOS

                'Este calculo es Gravable en su totlaidad...
                'Tal y como se hace actualmente.
                If .Item("16").Capturado Then

                    .Item("16").Total = .Item("16").Cap2
                End If

                'Todo a gravable.
                .Item("16").Exento = 0
                'Aunque no sea necesario, el Gravable es igual al total menos el exento.
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_BONO_ : " & ex.Message)
        End Try
    End Function

    'p_17_FESTIVOTRABAJADO
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Recomputes concept 17 directly from Cap1 days and Cap2, replacing Total, Exento and EX17
        ' rather than adding to them, while PGR1 accumulates the total.
        Try
            'Accedemos a las variables del periodo.
            With mPERIODO
                Dim Lorvavex8Horas As Double
                'Obtenemos el registro del salario mínimo.
                Lorvavex8Horas = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                'Comenzamos con la operacion.
                With mCONCEPTOS
                    'Sueldo diario * 2 * DiasFestivos + FaltasMonto.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total

                    'INICIO EXENTOS -1-
                    .Item("17").Exento = 0
                    ' Fewer than 2 days cap the exemption at 5 times the reference value, and 2 or
                    ' more at 10 times; the exemption is half the total, up to that cap. Example:
                    ' with reference 200 and a SueldoDiario of 400, 1 day gives a total of 800 and
                    ' 400 exempt, while 3 days give 2400, whose half of 1200 fits within 2000.
                    If .Item("17").Cap1 < 2 Then
                        If (.Item("17").Total / 2) > (Lorvavex8Horas * 5) Then
                            .Item("17").Exento = Lorvavex8Horas * 5
                        Else
                            .Item("17").Exento = (.Item("17").Total / 2)
                        End If
                    Else
                        If (.Item("17").Total / 2) > (Lorvavex8Horas * 10) Then
                            .Item("17").Exento = Lorvavex8Horas * 10
                        Else
                            .Item("17").Exento = (.Item("17").Total / 2)
                        End If
                    End If

                    ' EX17 is assigned, not added to, so it discards anything p_10_HORAS_EXTRAS_
                    ' booked there; EXEN is not updated here.
                    .Item("EX17").Total = .Item("17").Exento
                    'FIN EXENTOS -1-.

                    'Obtenemos la cantidad gravadora para poder manejarla.
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    'p_18_DESCANSOTRABAJADO
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same formula and caps as p_17_FESTIVOTRABAJADO_, applied to concept 18 and EX18, with
        ' Total, Exento and EX18 replaced while PGR1 accumulates.
        Try
            'Accedemos a las variables del periodo.
            With mPERIODO
                Dim Lorvavex8Horas As Double


                'Obtenemos el registro del salario mínimo.
                Lorvavex8Horas = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                'Comenzamos con la operacion.
                With mCONCEPTOS
                    'Sueldo diario * 2 * DiasDescanso + FaltasMonto.
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total

                    'INICIO EXENTOS -1-
                    .Item("18").Exento = 0
                    ' Example: with reference 200, 2 days at a SueldoDiario of 500 give 2000. The
                    ' half of 1000 is under the 10 × cap of 2000, so 1000 is exempt and 1000
                    ' taxed.
                    If .Item("18").Cap1 < 2 Then
                        If (.Item("18").Total / 2) > (Lorvavex8Horas * 5) Then
                            .Item("18").Exento = Lorvavex8Horas * 5
                        Else
                            .Item("18").Exento = (.Item("18").Total / 2)
                        End If
                    Else
                        If (.Item("18").Total / 2) > (Lorvavex8Horas * 10) Then
                            .Item("18").Exento = Lorvavex8Horas * 10
                        Else
                            .Item("18").Exento = (.Item("18").Total / 2)
                        End If
                    End If

                    ' EX18 is replaced rather than added to, and EXEN is left unchanged.
                    .Item("EX18").Total = .Item("18").Exento
                    'FIN EXENTOS -1-.

                    'Obtenemos la cantidad gravadora para poder manejarla.
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
End Namespace
