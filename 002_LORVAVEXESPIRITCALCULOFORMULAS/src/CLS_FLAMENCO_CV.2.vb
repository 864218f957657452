' Computes one worker's payroll earning concepts for a period. Each method reads the captured
' inputs Cap1, Cap2 or Cap3 of one concept in the keyed collection mCONCEPTOS and writes that
' concept's Total, Exento (exempt) and Gravado (taxed) values. Most methods also add amounts to
' shared accumulator concepts such as "PGR1", "EXEN" and "EX17", or overwrite "EX19" and "EX21".
' Exemption caps come from the global gPARAMS02, which supplies the daily UMA or minimum wage.
' Call order matters: 20 reads "DIAS", and the proportional vacation premium 21 reads the totals
' of 20 and 20A, so those must already be computed. Errors are shown in a message box and not
' rethrown, so a failure can leave the collection partly updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CALCULO.ANUAL
Imports LORVAVEX.ESPIRIT.CALCULO.ALIMENTACION
Imports LORVAVEX.SEGURO_GASTOS_MEDICOS

Partial Public Class CLS_FLAMENCO_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets Total from the first non-zero capture, checking Cap1, then Cap2, then Cap3. For
    ''' example, Cap1=0, Cap2=500 and Cap3=300 give 500. If all three are zero, Total is not reset
    ''' and keeps whatever value it already had. The whole Total is taxed and added to PGR1, so
    ''' calling this twice adds it to PGR1 twice. Declared without a return type, it returns
    ''' Nothing; its effect is only on mCONCEPTOS.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                Else
                    If .Item("12").Cap2 <> 0 Then
                        .Item("12").Total = .Item("12").Cap2
                    Else
                        If .Item("12").Cap3 <> 0 Then
                            .Item("12").Total = .Item("12").Cap3
                        End If
                    End If
                End If
                ' PGR1 accumulates across every concept method, so it must be reset by the caller
                ' before a worker's run.
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same Cap1/Cap2/Cap3 first-non-zero cascade as concept 12, applied to concept 13,
    ''' and the result is fully taxed.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                Else
                    If .Item("13").Cap2 <> 0 Then
                        .Item("13").Total = .Item("13").Cap2
                    Else
                        If .Item("13").Cap3 <> 0 Then
                            .Item("13").Total = .Item("13").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies the same cascade to concept 13A. An all-zero capture leaves the previous Total,
    ''' which is still added to PGR1.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                Else
                    If .Item("13A").Cap2 <> 0 Then
                        .Item("13A").Total = .Item("13A").Cap2
                    Else
                        If .Item("13A").Cap3 <> 0 Then
                            .Item("13A").Total = .Item("13A").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 14 takes both captures together instead of choosing one: Cap1 is the taxed part and
    ''' Cap2 the exempt part. For Cap1=1000 and Cap2=200, Total is 1200, PGR1 grows by 1000 and EXEN
    ''' by 200.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSAUX As CLS_COLLECTION_CONCEPTOS
        ' Local Doubles start at 0 in VB, so a zero capture contributes nothing to either part.
        Dim valor_acepta_exento As Double
        Dim valor_acepta_gravado As Double
        Try
            mCONCEPTOSAUX = mCONCEPTOS
            With mCONCEPTOSAUX
                If .Item("14").Cap1 <> 0 Then
                    valor_acepta_gravado = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    valor_acepta_exento = .Item("14").Cap2
                End If
                .Item("14").Total = valor_acepta_gravado + valor_acepta_exento
                .Item("PGR1").Total += valor_acepta_gravado
                .Item("EXEN").Total += valor_acepta_exento
                .Item("14").Exento = valor_acepta_exento
                .Item("14").Gravado = valor_acepta_gravado
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 shifts at twice the daily wage. For Cap1=3 and SueldoDiario=400, Total is 3 × 800
    ''' = 2400.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured concept with Cap1=0 is forced to 0. A non-captured one uses the same
                ' formula, which also gives 0 when Cap1 is 0.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same cascade to concept 16. It is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                Else
                    If .Item("16").Cap2 <> 0 Then
                        .Item("16").Total = .Item("16").Cap2
                    Else
                        If .Item("16").Cap3 <> 0 Then
                            .Item("16").Total = .Item("16").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 17B takes Total from Cap1 and adds it to PGR1. Otherwise Total keeps the
    ''' value already in the collection and only the exempt/taxed split is recomputed. Half of Total
    ''' may be exempt, capped at 5 daily limits when Cap1 &lt; 2 and at 10 otherwise. For example,
    ''' with a limit of 100, Cap1 ≥ 2 and Total 1500, half is 750, which is below the cap of 1000,
    ''' so Exento is 750 and Gravado 750.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR As CLS_TRABAJADORc,
                                                     mPERIODO As CLS_PERIODO,
                                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The match is on the exact text "SI"; any other value selects the minimum
                        ' wage. IIf evaluates both branches before choosing.
                        Dim Valor_Comparar As Double = IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If mCONCEPTOS("17B").Capturado Then
                            mCONCEPTOS("17B").Total = mCONCEPTOS("17B").Cap1
                            .Item("PGR1").Total += .Item("17B").Total
                        End If

                        ' Resetting the split first keeps a zero Total from leaving stale Exento
                        ' or Gravado values from an earlier run.
                        .Item("17B").Exento = 0
                        .Item("17B").Gravado = 0

                        If .Item("17B").Total <> 0 Then
                            If .Item("17B").Cap1 < 2 Then
                                If .Item("17B").Total / 2 > Valor_Comparar * 5 Then
                                    .Item("17B").Exento = Valor_Comparar * 5
                                Else
                                    .Item("17B").Exento = .Item("17B").Total / 2
                                End If
                            Else
                                If .Item("17B").Total / 2 > Valor_Comparar * 10 Then
                                    .Item("17B").Exento = Valor_Comparar * 10
                                Else
                                    .Item("17B").Exento = .Item("17B").Total / 2
                                End If
                            End If

                            ' EX17 is accumulated with +=, unlike EX19 and EX21, which are
                            ' assigned.
                            .Item("EX17").Total += .Item("17B").Exento
                            .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the stored procedure sp_CAL_Get_No_Prima_ for the worker key and returns the "cap1"
    ''' column of the first row. It returns 0 when there are no rows. On an exception it shows the
    ''' message and returns Nothing, because the function has no declared type.
    ''' </summary>
    Public Function Get_No_Primas_(ByVal clave_trabajador As String)
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand
        Dim DA As SqlDataAdapter
        Dim dt As New DataTable
        Dim dr As DataRow
        Dim respuesta As Double

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            ' CommandTimeout is measured in seconds, so 30000 allows about 8.3 hours.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_Get_No_Prima_"

            ' The Object cast makes the call use the Add(name, value) overload, which sets the
            ' parameter's value rather than its type.
            cmd.Parameters.Add("@clave_trabajador", CObj(clave_trabajador))

            DA = New SqlDataAdapter(cmd)
            DA.Fill(dt)
            If dt.Rows.Count > 0 Then
                respuesta = dt.Rows.Item(0).Item("cap1")
            End If
            ' Returning from inside Try still runs the Finally block, so the connection is
            ' disposed on both success and failure.
            Return respuesta
        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium as days × daily wage × the PrimaDominical rate. Cap2 takes
    ''' priority over Cap1. The exempt part is capped at one daily limit (UMA or minimum wage) per
    ''' Sunday. For example, Cap2=2, SueldoDiario=500 and a rate of 0.25 give a Total of 250. With a
    ''' limit of 100 the cap is 200, so Exento is 200 and Gravado 50. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A concept that is only flagged Capturado, with both captures zero,
                        ' passes this test but matches neither inner branch and is left unchanged.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                            If .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                                Dim VALOR_VERIFICA_EXCENCION As Double
                                VALOR_VERIFICA_EXCENCION = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > VALOR_VERIFICA_EXCENCION * .Item("19").Cap2 Then
                                    ' EX19 is overwritten rather than accumulated, so it always
                                    ' reflects only this concept's latest computation.
                                    .Item("EX19").Total = VALOR_VERIFICA_EXCENCION * .Item("19").Cap2
                                    .Item("19").Exento = VALOR_VERIFICA_EXCENCION * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            Else
                                If .Item("19").Cap1 <> 0 Then
                                    ' InStr returns a non-zero position on a match, which VB
                                    ' treats as True. Wrapping the code in commas keeps "1" from
                                    ' matching inside "10". This only works if the parameter list
                                    ' itself starts and ends with a comma, otherwise its first and
                                    ' last codes never match.
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                        ' Each exclusion clears Capturado and leaves the function
                                        ' without touching Total, Exento or EX19. Values from an
                                        ' earlier run therefore stay in place.
                                        .Item("19").Capturado = False
                                        Exit Function
                                    End If

                                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                        .Item("19").Capturado = False
                                        Exit Function
                                    End If

                                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                        .Item("19").Capturado = False
                                        Exit Function
                                    End If

                                    ' Workers whose rest day 1 or 2 is "DOMINGO" get no premium
                                    ' through the Cap1 path. The Cap2 path above skips all of
                                    ' these exclusions.
                                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                        .Item("19").Capturado = False
                                        Exit Function
                                    End If

                                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                                    Dim VALOR_VERIFICA_EXCENCION As Double
                                    VALOR_VERIFICA_EXCENCION = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    If .Item("19").Total > VALOR_VERIFICA_EXCENCION * .Item("19").Cap1 Then
                                        .Item("EX19").Total = VALOR_VERIFICA_EXCENCION * .Item("19").Cap1
                                        .Item("19").Exento = VALOR_VERIFICA_EXCENCION * .Item("19").Cap1
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a count of days at the daily wage and is also copied to DIAS.Cap1. Cap2 is a direct
    ''' amount. With neither, a positive DIAS.Total is paid at the daily wage; otherwise Total keeps
    ''' its previous value. The result is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If mCONCEPTOS.Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DIAS").Cap1 = .Item("20").Cap1
                    Else
                        If mCONCEPTOS.Item("20").Cap2 <> 0 Then
                            .Item("20").Total = .Item("20").Cap2
                        Else
                            If mCONCEPTOS("DIAS").Total > 0 Then
                                .Item("20").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("DIAS").Total
                            End If
                        End If
                    End If
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = mCONCEPTOS("20").Total - mCONCEPTOS("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 20A pays Cap1 days at the daily wage and copies Cap1 into DIAS.Cap1; when Cap1 is
    ''' zero, both become 0. A non-captured 20A always pays DIAS.Total days, with no positive check.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("20A").Capturado Then
                    If mCONCEPTOS.Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DIAS").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DIAS").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("DIAS").Total
                End If
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches on the single-letter parameter TipoPrimaVacacional. Any value other than "P", "A"
    ''' or "C" computes nothing. The captured variant does not receive the annual collection.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                p_21A_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The annual exempt limit is 15 daily UMA or minimum wages. Total comes from the capture or,
    ''' when not captured, from 25% of the 20 and 20A totals, so those must be computed first. The
    ''' exemption then uses whatever part of the yearly limit remains. For example, with a UMA of
    ''' 100 the limit is 1500. If 1200 has already been exempted this year, 300 remains, so a Total
    ''' of 500 gives EX21=300 and Gravado=200, and PGR1 grows by 200.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim valor_limite_exento As Double = IIf(.Item("21").Exento_UMA,
                                gPARAMS02.UMA_Diario * 15,
                                gPARAMS02.SalarioMinimoDf * 15)
                            ' Among the captures, Cap1 is days at 25% of the daily wage, Cap2 is a
                            ' direct amount, and Cap3 is a percentage of the vacation totals
                            ' (Cap3=30 takes 30%).
                            If mCONCEPTOS.Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                                Else
                                    If .Item("21").Cap2 <> 0 Then
                                        .Item("21").Total = .Item("21").Cap2
                                    Else
                                        If .Item("21").Cap3 <> 0 Then
                                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                        Else
                                            .Item("21").Total = 0
                                        End If
                                    End If
                                End If
                            Else
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                            End If

                            ' EX21 is reset on each call. When Total is zero or negative, only
                            ' EX21 changes and 21's Exento and Gravado keep their earlier values.
                            .Item("EX21").Total = 0
                            If .Item("21").Total > 0 Then
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    Dim concepto_anual_ex21 As CLS_CONCEPTO
                                    Dim acumulado_21 As Double

                                    concepto_anual_ex21 = mCONCEPTOSANUALES.Item("EX21")
                                    ' In the first year the whole limit is available, regardless
                                    ' of any annual accumulation.
                                    If mPERIODO.IsAnioInicio Then
                                        acumulado_21 = valor_limite_exento
                                    Else
                                        ' Comparing string forms treats values that print the same
                                        ' as equal, so a limit that is already used up yields 0
                                        ' even if the Doubles differ slightly.
                                        If valor_limite_exento.ToString = concepto_anual_ex21.AcumuladoAnual.ToString Then
                                            acumulado_21 = 0
                                        Else
                                            acumulado_21 = valor_limite_exento - concepto_anual_ex21.AcumuladoAnual
                                        End If

                                    End If

                                    ' Clamping stops a limit exceeded in earlier periods from
                                    ' producing a negative exemption.
                                    If acumulado_21 < 0 Then
                                        acumulado_21 = 0
                                    End If

                                    ' Only this partial-exemption branch adds the taxed remainder
                                    ' to PGR1. When the exemption is full or zero, PGR1 is not
                                    ' touched.
                                    If acumulado_21 > .Item("21").Total Then
                                        '-- Excepcion completa
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        '-- Excepcion Parcial
                                        If acumulado_21 > 0 Then
                                            .Item("EX21").Total = acumulado_21
                                            .Item("PGR1").Total += (.Item("21").Total - acumulado_21)
                                            .Item("21").Exento = acumulado_21
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        Else
                                            '-- No Excenta nada
                                            .Item("EX21").Total = 0
                                            .Item("21").Exento = 0
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        End If
                                    End If
                                Else
                                    ' Without an annual collection, each call is capped on its own
                                    ' at the full 15-day limit, with no yearly tracking.
                                    If valor_limite_exento < .Item("21").Total And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = valor_limite_exento
                                        .Item("21").Exento = valor_limite_exento

                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function


End Class
