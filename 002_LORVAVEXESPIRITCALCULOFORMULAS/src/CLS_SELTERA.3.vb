' Computes pay concepts for one worker in one period. Each routine fills a concept's Total, splits
' it into Exento and Gravado, and adds those parts to shared running totals in the same
' collection: PGR1, PGR2 and PGR3 for taxable amounts, and EXEN and EX44 for exempt ones. Exempt
' caps come from GetSalarioMinimo_ or gPARAMS02, and prior exempt use is read from the annual
' collection. The running totals only grow through +=, so the caller must reset them first and run
' each routine once per calculation. Errors are caught and shown in a message box, and the
' routines return no value.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.MODELO.SELTERA




Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Pays concept 21 only when the seniority anniversary falls inside the payment window chosen
    ''' by gPARAMS02.Frecuencia_PrimaVac. The days and percentage come from the integration table by
    ''' years of service, or from the worker's own values when no row matches. The exempt part is
    ''' capped at fifteen times GetSalarioMinimo_, less what EX21 has already used this year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vCALCULADO As Boolean = False
        Dim vFECHA_FIN As Date
        Dim vFECHA As Date
        Dim vFECHA_INI As Date
        Dim vMESES As Double
        Try
            With mCONCEPTOS
                Dim dias_vacaciones As Integer

                Dim dias_guardados As Integer
                Dim porcentaje_guardado As Integer = 0


                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO

                Dim vCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim v2xSM As Double = CDbl(GetSalarioMinimo_(vTRABAJADOR, vPERIODO) * 15)

                ' A FechaIngreso equal to the default date value counts as missing, and FechaAlta
                ' is used as the seniority date instead.
                Dim FECHA_ANTIGUEDAD As Date = IIf(vTRABAJADOR.FechaIngreso = CDate("00:00:00"), CDate(vTRABAJADOR.FechaAlta), CDate(vTRABAJADOR.FechaIngreso))



                ' When the period's year is not a leap year, a Feb 29 seniority date moves to Feb
                ' 28 so the anniversary below forms a real date. The shifted date is also
                ' used in the window test and the years count.
                Dim ES_AÑO_BISIESTO As Boolean = Not vPERIODO.IsBisiesto = True And FECHA_ANTIGUEDAD.Day.ToString() = "29" And FECHA_ANTIGUEDAD.Month.ToString() = "2"
                If ES_AÑO_BISIESTO = True Then
                    FECHA_ANTIGUEDAD = FECHA_ANTIGUEDAD.AddDays(-1)
                End If
                ' The anniversary in the period's year, built from its parts so it does not depend
                ' on the culture.
                vFECHA = New Date(vPERIODO.Ejercicio, FECHA_ANTIGUEDAD.Month, FECHA_ANTIGUEDAD.Day)

                ' With "PA", the window is the period's own date range, and the premium can be
                ' computed in any period.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    vFECHA_INI = vPERIODO.FechaInicial
                    vFECHA_FIN = vPERIODO.FechaFinal
                    vCALCULADO = True
                End If
                ' With "IM" or "FM", the window is the whole accumulation month. The premium is
                ' computed only in that month's first period ("IM") or its last period ("FM"), so
                ' it is paid once per month. Any other code leaves vCALCULADO False, and nothing
                ' is paid.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    vFECHA_INI = New Date(vPERIODO.Ejercicio, vPERIODO.MesAcumula, 1)
                    vFECHA_FIN = New Date(vPERIODO.Ejercicio, vPERIODO.MesAcumula, vPERIODO.Dias_Mes)
                    If vPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        vCALCULADO = True
                    End If
                    If vPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        vCALCULADO = True
                    End If
                End If


                ' These worker values are the fallback when the table lookup below finds no row.
                dias_vacaciones = vTRABAJADOR.f_vaca
                porcentaje_guardado = vTRABAJADOR.f_pvaca

                ' The worker must have started before the window opens, so no premium is paid in
                ' the year of hire. The anniversary must also lie between the window's start and
                ' end, inclusive.
                If vCALCULADO = True And FECHA_ANTIGUEDAD < vFECHA_INI And vFECHA_INI <= vFECHA And vFECHA_FIN >= vFECHA Then

                    ' Years of service are counted up to two months before the period start,
                    ' truncated, plus one. Example: seniority 2018-03-10 and period start
                    ' 2024-03-01 give 2123 days to 2024-01-01. 2123/365 = 5.8, which truncates to
                    ' 5, so the lookup uses 6.
                    vMESES = (DateDiff(DateInterval.Day, FECHA_ANTIGUEDAD, (vPERIODO.FechaInicial).AddMonths(-2)) / 365)
                    vMESES = Decimal.Truncate(vMESES)
                    vMESES = vMESES + 1
                    ' The filter is built by string concatenation with the worker type and the
                    ' year count, and only the first matching row is used.
                    Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vMESES & "'")
                    If rows.Length > 0 Then
                        dias_vacaciones = rows(0)("dias_vacaciones")
                        porcentaje_guardado = rows(0)("porcentaje_prima")
                    End If

                    'prima aniversario
                    .Item("21").Total = dias_vacaciones * vTRABAJADOR.SueldoDiario * (porcentaje_guardado / 100)

                    ' Cap1 keeps the days actually applied, whether they came from the table or
                    ' from the worker.
                    .Item("21").Cap1 = dias_vacaciones


                    If Not vCONCEPTOSANUALES Is Nothing Then

                        Dim vCONCEPTO As CLS_CONCEPTO = vCONCEPTOSANUALES("EX21")
                        Dim vEXENTOXSM As Double

                        ' In the first period of the year the full cap is available. Later, the
                        ' EX21 amount already accumulated this year is subtracted.
                        If vPERIODO.IsAnioInicio Then
                            vEXENTOXSM = v2xSM
                        Else
                            ' The cap and the accumulated amount are compared as strings, so an
                            ' exact match gives zero even where a floating-point subtraction would
                            ' leave a tiny residue.
                            If v2xSM.ToString().Trim() = CType(vCONCEPTO.AcumuladoAnual, Double).ToString().Trim() Then
                                vEXENTOXSM = 0
                            Else
                                vEXENTOXSM = v2xSM - CType(vCONCEPTO.AcumuladoAnual, Double)
                            End If

                        End If

                        If vEXENTOXSM < 0 Then vEXENTOXSM = 0


                        ' Three outcomes. If the remaining cap exceeds the total, everything is
                        ' exempt and PGR1 is untouched. If the cap is positive, it is exempt and
                        ' the rest goes to PGR1. Example: total 3000 with 1500 left gives EX21
                        ' 1500 and PGR1 += 1500. If the cap is used up, see below.
                        If vEXENTOXSM > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf vEXENTOXSM > 0 Then
                            .Item("EX21").Total = vEXENTOXSM
                            .Item("21").Exento = vEXENTOXSM
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            .Item("PGR1").Total += .Item("21").Gravado
                        ElseIf vEXENTOXSM = 0 Then
                            ' With no cap left, 0.01 is still booked as exempt, and all but that
                            ' cent goes to PGR1.
                            .Item("EX21").Total = 0.01
                            .Item("21").Exento = 0.01
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            .Item("PGR1").Total += .Item("21").Gravado
                        End If

                    Else

                        ' Without an annual collection, the full cap is applied with no deduction
                        ' for earlier use in the year.
                        If .Item("21").Total > v2xSM And .Item("21").Total > 0 Then

                            .Item("EX21").Total = v2xSM
                            .Item("PGR1").Total += (.Item("21").Total - v2xSM)
                            .Item("21").Exento = v2xSM
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If

                End If

                ' This runs whether or not the anniversary branch ran, so EXEN receives whatever
                ' EX21 holds at this point.
                .Item("EXEN").Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            ' Any failure, such as a missing concept key, stops the routine at that point. Running
            ' totals already changed stay changed.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Handles concept 21 when its amount is entered by hand rather than derived from the
    ''' anniversary. The exempt split follows the same cap as the anniversary routine, with small
    ''' differences noted below.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO

                Dim vCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                Dim v2xSM As Double = CDbl(GetSalarioMinimo_(vTRABAJADOR, vPERIODO) * 15)
                If .Item("21").Capturado = True Then
                    ' With days in Cap1 and a percentage in Cap2, the total is days × daily salary
                    ' × Cap2/100. Cap2 is then overwritten as a fraction: 25 becomes 0.25.
                    If (.Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0) Then
                        .Item("21").Total = .Item("21").Cap1 * vTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                        .Item("21").Cap2 = .Item("21").Cap2 / 100
                    ElseIf (.Item("21").Cap3 <> 0 Or .Item("21").Cap3 = 0) Then
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                If Not vCONCEPTOSANUALES Is Nothing Then

                    Dim vCONCEPTO As CLS_CONCEPTO = vCONCEPTOSANUALES("EX21")
                    Dim vEXENTOXSM As Double

                    If vPERIODO.IsAnioInicio Then
                        vEXENTOXSM = v2xSM
                    Else
                        ' Unlike the anniversary routine, there is no string-equality check here.
                        ' Only the clamp to zero below guards the remaining cap.
                        vEXENTOXSM = v2xSM - CType(vCONCEPTO.AcumuladoAnual, Double)
                    End If

                    If vEXENTOXSM < 0 Then vEXENTOXSM = 0

                    ' Only two outcomes here. When the cap is used up, the exempt part is 0, not
                    ' 0.01, and the whole total goes to PGR1.
                    If vEXENTOXSM > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = vEXENTOXSM
                        .Item("PGR1").Total += (.Item("21").Total - vEXENTOXSM)
                        .Item("21").Exento = vEXENTOXSM
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else


                    If .Item("21").Total > v2xSM And .Item("21").Total > 0 Then

                        .Item("EX21").Total = v2xSM
                        .Item("PGR1").Total += (.Item("21").Total - v2xSM)
                        .Item("21").Exento = v2xSM
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If

                .Item("EXEN").Total += .Item("EX21").Total


            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 21A is fully taxable. With Cap1 and Cap2 set, it is days × daily salary ×
    ''' percentage/100. Otherwise a nonzero Cap3 is taken as the amount.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                If .Item("21A").Capturado = True Then
                    If (.Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0) Then
                        .Item("21A").Total = .Item("21A").Cap1 * vTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf (.Item("21A").Cap3 <> 0) Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                ' This is added to PGR1 even when the concept is not flagged as captured, using
                ' whatever Total it already holds.
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the total, without checking Capturado. When
    ''' all three are zero, Total keeps its prior value. The whole amount is taxable and goes to
    ''' PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a fixed amount. Otherwise Cap2 is treated as a 30-day amount and prorated by the
    ''' DVIG plus DVAC totals, which must already be computed. Example: Cap2 3000 with 14 + 1 days
    ''' gives 3000/30 × 15 = 1500.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = .Item("23").Cap2 / 30 * (.Item("DVIG").Total + .Item("DVAC").Total)
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule as concept 22, fully taxable into PGR1.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If
                .Item("PGR1").Total += .Item("24A").Total
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When no capture is nonzero, the previous Total is still added to PGR1 again.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The extra collections passed in are not used. Concept 28 is wholly exempt and adds nothing
    ''' to any PGR total.
    ''' </summary>
    Public Function p_28_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("28")

                ' When not captured, the existing Total is kept and still treated as exempt.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If

                .Exento = .Total
                .Gravado = .Total - .Exento


                ' The exempt amount accumulates in EX44, not in an EX28 concept and not in EXEN.
                mCONCEPTOS.Item("EX44").Total += .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_28_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a number of days paid at the daily salary, and Cap2 is a fixed amount. Its exempt
    ''' cap is thirty times the zone minimum salary, less the EX30 already used this year. mANUALES
    ''' is read with no Nothing check, so a missing collection ends in the catch.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still read as days, so a zero Cap1 gives a zero
                ' total.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            ' Example: a zone minimum of 200 gives a cap of 6000. After 2000 of EX30 already used,
            ' 4000 remains.
            Dim v30xZONA As Double = gPARAMS02.SalarioMinimoZona * 30
            If CStr(v30xZONA) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                v30xZONA = 0
            Else
                v30xZONA -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' A used-up or negative remaining cap becomes 0.01, so one cent is always booked as
            ' exempt.
            v30xZONA = CDbl(IIf(v30xZONA <= 0, 0.01, v30xZONA))


            ' Example continued: a total of 5000 against 4000 remaining gives EX30 4000 and PGR2
            ' += 1000. In the else branch, PGR2 is increased by zero.
            If mCONCEPTOS.Item("30").Total > v30xZONA Then
                mCONCEPTOS.Item("EX30").Total = v30xZONA
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = v30xZONA
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, the first nonzero capture becomes the total, or 0 if none is set. The exempt
    ''' cap is fifteen times GetSalarioMinimo_, and the taxable rest goes to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ' No annual accumulation is consulted, so the full cap applies in every period in
                ' which this routine runs.
                Dim v2xSM As Double = CDbl(GetSalarioMinimo_(vTRABAJADOR, vPERIODO) * 15)
                If .Item("31").Total > v2xSM Then
                    .Item("EX31").Total = v2xSM
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = v2xSM
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike concept 31, concepts 31A and 31B are fully taxable and go to PGR1 rather than PGR3.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function

End Class
