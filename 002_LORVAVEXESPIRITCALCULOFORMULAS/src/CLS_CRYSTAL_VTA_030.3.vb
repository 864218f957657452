' Computes a worker's perception concepts for payroll by reading and rewriting entries of the
' shared concept collection, keyed by codes such as "10C", "13" and "19". Each public method sets
' a concept's Total from captured values (Cap1, Cap2, Cap3), from the worker's SueldoDiario, or
' from both. It then splits the Total into Exento and Gravado and adds results into accumulator
' concepts such as PGR1, EX10, EXEN, EX17, EX18 and EX19. Exempt caps are multiples of either
' gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf, chosen per concept. Call order matters: p_10C
' reads the Exento of "10", "17" and "18", and p_13 reads day-count concepts, so it only sees
' values already written. Exceptions are caught inside each method and shown in a message box
' rather than passed to the caller.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO


#Region "SUBRUTINAS"
    ''' <summary>
    ''' Computes double pay for Dias worked and returns a 5-slot array: (0) total, (1) exempt for
    ''' this call, (2) taxable, (3) running exempt including AcumEx. Slot 4 is never written and
    ''' stays 0. The cap is 5 × the chosen minimum × nExentos. For example, SueldoDiario 300,
    ''' minimum 200, nExentos 1, Dias 2 and AcumEx 0 give a total of 1200 and a cap of 1000; half is
    ''' 600 ≤ 1000, so 600 is exempt, 600 taxable, and the running total is 600. When Dias ≤ 0 the
    ''' array is returned all zeros.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal Dias As Double _
        , ByVal MontoAnterior As Double _
        , ByVal nExentos As Double _
        , ByVal AcumEx As Double _
        , ByVal ExentoUMA As Boolean) As Double()
        ' Upper bound 4 gives five elements, all starting at 0, so untouched slots read as 0.
        Dim gREGRESO(4) As Double
        Try
            Dim mTRAB = mTRABAJADOR
            Dim mPERIOD = mPERIODO
            If Dias > 0 Then
                Dim gSalarioMinimo As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim tExento As Double = gSalarioMinimo * 5 * nExentos
                gREGRESO(0) = (mTRAB.SueldoDiario * 2) * Dias
                ' At or below the minimum the whole amount is exempt, and slot 2 stays 0.
                If mTRAB.SueldoDiario <= gSalarioMinimo Then
                    gREGRESO(1) = gREGRESO(0)
                    gREGRESO(3) = gREGRESO(0)
                Else
                    ' Above the minimum, half the pay is exempt up to the cap, and the rest is
                    ' taxable.
                    If (gREGRESO(0) / 2) <= tExento Then
                        gREGRESO(1) = gREGRESO(0) / 2
                        gREGRESO(2) = gREGRESO(0) / 2
                        gREGRESO(3) = gREGRESO(0) / 2
                    Else
                        gREGRESO(1) = tExento
                        gREGRESO(2) = gREGRESO(0) - tExento
                        gREGRESO(3) = tExento
                    End If
                End If
                ' Caps the running exempt across calls at tExento, using AcumEx carried in by the
                ' caller. With AcumEx 500 in the example above, 500 + 600 > 1000, so slot 1
                ' becomes 500 and slot 3 becomes 1000. Only slots 1 and 3 are adjusted here; slot
                ' 2 keeps its earlier value.
                If (AcumEx + gREGRESO(3)) > tExento Then
                    gREGRESO(1) = tExento - AcumEx
                    ' Clamps to zero when AcumEx already exceeds the cap.
                    If gREGRESO(1) < 0 Then gREGRESO(1) = 0
                    gREGRESO(3) = tExento
                Else
                    gREGRESO(3) = AcumEx + gREGRESO(3)
                End If
            End If
            Return gREGRESO
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split and accumulation as SUB_DESCANSO_, except that the incoming nExentos is ignored
    ''' and replaced by Dias rounded up. Each started day therefore adds another 5 × minimum to the
    ''' cap.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal Dias As Double _
        , ByVal MontoAnterior As Double _
        , ByVal nExentos As Double _
        , ByVal AcumEx As Double _
        , ByVal ExentoUMA As Boolean) As Double()
        Dim gREGRESO(4) As Double
        Try
            Dim mTRAB = mTRABAJADOR
            Dim mPERIOD = mPERIODO
            If Dias > 0 Then
                Dim gSalarioMinimo As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up to a whole count: 2.5 gives 3, and 2 stays 2.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                Dim tExento As Double = gSalarioMinimo * 5 * nExentos
                gREGRESO(0) = (mTRAB.SueldoDiario * 2) * Dias
                If mTRAB.SueldoDiario <= gSalarioMinimo Then
                    gREGRESO(1) = gREGRESO(0)
                    gREGRESO(3) = gREGRESO(0)
                Else
                    If (gREGRESO(0) / 2) <= tExento Then
                        gREGRESO(1) = gREGRESO(0) / 2
                        gREGRESO(2) = gREGRESO(0) / 2
                        gREGRESO(3) = gREGRESO(0) / 2
                    Else
                        gREGRESO(1) = tExento
                        gREGRESO(2) = gREGRESO(0) - tExento
                        gREGRESO(3) = tExento
                    End If
                End If
                If (AcumEx + gREGRESO(3)) > tExento Then
                    gREGRESO(1) = tExento - AcumEx
                    If gREGRESO(1) < 0 Then gREGRESO(1) = 0
                    gREGRESO(3) = tExento
                Else
                    gREGRESO(3) = AcumEx + gREGRESO(3)
                End If
            End If
            Return gREGRESO
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Uses Cap1 as Total only when the concept is flagged Capturado; otherwise the existing Total
    ''' is kept. The whole amount is taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc _
           , ByVal mPERIODO As CLS_PERIODO _
           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim MCON = mCONCEPTOS
            If MCON.Item("10A").Capturado Then MCON.Item("10A").Total = MCON.Item("10A").Cap1
            ' Adds to PGR1 with +=, so calling this twice in one run counts the amount twice. The
            ' same holds for every method below that adds into PGR1.
            MCON.Item("PGR1").Total += MCON.Item("10A").Total
            MCON.Item("10A").Exento = 0
            MCON.Item("10A").Gravado = MCON.Item("10A").Total - MCON.Item("10A").Exento

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices Cap1 units at SueldoDiario / 7, doubled. The exempt share is limited to one cap of 5
    ''' × minimum and is added into EX10 and EXEN. This method does not add into PGR1.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                         , ByVal mPERIODO As CLS_PERIODO _
                                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                         , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mPERIOD = mPERIODO
            Dim MCON = mCONCEPTOS
            Dim mTRAB = mTRABAJADOR
            If MCON.Item("10C").Capturado Then
                ' Example: Cap1 3 and SueldoDiario 350 give 3 × 50 × 2 = 300.
                MCON.Item("10C").Total = MCON.Item("10C").Cap1 * (mTRAB.SueldoDiario / 7) * 2
                ' Reset first, so a zero Total leaves both at 0 and skips the accumulators.
                MCON.Item("10C").Exento = 0
                MCON.Item("10C").Gravado = 0
                ' AplicaUma is compared as the string "SI"; any other value selects the minimum
                ' wage.
                Dim gSalarioMinimo As Double = IIf(MCON.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim tExento As Double = gSalarioMinimo * 5
                If MCON.Item("10C").Total <> 0 Then
                    If mTRAB.SueldoDiario <= gSalarioMinimo Then
                        MCON.Item("10C").Exento = MCON.Item("10C").Total
                        MCON.Item("10C").Gravado = 0
                    Else
                        If MCON.Item("10C").Total / 2 <= tExento Then
                            MCON.Item("10C").Exento = MCON.Item("10C").Total / 2
                            MCON.Item("10C").Gravado = MCON.Item("10C").Total / 2
                        Else
                            MCON.Item("10C").Exento = tExento
                            MCON.Item("10C").Gravado = MCON.Item("10C").Total - tExento
                        End If
                        ' This check runs only on the above-minimum path. The exempt values of
                        ' "10", "17" and "18" must already be set for the sum to reflect them.
                        Dim gSumaExentos As Double
                        gSumaExentos = MCON.Item("10").Exento + MCON.Item("17").Exento + MCON.Item("18").Exento
                        ' Once the other concepts have used more than the single cap, none of 10C
                        ' is exempt and the full Total becomes taxable.
                        If gSumaExentos > tExento Then
                            MCON.Item("10C").Exento = 0
                            MCON.Item("10C").Gravado = MCON.Item("10C").Total
                        End If
                    End If

                    ' Adds only the exempt part, into both EX10 and the general EXEN accumulator.
                    MCON.Item("EX10").Total += MCON.Item("10C").Exento
                    MCON.Item("EXEN").Total += MCON.Item("10C").Exento

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same capture pattern as p_10A: Cap1 replaces Total when the concept is captured,
    ''' the Total is added into PGR1, and the amount is fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal mPERIODO As CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB = mTRABAJADOR
            Dim MCON = mCONCEPTOS
            If MCON.Item("12").Capturado Then MCON.Item("12").Total = MCON.Item("12").Cap1
            MCON.Item("PGR1").Total += MCON.Item("12").Total
            MCON.Item("12").Exento = 0
            MCON.Item("12").Gravado = MCON.Item("12").Total - MCON.Item("12").Exento
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to companies 001 through 005; for any other company, Total is reset to 0 and
    ''' Exento and Gravado are left as they were. A nonzero captured Cap1 is used directly. Cap1 = 0
    ''' with Cap3 = 1, or no capture at all, triggers the calculation. Any other captured case
    ''' yields 0.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                      , ByVal mPERIODO As CLS_PERIODO _
                                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim gDiasBimDur As Double
        Dim gExento As Double
        Dim gDiasFaltas As Double = 0
        Dim gDiasPrimaD As Double = 0
        Dim gPorcentajeIntegracion As Double
        Dim mDEPTO As String
        Dim mPUESTO As String
        Dim gCapturado As Boolean = False
        Try
            Dim mPERIOD = mPERIODO
            Dim mTRAB = mTRABAJADOR
            Dim MCON = mCONCEPTOS
            Dim gSalarioMinimo As Double = IIf(MCON.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim gDiasPeriodo As Integer = mPERIOD.Dias
            Dim gNorma As Double = 0

            ' Clears Total before any branch, so every early exit below leaves Total at 0.
            MCON.Item("13").Total = gNorma
            If mTRAB.ClaveCompania.Trim = "001" Or mTRAB.ClaveCompania.Trim = "002" Or mTRAB.ClaveCompania.Trim = "003" Or mTRAB.ClaveCompania.Trim = "004" Or mTRAB.ClaveCompania.Trim = "005" Then
                If mCONCEPTOS.Item("13").Capturado Then
                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                        gNorma = mCONCEPTOS.Item("13").Total
                    Else
                        If mCONCEPTOS.Item("13").Cap3 = 1 Then
                            gCapturado = True
                        Else
                            gNorma = 0
                            mCONCEPTOS.Item("13").Total = gNorma
                        End If
                    End If
                Else
                    gCapturado = True
                End If

                If gCapturado Then
                    ' Doubles single quotes so the worker key is a valid string literal in the
                    ' DataTable.Select filter.
                    Dim gEnt() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRAB.Clave.Trim.Replace("'", "''") & "'")
                    Dim gINT As Boolean = False
                    ' Only the first matching row is read, and a DBNull flag counts as False. With
                    ' no row, the worker is not eligible.
                    If gEnt.Length > 0 Then gINT = IIf(IsDBNull(gEnt(0).Item("COMP_EJECUTIVA")) = False, gEnt(0).Item("COMP_EJECUTIVA"), False)
                    If gINT Then
                        ' Spaces are stripped from the list, and both list and key are wrapped in
                        ' commas so only a whole code matches. A match exits with Total 0 and
                        ' Exento and Gravado untouched. The next line applies the same rule to the
                        ' position.
                        If mTRAB.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRAB.ClaveDepartamento.Trim & ",") Then Exit Function
                        If mTRAB.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRAB.ClavePuesto.Trim & ",") Then Exit Function
                        gDiasBimDur = MCON.Item("DVIG").Total + MCON.Item("DVAC").Total + MCON.Item("SEPD").Total
                        gDiasPrimaD = MCON.Item("DVAC").Total + MCON.Item("DIASC").Total + MCON.Item("DPEND").Total
                        gDiasFaltas = MCON.Item("DAUS").Total
                        ' Days = DVIG + DVAC + DIASC + DPEND − DAUS + DIASO, floored at 0 on the
                        ' lines that follow.
                        gDiasBimDur = MCON.Item("DVIG").Total + gDiasPrimaD - gDiasFaltas
                        gDiasBimDur += MCON.Item("DIASO").Total
                        If gDiasBimDur <= 0 Then gDiasBimDur = 0
                        gPorcentajeIntegracion = 0.13
                        ' The cap reduces to minimum × 1.3 per day. Example: minimum 200 and 30
                        ' days give a cap of 7800. SueldoDiario 500 gives 500 × 0.13 × 30 = 1950,
                        ' which is kept; SueldoDiario 2500 gives 9750, which is capped to 7800.
                        gExento = gSalarioMinimo * 10 * 30 * (0.13) / 30 * gDiasBimDur
                        gNorma = mTRAB.SueldoDiario * 0.13 * gDiasBimDur
                        If gNorma > gExento Then gNorma = gExento
                        ' Stores the computed amount in Cap2 as well as Total.
                        MCON.Item("13").Cap2 = gNorma
                        MCON.Item("13").Total = gNorma
                    End If
                End If
                ' The whole amount is taxable and is not added into PGR1.
                MCON.Item("13").Exento = 0
                MCON.Item("13").Gravado = gNorma
            End If

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same capture pattern as p_10A for concept "13A".
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                      , ByVal mPERIODO As CLS_PERIODO _
                                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB = mTRABAJADOR
            Dim MCON = mCONCEPTOS
            If MCON.Item("13A").Capturado Then MCON.Item("13A").Total = MCON.Item("13A").Cap1
            MCON.Item("PGR1").Total += MCON.Item("13A").Total
            MCON.Item("13A").Exento = 0
            MCON.Item("13A").Gravado = MCON.Item("13A").Total - MCON.Item("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other capture methods, this uses the Capturado flag only indirectly: any nonzero
    ''' Cap1 replaces Total, whether or not the concept is flagged as captured.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                   , ByVal mPERIODO As CLS_PERIODO _
                                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB = mTRABAJADOR
            Dim MCON = mCONCEPTOS
            If MCON.Item("14").Cap1 <> 0 Then MCON.Item("14").Total = MCON.Item("14").Cap1
            MCON.Item("PGR1").Total += MCON.Item("14").Total
            MCON.Item("14").Exento = 0
            MCON.Item("14").Gravado = MCON.Item("14").Total - MCON.Item("14").Exento

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a day count paid at double SueldoDiario; when the concept is captured with Cap1 = 0,
    ''' Total is 0. Cap2 is then added as an extra amount, so Cap2 alone can still produce a Total.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim MCON = mCONCEPTOS
            If MCON.Item("15").Capturado Then
                If MCON.Item("15").Cap1 <> 0 Then 'dias
                    MCON.Item("15").Total = MCON.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    MCON.Item("15").Total = 0
                End If
            Else    'dias
                ' Uncaptured path: with Cap1 = 0 this also yields 0 before Cap2 is added.
                MCON.Item("15").Total = MCON.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)  'dias
            End If
            MCON.Item("15").Total += MCON.Item("15").Cap2
            MCON.Item("PGR1").Total += MCON.Item("15").Total
            MCON.Item("15").Exento = 0
            MCON.Item("15").Gravado = MCON.Item("15").Total - MCON.Item("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 days at SueldoDiario take precedence over the amount in Cap2. When the concept is not
    ''' captured, the existing Total is kept. The whole amount is exempt and is not added into PGR1
    ''' or EXEN.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB = mTRABAJADOR
            Dim MCON = mCONCEPTOS
            If MCON.Item("16").Capturado Then
                If MCON.Item("16").Cap1 <> 0 Then
                    MCON.Item("16").Total = MCON.Item("16").Cap1 * mTRAB.SueldoDiario
                Else
                    MCON.Item("16").Total = MCON.Item("16").Cap2
                End If
            End If
            MCON.Item("16").Exento = MCON.Item("16").Total
            MCON.Item("16").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 replaces Total when captured, and Cap2 is always added on top, even without capture.
    ''' The result goes into PGR1 as fully taxable.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                      , ByVal mPERIODO As CLS_PERIODO _
                                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB = mTRABAJADOR
            Dim MCON = mCONCEPTOS
            If MCON.Item("16A").Capturado Then MCON.Item("16A").Total = MCON.Item("16A").Cap1
            MCON.Item("16A").Total += MCON.Item("16A").Cap2
            MCON.Item("PGR1").Total += MCON.Item("16A").Total
            MCON.Item("16A").Exento = 0
            MCON.Item("16A").Gravado = MCON.Item("16A").Total - MCON.Item("16A").Exento

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same Cap1-plus-Cap2 pattern as p_16A for concept "16B".
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB = mTRABAJADOR
            Dim MCON = mCONCEPTOS
            If MCON.Item("16B").Capturado Then MCON.Item("16B").Total = MCON.Item("16B").Cap1
            MCON.Item("16B").Total += MCON.Item("16B").Cap2
            MCON.Item("PGR1").Total += MCON.Item("16B").Total
            MCON.Item("16B").Exento = 0
            MCON.Item("16B").Gravado = MCON.Item("16B").Total - MCON.Item("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same Cap1-plus-Cap2 pattern as p_16A for concept "17B".
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB = mTRABAJADOR
            Dim MCON = mCONCEPTOS
            If MCON.Item("17B").Capturado Then MCON.Item("17B").Total = MCON.Item("17B").Cap1
            MCON.Item("17B").Total += MCON.Item("17B").Cap2
            MCON.Item("PGR1").Total += MCON.Item("17B").Total
            MCON.Item("17B").Exento = 0
            MCON.Item("17B").Gravado = MCON.Item("17B").Total - MCON.Item("17B").Exento

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 days at double SueldoDiario plus Cap2, with no capture check. Half is exempt,
    ''' capped at 5 × minimum when Cap1 &lt; 2 and at 10 × minimum otherwise. Example: minimum 200
    ''' and SueldoDiario 300; Cap1 1 gives 600, half is 300 ≤ 1000, so 300 is exempt. Cap1 3 gives
    ''' 1800, half is 900 ≤ 2000, so 900 is exempt.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB = mTRABAJADOR
            Dim MCON = mCONCEPTOS
            Dim mPERIOD = mPERIODO
            Dim gSalarioMinimo As Double = IIf(MCON.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            MCON.Item("17").Total = (MCON.Item("17").Cap1 * mTRAB.SueldoDiario * 2) + MCON.Item("17").Cap2
            MCON.Item("PGR1").Total += MCON.Item("17").Total
            MCON.Item("17").Exento = 0
            ' Fractional days below 2, such as 1.5, also use the lower cap.
            If MCON.Item("17").Cap1 < 2 Then
                If MCON.Item("17").Total / 2 > gSalarioMinimo * 5 Then
                    MCON.Item("17").Exento = gSalarioMinimo * 5
                Else
                    MCON.Item("17").Exento = MCON.Item("17").Total / 2
                End If
            Else
                If MCON.Item("17").Total / 2 > gSalarioMinimo * 10 Then
                    MCON.Item("17").Exento = gSalarioMinimo * 10
                Else
                    MCON.Item("17").Exento = MCON.Item("17").Total / 2
                End If

            End If
            ' EX17 is assigned rather than added to, so it holds only this concept's latest exempt
            ' amount.
            MCON.Item("EX17").Total = MCON.Item("17").Exento
            MCON.Item("17").Gravado = MCON.Item("17").Total - MCON.Item("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same rules as p_17 for concept "18", writing the exempt amount into EX18 by
    ''' assignment.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB = mTRABAJADOR
            Dim MCON = mCONCEPTOS
            Dim mPERIOD = mPERIODO
            Dim gSalarioMinimo As Double = IIf(MCON.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            MCON.Item("18").Total = (MCON.Item("18").Cap1 * mTRAB.SueldoDiario * 2) + MCON.Item("18").Cap2
            MCON.Item("PGR1").Total += MCON.Item("18").Total
            MCON.Item("18").Exento = 0
            If MCON.Item("18").Cap1 < 2 Then
                If MCON.Item("18").Total / 2 > gSalarioMinimo * 5 Then
                    MCON.Item("18").Exento = gSalarioMinimo * 5
                Else
                    MCON.Item("18").Exento = MCON.Item("18").Total / 2
                End If
            Else
                If MCON.Item("18").Total / 2 > gSalarioMinimo * 10 Then
                    MCON.Item("18").Exento = gSalarioMinimo * 10
                Else
                    MCON.Item("18").Exento = MCON.Item("18").Total / 2
                End If

            End If
            MCON.Item("EX18").Total = MCON.Item("18").Exento
            MCON.Item("18").Gravado = MCON.Item("18").Total - MCON.Item("18").Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays days × SueldoDiario × gPARAMS02.PrimaDominical, with an exempt part of at most one
    ''' minimum per day. Cap2 days take precedence and skip all exclusions. Cap1 days first check
    ''' the exclusion lists and the worker's rest days. Example with a factor of 0.25: Cap1 4 and
    ''' SueldoDiario 250 give 250; the cap is 200 × 4 = 800, so all 250 is exempt.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB = mTRABAJADOR
            Dim MCON = mCONCEPTOS
            Dim mPERIOD = mPERIODO
            ' A Capturado flag with both Cap1 and Cap2 at 0 enters this block but matches neither
            ' branch, so nothing is computed.
            If MCON.Item("19").Cap1 <> 0 Or MCON.Item("19").Cap2 <> 0 Or MCON.Item("19").Capturado Then
                If MCON.Item("19").Cap2 <> 0 Then
                    MCON.Item("19").Total = MCON.Item("19").Cap2 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
                    ' Here the base is chosen by the Boolean Exento_UMA, not by the AplicaUma
                    ' string used elsewhere.
                    Dim gSalarioMinimo As Double = IIf(MCON.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If MCON.Item("19").Total > gSalarioMinimo * MCON.Item("19").Cap2 Then
                        MCON.Item("EX19").Total = gSalarioMinimo * MCON.Item("19").Cap2
                        MCON.Item("19").Exento = gSalarioMinimo * MCON.Item("19").Cap2
                        MCON.Item("19").Gravado = MCON.Item("19").Total - MCON.Item("19").Exento
                    Else
                        MCON.Item("EX19").Total = MCON.Item("19").Total
                        MCON.Item("19").Exento = MCON.Item("19").Total
                        MCON.Item("19").Gravado = MCON.Item("19").Total - MCON.Item("19").Exento
                    End If
                ElseIf MCON.Item("19").Cap1 <> 0 Then   'DIAS TRABAJADOS
                    ' InStr wraps only the worker's code in commas, so a code matches only when
                    ' the list has a comma on both sides of it. A match clears Capturado and exits
                    ' with Total, Exento, Gravado and EX19 unchanged; the next two checks work the
                    ' same way for department and position.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRAB.TipoTrabajador.Trim & ",") Then
                        MCON.Item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRAB.ClaveDepartamento.Trim & ",") Then
                        MCON.Item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRAB.ClavePuesto.Trim & ",") Then
                        MCON.Item("19").Capturado = False
                        Exit Function
                    End If
                    ' A worker whose rest day is Sunday gets no premium on this path, and
                    ' Capturado is cleared the same way.
                    If mTRAB.Descanso1.Trim = "DOMINGO" Or mTRAB.Descanso2.Trim = "DOMINGO" Then
                        MCON.Item("19").Capturado = False
                        Exit Function
                    End If
                    MCON.Item("19").Total = MCON.Item("19").Cap1 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim gSalarioMinimo As Double = IIf(MCON.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Exempt amount is the smaller of Total and minimum × Cap1 days; EX19 is
                    ' assigned the same value.
                    If MCON.Item("19").Total > gSalarioMinimo * MCON.Item("19").Cap1 Then
                        MCON.Item("EX19").Total = gSalarioMinimo * MCON.Item("19").Cap1
                        MCON.Item("19").Exento = gSalarioMinimo * MCON.Item("19").Cap1
                        MCON.Item("19").Gravado = MCON.Item("19").Total - MCON.Item("19").Exento
                    Else
                        MCON.Item("EX19").Total = MCON.Item("19").Total
                        MCON.Item("19").Exento = MCON.Item("19").Total
                        MCON.Item("19").Gravado = MCON.Item("19").Total - MCON.Item("19").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

#End Region


End Class
