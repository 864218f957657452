' Computes, for one worker and one period, the total, exempt and taxable amounts of several income
' concepts in a shared concept collection keyed by code strings. Each function takes captured
' inputs (Capturado, Cap1 to Cap3) from its own concept, or derives a total from the worker's
' SueldoDiario and companion entries such as DVAC, DVAA, SEPVA, 20 and 20A. It then limits the
' exempt part to a multiple of gPARAMS02.UMA_Diario or SalarioMinimoDf and writes the rest to
' Gravado. The exempt amount is copied into a matching EX-prefixed entry; the prima vacacional
' variants also add it to EXEN and may add to PGR1. Results reach callers only through the changed
' collection, so 20 and 20A must already hold their totals before the proportional prima
' vacacional reads them. Exceptions are shown in a message box tagged with the function name and
' are not rethrown, which can leave the collection partly updated.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Partial Public Class CLS_PM_NF
    Implements I_FORMULARIO
#Region "PERCEPCIONES"

    ''' <summary>
    ''' Works on concept 18 in place. When captured, Total is Cap1 days × SueldoDiario × 2, or else
    ''' the Cap2 amount; when not captured, the existing Total is kept. The exempt part is half the
    ''' Total, limited to 5 daily bases when Cap1 is below 2 and to 10 bases otherwise. Example:
    ''' SueldoDiario 300 and Cap1 1 give Total 600 and a half of 300; with a base of 50 the limit is
    ''' 250, so Exento is 250 and Gravado is 350.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim tPERIODO As CLS_PERIODO = mPERIODO
                ' Only the exact string "SI" selects UMA_Diario; any other value, including blank,
                ' falls back to SalarioMinimoDf.
                Dim mSalarioExento As Double = IIf(tCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                'CAPTURADO EN HORAS EXTRAS O EN CONCEPTOS
                If tCONCEPTOS.Item("18").Capturado = True Then
                    ' Cap1 takes priority over Cap2. When both are zero the Total is cleared
                    ' instead of keeping an earlier value.
                    If tCONCEPTOS.Item("18").Cap1 <> 0 Then
                        tCONCEPTOS.Item("18").Total = tCONCEPTOS.Item("18").Cap1 * .SueldoDiario * 2
                    ElseIf tCONCEPTOS.Item("18").Cap2 <> 0 Then
                        tCONCEPTOS.Item("18").Total = tCONCEPTOS.Item("18").Cap2
                    Else
                        tCONCEPTOS.Item("18").Total = 0
                    End If
                End If
                ' Exento is reset so that no earlier result survives when neither limit branch
                ' raises it.
                tCONCEPTOS.Item("18").Exento = 0
                ' An entry captured only as an amount through Cap2 has Cap1 at 0, so it always
                ' falls under the 5-base limit.
                If tCONCEPTOS.Item("18").Cap1 < 2 Then
                    If tCONCEPTOS.Item("18").Total / 2 > mSalarioExento * 5 Then
                        tCONCEPTOS.Item("18").Exento = mSalarioExento * 5
                    Else
                        tCONCEPTOS.Item("18").Exento = tCONCEPTOS.Item("18").Total / 2
                    End If
                Else
                    If tCONCEPTOS.Item("18").Total / 2 > mSalarioExento * 10 Then
                        tCONCEPTOS.Item("18").Exento = mSalarioExento * 10
                    Else
                        tCONCEPTOS.Item("18").Exento = tCONCEPTOS.Item("18").Total / 2
                    End If
                End If
                ' Mirrors the exempt amount into the EX18 entry, where other code reads the exempt
                ' portion.
                tCONCEPTOS.Item("EX18").Total = tCONCEPTOS.Item("18").Exento
                tCONCEPTOS.Item("18").Gravado = tCONCEPTOS.Item("18").Total - tCONCEPTOS.Item("18").Exento


            End With
        Catch ex As Exception
            ' The error is only displayed, so the caller continues with whatever values were
            ' already written.
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when concept 19 has Cap1, Cap2 or Capturado set. Cap2 is used first and skips the
    ''' exclusion checks, while Cap1 passes through worker-type, department, position and
    ''' Sunday-rest exclusions. Total is days × SueldoDiario × PrimaDominical, and the exempt limit
    ''' is one daily base per day. Example: 2 days, SueldoDiario 400 and PrimaDominical 0.25 give
    ''' 200; with a base of 100 the limit is 200, which is not exceeded, so the whole 200 is exempt.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim tPERIODO As CLS_PERIODO = mPERIODO
                Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mSalarioExento As Double
                ' With Capturado set but both Cap1 and Cap2 at zero, neither inner branch runs and
                ' every stored value stays as it was.
                If tCONCEPTOS.Item("19").Cap1 <> 0 Or tCONCEPTOS.Item("19").Cap2 <> 0 Or tCONCEPTOS.Item("19").Capturado = True Then
                    If tCONCEPTOS.Item("19").Cap2 <> 0 Then
                        tCONCEPTOS.Item("19").Total = tCONCEPTOS.Item("19").Cap2 * .SueldoDiario * gPARAMS02.PrimaDominical  'Cap2 en Mtro098
                        ' Exento_UMA is used as a boolean here, unlike the "SI" string test on
                        ' AplicaUma for concept 18.
                        mSalarioExento = IIf(tCONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The test is strictly greater-than, so a Total equal to the limit goes to
                        ' the Else branch and is fully exempt, with Gravado 0.
                        If tCONCEPTOS.Item("19").Total > mSalarioExento * tCONCEPTOS.Item("19").Cap2 Then
                            tCONCEPTOS.Item("EX19").Total = mSalarioExento * tCONCEPTOS.Item("19").Cap2
                            tCONCEPTOS.Item("19").Exento = mSalarioExento * tCONCEPTOS.Item("19").Cap2
                            tCONCEPTOS.Item("19").Gravado = tCONCEPTOS.Item("19").Total - tCONCEPTOS.Item("19").Exento
                        Else
                            tCONCEPTOS.Item("EX19").Total = tCONCEPTOS.Item("19").Total
                            tCONCEPTOS.Item("19").Exento = tCONCEPTOS.Item("19").Total
                            tCONCEPTOS.Item("19").Gravado = tCONCEPTOS.Item("19").Total - tCONCEPTOS.Item("19").Exento
                        End If
                    ElseIf tCONCEPTOS.Item("19").Cap1 <> 0 Then
                        ' Each parameter list is searched for the key wrapped in commas. An entry
                        ' is found only if commas surround it, including at both ends of the list,
                        ' for example ",A,B,". A match clears Capturado and leaves the function,
                        ' so Total, Exento and EX19 keep their previous values.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, ("," & .TipoTrabajador.Trim & ",")) <> 0 Then
                            tCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, ("," & .ClaveDepartamento.Trim & ",")) <> 0 Then
                            tCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, ("," & .ClavePuesto.Trim & ",")) <> 0 Then
                            tCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose first or second rest day is exactly "DOMINGO" after
                        ' trimming is excluded in the same way.
                        If .Descanso1.Trim = "DOMINGO" Or .Descanso2.Trim = "DOMINGO" Then
                            tCONCEPTOS.Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Same formula as the Cap2 branch, but with Cap1 as the number of days.
                        tCONCEPTOS.Item("19").Total = tCONCEPTOS.Item("19").Cap1 * .SueldoDiario * gPARAMS02.PrimaDominical 'Cap2 en Mtro 098
                        mSalarioExento = IIf(tCONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If tCONCEPTOS.Item("19").Total > mSalarioExento * tCONCEPTOS.Item("19").Cap1 Then
                            tCONCEPTOS.Item("EX19").Total = mSalarioExento * tCONCEPTOS.Item("19").Cap1
                            tCONCEPTOS.Item("19").Exento = mSalarioExento * tCONCEPTOS.Item("19").Cap1
                            tCONCEPTOS.Item("19").Gravado = tCONCEPTOS.Item("19").Total - tCONCEPTOS.Item("19").Exento
                        Else
                            tCONCEPTOS.Item("EX19").Total = tCONCEPTOS.Item("19").Total
                            tCONCEPTOS.Item("19").Exento = tCONCEPTOS.Item("19").Total
                            tCONCEPTOS.Item("19").Gravado = tCONCEPTOS.Item("19").Total - tCONCEPTOS.Item("19").Exento
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 20 with no exempt part. When captured, Total is Cap1 days × SueldoDiario,
    ''' or the Cap2 amount when Cap1 is zero. When not captured, a positive DVAC.Total is taken as
    ''' the days. Example: DVAC.Total 6 and SueldoDiario 350 give 2100, and Cap1 becomes 6. When
    ''' DVAC.Total is zero or negative, the existing Total is left unchanged.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If tCONCEPTOS.Item("20").Capturado = True Then
                    If tCONCEPTOS.Item("20").Cap1 <> 0 Then
                        tCONCEPTOS.Item("20").Total = tCONCEPTOS.Item("20").Cap1 * .SueldoDiario
                        ' The captured days are copied into DVAC.Cap1, so the vacation-days entry
                        ' matches what was paid.
                        tCONCEPTOS.Item("DVAC").Cap1 = tCONCEPTOS.Item("20").Cap1
                    Else
                        tCONCEPTOS.Item("20").Total = tCONCEPTOS.Item("20").Cap2
                    End If
                Else
                    If tCONCEPTOS.Item("DVAC").Total > 0 Then
                        tCONCEPTOS.Item("20").Total = .SueldoDiario * tCONCEPTOS.Item("DVAC").Total
                        ' Stores the derived days back in Cap1. The proportional prima vacacional
                        ' adds 20.Cap1 to 20A.Cap1 when it fills its own Cap1.
                        tCONCEPTOS.Item("20").Cap1 = tCONCEPTOS.Item("DVAC").Total
                    End If
                End If
                ' This concept has no exemption, so Gravado always equals Total.
                tCONCEPTOS.Item("20").Exento = 0
                tCONCEPTOS.Item("20").Gravado = tCONCEPTOS.Item("20").Total - tCONCEPTOS.Item("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same logic as concept 20, but it pairs 20F with DVAA: captured days or amount first, then a
    ''' positive DVAA.Total × SueldoDiario. The result is fully taxable.
    ''' </summary>
    Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If tCONCEPTOS.Item("20F").Capturado = True Then
                    If tCONCEPTOS.Item("20F").Cap1 <> 0 Then
                        tCONCEPTOS.Item("20F").Total = tCONCEPTOS.Item("20F").Cap1 * .SueldoDiario
                        tCONCEPTOS.Item("DVAA").Cap1 = tCONCEPTOS.Item("20F").Cap1
                    Else
                        tCONCEPTOS.Item("20F").Total = tCONCEPTOS.Item("20F").Cap2
                    End If
                Else
                    If tCONCEPTOS.Item("DVAA").Total > 0 Then
                        tCONCEPTOS.Item("20F").Total = .SueldoDiario * tCONCEPTOS.Item("DVAA").Total
                        tCONCEPTOS.Item("20F").Cap1 = tCONCEPTOS.Item("DVAA").Total
                    End If
                End If
                tCONCEPTOS.Item("20F").Exento = 0
                tCONCEPTOS.Item("20F").Gravado = tCONCEPTOS.Item("20F").Total - tCONCEPTOS.Item("20F").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 20C is fully taxable. When it is captured, Cap1 is taken as the amount itself with
    ''' no multiplication. When it is not captured, SEPVA.Total is taken as days, stored in Cap1 and
    ''' multiplied by SueldoDiario. Cap1 therefore holds an amount in one case and a day count in
    ''' the other.
    ''' </summary>
    Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim tTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim tPERIODO As CLS_PERIODO = mPERIODO
                If .Item("20C").Capturado = True Then
                    .Item("20C").Total = .Item("20C").Cap1
                Else
                    Dim mValor As Double = .Item("SEPVA").Total
                    .Item("20C").Cap1 = mValor
                    .Item("20C").Total = mValor * tTRABAJADOR.SueldoDiario
                End If
                .Item("20C").Exento = 0
                .Item("20C").Gravado = .Item("20C").Total - .Item("20C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the prima vacacional limit at 15 daily bases. Captured values are handled here with a
    ''' single-period limit; they do not consult yearly accumulations and do not add to EXEN.
    ''' Otherwise the work goes to one of three variants chosen by TipoPrimaVacacional. Example:
    ''' Cap1 6, SueldoDiario 400 and f_pvaca 25 give 600; with a base of 100 the limit is 1500, so
    ''' all 600 is exempt.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim tPERIODO As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim EXENTO_ As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR_.SueldoDiario * (mTRABAJADOR_.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If
                    ' EX21 is cleared first. When Total is zero it stays cleared, while 21.Exento
                    ' and 21.Gravado keep whatever they held before.
                    .Item("EX21").Total = 0
                    If .Item("21").Total <> 0 Then
                        If EXENTO_ > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = EXENTO_
                            .Item("21").Exento = EXENTO_
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Only "P", "A" and "C" are recognised; any other value leaves concept 21
                    ' uncomputed.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_, tPERIODO, mCONCEPTOS, mCONCEPTOSANUALES_)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR_, tPERIODO, mCONCEPTOS, mCONCEPTOSANUALES_)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR_, tPERIODO, mCONCEPTOS, mCONCEPTOSANUALES_)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, Total is the sum of the 20 and 20A totals × f_pvaca/100. When yearly
    ''' accumulations are given, the exemption left is 15 bases minus the EX21 already accumulated
    ''' this year, or the full 15 bases in the year's first period. Example: a limit of 1500, 1200
    ''' accumulated and a Total of 800 give mBase 300, so Exento is 300, Gravado is 500 and PGR1
    ''' grows by 500.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim tPERIODO As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim EXENTO_ As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR_.SueldoDiario * (mTRABAJADOR_.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage applied to the combined totals of concepts 20 and
                        ' 20A.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR_.f_pvaca / 100)
                    ' Cap1 records the combined vacation days that the prima was calculated on.
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim TConceptoAnual As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    Dim mBase As Double
                    ' In the year's first period nothing has been used yet, so the whole limit is
                    ' available.
                    If mPERIODO.IsAnioInicio Then
                        mBase = EXENTO_
                    Else
                        If EXENTO_.ToString = TConceptoAnual.AcumuladoAnual.ToString Then
                            mBase = 0
                        Else
                            mBase = EXENTO_ - TConceptoAnual.AcumuladoAnual
                        End If
                    End If

                    ' Once the accumulation exceeds the limit, the remaining exemption is clamped
                    ' to zero instead of going negative.
                    If mBase < 0 Then
                        mBase = 0
                    End If
                    If mBase > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If mBase > 0 Then
                            .Item("EX21").Total = mBase
                            ' Only the taxable excess over the remaining exemption is added to
                            ' PGR1. The sum builds on PGR1's current value, so PGR1 must be reset
                            ' beforehand.
                            .Item("PGR1").Total += (.Item("21").Total - mBase)
                            .Item("21").Exento = mBase
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Without yearly data, the limit is applied to this period alone.
                    If EXENTO_ > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        .Item("PGR1").Total += .Item("21").Gravado

                    Else
                        .Item("EX21").Total = EXENTO_
                        .Item("21").Exento = EXENTO_
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EXEN is added to rather than assigned, so each call in the same run adds EX21
                ' again.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the prima only in the window that contains the worker's hiring anniversary in the
    ''' period's year. Seniority in whole years plus one is looked up in dbTIPOSINTEGRACION to get
    ''' vacation days and a percentage, and the exemption is then limited as in the proportional
    ''' variant. The window comes from Frecuencia_PrimaVac: "PA" uses the period itself, and "IM" or
    ''' "FM" use the whole MesAcumula month, active only in its first or last period respectively.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mAniv_Temp As Integer = 0
        Dim mAniv_Temp_Prima As Integer = 0
        Dim mAnti As Double = 0
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim tPERIODO As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim EXENTO_ As Double
                EXENTO_ = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' An unset FechaIngreso compares equal to the default Date, so FechaAlta is used
                ' in its place.
                Dim Fecha As Date = IIf(mTRABAJADOR_.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                'Se agrega validacion por cuestion del 29 de febrero, se cambia a 28
                If mPERIODO.IsBisiesto = False And Fecha.Day.ToString = "29" And Fecha.Month.ToString = "2" Then
                    Fecha = Fecha.AddDays(-1)
                End If

                ' The day/month/year text is later parsed with CDate, which reads it according to
                ' the current culture, so this order relies on a day-first short-date format.
                Dim FechaAniversario As String = Fecha.Day.ToString & "/" & Fecha.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                Dim Fecha_Inicio_Pago_Al_Anio As Date
                Dim Fecha_Fin_Pago_Al_Anio As Date
                Dim mLogica As Boolean = False

                ' With "PA" the flag is set in every period, so any period containing the
                ' anniversary pays.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    Fecha_Inicio_Pago_Al_Anio = mPERIODO.FechaInicial
                    Fecha_Fin_Pago_Al_Anio = mPERIODO.FechaFinal
                    mLogica = True 'bandera para el pago al Anio
                End If

                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ' Without "PA", "IM" or "FM", mLogica stays False and nothing is computed,
                    ' although EX21 is still added to EXEN at the end.
                    Fecha_Inicio_Pago_Al_Anio = CDate("1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio) 'depende del parametro que se seleccione (7, 10, 11).
                    Fecha_Fin_Pago_Al_Anio = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio) 'depende del parametro que se seleccione (7, 10, 11).

                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        mLogica = True 'bandera para el pago mensual
                    End If

                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        mLogica = True 'bandera para el pago mensual
                    End If

                End If

                ' The worker must have been hired before the window starts, and the anniversary
                ' must fall between the window's start and end inclusive.
                If mLogica And Fecha < Fecha_Inicio_Pago_Al_Anio And Fecha_Inicio_Pago_Al_Anio <= CDate(FechaAniversario) And Fecha_Fin_Pago_Al_Anio >= CDate(FechaAniversario) Then

                    ' Seniority is measured up to two months before the period starts. Example:
                    ' 1100 days give 3.01, which is truncated to 3 and then becomes 4 for the
                    ' table lookup.
                    mAnti = DateDiff(DateInterval.Day, Fecha, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    'Trunca la antiguedad
                    mAnti = Decimal.Truncate(CDec(mAnti))
                    mAnti = mAnti + 1
                    ' Single quotes in the worker type are doubled so the DataTable filter string
                    ' stays valid.
                    Dim mRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAnti & "'")
                    ' When no row matches, days and percentage stay 0, so Total becomes 0.
                    If mRows.Length > 0 Then
                        mAniv_Temp = mRows(0).Item("dias_vacaciones")
                        mAniv_Temp_Prima = mRows(0).Item("porcentaje_prima")
                    End If
                    ' Uses the percentage from the table rather than the worker's f_pvaca.
                    mCONCEPTOS.Item("21").Total = mAniv_Temp * mTRABAJADOR_.SueldoDiario * (mAniv_Temp_Prima / 100)
                    mCONCEPTOS.Item("21").Cap1 = mAniv_Temp
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        Dim TConceptoAnual As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                        Dim mBase As Double
                        If mPERIODO.IsAnioInicio Then
                            mBase = EXENTO_
                        Else
                            If EXENTO_.ToString.Trim = TConceptoAnual.AcumuladoAnual.ToString.Trim Then
                                mBase = 0
                            Else
                                mBase = EXENTO_ - TConceptoAnual.AcumuladoAnual
                            End If
                        End If

                        If mBase < 0 Then mBase = 0

                        If mBase > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mBase > 0 Then
                            .Item("EX21").Total = mBase
                            .Item("21").Exento = mBase
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mBase = 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' Single-period limit, used when no yearly collection is supplied.
                        If EXENTO_ > mCONCEPTOS.Item("21").Total And .Item("21").Total > 0 Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            mCONCEPTOS.Item("PGR1").Total += .Item("21").Gravado
                        Else

                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        End If
                    End If
                End If
                ' Runs even when the anniversary window did not match, so EX21's current value is
                ' added to EXEN either way.
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured prima vacacional. Cap1 days × SueldoDiario × Cap2 percent is used when both are
    ''' nonzero; otherwise Cap3 is taken as the amount. The exemption is then limited by the yearly
    ''' remainder or by the single-period limit.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim tPERIODO As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim EXENTO_ As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' When neither Capturado nor Cap3 is set, Total keeps its earlier value, and the
                ' exemption logic below still runs on it.
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR_.SueldoDiario * (.Item("21").Cap2 / 100) 'mod. 03/07/2012
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If
                ''11 02 2013
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim TConceptoAnual As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    Dim mBase As Double
                    If mPERIODO.IsAnioInicio Then
                        mBase = EXENTO_
                    Else
                        ' Unlike the other variants, there is no text comparison before
                        ' subtracting the yearly accumulation.
                        mBase = EXENTO_ - TConceptoAnual.AcumuladoAnual
                    End If
                    If mBase < 0 Then
                        mBase = 0
                    End If
                    If mBase > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        ' When mBase is 0 here, the exemption is zero and the whole Total becomes
                        ' Gravado.
                        .Item("EX21").Total = mBase
                        .Item("21").Exento = mBase
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If EXENTO_ > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = EXENTO_
                        .Item("21").Exento = EXENTO_
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' Adds to EXEN as the other variants do, so EXEN must be reset before a run.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is the amount; otherwise the existing Total is kept. There is no
    ''' exemption, so Gravado equals Total.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Capturado = True Then
                    .Item("22").Total = .Item("22").Cap1
                End If
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 22: a captured Cap1 amount, or the existing Total, which is fully
    ''' taxable.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Capturado = True Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
