' Computes several earning concepts for one worker in one period. Each method reads the captured
' values Cap1 to Cap3 of its own entry in the concept collection and writes back that entry's
' Total, Exento and Gravado. Most methods also add into running totals kept in the same
' collection: PGR1, EXEN, EX17 and EX21, while EX19 is overwritten. Running a method twice would
' therefore count its amount twice. Some inputs come from Totals set elsewhere: day counts in
' DVIG, DPEND and DVAC, and the Totals of 20 and 20A, which the proportional vacation prima reads
' and so must be filled first. Any exception is shown in a message box, and whatever was already
' written stays in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_VELNENEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Cap1 is taken as the taxable part and Cap2 as the exempt part. For example, Cap1 = 500 and
    ''' Cap2 = 100 give Total 600, add 500 to PGR1 and add 100 to EXEN. Zero captures leave the
    ''' locals at 0, so nothing is added.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vExento As Double, vGravado As Double
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then vGravado = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then vExento = .Item("14").Cap2

                .Item("14").Total = vGravado + vExento
                .Item("PGR1").Total = .Item("PGR1").Total + vGravado
                .Item("EXEN").Total = .Item("EXEN").Total + vExento
                .Item("14").Exento = vExento
                .Item("14").Gravado = vGravado

            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Each captured shift is paid at twice the daily wage. Cap1 = 3 with SueldoDiario 400 gives 3
    ''' × 800 = 2400, all of it taxable and added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' When the entry is not marked as captured, Cap1 is still used as the shift
                    ' count. A zero Cap1 gives 0 here as well.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)

                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Total
                .Item("15").Exento = 0
                ' Exento is forced to 0 just above, so Gravado always equals Total for this
                ' concept.
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Compensation starts from the first nonzero capture among Cap1, Cap2 and Cap3 when the entry
    ''' is captured. For worker types starting with "S" whose daily wage exceeds vLimite, it then
    ''' adds 20% of the daily UMA for each day in DVIG.Total.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vLimite As Double
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    Dim valor_uma As Double = gPARAMS02.UMA_Diario
                    ' With a daily UMA of 100, the limit is 100 × 0.2 = 20, then 20 / 8.33 ≈
                    ' 2.401, then × 100 ≈ 240.10 per day.
                    vLimite = (valor_uma * 0.2) / 8.33 * 100

                    'SI TIENE CAPTURA DE USUARIO
                    If .Item("16").Capturado = True Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1
                        ElseIf .Item("16").Cap2 <> 0 Then
                            .Item("16").Total = .Item("16").Cap2
                        ElseIf .Item("16").Cap3 <> 0 Then
                            .Item("16").Total = .Item("16").Cap3
                        End If
                    End If

                    'SI ADMINISTRATIVO Y SD > vLimite*******************
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And mTRABAJADOR.SueldoDiario > vLimite Then
                        ' With UMA 100 and DVIG.Total 15, the extra is 100 × 0.2 × 15 = 300. It is
                        ' added to Total only when Cap1 is nonzero. Otherwise it replaces Total,
                        ' including a value just taken from Cap2 or Cap3.
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Total + valor_uma * 0.2 * .Item("DVIG").Total
                        Else
                            .Item("16").Total = valor_uma * 0.2 * .Item("DVIG").Total
                        End If
                    End If

                    ' If neither block above applies, Total keeps the value it had on entry, and
                    ' that value is still added to PGR1.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16").Total

                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Total is Cap1, and the whole amount goes to PGR1 before any exempt split. The
    ''' exempt part is half of Total, capped at 5 minimum wages when Cap1 is under 2 and at 10
    ''' minimum wages otherwise.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vSalarioMinimo As Double
        Try
            vSalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            With mCONCEPTOS
                If .Item("17B").Capturado = True Then
                    .Item("17B").Total = .Item("17B").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("17B").Total
                End If
                ' Exento and Gravado are reset first, so a zero Total leaves both at 0 and EX17
                ' untouched.
                .Item("17B").Exento = 0
                .Item("17B").Gravado = 0
                If .Item("17B").Total <> 0 Then
                    ' Cap1 serves both as the amount and as the threshold. With Total = Cap1 =
                    ' 1000 and a minimum wage of 200, the cap is 10 × 200 = 2000. Half of Total is
                    ' 500, which is under the cap, so Exento = 500, Gravado = 500 and EX17 grows
                    ' by 500.
                    If .Item("17B").Cap1 < 2 Then
                        If .Item("17B").Total / 2 > (vSalarioMinimo * 5) Then
                            .Item("17B").Exento = vSalarioMinimo * 5
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2
                        End If
                    Else
                        If .Item("17B").Total / 2 > (vSalarioMinimo * 10) Then
                            .Item("17B").Exento = vSalarioMinimo * 10
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2
                        End If
                    End If
                    .Item("EX17").Total = .Item("EX17").Total + .Item("17B").Exento
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sunday premium. Days in Cap2 are always paid. Days in Cap1 are paid unless the worker's
    ''' type, department or puesto is on an exclusion list, or one of the rest days is Sunday. The
    ''' exempt part is capped at one minimum wage per day counted in Cap1 + Cap2.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vDias As Integer
        Dim vTotalPrima As Double, capturados As Double
        Dim vSalarioMinimo As Double

        Try
            vTotalPrima = 0
            capturados = 0
            With mCONCEPTOS
                ' When the entry is not captured, nothing is written, not even EX19.
                If .Item("19").Capturado = True Then
                    ' vDias is an Integer, so a fractional sum of captures is rounded when
                    ' assigned.
                    vDias = .Item("19").Cap1 + .Item("19").Cap2

                    If .Item("19").Cap2 <> 0 Then
                        ' With Cap2 = 2, SueldoDiario 400 and a PrimaDominical factor of 0.25,
                        ' capturados = 2 × 400 × 0.25 = 200.
                        capturados = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * (gPARAMS02.PrimaDominical)

                    End If

                    If .Item("19").Cap1 <> 0 Then
                        '---Si tipo de trabajador no se excluye del pago
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                            ' Leaving here means no Total, Exento, Gravado or EX19 is written. An
                            ' amount already computed from Cap2 is therefore not stored either.
                            Exit Function
                        End If
                        '----Si departamento no se excluye del pago
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                            Exit Function
                        End If
                        '----Si puesto no se excluye del pago
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                            Exit Function
                        End If
                        '---Si Descanso1 o Descanso2 es domingo, no se buscan Dominicows su prima
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                        ' Example: Cap1 = 3, SueldoDiario 400 and factor 0.25 give vTotalPrima =
                        ' 300.
                        vTotalPrima = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * (gPARAMS02.PrimaDominical)

                    End If

                    .Item("19").Total = vTotalPrima + capturados
                    vSalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Example: minimum wage 200 and vDias 3 give a cap of 600. A Total of 750
                    ' yields Exento 600 and Gravado 150. EX19 is assigned rather than added, and
                    ' neither Total nor Exento is added to PGR1 or EXEN in this method.
                    If .Item("19").Total > vSalarioMinimo * vDias Then
                        .Item("EX19").Total = vSalarioMinimo * vDias
                        .Item("19").Exento = vSalarioMinimo * vDias
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay takes the first source that is nonzero, in this order: Cap1 days × daily wage,
    ''' Cap2, Cap3, or DVAC.Total days × daily wage. The whole amount is taxable and added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' The captured day count is copied to DVAC.Cap1 so other concepts reading
                        ' DVAC see it.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3
                    ' If no source applies, Total keeps the value it had on entry.
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * (.Item("DVAC").Total)
                    End If

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20").Total

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation days not taken. When captured, Cap1 days are paid at the daily wage and DVAC.Cap1
    ''' is set to Cap1, even when Cap1 is 0. When not captured, the days come from DVAC.Total.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * (mTRABAJADOR.SueldoDiario)
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' Example: DVAC.Total 6 and SueldoDiario 400 give 2400.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * (.Item("DVAC").Total)
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the vacation prima rule from TipoPrimaVacacional: "P" for proportional and "A" for
    ''' anniversary. Any other value leaves concept 21 and EXEN unchanged.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total comes from captures, or from 25% of the vacation pay in 20 and 20A. The exempt part is
    ''' capped at 15 minimum wages. When annual data is given, that cap is reduced by what EX21 has
    ''' already accumulated in the year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vPrimaExenta As Double
        Dim vEXEN21 As Double

        Try
            ' Agregado para el tope de prima vacacional exenta
            vPrimaExenta = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

            With mTRABAJADOR

                With mCONCEPTOS
                    If .Item("21").Capturado = True Then
                        If .Item("21").Cap1 <> 0 Then
                            ' Cap1 is a day count paid at a quarter of the daily wage. Cap3 is a
                            ' percentage applied to 20 + 20A.
                            .Item("21").Total = .Item("21").Cap1 * (mTRABAJADOR.SueldoDiario * 0.25)
                        ElseIf .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        ElseIf .Item("21").Cap3 <> 0 Then
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                        Else
                            .Item("21").Total = 0
                        End If
                    Else
                        ' Example: 20.Total 3000 and 20A.Total 1000 give 4000 × 0.25 = 1000.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                    End If

                    If Not mCONCEPTOSANUALES Is Nothing Then
                        With mCONCEPTOSANUALES.Item("EX21")
                            ' In the first period of the year, the whole 15-minimum-wage cap is
                            ' available.
                            If mPERIODO.IsAnioInicio = True Then
                                vEXEN21 = vPrimaExenta
                            Else
                                ' Matching string forms of the cap and the annual accumulation are
                                ' treated as a fully used cap.
                                If vPrimaExenta.ToString = .AcumuladoAnual.ToString Then
                                    vEXEN21 = 0
                                Else
                                    ' Example: minimum wage 200 gives a cap of 3000. With 2000
                                    ' already accumulated, 1000 remains. A Total of 1200 then
                                    ' gives Exento 1000, Gravado 200, and PGR1 grows by 200.
                                    vEXEN21 = vPrimaExenta - .AcumuladoAnual
                                End If
                            End If
                            If vEXEN21 < 0 Then vEXEN21 = 0
                            ' When the remaining cap exceeds Total, the whole Total is exempt, and
                            ' PGR1 is not changed in this branch.
                            If vEXEN21 > mCONCEPTOS.Item("21").Total Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            ElseIf vEXEN21 > 0 Then
                                mCONCEPTOS.Item("EX21").Total = vEXEN21
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - vEXEN21)
                                mCONCEPTOS.Item("21").Exento = vEXEN21
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                ' With no cap left, Exento and EX21 are set to 0.01 while Gravado
                                ' stays the full Total. PGR1 is not changed here.
                                mCONCEPTOS.Item("EX21").Total = 0.01
                                mCONCEPTOS.Item("21").Exento = 0.01
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total
                            End If
                        End With
                    Else
                        ' Without annual data, the full 15-minimum-wage cap is applied to this
                        ' period alone.
                        If .Item("21").Total > vPrimaExenta And .Item("21").Total > 0 Then
                            .Item("EX21").Total = vPrimaExenta
                            .Item("21").Exento = vPrimaExenta
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                    ' Whatever EX21.Total holds after the split is added to EXEN.
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation prima only in the period that contains the hire anniversary. The paying
    ''' window depends on Frecuencia_PrimaVac. Days and percentage default to the worker's f_vaca
    ''' and f_pvaca, and are replaced by the dbTIPOSINTEGRACION row matching the worker type and
    ''' years of service.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vSalirAlternativa As Boolean = False
        Dim vFechaIIF As Date
        Dim vFechaFinDB As Date
        Dim vFechaIni As System.DateTime
        Dim vFechaFin As System.DateTime
        Dim vDias_vac As Integer = 0
        Dim vPorc_pvac As Integer = 0
        Dim vDifAnios As Double
        Dim currentrows() As System.Data.DataRow

        Dim vPrimaExenta As Double
        Dim vEXEN21 As Double

        Try
            ' Agregado para el tope de prima vacacional exenta
            vPrimaExenta = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

            With mCONCEPTOS
                ' FechaIngreso falls back to FechaAlta when it holds the default date.
                vFechaIIF = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                ' Without this shift, a Feb 29 start gives an anniversary that does not exist in
                ' a common year.
                If Not mPERIODO.IsBisiesto And vFechaIIF.Day.ToString = "29" And vFechaIIF.Month.ToString = "2" Then
                    ' *** Caso: Ingreso 29 de Feb y año no Bisiesto -> Mueve Ingreso a 28 de Feb ***
                    vFechaIIF = vFechaIIF.AddDays(-1)
                End If
                ' Anniversary in the fiscal year, and the month bounds below, built from their year,
                ' month and day parts, whatever the current culture.
                vFechaFinDB = New Date(mPERIODO.Ejercicio, vFechaIIF.Month, vFechaIIF.Day)

                ' With "PA", the period's own dates form the window and always qualify. With "IM"
                ' or "FM", the window is the whole accumulation month, and only the month's first
                ' or last period qualifies. Any other value never qualifies.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    vFechaIni = mPERIODO.FechaInicial
                    vFechaFin = mPERIODO.FechaFinal
                    vSalirAlternativa = True
                ElseIf gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    vFechaIni = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, 1)
                    vFechaFin = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, mPERIODO.Dias_Mes)
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then vSalirAlternativa = True
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then vSalirAlternativa = True
                End If

                vDias_vac = mTRABAJADOR.f_vaca
                vPorc_pvac = mTRABAJADOR.f_pvaca
                ' The hire date must be before the window start, and the anniversary must fall
                ' inside the window. Example: hired 2015-03-10 with a 2024-03-01 to 2024-03-15
                ' window puts the anniversary 2024-03-10 inside.
                If vSalirAlternativa = True And vFechaIIF < vFechaIni And vFechaIni <= vFechaFinDB And vFechaFin >= vFechaFinDB Then

                    ' Years of service are counted up to two months before the period start.
                    ' Example: 2015-03-10 to 2024-01-01 is 3219 days, and 3219 / 365 ≈ 8.82, which
                    ' truncates to 8, plus 1 gives 9.
                    vDifAnios = DateDiff(DateInterval.Day, vFechaIIF, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    vDifAnios = Decimal.Truncate(vDifAnios)
                    vDifAnios = vDifAnios + 1
                    ' Single quotes in the type key are doubled for the filter. The years are
                    ' formatted into text and compared with antiguedad as a string. When no row
                    ' matches, the worker defaults stay.
                    currentrows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & vDifAnios & "'")
                    If currentrows.Length > 0 Then
                        vDias_vac = currentrows(0).Item("dias_vacaciones")
                        vPorc_pvac = currentrows(0).Item("porcentaje_prima")
                    End If


                    ' Example: 12 days × 400 × 25 / 100 = 1200.
                    .Item("21").Total = (vDias_vac * mTRABAJADOR.SueldoDiario * (vPorc_pvac / 100))

                    If Not mCONCEPTOSANUALES Is Nothing Then
                        With mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio = True Then
                                vEXEN21 = vPrimaExenta
                            Else
                                ' The remaining cap is worked out as in the proportional rule,
                                ' here comparing trimmed strings.
                                If vPrimaExenta.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                    vEXEN21 = 0
                                Else
                                    vEXEN21 = vPrimaExenta - .AcumuladoAnual
                                End If
                            End If
                            If vEXEN21 < 0 Then vEXEN21 = 0
                            '----- MODIFICACION: DE LA DEDUCCION DE EXENTO AL CROSSCHECKING
                            If vEXEN21 > mCONCEPTOS.Item("21").Total Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            ElseIf vEXEN21 > 0 Then
                                mCONCEPTOS.Item("EX21").Total = vEXEN21
                                mCONCEPTOS.Item("21").Exento = vEXEN21
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            ElseIf vEXEN21 = 0 Then
                                mCONCEPTOS.Item("EX21").Total = 0.01
                                mCONCEPTOS.Item("21").Exento = 0.01
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        End With
                    Else
                        If .Item("21").Total > vPrimaExenta And .Item("21").Total > 0 Then
                            .Item("EX21").Total = vPrimaExenta
                            .Item("21").Exento = vPrimaExenta
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                End If

                ' This addition runs even outside the anniversary window. EX21.Total then adds
                ' whatever it held on entry.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When both Cap1 and Cap2 are nonzero, the prima is Cap1 days × daily wage × Cap2 percent, for
    ''' example 10 × 400 × 25 / 100 = 1000. Otherwise a nonzero Cap3 is used directly.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------Cap1 * Sueldo Diario * Cap2/100
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado = True Then
                    ' The condition is True only when neither Cap1 nor Cap2 is 0.
                    If (.Item("21A").Cap1 = 0 OrElse .Item("21A").Cap2 = 0) = False Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                ' When not captured, or when no capture applies, Total keeps its entry value, and
                ' that value is still added to PGR1.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The productivity bonus takes the first nonzero capture among Cap1, Cap2 and Cap3 and is
    ''' fully taxable. With all three at 0, Total keeps its entry value.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' When captured, Cap1 is a per-day amount paid over DVIG plus DPEND days. Example: Cap1 50,
    ''' DVIG 14 and DPEND 1 give 750. Cap2 and Cap3 are fixed amounts. With no capture at all, Total
    ''' becomes 0.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vSd As Double = 0
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When the entry is not captured, Total keeps the value it had on entry, and
                    ' that value is still added to PGR1.
                    If .Item("23").Capturado = True Then
                        If .Item("23").Cap1 <> 0 Then
                            ' --- MODIFICACION: Agregar DIAS PENDIENTES al DT<DF en concepto 23
                            .Item("23").Total = .Item("23").Cap1 * (.Item("DVIG").Total + .Item("DPEND").Total)
                        ElseIf .Item("23").Cap2 <> 0 Then
                            .Item("23").Total = .Item("23").Cap2
                        ElseIf .Item("23").Cap3 <> 0 Then
                            .Item("23").Total = .Item("23").Cap3
                        Else
                            .Item("23").Total = 0
                        End If
                    End If

                    '----- MODIFICACION: QUE SE CALCULE DIRECTAMENTE
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("23").Total
                    .Item("23").Exento = 0
                    ' Exento is 0, so the whole Total is taxable.
                    .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function

End Class
