' Computes one worker's payroll concepts for one period. Each method reads captured values (Cap1,
' Cap2, Cap3), worker pay or a seniority table, writes the concept's Total, and splits that Total
' into Exento and Gravado. All methods share the mCONCEPTOS collection as mutable state. Taxable
' parts are added to the accumulator concepts PGR1, PGR2 or PGR3, and exempt parts to EXEN or
' EX44; these accumulators are only ever added to here, so their starting values come from the
' caller. Exemption caps are multiples of gPARAMS02.UMA_Diario or SalarioMinimoDf, chosen per
' concept by Exento_UMA. Any exception is shown in a message box and swallowed, so earlier writes
' stay in place.
Imports System.Data.SqlClient
Imports SMA_REEF
Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class CLS_GARREZO
    Implements I_FORMULARIO

#Region "PRIMA VACACIONAL"


    ''' <summary>
    ''' Bloque de Calculo de la Prima Vacacional dependiendo de la Frecuencia
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mCONCEPTOSANUALES"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Results leave this function only as writes into mCONCEPTOS; no value is returned.
        Try
            Dim vANTIGUEDAD As Double
            Dim vDIAS_VACACIONES As Integer = 0
            Dim vPORCENTAJE_PRIMA As Integer = 0
            ' The exemption cap is fifteen daily UMA when concept 21 is flagged Exento_UMA,
            ' otherwise fifteen daily minimum wages. For example, a UMA_Diario of 100 gives a cap
            ' of 1500.
            Dim vSALARIO_UMA As Double = CDbl(IIf(mCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
            Dim vEXENTO_PRIMA_VACACIONAL_ACUMULADA As Double

            With mCONCEPTOS
                With mTRABAJADOR
                    Dim vCONCEPTO As CLS_CONCEPTO

                    Dim rows() As DataRow
                    ' An unset FechaIngreso equals the default Date, so the hire date falls back
                    ' to FechaAlta.
                    Dim mFECHA_INGRESO As Date = CDate(IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso))
                    With mPERIODO
                        ' A 29 February hire date moves back one day when the period is not a leap
                        ' year, so the anniversary string built below stays a valid date. The
                        ' shifted date is also used for the seniority count.
                        If Not mPERIODO.IsBisiesto And mFECHA_INGRESO.Day.ToString = "29" And mFECHA_INGRESO.Month.ToString = "2" Then
                            mFECHA_INGRESO = mFECHA_INGRESO.AddDays(-1)
                        End If

                        ' The anniversary falls in the fiscal year Ejercicio and is built as
                        ' day/month/year text. CDate parses it with the current culture, so that
                        ' culture must read the day first. For example, a hire on 15/3/2015 with
                        ' Ejercicio 2024 gives "15/3/2024".
                        Dim mFECHA_CORTE As String = mFECHA_INGRESO.Day.ToString & "/" & mFECHA_INGRESO.Month.ToString & "/" & .Ejercicio.ToString.Trim
                        Dim mFECHA_INICIO_VACACIONES As Date
                        Dim mFECHA_FIN_VACACIONES As Date
                        Dim APLICA_PRIMA_VACACIONAL As Boolean = False

                        ' Under frequency PA the window is the period itself, so the premium is
                        ' paid in whichever period contains the anniversary.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                            mFECHA_INICIO_VACACIONES = mPERIODO.FechaInicial
                            mFECHA_FIN_VACACIONES = mPERIODO.FechaFinal
                            APLICA_PRIMA_VACACIONAL = True
                        End If

                        ' Under IM or FM the window is the whole month MesAcumula, with Dias_Mes
                        ' as its last day. The premium is paid only in that month's first period
                        ' (IM) or last period (FM).
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            mFECHA_INICIO_VACACIONES = CDate("1/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio))
                            mFECHA_FIN_VACACIONES = CDate(CStr(mPERIODO.Dias_Mes) & "/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio))
                            If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                APLICA_PRIMA_VACACIONAL = True
                            End If
                            If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                APLICA_PRIMA_VACACIONAL = True
                            End If
                        End If

                        ' Payment needs all four conditions: a matching frequency, a hire date
                        ' strictly before the window start, and an anniversary between the window
                        ' start and end inclusive. A worker hired inside the window gets nothing.
                        ' With any other frequency code, concept 21 is left unchanged.
                        If APLICA_PRIMA_VACACIONAL And mFECHA_INGRESO < mFECHA_INICIO_VACACIONES And mFECHA_INICIO_VACACIONES <= CDate(mFECHA_CORTE) And mFECHA_FIN_VACACIONES >= CDate(mFECHA_CORTE) Then
                            ' Completed years run from the hire date to two months before the
                            ' period start, divided by 365 and truncated; one is added to give the
                            ' year being reached. For example, a hire on 15/3/2015 and a period
                            ' starting 1/3/2024 give 3213 days, which is 8.8, truncated to 8, so
                            ' seniority is 9.
                            vANTIGUEDAD = DateDiff(DateInterval.Day, mFECHA_INGRESO, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                            vANTIGUEDAD = Convert.ToDouble(Decimal.Truncate(vANTIGUEDAD))
                            vANTIGUEDAD += 1
                            ' The worker type has its quotes doubled for the DataTable filter
                            ' expression, and seniority is matched as text. If no row matches,
                            ' days and percentage stay 0 and the premium becomes 0.
                            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & vANTIGUEDAD & "'")
                            If rows.Length > 0 Then
                                vDIAS_VACACIONES = CInt(rows(0).Item("dias_vacaciones"))
                                vPORCENTAJE_PRIMA = CInt(rows(0).Item("porcentaje_prima"))
                            End If
                            ' For example, 12 days at a daily salary of 500 with a 25 percent
                            ' premium give 12 × 500 × 0.25 = 1500. Cap1 keeps the days used.
                            mCONCEPTOS("21").Total = vDIAS_VACACIONES * mTRABAJADOR.SueldoDiario * (vPORCENTAJE_PRIMA / 100)
                            mCONCEPTOS("21").Cap1 = vDIAS_VACACIONES
                            ' With annual data, the exemption still available is the cap minus
                            ' what EX21 has already accumulated this year. In the first period of
                            ' the year the full cap applies. A negative remainder becomes 0.
                            ' Unlike the branch without annual data, this path does not add the
                            ' taxable part to PGR1.
                            If mCONCEPTOSANUALES IsNot Nothing Then
                                vCONCEPTO = mCONCEPTOSANUALES("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    vEXENTO_PRIMA_VACACIONAL_ACUMULADA = vSALARIO_UMA
                                Else
                                    vEXENTO_PRIMA_VACACIONAL_ACUMULADA = vSALARIO_UMA - vCONCEPTO.AcumuladoAnual
                                End If
                                If vEXENTO_PRIMA_VACACIONAL_ACUMULADA < 0 Then vEXENTO_PRIMA_VACACIONAL_ACUMULADA = 0
                                ' When the remaining exemption covers the whole premium, the
                                ' premium is fully exempt. Otherwise the exemption used equals the
                                ' remainder. For example, a cap of 1500 with 1000 already used
                                ' leaves 500, so a premium of 1500 splits into 500 exempt and 1000
                                ' taxable.
                                If vEXENTO_PRIMA_VACACIONAL_ACUMULADA > mCONCEPTOS("21").Total Then
                                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                Else
                                    If vEXENTO_PRIMA_VACACIONAL_ACUMULADA > 0 Then
                                        mCONCEPTOS("EX21").Total = vEXENTO_PRIMA_VACACIONAL_ACUMULADA
                                        mCONCEPTOS("21").Exento = vEXENTO_PRIMA_VACACIONAL_ACUMULADA
                                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                    Else
                                        mCONCEPTOS("EX21").Total = 0
                                        mCONCEPTOS("21").Exento = 0
                                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                    End If
                                End If
                            Else
                                ' Without annual data the full cap applies on every call. For
                                ' example, a premium of 2000 against a cap of 1500 gives 1500
                                ' exempt, and the 500 excess is added to PGR1.
                                If mCONCEPTOS("21").Total > vSALARIO_UMA And mCONCEPTOS("21").Total > 0 Then
                                    mCONCEPTOS("EX21").Total = vSALARIO_UMA
                                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - vSALARIO_UMA
                                    mCONCEPTOS("21").Exento = vSALARIO_UMA
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                Else
                                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                End If
                            End If
                        End If


                    End With
                    ' This runs whether or not the premium was recalculated, so EXEN grows by
                    ' whatever EX21 currently holds.
                    mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX21").Total

                End With
            End With
        Catch ex As Exception
            ' The error is reported and not rethrown, so amounts already written remain in the
            ' collection.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bloque de Calculo de la Prima Vacacional Capturada
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Shares the exemption rules of the anniversary calculation, but the amount comes from
        ' captured values.
        Try
            Dim vSALARIO_UMA As Double = CDbl(IIf(mCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
            Dim vEXENTO_PRIMA_VACACIONAL_ACUMULADA As Double

            With mCONCEPTOS
                With mTRABAJADOR
                    ' When both Cap1 and Cap2 are nonzero, the amount is Cap1 days × daily salary
                    ' × Cap2 percent; for example 10 × 400 × 0.25 = 1000. The ElseIf test holds
                    ' for any Cap3, so otherwise Total becomes Cap3, zero included. When the
                    ' concept is not captured, Total keeps whatever it already held.
                    If mCONCEPTOS("21").Capturado Then
                        If mCONCEPTOS("21").Cap1 <> (0) AndAlso mCONCEPTOS("21").Cap2 <> (0) Then
                            mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS("21").Cap2 / 100)
                        ElseIf mCONCEPTOS("21").Cap3 <> (0) Or mCONCEPTOS("21").Cap3 = 0 Then
                            mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap3
                        End If
                    End If
                    Dim vCONCEPTO As CLS_CONCEPTO
                    ' Remaining exemption is the cap minus the annual EX21 accumulation, or the
                    ' full cap in the first period of the year, floored at 0.
                    If mCONCEPTOSANUALES IsNot Nothing Then
                        vCONCEPTO = mCONCEPTOSANUALES("EX21")
                        If mPERIODO.IsAnioInicio Then
                            vEXENTO_PRIMA_VACACIONAL_ACUMULADA = vSALARIO_UMA
                        Else
                            vEXENTO_PRIMA_VACACIONAL_ACUMULADA = vSALARIO_UMA - vCONCEPTO.AcumuladoAnual
                        End If
                        If vEXENTO_PRIMA_VACACIONAL_ACUMULADA < 0 Then vEXENTO_PRIMA_VACACIONAL_ACUMULADA = 0
                        ' Strictly greater, so a remainder equal to the total goes through the
                        ' else branch with the same split: all exempt and nothing added to PGR1.
                        If vEXENTO_PRIMA_VACACIONAL_ACUMULADA > mCONCEPTOS("21").Total Then
                            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        Else
                            mCONCEPTOS("EX21").Total = vEXENTO_PRIMA_VACACIONAL_ACUMULADA
                            ' Here the excess over the remaining exemption is added to PGR1. When
                            ' the exemption is used up, the whole amount is added.
                            mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - vEXENTO_PRIMA_VACACIONAL_ACUMULADA
                            mCONCEPTOS("21").Exento = vEXENTO_PRIMA_VACACIONAL_ACUMULADA
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        End If
                    Else
                        ' Without annual data the full fifteen-day cap applies per call. An amount
                        ' at or below it is entirely exempt.
                        If mCONCEPTOS("21").Total > vSALARIO_UMA And mCONCEPTOS("21").Total > 0 Then
                            mCONCEPTOS("EX21").Total = vSALARIO_UMA
                            mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - vSALARIO_UMA
                            mCONCEPTOS("21").Exento = vSALARIO_UMA
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        Else
                            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        End If
                    End If

                    ' EXEN is increased on every call, even when EX21 keeps a value from an
                    ' earlier write.
                    mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX21").Total

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bloque de Calculo de la Prima Vacacional Captura Manual
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 21A is always fully taxable. Its Total is recomputed only when captured: from
        ' days × salary × percent when Cap1 and Cap2 are nonzero, else from a nonzero Cap3.
        ' Otherwise the prior Total is kept.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS("21A").Capturado Then
                        If mCONCEPTOS("21A").Cap1 <> (0) AndAlso mCONCEPTOS("21A").Cap2 <> (0) Then
                            mCONCEPTOS("21A").Total = mCONCEPTOS("21A").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS("21A").Cap2 / 100)
                        ElseIf mCONCEPTOS("21A").Cap3 <> (0) Then
                            mCONCEPTOS("21A").Total = mCONCEPTOS("21A").Cap3
                        End If
                    End If

                    ' The whole amount goes to PGR1 each time this runs, so a second call for the
                    ' same worker adds it again.
                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("21A").Total
                    mCONCEPTOS("21A").Exento = 0
                    mCONCEPTOS("21A").Gravado = mCONCEPTOS("21A").Total - mCONCEPTOS("21A").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "PRODUCTIVIDAD"

    ''' <summary>
    ''' Bloque de Calculo  de Productividad Capturada
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first nonzero value among Cap1, Cap2 and Cap3 becomes Total, whatever the Capturado
        ' flag says. If all three are zero, the existing Total stays. The amount is fully taxable
        ' and added to PGR1.
        Try
            With mCONCEPTOS
                If mCONCEPTOS("22").Cap1 <> (0) Then
                    mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap1
                ElseIf mCONCEPTOS("22").Cap2 <> (0) Then
                    mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap2
                ElseIf mCONCEPTOS("22").Cap3 <> (0) Then
                    mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap3
                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("22").Total
                mCONCEPTOS("22").Exento = 0
                mCONCEPTOS("22").Gravado = mCONCEPTOS("22").Total - mCONCEPTOS("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function


#End Region

#Region "COMPENSACION"


    ''' <summary>
    ''' Bloque de Calculo de la Compensacion de Fin de Mes
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A nonzero Cap1 is a fixed amount and takes precedence. Otherwise Cap2 is a monthly
        ' amount prorated per day over DVIG plus DVAC days; for example 3000 / 30 × (13 + 2) =
        ' 1500.
        Try
            With mCONCEPTOS
                If mCONCEPTOS("23").Cap1 <> (0) Then
                    mCONCEPTOS("23").Total = mCONCEPTOS("23").Cap1
                ElseIf mCONCEPTOS("23").Cap2 <> (0) Then
                    mCONCEPTOS("23").Total = (mCONCEPTOS("23").Cap2 / 30) * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total)
                End If

                ' The compensation is fully taxable, so all of it is added to PGR1.
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("23").Total
                mCONCEPTOS("23").Exento = 0
                mCONCEPTOS("23").Gravado = mCONCEPTOS("23").Total - mCONCEPTOS("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bloque de Calculo de la Compensacion Anual
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_24_COMPENSACION_ANUAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured Cap1 sets the amount. It is fully taxable but, unlike the other
        ' compensations, is not added to any PGR accumulator. This method writes the same concept
        ' 24 as the service-leader calculation, so whichever runs last leaves its Total.
        Try
            With mCONCEPTOS

                If mCONCEPTOS("24").Capturado Then
                    mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap1
                End If

                mCONCEPTOS("24").Exento = 0
                mCONCEPTOS("24").Gravado = mCONCEPTOS("24").Total - mCONCEPTOS("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_COMPENSACION_ANUAL : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bloque de Calculo de la Compensacion de Liderazgo servicio
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first nonzero capture, in the order Cap1, Cap2, Cap3, sets the Total of concept 24.
        ' With none, the prior Total stays. The amount is fully taxable and added to PGR1.
        Try
            With mCONCEPTOS
                If mCONCEPTOS("24").Cap1 <> (0) Then
                    mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap1
                ElseIf mCONCEPTOS("24").Cap2 <> (0) Then
                    mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap2
                ElseIf mCONCEPTOS("24").Cap3 <> (0) Then
                    mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap3
                End If

                mCONCEPTOS("PGR1").Total += mCONCEPTOS("24").Total
                mCONCEPTOS("24").Exento = 0
                mCONCEPTOS("24").Gravado = mCONCEPTOS("24").Total - mCONCEPTOS("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Bloque de Calculo de la Compensacion de lider Quality
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same precedence as concept 24, applied to concept 24A. The amount is fully taxable and
        ' accumulated in PGR1.
        Try
            With mCONCEPTOS
                If mCONCEPTOS("24A").Cap1 <> (0) Then
                    mCONCEPTOS("24A").Total = mCONCEPTOS("24A").Cap1
                ElseIf mCONCEPTOS("24A").Cap2 <> (0) Then
                    mCONCEPTOS("24A").Total = mCONCEPTOS("24A").Cap2
                ElseIf mCONCEPTOS("24A").Cap3 <> (0) Then
                    mCONCEPTOS("24A").Total = mCONCEPTOS("24A").Cap3
                End If

                mCONCEPTOS("PGR1").Total += mCONCEPTOS("24A").Total
                mCONCEPTOS("24A").Exento = 0
                mCONCEPTOS("24A").Gravado = mCONCEPTOS("24A").Total - mCONCEPTOS("24A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function


#End Region

#Region "AYUDA DE RENTA"

    ''' <summary>
    ''' Bloque de Calculo de la Ayuda de Renta
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first nonzero capture becomes the rent aid amount, which is fully taxable and added
        ' to PGR1. All-zero captures keep the existing Total.
        Try
            With mCONCEPTOS
                If mCONCEPTOS("27").Cap1 <> (0) Then
                    mCONCEPTOS("27").Total = mCONCEPTOS("27").Cap1
                ElseIf mCONCEPTOS("27").Cap2 <> (0) Then
                    mCONCEPTOS("27").Total = mCONCEPTOS("27").Cap2
                ElseIf mCONCEPTOS("27").Cap3 <> (0) Then
                    mCONCEPTOS("27").Total = mCONCEPTOS("27").Cap3
                End If

                mCONCEPTOS("PGR1").Total += mCONCEPTOS("27").Total
                mCONCEPTOS("27").Exento = 0
                mCONCEPTOS("27").Gravado = mCONCEPTOS("27").Total - mCONCEPTOS("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FONACOT"


    Public Function p_28_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' When captured, the first nonzero of Cap1, Cap2 and Cap3 becomes the amount, or 0 if none
        ' is set. When not captured, the existing Total stays.
        Try

            With mCONCEPTOS("28")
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
                ' The whole amount is exempt, so Gravado is always 0. The exempt amount goes to
                ' EX44 rather than EXEN.
                .Exento = (.Total)
                .Gravado = .Total - .Exento
                mCONCEPTOS("EX44").Total += .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_28_InteresesFondoAhorro : " & ex.Message)
        End Try


    End Function

#End Region

#Region "OTRAS PERCEPCIONES"

    ''' <summary>
    ''' Bloque de Calculo  de otras Percepciones
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first nonzero capture sets the amount, which is fully taxable and added to PGR1.
        ' All-zero captures leave Total unchanged.
        Try
            With mCONCEPTOS
                If mCONCEPTOS("29").Cap1 <> (0) Then
                    mCONCEPTOS("29").Total = mCONCEPTOS("29").Cap1
                ElseIf mCONCEPTOS("29").Cap2 <> (0) Then
                    mCONCEPTOS("29").Total = mCONCEPTOS("29").Cap2
                ElseIf mCONCEPTOS("29").Cap3 <> (0) Then
                    mCONCEPTOS("29").Total = mCONCEPTOS("29").Cap3
                End If

                mCONCEPTOS("PGR1").Total += mCONCEPTOS("29").Total
                mCONCEPTOS("29").Exento = 0
                mCONCEPTOS("29").Gravado = mCONCEPTOS("29").Total - mCONCEPTOS("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "AGUINALDO"
    ''' <summary>
    ''' Bloque de Calculo del Aguinaldo
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'REQ55-PFASE3
        Try
            ' The exemption limit is built in vSalarioDf, despite its name.
            Dim vSalarioDf As Double

            ' When captured, Cap1 means days paid at the daily salary and Cap2 a fixed amount.
            ' With neither, the amount is 0. When not captured, Cap1 days are still multiplied by
            ' the salary, which gives 0 when Cap1 is 0.
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> (0) Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> (0) Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            'vSalarioDf almacena el concepto de exento del aguinaldo
            vSalarioDf = CDbl(IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))

            ' The thirty-day cap is reduced by the year's accumulated EX30 exemption. mANUALES
            ' must be supplied, since it is read without a check. Values whose text forms match
            ' are forced to exactly 0. For example, a cap of 3000 with 1200 used leaves 1800.
            If CStr(vSalarioDf) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                vSalarioDf = 0
            Else
                vSalarioDf = vSalarioDf - mANUALES("EX30").AcumuladoAnual
            End If

            ' A negative remainder, meaning the cap is already exceeded, becomes 0, so nothing
            ' more is exempt.
            vSalarioDf = CDbl(IIf(vSalarioDf <= 0, 0, vSalarioDf))

            ' For example, an aguinaldo of 5000 against a remaining 1800 gives 1800 exempt, and
            ' 3200 is added to PGR2.
            If mCONCEPTOS("30").Total > vSalarioDf Then
                mCONCEPTOS("EX30").Total = vSalarioDf
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = vSalarioDf
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento

            Else

                ' When the amount fits under the remaining exemption, it is all exempt and PGR2
                ' grows by zero.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
#End Region


#Region "P T U"

    ''' <summary>
    ''' Bloque de Calculo de PTU
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When captured, the first nonzero capture sets the amount, or 0 if none is set.
        ' Uncaptured concepts keep their Total.
        Try
            Dim vSalarioDf As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If mCONCEPTOS("31").Capturado Then
                            If mCONCEPTOS("31").Cap1 <> (0) Then
                                mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap1
                            ElseIf mCONCEPTOS("31").Cap2 <> (0) Then
                                mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap2
                            ElseIf mCONCEPTOS("31").Cap3 <> (0) Then
                                mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap3
                            Else
                                mCONCEPTOS("31").Total = 0
                            End If
                        End If


                        'vSalarioDf almacena el concepto de exento de la PTU
                        vSalarioDf = CDbl(IIf(mCONCEPTOS("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

                        ' The PTU cap is fifteen daily UMA or minimum wages per call, with no
                        ' annual accumulation. The excess over the cap goes to PGR3, and an amount
                        ' at or below the cap is fully exempt.
                        If mCONCEPTOS("31").Total > vSalarioDf Then

                            mCONCEPTOS("EX31").Total = vSalarioDf
                            mCONCEPTOS("PGR3").Total += mCONCEPTOS("31").Total - mCONCEPTOS("EX31").Total
                            mCONCEPTOS("31").Exento = vSalarioDf
                            mCONCEPTOS("31").Gravado = mCONCEPTOS("31").Total - mCONCEPTOS("31").Exento

                        Else

                            mCONCEPTOS("EX31").Total = mCONCEPTOS("31").Total
                            mCONCEPTOS("PGR3").Total += mCONCEPTOS("31").Total - mCONCEPTOS("EX31").Total
                            mCONCEPTOS("31").Exento = mCONCEPTOS("31").Total
                            mCONCEPTOS("31").Gravado = mCONCEPTOS("31").Total - mCONCEPTOS("31").Exento

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Bloque de Calculo de la Compensacion PTU
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first nonzero capture sets the amount, which is fully taxable and added to PGR1.
        ' Otherwise the Total is kept.
        Try
            With mCONCEPTOS
                If mCONCEPTOS("31A").Cap1 <> (0) Then
                    mCONCEPTOS("31A").Total = mCONCEPTOS("31A").Cap1
                ElseIf mCONCEPTOS("31A").Cap2 <> (0) Then
                    mCONCEPTOS("31A").Total = mCONCEPTOS("31A").Cap2
                ElseIf mCONCEPTOS("31A").Cap3 <> (0) Then
                    mCONCEPTOS("31A").Total = mCONCEPTOS("31A").Cap3
                End If

                mCONCEPTOS("PGR1").Total += mCONCEPTOS("31A").Total
                mCONCEPTOS("31A").Exento = 0
                mCONCEPTOS("31A").Gravado = mCONCEPTOS("31A").Total - mCONCEPTOS("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bloque de Calculo de la Garantia PTU
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same capture precedence for concept 31B. The amount is fully taxable and accumulated in
        ' PGR1.
        Try
            With mCONCEPTOS
                If mCONCEPTOS("31B").Cap1 <> (0) Then
                    mCONCEPTOS("31B").Total = mCONCEPTOS("31B").Cap1
                ElseIf mCONCEPTOS("31B").Cap2 <> (0) Then
                    mCONCEPTOS("31B").Total = mCONCEPTOS("31B").Cap2
                ElseIf mCONCEPTOS("31B").Cap3 <> (0) Then
                    mCONCEPTOS("31B").Total = mCONCEPTOS("31B").Cap3
                End If

                mCONCEPTOS("PGR1").Total += mCONCEPTOS("31B").Total
                mCONCEPTOS("31B").Exento = 0
                mCONCEPTOS("31B").Gravado = mCONCEPTOS("31B").Total - mCONCEPTOS("31B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "GRATIFICACION POR TERMINO DE SERVICIO"

    ''' <summary>
    ''' Bloque de Calculo  de Gratificacion de Termino de Servicio
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only the Total is set, from Cap1 and only when captured. Exento, Gravado and the
        ' accumulators are not touched here.
        Try
            With mCONCEPTOS
                If mCONCEPTOS("32B").Capturado Then mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
