' Payroll calculations for the Sunday premium (19), the vacation concepts (20, 20A, 20B, 20C), the
' vacation premium (21) and two fixed-amount concepts (22, 23), all working on one shared
' CLS_COLLECTION_CONCEPTOS. Each method reads captured inputs (Capturado, Cap1 to Cap3) or values
' that earlier methods left in the collection, then writes Total, Exento and Gravado for its
' concept. The amounts above any exempt cap are added to "PGR1", and the exempt amounts are
' mirrored into an "EX…" concept and added to "EXEN". Call order matters: 20B and the proportional
' premium read the Cap1 and Total values of 20 and 20A, and 20A reads "DVAC". Errors are caught
' per method and shown in a MessageBox, and every method returns Nothing.
Imports System.Math

Partial Public Class CLS_JALDETRO : Implements I_FORMULARIO
#Region "FUNCIONES_NOMINA"
    ''' <summary>
    ''' Cap2 takes precedence over Cap1, and the exclusion checks only zero Cap1, so a nonzero Cap2
    ''' is paid regardless of worker type, department, position or rest day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim UMA As Double

            If oConceptos.Item("19").Capturado Then
                If oConceptos.Item("19").Cap1 <> 0 Then
                    ' InStr returns a position, and any nonzero position counts as True. Wrapping
                    ' the key in commas requires the parameter list to be comma-delimited with
                    ' leading and trailing commas, so that "1" does not match inside ",12,".
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & oTRABAJADOR.TipoTrabajador.Trim & ",") Then
                        oConceptos.Item("19").Cap1 = 0
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & oTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                        oConceptos.Item("19").Cap1 = 0
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & oTRABAJADOR.ClavePuesto.Trim & ",") Then
                        oConceptos.Item("19").Cap1 = 0
                    End If
                    ' Exact, case-sensitive match after Trim. Either rest day being "DOMINGO"
                    ' cancels the Cap1 days. Or evaluates both sides.
                    If oTRABAJADOR.Descanso1.Trim = "DOMINGO" Or oTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        oConceptos.Item("19").Cap1 = 0
                    End If
                End If
                If oConceptos.Item("19").Cap2 <> 0 Then
                    ' Amount = days × SueldoDiario × PrimaDominical. Example: 2 days × 1000 × 0.25
                    ' = 500.
                    oConceptos.Item("19").Total = oConceptos.Item("19").Cap2 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    UMA = gPARAMS02.UMA_Diario
                    ' The exempt cap is UMA_Diario per captured day. With UMA_Diario 100 and 2
                    ' days the cap is 200, so the 500 above splits into 200 exempt and 300 added
                    ' to "PGR1" and Gravado; a total of 150 would be fully exempt.
                    If oConceptos.Item("19").Total > UMA * oConceptos.Item("19").Cap2 Then
                        oConceptos.Item("EX19").Total = UMA * oConceptos.Item("19").Cap2
                        oConceptos.Item("PGR1").Total += oConceptos.Item("19").Total - (UMA * oConceptos.Item("19").Cap2)
                        oConceptos.Item("19").Exento = UMA * oConceptos.Item("19").Cap2
                        oConceptos.Item("19").Gravado = oConceptos.Item("19").Total - oConceptos.Item("19").Exento
                    Else
                        oConceptos.Item("EX19").Total = oConceptos.Item("19").Total
                        oConceptos.Item("19").Exento = oConceptos.Item("19").Total
                        oConceptos.Item("19").Gravado = oConceptos.Item("19").Total - oConceptos.Item("19").Exento
                    End If
                Else
                    ' Cap1 path: same arithmetic as the Cap2 path, with Cap1 as the day count; it
                    ' runs only when the exclusions above left Cap1 nonzero.
                    If oConceptos.Item("19").Cap1 <> 0 Then
                        oConceptos.Item("19").Total = oConceptos.Item("19").Cap1 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        UMA = gPARAMS02.UMA_Diario
                        If oConceptos.Item("19").Total > UMA * oConceptos.Item("19").Cap1 Then
                            oConceptos.Item("EX19").Total = UMA * oConceptos.Item("19").Cap1
                            oConceptos.Item("PGR1").Total += oConceptos.Item("19").Total - (UMA * oConceptos.Item("19").Cap1)
                            oConceptos.Item("19").Exento = UMA * oConceptos.Item("19").Cap1
                            oConceptos.Item("19").Gravado = oConceptos.Item("19").Total - oConceptos.Item("19").Exento
                        Else
                            oConceptos.Item("EX19").Total = oConceptos.Item("19").Total
                            oConceptos.Item("19").Exento = oConceptos.Item("19").Total
                            oConceptos.Item("19").Gravado = oConceptos.Item("19").Total - oConceptos.Item("19").Exento
                        End If

                    End If
                End If
            End If
            ' Runs outside the Capturado check, so the "EXEN" total always absorbs the current
            ' "EX19" value.
            oConceptos.Item("EXEN").Total += oConceptos.Item("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dVac As Double = 0
            Dim DiasVacaciones As Double = 0
            Dim Organica As String

            ' A captured Cap1 is a day count; a captured Cap2 is a fixed amount taken as Total.
            ' When both are zero, Total keeps whatever it held before.
            If oConceptos.Item("20").Capturado Then
                If oConceptos.Item("20").Cap1 <> 0 Then
                    oConceptos.Item("20").Total = (oConceptos.Item("20").Cap1 * oTRABAJADOR.SueldoDiario)
                    ' The captured days are pushed into "DVAC" (both Cap1 and Total). 20A and the
                    ' Cap2 branch of the premium read "DVAC" Total later.
                    oConceptos.Item("DVAC").Cap1 = oConceptos.Item("20").Cap1
                    oConceptos.Item("DVAC").Total = oConceptos.Item("20").Cap1
                Else
                    If oConceptos.Item("20").Cap2 <> 0 Then
                        oConceptos.Item("20").Total = oConceptos.Item("20").Cap2
                    End If
                End If
            Else
                ' Uncaptured vacations are paid from the day count already in "DVAC" Total.
                ' Example: 5 days × SueldoDiario 300 = 1500, with Cap1 = 5 and Cap2 = 0.
                If oConceptos.Item("DVAC").Total > 0 Then
                    DiasVacaciones = oConceptos.Item("DVAC").Total
                    If Mid(oPeriodo.Categoria, 1, 1) = "S" Then
                        oConceptos.Item("20").Total = oTRABAJADOR.SueldoDiario * DiasVacaciones
                        oConceptos.Item("20").Cap1 = DiasVacaciones
                        oConceptos.Item("20").Cap2 = dVac
                    Else
                        dVac = 0
                        oConceptos.Item("20").Total = oTRABAJADOR.SueldoDiario * DiasVacaciones
                        oConceptos.Item("20").Cap1 = DiasVacaciones
                        oConceptos.Item("20").Cap2 = dVac
                    End If
                Else
                    ' With no days, the concept is cleared so that stale values are not added to
                    ' "PGR1" below.
                    oConceptos.Item("20").Total = 0
                    oConceptos.Item("20").Cap1 = 0
                    oConceptos.Item("20").Cap2 = 0
                End If
            End If
            ' Vacation pay has no exempt part: the whole Total goes to "PGR1" and to Gravado.
            oConceptos.Item("PGR1").Total += oConceptos.Item("20").Total
            oConceptos.Item("20").Exento = 0
            oConceptos.Item("20").Gravado = oConceptos.Item("20").Total - oConceptos.Item("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Captured: Cap1 is a day count paid at SueldoDiario. A zero Cap1 zeroes Total and
            ' also sets "DVAC" Cap1 to 0.
            If oConceptos.Item("20A").Capturado Then
                If oConceptos.Item("20A").Cap1 <> 0 Then
                    oConceptos.Item("20A").Total = (oConceptos.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario)
                    oConceptos.Item("DVAC").Cap1 = oConceptos.Item("20A").Cap1
                Else
                    oConceptos.Item("20A").Total = 0
                    oConceptos.Item("DVAC").Cap1 = oConceptos.Item("20A").Cap1
                End If
            Else
                ' Uncaptured: pays the "DVAC" Total days, so it depends on "DVAC" having been set
                ' before this call. Example: 3 days × 300 = 900, with Cap1 = 3.
                oConceptos.Item("20A").Total = (mTRABAJADOR.SueldoDiario * oConceptos.Item("DVAC").Total)
                oConceptos.Item("20A").Cap1 = oConceptos.Item("DVAC").Total
            End If
            ' Fully taxable, like concept 20.
            oConceptos.Item("PGR1").Total += oConceptos.Item("20A").Total
            oConceptos.Item("20A").Exento = 0
            oConceptos.Item("20A").Gravado = oConceptos.Item("20A").Total - oConceptos.Item("20A").Exento
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' Reset first so that a worker outside the factor types ends with Total 0 and adds
            ' nothing to "PGR1".
            oConceptos.Item("20B").Total = 0
            ' A substring test on the literal "SA,SE": "SA" and "SE" pass, and so does any shorter
            ' piece of that text such as "S".
            If InStr("SA,SE", oTRABAJADOR.TipoFactor.Trim) Then
                If oConceptos.Item("20B").Capturado Then
                    oConceptos.Item("20B").Total = oConceptos.Item("20B").Cap1
                Else
                    ' Uncaptured: 6 per vacation day across 20 and 20A, read from their Cap1
                    ' values, so both must already be computed. Example: 5 + 1 days gives 36.
                    oConceptos.Item("20B").Total = 6 * (oConceptos.Item("20").Cap1 + oConceptos.Item("20A").Cap1)
                End If
                oConceptos.Item("PGR1").Total += oConceptos.Item("20B").Total
                oConceptos.Item("20B").Exento = 0
                oConceptos.Item("20B").Gravado = oConceptos.Item("20B").Total - oConceptos.Item("20B").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oVaca As Double

            ' Only categories whose first character is "S" are processed; others leave 20C
            ' untouched and add nothing to "PGR1".
            If Mid(oPeriodo.Categoria, 1, 1) = "S" Then
                If oConceptos.Item("20C").Capturado Then
                    ' The captured Cap1 is taken directly as an amount, not as days.
                    oConceptos.Item("20C").Total = oConceptos.Item("20C").Cap1
                Else
                    oVaca = 0
                    oConceptos.Item("20C").Cap1 = oVaca
                    oConceptos.Item("20C").Total = oVaca * oTRABAJADOR.SueldoDiario
                    oConceptos.Item("SEPD").Total += oVaca
                End If
                ' Whatever Total holds is added in full to "PGR1", with no exempt part.
                oConceptos.Item("PGR1").Total += oConceptos.Item("20C").Total
                oConceptos.Item("20C").Exento = 0
                oConceptos.Item("20C").Gravado = oConceptos.Item("20C").Total - oConceptos.Item("20C").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConceptosANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim EX21 As Double
            ' When captured, the premium is computed here. Otherwise it is delegated by
            ' gPARAMS02.TipoPrimaVacacional, and the delegates handle "EXEN" themselves; this
            ' captured path does not touch "EXEN".
            If oConceptos.Item("21").Capturado Then
                ' Three captured modes, tried in order: Cap1 days at the worker's f_pvaca percent;
                ' Cap2 as a percent applied to the "DVAC" Total days; or Cap3 as the amount
                ' itself.
                If oConceptos.Item("21").Cap1 <> 0 Then
                    '... Descansos
                    oConceptos.Item("21").Total = (oConceptos.Item("21").Cap1 * oTRABAJADOR.SueldoDiario * (oTRABAJADOR.f_pvaca / 100))
                ElseIf oConceptos.Item("21").Cap2 <> 0 Then
                    '... Días
                    oConceptos.Item("21").Total = (oConceptos.Item("DVAC").Total * oTRABAJADOR.SueldoDiario * (oConceptos.Item("21").Cap2 / 100))
                Else
                    '... Capturada
                    oConceptos.Item("21").Total = oConceptos.Item("21").Cap3
                End If

                ' The exempt cap is 15 × UMA_Diario per call, with no annual accumulation.
                ' Example: UMA_Diario 100 gives 1500, so a premium of 2000 splits into 1500 exempt
                ' and 500 added to "PGR1".
                EX21 = gPARAMS02.UMA_Diario * 15

                If oConceptos.Item("21").Total > EX21 And oConceptos.Item("21").Total > 0 Then
                    oConceptos.Item("EX21").Total = EX21
                    oConceptos.Item("PGR1").Total += oConceptos.Item("21").Total - EX21
                    oConceptos.Item("21").Total = oConceptos.Item("21").Total
                    oConceptos.Item("21").Exento = EX21
                    oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                Else
                    oConceptos.Item("EX21").Total = oConceptos.Item("21").Total
                    oConceptos.Item("21").Exento = oConceptos.Item("21").Total
                    oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                End If
            Else

                ' Any value other than "P", "A" or "C" leaves concept 21 as it was.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTRABAJADOR, oPeriodo, oConceptos, oConceptosANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oTRABAJADOR, oPeriodo, oConceptos, oConceptosANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    '... Capturada
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(oTRABAJADOR, oPeriodo, oConceptos, oConceptosANUALES)
                End If
            End If
            ' "DPVA" gets Cap1 (days where a method set them, 0 for amount-based entries), and
            ' only when a premium was produced.
            If oConceptos.Item("21").Total <> 0 Then
                oConceptos.Item("DPVA").Total = oConceptos.Item("21").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

        Return Nothing
    End Function
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConceptosANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim EX21 As Double = gPARAMS02.UMA_Diario * 15
            ' The days come from the Cap1 values already set by concepts 20 and 20A, so those
            ' methods must run first.
            Dim dVac As Double = oConceptos.Item("20").Cap1 + oConceptos.Item("20A").Cap1
            Dim mEXEN As Double
            If dVac <> 0 Then
                oConceptos.Item("21").Total = (dVac * oTRABAJADOR.SueldoDiario * (oTRABAJADOR.f_pvaca / 100))
                oConceptos.Item("21").Cap1 = dVac
                oConceptos.Item("21").Cap2 = oTRABAJADOR.f_pvaca
                oConceptos.Item("21").Cap3 = 0
            Else
                ' With no day counts (for example, vacations captured as an amount via Cap2), the
                ' percent is applied to the combined amounts of 20 and 20A, and that base is kept
                ' in Cap3.
                oConceptos.Item("21").Total = ((oConceptos.Item("20").Total + oConceptos.Item("20A").Total) * (oTRABAJADOR.f_pvaca / 100))
                oConceptos.Item("21").Cap1 = 0
                oConceptos.Item("21").Cap2 = oTRABAJADOR.f_pvaca
                oConceptos.Item("21").Cap3 = oConceptos.Item("20").Total + oConceptos.Item("20A").Total
            End If

            ' With annual data, the cap becomes what is left of the yearly 15 × UMA allowance
            ' after the "EX21" AcumuladoAnual. At the first period of the year the full cap is
            ' available.
            If Not oConceptosANUALES Is Nothing Then
                With oConceptosANUALES.Item("EX21")
                    If oPeriodo.IsAnioInicio Then
                        mEXEN = EX21
                    Else
                        ' The equality test compares the ToString forms of the two Doubles; equal
                        ' text gives 0, which matches what the subtraction would yield.
                        If EX21.ToString = .AcumuladoAnual.ToString Then
                            mEXEN = 0
                        Else
                            mEXEN = EX21 - .AcumuladoAnual
                        End If
                    End If
                End With
                ' Negative remainders are clamped to 0. Example: a cap of 1500 and 1200
                ' accumulated leave 300, so a premium of 1000 splits into 300 exempt and 700 added
                ' to "PGR1".
                If mEXEN < 0 Then mEXEN = 0
                If mEXEN > oConceptos.Item("21").Total Then
                    oConceptos.Item("EX21").Total = oConceptos.Item("21").Total
                    oConceptos.Item("21").Exento = oConceptos.Item("21").Total
                    oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                ElseIf mEXEN > 0 Then
                    oConceptos.Item("EX21").Total = mEXEN
                    oConceptos.Item("PGR1").Total += oConceptos.Item("21").Total - mEXEN
                    oConceptos.Item("21").Exento = mEXEN
                    oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                Else
                    ' With no allowance left, "EX21" and Exento are set to 0.01 while Gravado
                    ' keeps the full Total, and nothing is added to "PGR1" in this branch.
                    oConceptos.Item("EX21").Total = 0.01
                    oConceptos.Item("21").Exento = 0.01
                    oConceptos.Item("21").Gravado = oConceptos.Item("21").Total
                End If
            Else
                ' Without annual data, this falls back to the per-call cap, as in the captured
                ' path of p_21_PRIMA_VACACIONAL_.
                If oConceptos.Item("21").Total > EX21 And oConceptos.Item("21").Total > 0 Then
                    oConceptos.Item("EX21").Total = EX21
                    oConceptos.Item("PGR1").Total += oConceptos.Item("21").Total - EX21
                    oConceptos.Item("21").Exento = EX21
                    oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                Else
                    oConceptos.Item("EX21").Total = oConceptos.Item("21").Total
                    oConceptos.Item("21").Exento = oConceptos.Item("21").Total
                    oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                End If
            End If
            ' Adds the "EX21" value set above to "EXEN".
            oConceptos.Item("EXEN").Total += oConceptos.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim dbAnual As String
        Dim FechaFinal As DateTime
        Dim FechaInicio As DateTime
        Dim n_vaca As Integer = 0
        Dim n_ppv As Integer = 0
        Dim Aplicar As Boolean = False
        Dim NumAniv As Double
        Dim oCona As Double

        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConceptosANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim EX21 As Double = gPARAMS02.UMA_Diario * 15
            ' FechaIngreso is used unless it is Nothing (the default date), in which case
            ' FechaAlta is used. IIf evaluates both arguments.
            Dim FechaAplicar As Date = IIf(oTRABAJADOR.FechaIngreso = Nothing, oTRABAJADOR.FechaAlta, oTRABAJADOR.FechaIngreso)
            ' A 29 February hire date becomes 28 February in a non-leap period, so the anniversary
            ' string built below parses into a real date.
            If Not (oPeriodo.IsBisiesto) And FechaAplicar.Day.ToString = "29" And FechaAplicar.Month.ToString = "2" Then
                FechaAplicar = FechaAplicar.AddDays(-1)
            End If
            ' The anniversary is rebuilt as a day/month/year string and parsed with that exact
            ' format, independent of the current culture.
            dbAnual = FechaAplicar.Day.ToString & "/" & FechaAplicar.Month.ToString & "/" & oPeriodo.Ejercicio.ToString.Trim
            ' Frequency "PA" uses the period's own dates and always allows payment. "IM" and "FM"
            ' use the whole accounting month, day 1 to Dias_Mes of MesAcumula, and pay only in the
            ' month's first or last period respectively. Any other value leaves Aplicar False, so
            ' no premium is computed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                FechaInicio = oPeriodo.FechaInicial
                FechaFinal = oPeriodo.FechaFinal
                Aplicar = True
            End If
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                FechaInicio = New Date(oPeriodo.Ejercicio, oPeriodo.MesAcumula, 1)
                FechaFinal = New Date(oPeriodo.Ejercicio, oPeriodo.MesAcumula, oPeriodo.Dias_Mes)
                If oPeriodo.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    Aplicar = True
                End If
                If oPeriodo.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    Aplicar = True
                End If
            End If

            n_vaca = oTRABAJADOR.f_vaca
            n_ppv = oTRABAJADOR.f_pvaca
            ' The anniversary falls in the period's Ejercicio. Example: hired 15/3/2018 with
            ' Ejercicio 2024 gives 15 March 2024.
            Dim dAniversario As Date = Date.ParseExact(dbAnual, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            ' Paid only when the hire date precedes the window and the anniversary falls inside it
            ' (both ends inclusive). Otherwise concept 21 keeps its prior values.
            If Aplicar And FechaAplicar < FechaInicio And FechaInicio <= dAniversario And FechaFinal >= dAniversario Then
                NumAniv = DateDiff(DateInterval.Day, FechaAplicar, oPeriodo.FechaInicial.AddMonths(-2)) / 365
                NumAniv = Decimal.Truncate(NumAniv)
                NumAniv = NumAniv + 1

                ' The full annual entitlement is paid at once: f_vaca days × SueldoDiario ×
                ' f_pvaca/100. Example: 12 days × 300 × 25/100 = 900, with Cap1 = 12.
                oConceptos.Item("21").Total = (n_vaca * oTRABAJADOR.SueldoDiario * (n_ppv / 100))
                oConceptos.Item("21").Cap1 = n_vaca

                ' The remaining yearly allowance is computed the same way as in the proportional
                ' method. Here the comparison trims both strings first.
                If Not oConceptosANUALES Is Nothing Then
                    With oConceptosANUALES.Item("EX21")
                        If oPeriodo.IsAnioInicio Then
                            oCona = EX21
                        Else
                            If EX21.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                oCona = 0
                            Else
                                oCona = EX21 - .AcumuladoAnual
                            End If
                        End If
                    End With

                    If oCona < 0 Then oCona = 0
                    If oCona > oConceptos.Item("21").Total Then
                        oConceptos.Item("EX21").Total = oConceptos.Item("21").Total
                        oConceptos.Item("21").Exento = oConceptos.Item("21").Total
                        oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                    ElseIf oCona > 0 Then
                        oConceptos.Item("EX21").Total = oCona
                        oConceptos.Item("21").Exento = oCona
                        oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                    ElseIf oCona = 0 Then
                        ' With no allowance left, a 0.01 exemption is recorded and Gravado is
                        ' Total minus 0.01.
                        oConceptos.Item("EX21").Total = 0.01
                        oConceptos.Item("21").Exento = 0.01
                        oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                    End If
                Else
                    If oConceptos.Item("21").Total > EX21 And oConceptos.Item("21").Total > 0 Then
                        oConceptos.Item("EX21").Total = EX21
                        oConceptos.Item("PGR1").Total += oConceptos.Item("21").Total - EX21
                        oConceptos.Item("21").Exento = EX21
                        oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                    Else
                        oConceptos.Item("EX21").Total = oConceptos.Item("21").Total
                        oConceptos.Item("21").Exento = oConceptos.Item("21").Total
                        oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                    End If
                End If
            End If
            ' Runs even when no anniversary applied, adding the "EX21" value already in the
            ' collection.
            oConceptos.Item("EXEN").Total += oConceptos.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim d_PrimaV As Double
        Dim oConcepTMP As CLS_CONCEPTO
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConceptosANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' The premium amount itself is not computed here: "21" Total must already hold the
            ' captured amount, and this method only splits it into exempt and taxable parts.
            Dim EX21 As Double = gPARAMS02.UMA_Diario * 15
            If Not oConceptosANUALES Is Nothing Then
                oConcepTMP = oConceptosANUALES.Item("EX21")
                ' At the start of the year, the full 15 × UMA cap is available. Otherwise the
                ' remainder is the cap minus the "EX21" AcumuladoAnual, clamped at 0.
                If oPeriodo.IsAnioInicio Then
                    d_PrimaV = EX21
                Else
                    d_PrimaV = EX21 - oConcepTMP.AcumuladoAnual
                End If
                If d_PrimaV < 0 Then d_PrimaV = 0
                If d_PrimaV > oConceptos.Item("21").Total Then
                    oConceptos.Item("EX21").Total = oConceptos.Item("21").Total
                    oConceptos.Item("21").Exento = oConceptos.Item("21").Total
                    oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                Else
                    oConceptos.Item("EX21").Total = d_PrimaV
                    oConceptos.Item("PGR1").Total += oConceptos.Item("21").Total - d_PrimaV
                    oConceptos.Item("21").Exento = d_PrimaV
                    oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                End If
            Else
                If oConceptos.Item("21").Total > EX21 And oConceptos.Item("21").Total > 0 Then
                    oConceptos.Item("EX21").Total = EX21
                    oConceptos.Item("PGR1").Total += oConceptos.Item("21").Total - EX21
                    oConceptos.Item("21").Exento = EX21
                    oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                Else
                    oConceptos.Item("EX21").Total = oConceptos.Item("21").Total
                    oConceptos.Item("21").Exento = oConceptos.Item("21").Total
                    oConceptos.Item("21").Gravado = oConceptos.Item("21").Total - oConceptos.Item("21").Exento
                End If
            End If
            ' Adds the "EX21" value set above to "EXEN".
            oConceptos.Item("EXEN").Total += oConceptos.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The first nonzero of Cap1, Cap2 and Cap3 is taken as the amount. If all three are
            ' zero, Total keeps its prior value and is still added to "PGR1".
            If oConceptos.Item("22").Cap1 <> 0 Then
                '...MENSUAL
                oConceptos.Item("22").Total = oConceptos.Item("22").Cap1
            ElseIf oConceptos.Item("22").Cap2 <> 0 Then
                '... SEMANA
                oConceptos.Item("22").Total = oConceptos.Item("22").Cap2
            ElseIf oConceptos.Item("22").Cap3 <> 0 Then
                '...QUINCENAL
                oConceptos.Item("22").Total = oConceptos.Item("22").Cap3
            End If
            oConceptos.Item("PGR1").Total += oConceptos.Item("22").Total
            oConceptos.Item("22").Exento = 0
            oConceptos.Item("22").Gravado = oConceptos.Item("22").Total - oConceptos.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Cap1 is paid as is. Cap2 is a monthly amount prorated by the "DNOM" Total days over
            ' a 30-day month; for example, 6000 / 30 × 15 = 3000. If both are zero, Total is left
            ' unchanged.
            If oConceptos.Item("23").Cap1 <> 0 Then
                '...MENSUAL
                oConceptos.Item("23").Total = oConceptos.Item("23").Cap1
            ElseIf oConceptos.Item("23").Cap2 <> 0 Then
                oConceptos.Item("23").Total = (oConceptos.Item("23").Cap2 / 30 * oConceptos.Item("DNOM").Total)
            End If
            ' Fully taxable: the whole Total goes to "PGR1" and Gravado.
            oConceptos.Item("PGR1").Total += oConceptos.Item("23").Total
            oConceptos.Item("23").Exento = 0
            oConceptos.Item("23").Gravado = oConceptos.Item("23").Total - oConceptos.Item("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
#End Region
End Class
