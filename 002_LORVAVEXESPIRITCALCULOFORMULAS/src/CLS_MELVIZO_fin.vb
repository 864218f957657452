' Computes one worker's settlement over a shared concept collection, mCONCEPTOS, whose items are
' keyed by codes such as "10", "30", "EX30", "PGR1" and "EXEN". Each p_ step prices a perception,
' splits its Total into Exento and Gravado, and adds taxable parts to the PGR1 or PGR2 bucket and
' some exempt parts to EXEN; d_ steps compute deductions, among them tax from PGR1; c_ steps count
' days, share out exemptions and net the totals. Most steps first honour a manual entry: when
' Capturado is set, a non-zero Cap1, Cap2 or Cap3 replaces the computed value.
' ProcesarCalculoFiniquito fixes the call order, which matters because later steps read totals
' that earlier ones wrote. Each step traps its own exceptions and shows a message box, so a
' failing step leaves its concepts partly set while the run goes on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Settlement variant of CLS_MELVIZO: it overrides some calculation steps and adds others for
''' settlements. The functions declare no return type and set no return value, so every result
''' travels through the collections passed in.
''' </summary>
Public Class CLS_MELVIZO_fin
    Inherits CLS_MELVIZO

    ''' <summary>
    ''' Prices concepts 10, 11, 17 and 18 and splits each into exempt and taxable parts under one
    ''' shared ceiling. Concept 10 pays SueldoDiario/8 per hour, twice, over Cap1 hours, and concept
    ''' 11 pays it three times. Concepts 17 and 18 pay twice SueldoDiario per Cap1 unit. Example:
    ''' SueldoDiario 400 and 6 hours give 400/8*2*6 = 600 for concept 10.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim SalarioMinimo_ As Double
                Dim Factor_Exento_ As Integer
                Dim Maximo_Exento_ As Double

                ' Totals of 10, 11 and EX10 start at zero, so the sums below do not build on
                ' values these codes held before the call.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                'NO DULICAR EL IMPORTE DEL 200 %
                'LEY FEDERAL DEL TRABAJO
                'ARTICULO 67
                'SI EL IMPORTE DEL 50 % NO ES MAYOR DE SALARIO MINIMO SE EXENTA EL IMPORTE GOBIERNO FEDERAL
                'SEGUN PARRAFO SEGUNDO

                Factor_Exento_ = IIf(.Item("10").Cap1 < 9, 1, 2)

                ' Factor_Exento_ is 1 when concept 10's Cap1 is below 9 and 2 otherwise, so the
                ' ceiling is SalarioMinimo_ times 5 or times 10. Example: SalarioMinimo_ 200 with
                ' Cap1 6 gives Maximo_Exento_ 1000, and Cap1 10 gives 2000. The same ceiling is
                ' applied again to 17 and 18 below.
                If .Item("10").Capturado = True Then
                    SalarioMinimo_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Maximo_Exento_ = SalarioMinimo_ * 5 * Factor_Exento_

                    .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1

                    ' When the daily wage does not exceed SalarioMinimo_, the whole amount is
                    ' exempt, Gravado is zero and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= SalarioMinimo_ Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above that wage, half the amount is exempt as long as that half fits
                        ' under the ceiling, and the other half goes to PGR1. Example: a total of
                        ' 600 has a half of 300, which is at most 1000, so EX10 is 300 and PGR1
                        ' grows by 300.
                        If .Item("10").Total / 2 <= Maximo_Exento_ Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' When the half exceeds the ceiling, the exemption stops at
                            ' Maximo_Exento_ and everything above it is taxable. Example: a total
                            ' of 2400 against a ceiling of 1000 gives EX10 1000 and adds 1400 to
                            ' PGR1.
                            .Item("EX10").Total = Maximo_Exento_
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - Maximo_Exento_)
                            .Item("10").Exento = Maximo_Exento_
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                ' Concept 11 has no exemption: its whole amount goes to PGR1 and to Gravado.
                If .Item("11").Capturado = True Then

                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If

                ' Concept 17 draws only on the ceiling left after EX10, so 10, 17 and 18 must be
                ' priced in this order.
                If .Item("17").Capturado = True Then

                    SalarioMinimo_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Maximo_Exento_ = SalarioMinimo_ * 5 * Factor_Exento_

                    .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    ''' "NORMAL DE 8 AM A 2 PM"

                    If mTRABAJADOR.SueldoDiario <= SalarioMinimo_ Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else

                        ' Example: ceiling 1000, EX10 300 and a total of 1600 for concept 17 give
                        ' 800 + 300 = 1100, which is over 1000, so EX17 is 700 and PGR1 grows by
                        ' 1600 - 700 = 900.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= Maximo_Exento_ Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = Maximo_Exento_ - .Item("EX10").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = Maximo_Exento_ - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If


                    End If

                End If

                ' Concept 18 follows the same rule as 17, with the ceiling reduced by both EX10
                ' and EX17.
                If .Item("18").Capturado = True Then
                    ''' "NORMAL DE 2 PM A 8 PM"

                    SalarioMinimo_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Maximo_Exento_ = SalarioMinimo_ * 5 * Factor_Exento_

                    .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1

                    If mTRABAJADOR.SueldoDiario <= SalarioMinimo_ Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else

                        ' Example: ceiling 1000, EX10 300, EX17 500 and a total of 600 for concept
                        ' 18 give 300 + 800, which is over 1000, so EX18 is 200 and 400 is
                        ' taxable.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= Maximo_Exento_ Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total / 2)
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = Maximo_Exento_ - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = Maximo_Exento_ - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If


                    End If


                End If

                ' EXEN is added to, not reset, so it keeps exempt amounts that other steps post
                ' during the same run.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total

            End With
        Catch ex As Exception
            ' The error is shown and swallowed, so the caller goes on with whatever totals were
            ' set before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Prices concept 20A for the settlement. A captured entry takes Cap1 as an amount, or else
    ''' Cap2 as days priced at SueldoDiario. Otherwise the days earned since the last anniversary
    ''' are derived from PrestacionVacaciones. On both paths the whole amount is taxable and is
    ''' added to PGR1.
    ''' </summary>
    Public Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim Dproporcional_ As Double
                Dim Dias_por_anio As Integer
                Dim Pago_vacaciones As Double
                Dim PrimaVacacionalPorciento As Double

                Dim Vacaciones_proporcionales As Double

                ' DIAS PROPORCIONALES 
                '-----------+------+----------------------------------------------------------------------------+

                'VACACIONES APARTE deberia calcularse de acuerdo a los dias descontados de vacaciones en la nominda
                'SUPONES EL REGISTRO CAPTURADO
                If .Item("20A").Capturado = True Then
                    ' Cap1 wins over Cap2. With both at zero the total is zero and the function
                    ' still leaves without computing proportional days.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1
                    ElseIf .Item("20A").Cap2 <> 0 Then  'DIAS
                        .Item("20A").Total = .Item("20A").Cap2 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = 0
                    End If
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total

                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ' Leaving here skips the proportional calculation below, so a captured entry
                    ' replaces it entirely.
                    Exit Function
                End If

                ' fnUltimoAniversario works from today's date, not from FechaBaja, so when
                ' FechaBaja falls before that anniversary the start moves back one year. Example:
                ' an anniversary of 15 June this year and a FechaBaja of 1 May give a start of 15
                ' June last year.
                Dim FechaInicio_ = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                If mTRABAJADOR.FechaBaja < FechaInicio_ Then
                    FechaInicio_ = DateAdd(DateInterval.Year, -1, FechaInicio_)
                End If

                ' The +1 makes the count inclusive: a start date equal to FechaBaja gives 1 day.
                Dias_por_anio = DateDiff(DateInterval.Day, FechaInicio_, mTRABAJADOR.FechaBaja) + 1
                ' Example: PrestacionVacaciones 12 over 73 days gives 12/365*73 = 2.4 days, and at
                ' SueldoDiario 300 that pays 720.
                Dproporcional_ = mTRABAJADOR.PrestacionVacaciones / 365
                Vacaciones_proporcionales = Dproporcional_ * Dias_por_anio

                Pago_vacaciones = Vacaciones_proporcionales * mTRABAJADOR.SueldoDiario

                'Agregado el 02 agosto 2009 para calcular prima sobre el proporcional de vacaciones

                PrimaVacacionalPorciento = (Pago_vacaciones + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                ' Cap1 is overwritten with the computed days, so the concept shows the days behind
                ' the amount.
                .Item("20A").Cap1 = Vacaciones_proporcionales
                .Item("20A").Total = Pago_vacaciones
                .Item("PGR1").Total = .Item("PGR1").Total + (Pago_vacaciones)

                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_MELVIZO_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Computes concept 30 for the part of the year worked, then caps its exempt part with a yearly
    ''' limit that takes account of EX30 already granted this year in mANUALES. Unlike most
    ''' perceptions, its taxable part goes to PGR2 rather than PGR1.
    ''' </summary>
    Public Overrides Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                Dim Dia As Integer
                Dim Dias_Laborables As Integer
                Dim dTemp As Double
                Dim MesDiv As Double
                Dim Dias_por_mes As Integer
                Dim Diez_por_ciento As Double
                Dim dFechaInicio As Date
                Dim Dias_Inhabiles As Integer
                Dim dsNodo As DataTable
                Dim sCriterio As String
                Dim drNodos() As DataRow

                ' A captured 30 takes the first non-zero of Cap1, Cap2 and Cap3 as the amount, and
                ' the exemption split below still applies to it.
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    ElseIf .Item("30").Cap3 <> 0 Then
                        .Item("30").Total = .Item("30").Cap3
                    Else
                        .Item("30").Total = 0
                    End If
                Else


                    ' The window starts on 1 January of the FechaBaja year.
                    dFechaInicio = New Date(mTRABAJADOR.FechaBaja.Year, 1, 1)
                    ' A worker hired during the FechaBaja year counts from the hire date instead
                    ' of 1 January.
                    If mTRABAJADOR.FechaIngreso >= dFechaInicio Then
                        dFechaInicio = mTRABAJADOR.FechaIngreso()
                    End If

                    ' When GetAusentismos returns Nothing, Dias_Inhabiles stays zero and no day is
                    ' deducted.
                    dsNodo = mTRABAJADOR.GetAusentismos()
                    If Not dsNodo Is Nothing Then
                        ' The filter counts rows of type F or S dated inside the window. Dates are
                        ' written month first between # marks, the form DataTable expressions read
                        ' as date literals.
                        sCriterio = "(fecha_ausentismo>=#" &
                        Format(dFechaInicio, "MM/dd/yyyy") &
                        "#) AND (fecha_ausentismo<=#" &
                        Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") &
                        "#) AND (tipo_ausentismo IN ('F','S'))"

                        drNodos = dsNodo.Select(sCriterio)
                        Dias_Inhabiles = drNodos.Length
                    End If

                    ' Example: a window from 1 January to 31 March gives a difference of 89, and 2
                    ' matching rows plus the +1 below give Dia 88.
                    Dia = DateDiff(DateInterval.Day, dFechaInicio, mTRABAJADOR.FechaBaja)
                    Dia = Dia - Dias_Inhabiles
                    ' A FechaBaja before the window start would leave Dia negative, so that case
                    ' pays nothing.
                    If mTRABAJADOR.FechaBaja >= dFechaInicio Then
                        Dia = Dia + 1
                    Else
                        Dia = 0
                    End If

                    ' Days earned are PrestacionAguinaldo/365 for each day counted. Example: 15
                    ' and Dia 88 give about 3.62 days, and at SueldoDiario 300 about 1084.93.
                    MesDiv = mTRABAJADOR.PrestacionAguinaldo / 365
                    Dias_Laborables = Dia
                    dTemp = MesDiv * Dias_Laborables * mTRABAJADOR.SueldoDiario


                    .Item("30").Cap1 = MesDiv * Dias_Laborables 'Dias
                    .Item("30").Total = dTemp

                End If

                ' The yearly exempt limit is 30 times the GetSalarioMinimo_ value, less EX30
                ' already accumulated this year, floored at zero. Example: 200*30 = 6000, less
                ' 5500, leaves 500.
                Diez_por_ciento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                'aguinaldo exento que se tomo en cuenta en ley de trabajo
                Diez_por_ciento = Diez_por_ciento - mANUALES.Item("EX30").AcumuladoAnual
                Diez_por_ciento = IIf(Diez_por_ciento < 0, 0, Diez_por_ciento)

                ' Only the amount above the remaining limit is taxable. Example: 1084.93 against
                ' 500 gives EX30 500 and adds 584.93 to PGR2. A total at or under the limit is
                ' fully exempt and adds nothing to PGR2.
                If .Item("30").Total > Diez_por_ciento Then
                    .Item("EX30").Total = Diez_por_ciento
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = Diez_por_ciento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_MELVIZO_fin.p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices concept 32 from a manual entry or from mFINIQUITO. It sets only Total and Cap1. The
    ''' exempt and taxable split is left to c_EXENTOS_INDEMNIZACION_, which must run afterwards.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)


        Try

            With mCONCEPTOS
                If .Item("32").Capturado = True Then
                    ' When captured, Cap1 is a count of days priced at SueldoDiario and Cap2 is a
                    ' flat amount.
                    If .Item("32").Cap1 <> 0 Then
                        .Item("32").Total = .Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("32").Cap2 <> 0 Then
                        .Item("32").Total = .Item("32").Cap2
                    Else
                        .Item("32").Total = 0
                    End If
                Else
                    ' The mFINIQUITO fields are tried in the order amount, months, days, and the
                    ' first non-zero one wins; in each branch Cap1 ends up holding days. Example:
                    ' 3 months give 90 days, which pay 27000 at SueldoDiario 300. When all three
                    ' fields are zero the concept keeps its earlier values.
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        ' An amount is turned back into days by dividing by SueldoDiario, so
                        ' 27000/300 gives 90.
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario()
                        .Item("32").Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Item("32").Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario()
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                        .Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario()
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("CLS_MELVIZO_fin.p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices concept 32A the same way as p_32_GRATIFICACION_RETIRO_, using the Antiguedad fields
    ''' of mFINIQUITO. Its exemption is likewise set later by c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mFINIQUITO As CLS_FINIQUITO)


        Try

            With mCONCEPTOS
                If .Item("32A").Capturado = True Then
                    If .Item("32A").Cap1 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("32A").Cap2 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap2
                    Else
                        .Item("32A").Total = 0
                    End If
                Else
                    ' The first non-zero of AntiguedadMonto, AntiguedadMeses (at 30 days each) and
                    ' AntiguedadDias decides the total. Example: 45 days at SueldoDiario 300 give
                    ' 13500.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Item("32A").Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                        .Item("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                        .Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_MELVIZO_fin.p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Prices concept 33 on a daily base capped at twice the GetSalarioMinimo_ value.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim Salario_Minimo As Double
                ' The cap applies on both the captured and the computed paths: a SueldoDiario
                ' above 2*Salario_Minimo is replaced by 2*Salario_Minimo.
                Salario_Minimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                If .Item("33").Capturado = True Then
                    If .Item("33").Cap1 <> 0 Then
                        ' When captured, Cap1 is a count of days priced at the capped base, and
                        ' Cap2 is a flat amount that bypasses the cap.
                        If mTRABAJADOR.SueldoDiario > Salario_Minimo * 2 Then
                            .Item("33").Total = .Item("33").Cap1 * (Salario_Minimo * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    ' The computed total is base * PrimaAntiguedad * Antiguedad. Example:
                    ' Salario_Minimo 200 and SueldoDiario 500 give a base of 400, and
                    ' PrimaAntiguedad 12 with Antiguedad 5 give 24000. At SueldoDiario 350 the
                    ' base stays 350 and the total is 21000.
                    If mTRABAJADOR.SueldoDiario > Salario_Minimo * 2 Then
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = (Salario_Minimo * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad

                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("CLS_MELVIZO_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Prices concept 45 for the days in the period and splits it into exempt and taxable parts.
    ''' The exempt part is also added to EXEN and the taxable part to PGR1.
    ''' </summary>
    Public Overrides Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Prima_Dominical As Double
            Dim PDP45_ As Double
            Dim VD95_ As Double
            Dim PD90_ As Double
            Dim SM_ As Double
            Dim FA_ As Double
            Dim aSM15d2 As Double
            Dim RealSale As Double
            Dim Exento49_ As Double

            ' PD90_ is the period's day count, DVIG + DVAC + DPEND, so the day steps must run
            ' before this one.
            PD90_ = mCONCEPTOS.Item("DVIG").Total + _
                    mCONCEPTOS.Item("DVAC").Total + _
                    mCONCEPTOS.Item("DPEND").Total

            SM_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' aSM15d2 first holds the ceiling for the computed amount: the GetSalarioMinimo_ value
            ' times 15.2, rounded to a whole number. Math.Round with no mode sends a .5 to the
            ' even neighbour. Example: 200*15.2 = 3040.
            aSM15d2 = SM_ * 15.2
            aSM15d2 = Math.Round(aSM15d2, 0)

            With mCONCEPTOS

                If .Item("45").Capturado = True Then
                    If .Item("45").Cap1 <> 0 Then
                        RealSale = .Item("45").Cap1
                    ElseIf .Item("45").Cap2 <> 0 Then
                        RealSale = .Item("45").Cap2
                    ElseIf .Item("45").Cap3 <> 0 Then
                        RealSale = .Item("45").Cap3
                    Else
                        RealSale = 0
                    End If
                Else
                    ' The daily rate comes from gPARAMS02: ValesDespensaSc when the trimmed
                    ' TipoTrabajador starts with "S", ValesDespensaCc otherwise. An empty
                    ' TipoTrabajador gives an empty Mid and takes ValesDespensaCc.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        FA_ = gPARAMS02.ValesDespensaSc
                    Else
                        FA_ = gPARAMS02.ValesDespensaCc
                    End If

                    ' Example: a rate of 50 over 15 days gives 750, which is under the 3040
                    ' ceiling, so it stands.
                    RealSale = FA_ * PD90_

                    If RealSale > aSM15d2 Then
                        RealSale = aSM15d2
                    End If
                End If

                ' Rounds to a whole amount, and only a fraction strictly above 0.5 goes up: 123.51
                ' becomes 124, while 123.5 and 123.4 become 123. Captured amounts are rounded too.
                If (RealSale - Math.Truncate(CDec(RealSale))) > 0.5 Then
                    RealSale = Math.Truncate(CDec(RealSale)) + 1
                Else
                    RealSale = Math.Truncate(CDec(RealSale))
                End If

                .Item("45").Total = RealSale

                ' aSM15d2 is reused as the exemption limit, the GetSalarioMinimo_ value times the
                ' days. Example: 200*15 = 3000, so 750 is fully exempt and nothing is added to
                ' PGR1.
                aSM15d2 = SM_ * PD90_

                Exento49_ = IIf(.Item("45").Total <= aSM15d2, .Item("45").Total, aSM15d2)
                .Item("EX49").Total = Exento49_
                .Item("EXEN").Total += .Item("EX49").Total

                .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)

                .Item("45").Exento = Exento49_
                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 70 takes Cap1 when captured. Captured or not, its Total is added to PGR1 in full and
    ''' marked taxable, so an uncaptured 70 adds whatever Total it already holds.
    ''' </summary>
    Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("70").Capturado = True Then
                    .Item("70").Total = .Item("70").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("70").Total)


                .Item("70").Exento = 0
                .Item("70").Gravado = .Item("70").Total - .Item("70").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes tax for the period. The taxable amount is turned into a monthly equivalent, taxed
    ''' by bracket, scaled back to the days paid, and reduced by a credit from a second table. From
    ''' the second period of a month on, the tax and credit already booked this month in mANUALES
    ''' are subtracted, so the month is taxed as a whole.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim Carga As Double
                Dim Cta_fija As Double
                Dim Impuesto As Double
                Dim Carga_min As Double
                Dim CtaFjMens As Double

                Dim Porciento As Double
                Dim ImpFinal As Double
                Dim Ftable As DataTable
                Dim tablaIsptC As CLS_TABLAS_IMPUESTOS
                Dim DemasInterior As Double
                Dim Por_ciento_exceso As Double
                Dim Cred_al_Salario As Double
                Dim Subsidio As Double
                Dim ImpuestoAclado As Double
                Dim tablaIsptC115 As CLS_TABLAS_IMPUESTOS
                Dim Dias_trabajados_ As Double
                Dim Dias_pendie_ As Double

                ' A captured 51, or failing that a captured 51A, fixes the tax from a non-zero
                ' Cap1 and skips the whole calculation. With Cap1 at zero, the Total stays as it
                ' was.
                If .Item("51").Capturado = True Then

                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    End If

                ElseIf .Item("51A").Capturado = True Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    End If

                Else

                    ' Dias_trabajados_ is the period's days. The accumulated figure sums the same
                    ' three day codes already booked this month.
                    Dias_trabajados_ = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

                    Dim Dias_trabajados_acumulados_ = mANUALES.Item("DVIG").AcumuladoMensual + _
                                     mANUALES.Item("DPEND").AcumuladoMensual + _
                                     mANUALES.Item("DVAC").AcumuladoMensual


                    ' In the month's first period only this period counts; otherwise PGR1 and days
                    ' already booked this month are added in. Either way the amount is scaled to
                    ' 30.4166 days. Example: PGR1 3000 over 15 days gives 3000/15*30.4166, about
                    ' 6083.32. With no days, the raw amount is used.
                    If mPERIODO.IsMesInicio Then
                        If Dias_trabajados_ > 0 Then
                            Carga = .Item("PGR1").Total / Dias_trabajados_ * 30.4166
                        Else
                            Carga = .Item("PGR1").Total
                        End If
                    Else
                        'para importar correctamente el gravable mensual
                        If (Dias_trabajados_ + Dias_trabajados_acumulados_) > 0 Then
                            Carga = (.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual) / (Dias_trabajados_ + Dias_trabajados_acumulados_) * 30.4166
                        Else
                            Carga = (.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual)
                        End If

                    End If

                    ' A manual PGR1 replaces the bucket and recomputes Carga from this period's
                    ' days alone, without the accumulated month figures.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        Carga = .Item("PGR1").Total / Dias_trabajados_ * 30.4166
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        Carga = .Item("PGR1").Total / Dias_trabajados_ * 30.4166
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        Carga = .Item("PGR1").Total / Dias_trabajados_ * 30.4166
                    End If
                    ' Both lookups take the monthly equivalent: table 113 gives the tax bracket
                    ' and table 115 the credit.
                    tablaIsptC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Carga)
                    tablaIsptC115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Carga)

                    Carga_min = tablaIsptC.LimiteInferior
                    CtaFjMens = tablaIsptC.CuotaFija
                    Por_ciento_exceso = tablaIsptC.Excedente / 100

                    ' Bracket formula: the excess over LimiteInferior times Excedente percent,
                    ' plus CuotaFija. Example: LimiteInferior 5000, Excedente 10 and CuotaFija 300
                    ' applied to 6083.32 give 108.33 + 300 = 408.33.
                    ImpFinal = ((Carga - Carga_min) * Por_ciento_exceso) + CtaFjMens

                    ' The tax is scaled back from 30.4166 days to the days paid, so
                    ' 408.33/30.4166*15 is about 201.37. Later periods scale to all days booked
                    ' this month and subtract the IMP1 already booked, so only the difference
                    ' lands in this period.
                    If mPERIODO.IsMesInicio Then
                        If Dias_trabajados_ > 0 Then
                            ImpFinal = ImpFinal / 30.4166 * Dias_trabajados_
                        End If
                        .Item("IMP1").Total = ImpFinal
                    Else
                        If Dias_trabajados_ + Dias_trabajados_acumulados_ > 0 Then
                            ImpFinal = ImpFinal / 30.4166 * (Dias_trabajados_ + Dias_trabajados_acumulados_)
                        End If
                        .Item("IMP1").Total = ImpFinal - mANUALES.Item("IMP1").AcumuladoMensual
                    End If


                    '-----------+------+----------------+--------------------------------------------------+
                    '    302    | 30.2 | SUBSIDIO       |                                         Decena D         ³
                    '-----------+------+----------------+--------------------------------------------------+

                    Cred_al_Salario = tablaIsptC115.CuotaFija
                    ' The credit, taken from table 115's CuotaFija, is scaled and netted against
                    ' earlier periods in the same way as the tax.
                    If mPERIODO.IsMesInicio Then
                        If Dias_trabajados_ > 0 Then
                            Cred_al_Salario = Cred_al_Salario / 30.4166 * Dias_trabajados_
                        End If
                        .Item("CRED").Total = Cred_al_Salario
                    Else
                        If Dias_trabajados_ + Dias_trabajados_acumulados_ > 0 Then
                            Cred_al_Salario = Cred_al_Salario / 30.4166 * (Dias_trabajados_ + Dias_trabajados_acumulados_)
                        End If
                        .Item("CRED").Total = Cred_al_Salario - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' A non-zero manual CRED value overrides the computed credit, checked in the
                    ' order Cap1, Cap2, Cap3.
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    ' Net tax is IMP1 - CRED. A positive result goes to 51, and a credit larger
                    ' than the tax leaves both 51 and 51A at zero.
                    ImpuestoAclado = .Item("IMP1").Total - .Item("CRED").Total

                    If ImpuestoAclado > 0 Then
                        .Item("51").Total = ImpuestoAclado
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If


                End If


                ' A manual IMP1 is applied after 51 has been set, so it changes the IMP1 shown but
                ' not the tax already placed in 51.
                If .Item("IMP1").Capturado = True Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If

                End If




            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxes the taxable parts of concepts 30 and 21 when their Reglamento is 86. The monthly
    ''' salary is taxed with and without a monthly share of the extra income, and the increase per
    ''' unit of share is applied to the whole taxable amount. The results for the two concepts are
    ''' summed into 51B.
    ''' </summary>
    Overrides Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim SdoContraProporcional_ As Double
        Dim AguinaldoProporcional_ As Double
        Dim PrimaVacacionalProporcional_ As Double
        Dim AumentoIsptDeAguinaldoMes31Dic_ As Double
        Dim FactorImpuestoBrutoProporcional_ As Double
        Dim ImpuestoBrutoProporcional_ As Double
        Dim ImpuestoBrutoAguinaldo_ As Double
        Dim Dias_por_anio As Double
        Dim Dias_por_mes As Double
        Dim SdoContraMes31Dic_ As Double
        Dim SdoContraPrima_ As Double
        Dim CalculoReglamento_ As New CLS_IMPUESTOS
        Dim CalculoAguinaldo_ As New CLS_IMPUESTOS
        Dim CalculoPrima_ As New CLS_IMPUESTOS

        Try

            With mCONCEPTOS

                'Por aplicacion de Art. No. 86 de LFT
                Dim Dias_por_mes_ As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' The monthly base is SueldoDiario times the number of days in the month of the
                ' period's FechaInicial, for example 300*31 = 9300.
                SdoContraProporcional_ = mTRABAJADOR.SueldoDiario * Dias_por_mes_
                CalculoReglamento_.CalculoReglamento113_(SdoContraProporcional_)

                'Aguinaldo
                If .Item("30").Reglamento = 86 Then

                    ' Only the taxable part, Total - EX30, is used, so p_30_AGUINALDO_ must have
                    ' set EX30 first. The monthly share divides by 365 and multiplies by 30.4, so
                    ' 3650 gives 304.
                    AguinaldoProporcional_ = .Item("30").Total - .Item("EX30").Total
                    Dias_por_anio = (AguinaldoProporcional_ / 365) * 30.4

                    SdoContraMes31Dic_ = SdoContraProporcional_ + Dias_por_anio

                    CalculoAguinaldo_.CalculoReglamento113_(SdoContraMes31Dic_)
                    ' Example: if the tax on 9604 is 30 more than the tax on 9300, the factor is
                    ' 30/304, about 0.0987, and the tax is 3650*0.0987, about 360.2. A zero share
                    ' skips the division and yields zero.
                    AumentoIsptDeAguinaldoMes31Dic_ = CalculoAguinaldo_.ISPT - CalculoReglamento_.ISPT

                    If Dias_por_anio <> 0 Then
                        FactorImpuestoBrutoProporcional_ = AumentoIsptDeAguinaldoMes31Dic_ / Dias_por_anio
                        ImpuestoBrutoProporcional_ = AguinaldoProporcional_ * FactorImpuestoBrutoProporcional_
                    Else
                        ImpuestoBrutoProporcional_ = 0
                    End If

                Else
                    ImpuestoBrutoProporcional_ = 0
                End If

                'Prima vacacional
                If .Item("21").Reglamento = 86 Then

                    ' Concept 21 follows the same steps using EX21, and its result is stored in
                    ' ImpuestoBrutoAguinaldo_ despite that name.
                    PrimaVacacionalProporcional_ = .Item("21").Total - .Item("EX21").Total
                    Dias_por_mes = (PrimaVacacionalProporcional_ / 365) * 30.4

                    SdoContraPrima_ = SdoContraProporcional_ + Dias_por_mes

                    CalculoPrima_.CalculoReglamento113_(SdoContraPrima_)
                    AumentoIsptDeAguinaldoMes31Dic_ = CalculoPrima_.ISPT - CalculoReglamento_.ISPT

                    If Dias_por_mes <> 0 Then
                        FactorImpuestoBrutoProporcional_ = AumentoIsptDeAguinaldoMes31Dic_ / Dias_por_mes
                        ImpuestoBrutoAguinaldo_ = PrimaVacacionalProporcional_ * FactorImpuestoBrutoProporcional_
                    Else
                        ImpuestoBrutoAguinaldo_ = 0
                    End If

                Else
                    ImpuestoBrutoAguinaldo_ = 0
                End If

                ' 51B is overwritten with the sum, so it becomes zero when neither concept has
                ' Reglamento 86.
                .Item("51B").Total = ImpuestoBrutoProporcional_ + ImpuestoBrutoAguinaldo_

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Taxes the PGR3 bucket at the average rate of the monthly salary: the tax on SueldoDiario
    ''' times the month's days, divided by that salary, times PGR3. Example: a salary of 9300 taxed
    ''' 900 gives about 0.0968, and PGR3 500 gives about 48.39. A captured 51C replaces the result
    ''' with the first non-zero of Cap1 to Cap3, or with zero.
    ''' </summary>
    Overrides Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        'SE AGREGO PARA AJUSTAR EL PGR3
        Dim Dias_por_mes_ As Integer
        Dim SdoContraProporcional_ As Double
        Dim CalculoReglamento_ As New CLS_IMPUESTOS
        Dim PrimaDominical_ As Double
        Dim ImpuestoBrutoPrimaDominical_ As Double

        Dim FactorImpuestoBrutoPrimaDominical_ As Double

        Try

            'Por aplicacion de Art. No. 79 de LFT
            With mCONCEPTOS

                Dias_por_mes_ = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SdoContraProporcional_ = mTRABAJADOR.SueldoDiario * Dias_por_mes_

                CalculoReglamento_.CalculoReglamento113_(SdoContraProporcional_)

                FactorImpuestoBrutoPrimaDominical_ = CalculoReglamento_.ISPT / SdoContraProporcional_
                PrimaDominical_ = .Item("PGR3").Total
                ImpuestoBrutoPrimaDominical_ = PrimaDominical_ * FactorImpuestoBrutoPrimaDominical_
                .Item("51C").Total = ImpuestoBrutoPrimaDominical_
                If .Item("51C").Capturado = True Then
                    If .Item("51C").Cap1 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap1
                    ElseIf .Item("51C").Cap2 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap2
                    ElseIf .Item("51C").Cap3 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap3
                    Else
                        .Item("51C").Total = 0
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 58 changes only when captured: it takes Cap1 when that is non-zero and zero
    ''' otherwise. When not captured, it keeps its Total.
    ''' </summary>
    Public Overrides Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("58").Capturado = True Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 60 changes only when captured and one of Cap1 to Cap3 is non-zero, and it takes the
    ''' first such value.
    ''' </summary>
    Public Overrides Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("60").Capturado = True Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the balance owed as concept 71 at settlement and posts the same computed amount to
    ''' EX44.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                Dim Empleado_Total As Double

                With mCONCEPTOS

                    ' Marking 71 as captured makes Cap1 the amount even when Cap1 is zero.
                    ' Otherwise a non-zero Cap1, Cap2 or Cap3 wins, in that order.
                    If .Item("71").Cap1 <> 0 Or .Item("71").Capturado = True Then
                        .Item("71").Total = .Item("71").Cap1
                    ElseIf .Item("71").Cap2 <> 0 Then
                        .Item("71").Total = .Item("71").Cap2
                    ElseIf .Item("71").Cap3 <> 0 Then
                        .Item("71").Total = .Item("71").Cap3
                    Else

                        ' The computed balance is twice the yearly 42, less the 71 already paid
                        ' this year, less the yearly 44 and 44A, plus twice this period's 54.
                        ' Example: 5000*2 - 0 - 1000 + 200*2 = 9400. Because 54 is read from
                        ' mCONCEPTOS, d_54_FONDO_AHORRO_ must run first.
                        Empleado_Total = mACUMULADOS.Item("42").AcumuladoAnual * 2

                        .Item("71").Total = Empleado_Total - (mACUMULADOS.Item("71").AcumuladoAnual)
                        .Item("71").Total = .Item("71").Total - (mACUMULADOS.Item("44").AcumuladoAnual + mACUMULADOS.Item("44A").AcumuladoAnual)
                        .Item("71").Total = .Item("71").Total + (.Item("54").Total * 2)

                        mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("71").Total
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the period's rows for this worker in the global gdtFALTAS table and records them in
    ''' DAUS. It does nothing unless DiasTrabajados is above zero.
    ''' </summary>
    Public Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim NumDias_ As Integer
                Dim NumDias2_ As Integer
                Dim ausentismos_() As DataRow
                Dim DescVig_ As Double
                Dim criterio_ As String

                NumDias_ = 0
                NumDias2_ = 0

                If Not .DiasTrabajados <= 0 Then
                    ' The filter matches the worker's Clave, with quotes doubled so the value
                    ' stays a literal, and the period bounds written as dd/MM/yyyy text. This
                    ' first pass counts types F, S and P.
                    criterio_ = "(cve146='" & .Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P')"
                    ausentismos_ = gdtFALTAS.Select(criterio_)

                    NumDias_ = ausentismos_.Length

                    ' The second pass counts types O and R. These add to DAUS but not to the DVIG
                    ' reduction.
                    criterio_ = "(cve146='" & .Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo='O' or tipo='R')"
                    ausentismos_ = gdtFALTAS.Select(criterio_)

                    NumDias2_ = ausentismos_.Length

                    ' Each F, S or P day also takes 0.1666 off DVIG and adds the same to DAUS.
                    ' Example: 3 such days and 1 of type O give DVIG - 0.4998 and DAUS 4.4998.
                    ' DVIG must therefore be set before this step.
                    If NumDias_ >= 1 Then
                        DescVig_ = NumDias_ * 0.1666
                        mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("DVIG").Total - DescVig_
                        mCONCEPTOS.Item("DAUS").Total = (NumDias_ + NumDias2_) + DescVig_
                    Else
                        mCONCEPTOS.Item("DAUS").Total = (NumDias_ + NumDias2_)
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Shares one exemption limit among concepts 32, 32A and 33, in that order, and writes each
    ''' concept's Exento, Gravado and matching EX code. It must run after all three totals are set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Antiguedad is rounded to whole years with Math.Round, which sends a .5 to the even
            ' neighbour, so 2.5 becomes 2. The limit is SalarioMinimoDf from gPARAMS02 times 90
            ' per year, so 200*90*5 = 90000.
            Dim Antiguedad As Integer = Math.Round(mTRABAJADOR.Antiguedad, 0)
            Dim SalMinnimo As Double = gPARAMS02.SalarioMinimoDf
            Dim ExentoLimite As Double = (SalMinnimo * 90 * Antiguedad)
            Dim Gravada_Suma = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
            Dim Gravada_Indemnizacion = mCONCEPTOS.Item("32").Total
            Dim Gravada_Indem_Ant = mCONCEPTOS.Item("32A").Total
            Dim Gravada_Prima_Ant = mCONCEPTOS.Item("33").Total
            Dim Exento_Indemniza As Double
            Dim Exento_Indem_Ant As Double
            Dim Exento_Prima_Ant As Double

            Exento_Indemniza = 0
            Exento_Indem_Ant = 0
            Exento_Prima_Ant = 0

            ' A sum of zero or less grants no exemption to any of the three concepts.
            If Gravada_Suma > 0 Then

                If Gravada_Suma <= ExentoLimite Then
                    Exento_Indemniza = Gravada_Indemnizacion
                    Exento_Indem_Ant = Gravada_Indem_Ant
                    Exento_Prima_Ant = Gravada_Prima_Ant
                Else
                    ' The limit is used up by 32 first, then 32A, then 33. Example: 60000, 20000
                    ' and 24000 against 90000 give exemptions of 60000, 20000 and 10000, leaving
                    ' 14000 of concept 33 taxable.
                    If Gravada_Indemnizacion >= ExentoLimite Then
                        Exento_Indemniza = ExentoLimite
                    Else
                        Exento_Indemniza = Gravada_Indemnizacion

                        If Gravada_Indem_Ant >= ExentoLimite - Exento_Indemniza Then
                            Exento_Indem_Ant = ExentoLimite - Exento_Indemniza
                        Else
                            Exento_Indem_Ant = Gravada_Indem_Ant
                            If Gravada_Prima_Ant >= ExentoLimite - Exento_Indemniza - Exento_Indem_Ant Then
                                Exento_Prima_Ant = ExentoLimite - Exento_Indemniza - Exento_Indem_Ant
                            Else
                                Exento_Prima_Ant = Gravada_Prima_Ant
                            End If
                        End If
                    End If
                End If
            Else
                Exento_Indemniza = 0
                Exento_Indem_Ant = 0
                Exento_Prima_Ant = 0
            End If

            mCONCEPTOS.Item("EX32").Total = Exento_Indemniza
            mCONCEPTOS.Item("EX32A").Total = Exento_Indem_Ant
            mCONCEPTOS.Item("EX33").Total = Exento_Prima_Ant
            mCONCEPTOS.Item("32").Exento = Exento_Indemniza
            mCONCEPTOS.Item("32A").Exento = Exento_Indem_Ant
            mCONCEPTOS.Item("33").Exento = Exento_Prima_Ant
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento


        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets FINI to PERC - DEDU only when TipoPago is cash. The comparison trims and upper-cases
    ''' TipoPago, so " efectivo " also matches.
    ''' </summary>
    Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                With mCONCEPTOS

                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total

                End With

            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the same net for TARJETA or CHEQUE. Any other TipoPago leaves FINI unchanged.
    ''' </summary>
    Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                With mCONCEPTOS

                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total

                End With

            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso that is at least one day before today, built
    ''' from Date.Now rather than from any settlement date.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer
        Dim ConvBis As Integer
        Dim fecha As Date
        Dim fechaA As String
        Dim Dias_Laborables As Integer


        Dia = FechaIngreso.Day

        ' A 29 February hire date becomes 28 February when the current year is not a leap year.
        If Mes = 2 And Dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) Then
                ConvBis = 0
            Else
                ConvBis = 1
            End If
        Else
            ConvBis = 0
        End If

        'iniciales
        If ConvBis Then
            ' The date text is built day first and parsed by Convert.ToDateTime with the current
            ' culture, so it relies on a culture that reads the day before the month.
            fechaA = CInt(Dia - 1) & "/" & Mes & "/" & Date.Now.Year.ToString
        Else
            fechaA = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
        End If

        fecha = Convert.ToDateTime(fechaA)
        ' DateDiff counts day boundaries, so this year's anniversary is kept only if today is at
        ' least one day past it. On the anniversary itself the result is 0 and the previous year
        ' is used.
        Dias_Laborables = DateDiff(DateInterval.Day, fecha, Date.Now)

        If Dias_Laborables > 0 Then
            Return fecha
        End If

        'Finales
        If Mes = 2 And Dia = 29 AndAlso Not DateTime.IsLeapYear(Date.Now.Year - 1) Then

            ConvBis = 1

        Else

            ConvBis = 0

        End If

        If ConvBis Then
            ' This is the previous year's anniversary, again moved to 28 February when that year
            ' has no 29 February. Example: a hire date of 15 June and a current date of 10 May
            ' give 15 June of last year.
            fechaA = CInt(Dia - 1) & "/" & Mes & "/" & Date.Now.Year - 1
        Else
            fechaA = Dia & "/" & Mes & "/" & Date.Now.Year - 1
        End If
        fecha = Convert.ToDateTime(fechaA)

        Return fecha

    End Function

    ''' <summary>
    ''' Runs the whole settlement for one worker in a fixed order. Steps read what earlier ones
    ''' wrote in mCONCEPTOS, so moving a call can change results without any error. LiqPrestamos is
    ''' passed only to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, _
                                        ByVal LiqPrestamos As Boolean)
        Try
            With Me

                ' Day counts come first because vouchers and tax read DVIG, DVAC and DPEND, and
                ' c_DAUS_DIAS_AUSENTISMO_ reduces the DVIG set just before it.
                .c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' p_10_HORAS_EXTRAS_ adds to PGR1 and EXEN before the aggregate steps read them.
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_30_AGUINALDO_ must precede d_51B_REGLAMENTO_86_, which reads 30 and EX30, and
                ' its taxable part reaches PGR2 before the aggregate steps.
                .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' Concepts 32, 32A and 33 are given totals only; c_EXENTOS_INDEMNIZACION_, called
                ' right after them, splits those totals into exempt and taxable parts.
                .p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_45_VALES_DESPENSA_ reads the day totals and adds to EXEN and PGR1, so it must
                ' stay after the day steps and before the aggregates.
                .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERCEPCIONES GRAVABLES
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                ' The aggregate steps run once every perception has been priced.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Balances and deductions get the same "F" flag as fnAplicaPercepciones, plus
                ' LiqPrestamos.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                ' Tax reads PGR1, so it comes after the perception totals are settled, and the 51B
                ' and 51C steps follow it directly.
                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_54_FONDO_AHORRO_ runs before d_71_DEVOLUCION_FONDO_AHORRO_, which reads
                ' concept 54.
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     'CUOTA QUE SE DESCUENTA A LOS INQUINLOS
                .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC is computed again after every deduction and concept 71 are set, and DEDU,
                ' the net and the adjustments follow it.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_AJUS_AJUSTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With
        Catch ex As Exception
            ' An exception that reaches this handler stops every call after the failing one.
            MessageBox.Show("CLS_MELVIZO_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
