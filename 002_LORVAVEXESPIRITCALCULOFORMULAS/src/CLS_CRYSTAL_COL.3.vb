' Computes payroll concepts for one worker and period, writing Total, Exento and Gravado onto
' items of the concept collection, which are looked up by code and changed in place. Most public
' methods take a captured amount (Capturado, Cap1, Cap2), add the result to the "PGR1" accumulator
' and leave the whole amount taxable. The overtime, holiday, rest-day and Sunday-premium methods
' instead cap the exempt share at a multiple of a daily reference value from gPARAMS02, either
' UMA_Diario or SalarioMinimoDf. Exempt amounts also feed shared accumulator items such as EX10,
' EXEN, EX17, EX18 and EX19. p_10C reads the Exento of 10, 17 and 18, so those must be computed
' first in the same run for it to see them. Each method catches its own exceptions and shows a
' message box instead of throwing.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math

Partial Public Class CLS_CRYSTAL_COL : Implements I_FORMULARIO

    ''' <summary>
    ''' Pays rest days worked at double the daily wage and splits the pay into exempt and taxable
    ''' parts. The exempt part is capped at ValorDiario*5*nExentos, and the cap is shared with the
    ''' exempt amount already counted in AcumEx. The result holds the total in index 0, the exempt
    ''' part for this call in 1, the taxable part in 2 and the new running exempt amount in 3.
    ''' Example: SueldoDiario 400, Dias 2, reference 100, nExentos 1 gives a cap of 500 and a total
    ''' of 1600; half is 800, which is over 500, so exempt is 500 and taxable 1100.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        ' Bounds 0 to 4 give five elements, all starting at zero, so when Dias is zero or negative
        ' the caller gets an all-zero array.
        Dim Sub_DESCANSO(4) As Double

        Try

            With mTRABAJADOR
                With mPERIODO
                End With
                'si hay descansos trabajados en el periodo.
                If Dias > 0 Then
                    Dim ValorDiario As Double
                    ' With Option Strict Off, the Object returned by IIf converts to Double. Both
                    ' branches are read whatever the flag says.
                    ValorDiario = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' This is the exemption cap for this call. If nExentos is 0, the cap is 0 and
                    ' nothing beyond the low-wage case below can be exempt.
                    Dim Exentos As Double = ValorDiario * 5 * nExentos
                    ' Fractional days pay proportionally; for example, 1.5 days at a wage of 300
                    ' gives 900.
                    Sub_DESCANSO(0) = .SueldoDiario * 2 * Dias 'TOTAL DESCANSO 

                    'VALIDA BASE EXENTOS
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then 'todo es excento

                        ' At or below the minimum wage, the whole total is exempt and index 2
                        ' stays 0. This test always uses SalarioMinimoDf, even when ExentoUMA
                        ' selects UMA for the cap.
                        Sub_DESCANSO(1) = Sub_DESCANSO(0) 'EXENTO
                        Sub_DESCANSO(3) = Sub_DESCANSO(0) 'PLDE
                    Else
                        'solo el 50%  es gravable.

                        If Sub_DESCANSO(0) / 2 <= Exentos Then 'Exenta total Descanso

                            ' Half of the total fits under the cap, so the pay splits evenly
                            ' between exempt and taxable.
                            Sub_DESCANSO(1) = Sub_DESCANSO(0) / 2 'Exento
                            Sub_DESCANSO(2) = Sub_DESCANSO(0) / 2 'Gravable
                            Sub_DESCANSO(3) = Sub_DESCANSO(0) / 2 'PLDE
                        Else
                            ' Half of the total exceeds the cap, so only the cap is exempt and
                            ' everything above it is taxable.
                            Sub_DESCANSO(1) = Exentos 'EXENTO 
                            Sub_DESCANSO(2) = Sub_DESCANSO(0) - Exentos 'gravable
                            Sub_DESCANSO(3) = Exentos 'PLDE
                        End If

                    End If
                    ' Combines with exemptions already counted in AcumEx. Example: cap 500, AcumEx
                    ' 300 and index 3 at 400 gives 700 > 500, so exempt becomes 200 and index 3
                    ' stops at 500. With AcumEx 600, exempt would be -100 and is clamped to 0.
                    If AcumEx + Sub_DESCANSO(3) > Exentos Then
                        Sub_DESCANSO(1) = Exentos - AcumEx
                        If Sub_DESCANSO(1) < 0 Then Sub_DESCANSO(1) = 0
                        Sub_DESCANSO(3) = Exentos
                    Else
                        Sub_DESCANSO(3) = AcumEx + Sub_DESCANSO(3)
                    End If
                End If

            End With

            ' If an exception was caught, execution falls past the Catch and the function returns
            ' Nothing, so callers get no array.
            Return Sub_DESCANSO
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as SUB_DESCANSO_ but for holidays worked. The number of exempt units comes from
    ''' Dias itself, and the passed nExentos is ignored.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Sub_FESTIVO(4) As Double

        Try

            With mTRABAJADOR
                With mPERIODO
                End With
                'si hay festivos trabajados en el periodo.
                If Dias > 0 Then
                    Dim ValorDiario As Double
                    ValorDiario = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Rounds Dias up to a whole number of units: 2.5 becomes 3 and 2 stays 2. With
                    ' a reference of 100, 2.5 days therefore give a cap of 100*5*3 = 1500.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    Dim Exentos As Double = ValorDiario * 5 * nExentos
                    Sub_FESTIVO(0) = .SueldoDiario * 2 * Dias 'TOTAL FESTIVO 

                    'VALIDA BASE EXENTOS
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then 'todo es excento

                        Sub_FESTIVO(1) = Sub_FESTIVO(0) 'EXENTO
                        Sub_FESTIVO(3) = Sub_FESTIVO(0) 'PLDF
                    Else

                        ' With a wage of 400 and 2.5 days, the total is 2000; half is 1000, which
                        ' is within the 1500 cap, so 1000 is exempt and 1000 taxable.
                        If Sub_FESTIVO(0) / 2 <= Exentos Then 'Exenta total festivo

                            Sub_FESTIVO(1) = Sub_FESTIVO(0) / 2 'Exento
                            Sub_FESTIVO(2) = Sub_FESTIVO(0) / 2 'Gravable
                            Sub_FESTIVO(3) = Sub_FESTIVO(0) / 2 'PLDF
                        Else
                            Sub_FESTIVO(1) = Exentos 'EXENTO 
                            Sub_FESTIVO(2) = Sub_FESTIVO(0) - Exentos 'gravable
                            Sub_FESTIVO(3) = Exentos 'PLDF
                        End If

                    End If

                    ' Shares the cap with AcumEx exactly as in SUB_DESCANSO_: exempt is cut to
                    ' what is left of the cap, floored at 0, and index 3 stops at the cap.
                    If AcumEx + Sub_FESTIVO(3) > Exentos Then
                        Sub_FESTIVO(1) = Exentos - AcumEx
                        If Sub_FESTIVO(1) < 0 Then Sub_FESTIVO(1) = 0
                        Sub_FESTIVO(3) = Exentos
                    Else
                        Sub_FESTIVO(3) = AcumEx + Sub_FESTIVO(3)
                    End If
                End If

            End With

            Return Sub_FESTIVO
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total becomes Cap1; otherwise Total keeps whatever value it already had. The
    ''' amount is added to PGR1 on every call, so each call adds it again.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                ' Runs whether or not the concept was captured, so a Total left over from earlier
                ' also reaches PGR1.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0 'EL CONCEPTO QUEDARA TOTALMENTE GRAVADO
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed overtime as Cap1 units at twice one seventh of the daily wage. Example: wage
    ''' 350 and Cap1 4 give 350/7 = 50, times 2 is 100, times 4 is 400. Nothing happens unless the
    ''' concept is captured.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mPERIODO
            End With

            With mTRABAJADOR
            End With

            With mCONCEPTOS
                If .Item("10C").Capturado Then
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    ' AplicaUma must be exactly "SI" to use UMA; any other value uses the minimum
                    ' wage. PLDE is the cap of five reference days.
                    Dim UMA As Double = IIf(mCONCEPTOS("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim PLDE As Double = UMA * 5

                    If .Item("10C").Total <> 0 Then

                        ' Unlike the private helpers, this low-wage test compares against the
                        ' chosen reference, so it uses UMA when AplicaUma is "SI".
                        If mTRABAJADOR.SueldoDiario <= UMA Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0

                        Else

                            ' Example with reference 100 (PLDE 500): a total of 400 gives 200
                            ' exempt and 200 taxable. A total of 1200 has a half of 600, which is
                            ' over 500, so 500 is exempt and 700 taxable.
                            If .Item("10C").Total / 2 <= PLDE Then
                                .Item("10C").Exento = .Item("10C").Total / 2 'Exento
                                .Item("10C").Gravado = .Item("10C").Total / 2       'Gravable

                            Else
                                .Item("10C").Exento = PLDE 'PLDE
                                .Item("10C").Gravado = .Item("10C").Total - PLDE 'PT - PLDE
                            End If

                            ' Reads the exempt amounts already stored on 10, 17 and 18. Only a
                            ' strict excess over PLDE zeroes the exemption for 10C; otherwise the
                            ' split computed above stands.
                            Dim Extras As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento 'Extras Dobles, Festivo y Descanso
                            If Extras > PLDE Then
                                ' 10, 17 and 18 already take the whole cap, so none of 10C is exempt.
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If

                        End If

                        ' Only the exempt part goes to EX10 and EXEN, and only when Total is
                        ' nonzero. Total is not added to PGR1 here.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento

                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_10A: captured Cap1 becomes Total, the amount is added to PGR1, and it is
    ''' fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
            End With

            With mCONCEPTOS
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If

                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0 'EL CONCEPTO QUEDARA TOTALMENTE GRAVADO
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to workers whose trimmed ClaveCompania is one of the five listed codes. A
    ''' captured nonzero Cap1 is paid as is. A captured zero Cap1 with Cap3 = 1, or a concept that
    ''' was not captured, triggers the automatic calculation from the extra-data table. For other
    ''' companies Total ends at 0, and Exento and Gravado are left untouched.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mSalarioMinimoDf As Double
            Dim mDiasPeriodo As Integer
            Dim mTotal As Double
            Dim mPorcentaje As Double
            Dim DiasVigentes As Double
            Dim DiasAcumulados As Double
            Dim Aplica_DS As Boolean = False
            Dim UMA As Double

            Dim DiasAusenciaP As Double = 0

            With mPERIODO
            End With

            With mTRABAJADOR
            End With

            With mCONCEPTOS

                UMA = IIf(mCONCEPTOS("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mDiasPeriodo = mPERIODO.Dias

                mTotal = 0
                ' Reset before the company check, so every worker starts with Total 0.
                .Item("13").Total = mTotal

                ' Or evaluates every comparison, so ClaveCompania must not be Nothing.
                If mTRABAJADOR.ClaveCompania.Trim = "001" _
                Or mTRABAJADOR.ClaveCompania.Trim = "002" _
                Or mTRABAJADOR.ClaveCompania.Trim = "003" _
                Or mTRABAJADOR.ClaveCompania.Trim = "004" _
                Or mTRABAJADOR.ClaveCompania.Trim = "005" Then

                    If mCONCEPTOS.Item("13").Capturado Then 'SI SE CAPTURO EL CONCEPTO DE COMPENSACIÓN EJECUTIVA.

                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            mTotal = mCONCEPTOS.Item("13").Total

                        Else

                            If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                Aplica_DS = True
                            Else
                                mTotal = 0
                                mCONCEPTOS.Item("13").Total = mTotal
                            End If
                        End If
                    Else
                        Aplica_DS = True
                    End If

                    If Aplica_DS Then
                        'DAS 7 DIAS AUDOS 16, DIAS SEP, 8 TOTAL 31 MENOS EL TRABAJADOR TRABAJO 28 DIAS, RESTE 3 DIAS SE DESCONTARAN TRABAJO 10 DIAS SE TOMARAN ESTOS DIAS PARA RESTAR LOS 7 DIAS, RESTE 3 DIAS. 
                        Dim DrDatos As DataRow()
                        Dim DrDatos_Extras As Boolean = False

                        ' Doubles single quotes so the worker key can sit inside a quoted
                        ' DataTable.Select filter. Only the first matching row is read.
                        DrDatos = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "'")
                        ' Under Option Strict Off, a nonzero Length counts as True. A DBNull flag
                        ' becomes False, and the amount then stays 0.
                        If DrDatos.Length Then DrDatos_Extras = IIf(Not IsDBNull(DrDatos(0).Item("COMP_EJECUTIVA")), DrDatos(0).Item("COMP_EJECUTIVA"), False)
                        If DrDatos_Extras = True Then
                            '-NO se pagara  en, lyd, comision, transporte, compligra, dia extra, uniforme, pasan&g, premio de prod, conf, desp, viaticos, de tenerlos

                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") > 0 Then Exit Function
                            If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") > 0 Then Exit Function

                            DiasVigentes = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                            With mCONCEPTOS
                                ' Example: DVIG 10, DVAC 2, DIASC 0, DPEND 0, DAUS 1 and DIASO 0
                                ' give 10 + 2 - 1 + 0 = 11 days for the calculation below.
                                DiasAcumulados = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total

                                DiasAusenciaP = .Item("DAUS").Total
                            End With

                            'si el trabajador se le paga 13 y aguinaldo a partir de vigentes.
                            DiasVigentes = .Item("DVIG").Total + DiasAcumulados - DiasAusenciaP

                            'si el trabajador se le paga 13 y aguinaldo a partir de acumulados
                            DiasVigentes += .Item("DIASO").Total    'mDIASOCA

                            ' Clamps the days at zero so absences cannot make the amount negative.
                            If DiasVigentes <= 0 Then DiasVigentes = 0

                            mPorcentaje = 0.13
                            ' Simplifies to UMA*1.3 per day, which is 13% of ten reference days.
                            ' With a reference of 100 it is 130 per day.
                            mSalarioMinimoDf = UMA * 10 * 30 * 0.13 / 30

                            Dim mSumaMe As Double = mSalarioMinimoDf * DiasVigentes     'Suma Máxima de Exentos
                            ' Example: wage 1500 and 11 days give 1500*0.13*11 = 2145. The cap is
                            ' 130*11 = 1430, so the paid amount is 1430. The cap only binds when
                            ' the wage exceeds ten times the reference.
                            mTotal = mTRABAJADOR.SueldoDiario * 0.13 * DiasVigentes

                            If mTotal > mSumaMe Then
                                mTotal = mSumaMe              'Tope de Exentos Mensuales
                            End If

                            ' Keeps the computed amount in Cap2 as well as in Total.
                            mCONCEPTOS.Item("13").Cap2 = mTotal
                            mCONCEPTOS.Item("13").Total = mTotal
                        End If
                    End If

                    ' For the listed companies the amount is fully taxable. It is not added to
                    ' PGR1 here.
                    .Item("13").Exento = 0 'EL CONCEPTO QUEDARA TOTALMENTE GRAVADO
                    .Item("13").Gravado = mTotal
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

	''' <summary>
	''' Same pattern as p_10A for concept 13A.
	''' </summary>
	Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
            End With

            With mCONCEPTOS
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If

                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0 'EL CONCEPTO QUEDARA TOTALMENTE GRAVADO
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The trigger is a nonzero Cap1, not the Capturado flag. A zero Cap1 keeps the previous Total,
    ''' and that Total is still added to PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
            End With

            With mCONCEPTOS
                If Not .Item("14").Cap1 = 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If

                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0 'EL CONCEPTO QUEDARA TOTALMENTE GRAVADO
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 counts shifts paid at twice the daily wage, and Cap2 is added as a fixed amount.
    ''' Example: Cap1 1.5, wage 300 and Cap2 100 give 900 + 100 = 1000. A captured zero Cap1 gives
    ''' the same 0 as the formula would.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)

                    Else
                        ' Turnos dobles otorgados
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Total += .Item("15").Cap2

                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0 'EL CONCEPTO QUEDARA TOTALMENTE GRAVADO
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, a nonzero Cap1 is read as days of wage; otherwise Cap2 is the amount. The
    ''' result is fully exempt and is not added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
            End With

            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If Not .Item("16").Cap1 = 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If

                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap2 is added to Total even when the concept is not captured. Because the addition is made
    ''' on top of the existing Total, repeated calls keep growing it.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
            End With

            With mCONCEPTOS
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If

                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0 'EL CONCEPTO QUEDARA TOTALMENTE GRAVADO
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as p_16A: Cap1 when captured, plus Cap2 every call, added to PGR1 and fully
    ''' taxable.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
            End With

            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If

                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0 'EL CONCEPTO QUEDARA TOTALMENTE GRAVADO
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as p_16A for concept 17B.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
            End With

            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If

                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0 'EL CONCEPTO QUEDARA TOTALMENTE GRAVADO
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

	''' <summary>
	''' Holidays worked are paid at double wage plus the Cap2 amount. Half of the total is exempt,
	''' up to 5 reference days for under two days or 10 for two or more. Example: wage 400,
	''' reference 100 and Cap1 1 give 800, half 400, under 500, so 400 is exempt. Cap1 3 gives 2400,
	''' half 1200, over 1000, so 1000 is exempt and 1400 taxable.
	''' </summary>
	Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			With mTRABAJADOR
			End With
			With mCONCEPTOS
				Dim UMA As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				' Cap1 may be fractional; any value below 2, including 1.5, takes the five-day cap
				' below.
				.Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2

				.Item("PGR1").Total += .Item("17").Total
                '100% EXENTO PARA 1 DIA Y 200% EXENTOS PARA 2 O MAS DIAS.

                .Item("17").Exento = 0
                If .Item("17").Cap1 < 2 Then 'Si el Dia Festivo Trabajado es Menor a Dos 
                    If .Item("17").Total / 2 > UMA * 5 Then 'El Gravado por el DT sea Mayor a 1/2  el Pac
                        .Item("17").Exento = UMA * 5 'Exento del Limite
                    Else
                        .Item("17").Exento = .Item("17").Total / 2 'Exento del Total de "17"
                    End If
                Else
                    If .Item("17").Total / 2 > UMA * 10 Then 'El Gravado por el BO cuando ya se a agotado el Pac
                        .Item("17").Exento = UMA * 10 'Exento del Limite
                    Else
                        .Item("17").Exento = .Item("17").Total / 2 'Exento del Total de "17"
                    End If
                End If

                ' EX17 is assigned, not accumulated, so it holds only this concept's exempt
                ' amount.
                .Item("EX17").Total = .Item("17").Exento
				.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same calculation as p_17_FESTIVOTRABAJADO_ for rest days worked, writing concept 18 and
	''' setting EX18.
	''' </summary>
	Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
				 
			With mTRABAJADOR
			End With

			With mCONCEPTOS
                Dim UMA As Double = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Example: wage 300, Cap1 2 and Cap2 50 give 1250. Half is 625, and with reference
                ' 100 that is under the 10-day cap of 1000, so 625 is exempt.
                .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2

                .Item("PGR1").Total += .Item("18").Total
                '100% EXENTO PARA 1 DIA Y 200% EXENTOS PARA 2 O MAS DIAS.

                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then 'Si el Dia de Descanso Trabajado es Menor a Dos 
                    If .Item("18").Total / 2 > UMA * 5 Then 'El Gravado por el DT sea Mayor a 1/2  el Pac
                        .Item("18").Exento = UMA * 5 'Exento del Limite
                    Else
                        .Item("18").Exento = .Item("18").Total / 2 'Exento del Total de "18"
                    End If
                Else
                    If .Item("18").Total / 2 > UMA * 10 Then 'El Gravado por el BO cuando ya se a agotado el Pac
                        .Item("18").Exento = UMA * 10 'Exento del Limite
                    Else
                        .Item("18").Exento = .Item("18").Total / 2 'Exento del Total de "18"
                    End If
                End If

                ' Assigned rather than added, so EX18 reflects only the latest call.
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
		Catch ex As Exception
			MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
		End Try
    End Function

	''' <summary>
	''' Sunday premium is the number of Sundays times the daily wage times the PrimaDominical rate.
	''' The exempt part is capped at one reference day per Sunday. A nonzero Cap2 takes priority and
	''' skips every exclusion check. If Cap1 and Cap2 are both zero, nothing is written even when
	''' the concept is captured.
	''' </summary>
	Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
			End With
			With mPERIODO
            End With
            Dim ua As Double

            With mCONCEPTOS
                'SI ES Y NO ES PRESTACION 19 
                If Not .Item("19").Cap1 = 0 Or Not .Item("19").Cap2 = 0 Or .Item("19").Capturado Then
                    If Not .Item("19").Cap2 = 0 Then '"SI ES PRESTACION
                        ' Example: Cap2 2, wage 400 and rate 0.25 give 200; with a reference of
                        ' 100 the cap is 200, so all of it is exempt. With a wage of 600 the total
                        ' is 300, giving 200 exempt and 100 taxable.
                        .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                        ua = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (ua * .Item("19").Cap2) Then
                            .Item("EX19").Total = (ua * .Item("19").Cap2)
                            .Item("19").Exento = (ua * .Item("19").Cap2)
                            .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                        End If

                    Else
                        If Not .Item("19").Cap1 = 0 Then 'SI NO ES PRESTACION IMSS
                            ' InStr returns a position, and under Option Strict Off any nonzero
                            ' position counts as True. The parameter is used as stored, so it must
                            ' already hold the value between commas to match. Each exclusion
                            ' clears Capturado and exits, leaving Total, Exento and EX19
                            ' unchanged.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + mTRABAJADOR.TipoTrabajador.Trim + ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Workers with either rest day equal to "DOMINGO" get no premium on
                            ' this path.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same formula and cap as the Cap2 branch, with Cap1 as the count of
                            ' Sundays.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ua = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (ua * .Item("19").Cap1) Then
                                .Item("EX19").Total = (ua * .Item("19").Cap1)
                                .Item("19").Exento = (ua * .Item("19").Cap1)
                                .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = (.Item("19").Total - .Item("19").Exento)

                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
			MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)

		End Try
	End Function

End Class
