' Computes payroll concept amounts for one worker and period, writing the results into the concept
' collection that is passed in and keyed by concept code. Each function reads captured values
' (Capturado, Cap1 to Cap3) and worker and period data, sets the concept's Total, then splits it
' into Exento and Gravado. The vacation premium variants (21) limit the exempt part to 15 times
' the daily UMA or minimum wage, less this year's EX21 accumulation when an annual collection is
' supplied, and add the exempt part to EXEN. The other concepts are wholly taxable, and most of
' them add their Total to the PGR1 accumulator, so running one twice would add to PGR1 again.
' Errors are shown in a message box and swallowed, which can leave totals partly updated.
Imports System
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.Tablas
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CLS_OPERACION

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets vacation premium 21 from captured values or from the vacation pay of concepts 20 and
    ''' 20A. It then splits the premium into exempt and taxable parts and adds the exempt part to
    ''' EXEN. The anniversary variant also calls it for one company and factor category.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim CONC_ANUAL As CLS_CONCEPTO = Nothing
            Dim mCONC_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim PTU_EXEN_ANUAL As Double = 0

            ' The exempt limit is 15 times either the daily UMA or the daily minimum wage, chosen
            ' by the concept's Exento_UMA flag, so a daily value of 100 gives 1,500. IIf evaluates
            ' both products, so both parameters must be readable.
            Dim EXEN_UMA As Double = IIf(mCONCEPTO.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' Captured values are tried in the order Cap1, Cap2, Cap3. The first nonzero one
            ' decides the formula and the others are ignored.
            If mCONCEPTO.Item("21").Capturado Then
                If mCONCEPTO.Item("21").Cap1 <> 0 Then
                    ' Cap1 holds days. For example, 10 days at a daily wage of 400 with f_pvaca 25
                    ' gives 10 × 400 × 0.25 = 1,000.
                    mCONCEPTO.Item("21").Total = mCONCEPTO.Item("21").Cap1 * mTRAB.SueldoDiario * (mTRAB.f_pvaca / 100)
                ElseIf mCONCEPTO.Item("21").Cap2 <> 0 Then
                    ' Cap2 is a fixed amount and is taken as it is.
                    mCONCEPTO.Item("21").Total = mCONCEPTO.Item("21").Cap2
                ElseIf mCONCEPTO.Item("21").Cap3 <> 0 Then
                    ' Cap3 is a percentage of the 20 plus 20A totals, so those concepts must
                    ' already be computed. For example, 2,000 with Cap3 at 25 gives 500.
                    mCONCEPTO.Item("21").Total = (mCONCEPTO.Item("20").Total + mCONCEPTO.Item("20A").Total) * (mCONCEPTO.Item("21").Cap3 / 100)
                Else
                    mCONCEPTO.Item("21").Total = 0
                End If
            Else
                ' When nothing is captured, the premium is the worker's f_pvaca percentage of the
                ' 20 and 20A totals. Cap1 is overwritten with the summed Cap1 of those concepts so
                ' the premium records its day count.
                mCONCEPTO.Item("21").Total = (mCONCEPTO.Item("20").Total + mCONCEPTO.Item("20A").Total) * (mTRAB.f_pvaca / 100)
                mCONCEPTO.Item("21").Cap1 = mCONCEPTO.Item("20").Cap1 + mCONCEPTO.Item("20A").Cap1
            End If

            ' With an annual collection, the limit is what remains of this year's exemption after
            ' the EX21 amount already accumulated. At the first period of the year the full limit
            ' is available.
            If Not mCONC_ANUALES Is Nothing Then
                CONC_ANUAL = mCONC_ANUALES.Item("EX21")
                If mPER.IsAnioInicio Then
                    PTU_EXEN_ANUAL = EXEN_UMA
                Else
                    ' When the limit and the accumulation have equal text, nothing of the
                    ' exemption remains.
                    If EXEN_UMA.ToString = CONC_ANUAL.AcumuladoAnual.ToString Then
                        PTU_EXEN_ANUAL = 0
                    Else
                        PTU_EXEN_ANUAL = EXEN_UMA - CONC_ANUAL.AcumuladoAnual
                    End If

                End If
                ' An accumulation above the limit gives a negative remainder, which is clamped to
                ' zero so no negative exemption is recorded.
                If PTU_EXEN_ANUAL < 0 Then PTU_EXEN_ANUAL = 0
                ' If the remainder exceeds the premium, the whole premium is exempt and Gravado
                ' becomes zero. For example, a remainder of 900 with Total 600 gives Exento 600
                ' and Gravado 0.
                If PTU_EXEN_ANUAL > mCONCEPTO.Item("21").Total Then
                    mCONCEPTO.Item("EX21").Total = mCONCEPTO.Item("21").Total
                    mCONCEPTO.Item("21").Exento = mCONCEPTO.Item("21").Total
                    mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                Else
                    ' Otherwise the exemption is the remainder itself. For example, Total 1,000
                    ' with a remainder of 900 gives Exento 900 and Gravado 100.
                    If PTU_EXEN_ANUAL > 0 Then
                        mCONCEPTO.Item("EX21").Total = PTU_EXEN_ANUAL
                        mCONCEPTO.Item("21").Exento = PTU_EXEN_ANUAL
                        mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                    Else
                        mCONCEPTO.Item("EX21").Total = 0
                        mCONCEPTO.Item("21").Exento = 0
                        mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                    End If
                End If
            Else
                ' Without annual data the full per-period limit applies, and a positive premium
                ' under the limit is wholly exempt. Otherwise Exento is the full limit and Gravado
                ' is Total minus the limit, so Total 2,000 with a limit of 1,500 gives Gravado
                ' 500.
                If EXEN_UMA > mCONCEPTO.Item("21").Total And mCONCEPTO.Item("21").Total > 0 Then
                    mCONCEPTO.Item("EX21").Total = mCONCEPTO.Item("21").Total
                    mCONCEPTO.Item("21").Exento = mCONCEPTO.Item("21").Total
                    mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                Else
                    mCONCEPTO.Item("EX21").Total = EXEN_UMA
                    mCONCEPTO.Item("21").Exento = EXEN_UMA
                    mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                End If
            End If

            ' EXEN accumulates exempt amounts across concepts, so a second run in the same
            ' calculation would count EX21 twice.
            mCONCEPTO.Item("EXEN").Total += mCONCEPTO.Item("EX21").Total
        Catch ex As Exception
            ' The error is shown and swallowed, so totals set before the failure stay in the
            ' collection and the caller gets no signal.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays vacation premium 21 only when the worker's hire anniversary falls in the payment
    ''' window. The days and percentage come from a seniority table lookup, and the premium then
    ''' gets the same exempt split as the proportional variant.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mDIAS As Integer = 0
            Dim mPORCIENTO As Integer = 0
            Dim mTABLA As System.Data.DataRow()
            Dim mFECHAINGRESO As Date
            Dim mAntiguedad As Double

            Dim CONC_ANUAL As CLS_CONCEPTO = Nothing
            Dim mCONC_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim PTU_EXEN_ANUAL As Double = 0

            ' Workers of company 003 with factor category S use the proportional formula instead.
            ' Exit Function skips the EXEN addition at the end, because the proportional method
            ' has already made it.
            If mTRAB.ClaveCompania.Trim = "003" And mTRAB.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, mPER, mCONCEPTO, mCONCEPTOSANUALES)
                Exit Function
            End If

            'EXENTO MENSUAL
            Dim EXEN_UMA As Double = IIf(mCONCEPTO.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' A Date left at its default counts as having no hire date, so FechaAlta is used
            ' instead.
            mFECHAINGRESO = IIf(mTRAB.FechaIngreso = Nothing, mTRAB.FechaAlta, mTRAB.FechaIngreso)
            ' A February 29 hire date in a non-leap period is moved back one day. This keeps the
            ' anniversary string built next a real date.
            If Not mPER.IsBisiesto And mFECHAINGRESO.Day.ToString = "29" And mFECHAINGRESO.Month.ToString = "2" Then
                mFECHAINGRESO = mFECHAINGRESO.AddDays(-1)
            End If
            ' The anniversary in the period's year is written as day/month/year and later parsed
            ' with CDate, so how it is read depends on the current culture's date order.
            Dim mFECHA As String = mFECHAINGRESO.Day.ToString + "/" + mFECHAINGRESO.Month.ToString + "/" + mPER.Ejercicio.ToString.Trim
            Dim FECHA_INICIO As Date = Nothing
            Dim FECHA_FIN As Date = Nothing
            Dim Paga As Boolean = False
            ' With frequency PA, the window is the period itself and any period can pay.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                FECHA_INICIO = mPER.FechaInicial
                FECHA_FIN = mPER.FechaFinal
                Paga = True
            End If
            ' With IM or FM, the window is the whole accumulation month. Payment happens only in
            ' the month's first period (IM) or last period (FM), so the premium is paid at most
            ' once per month window.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                FECHA_INICIO = "1/" & mPER.MesAcumula & "/" & mPER.Ejercicio
                FECHA_FIN = mPER.Dias_Mes & "/" & mPER.MesAcumula & "/" & mPER.Ejercicio
                If mPER.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    Paga = True
                End If
                If mPER.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    Paga = True
                End If
            End If
            ' Payment needs the hire date to be before the window start and the anniversary to
            ' fall inside the window. Otherwise concept 21 keeps whatever values it came in with.
            If Paga And
                mFECHAINGRESO < FECHA_INICIO And
                FECHA_INICIO <= CDate(mFECHA) And
                FECHA_FIN >= CDate(mFECHA) Then
                ' Seniority counts the days from hire to two months before the period start,
                ' divides by 365, truncates and adds one. For example, 1,800 days gives 4.93,
                ' which truncates to 4 and becomes 5.
                mAntiguedad = DateDiff(DateInterval.Day, mFECHAINGRESO, mPER.FechaInicial.AddMonths(-2)) / 365
                mAntiguedad = Decimal.Truncate(mAntiguedad)
                mAntiguedad += 1 'AQUI PIDIO QUE EL TRABAJDOR A LOS DOCE MESES TRABAJDOS LE INCREMENTA UN AÑO DE ANTIGUEDAD

                ' Looks up the seniority row for the worker type, with single quotes doubled for
                ' the filter expression, and matches antiguedad against the text of the computed
                ' number. If no row is found, days and percentage stay at zero and the premium is
                ' zero.
                mTABLA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
                If mTABLA.Length > 0 Then
                    mDIAS = CInt(mTABLA(0).Item("dias_vacaciones"))
                    mPORCIENTO = CInt(mTABLA(0).Item("porcentaje_prima"))
                End If

                ' For example, 12 days at a daily wage of 400 with 25 percent gives 1,200. Cap1
                ' then stores the looked-up days.
                mCONCEPTO.Item("21").Total = mDIAS * mTRAB.SueldoDiario * (mPORCIENTO / 100)
                mCONCEPTO.Item("21").Cap1 = mDIAS
                ' Uses the same annual exemption rule as the proportional variant.
                If Not mCONC_ANUALES Is Nothing Then
                    CONC_ANUAL = mCONC_ANUALES.Item("EX21")
                    If mPER.IsAnioInicio Then
                        PTU_EXEN_ANUAL = EXEN_UMA
                    Else
                        If EXEN_UMA.ToString.Trim = CONC_ANUAL.AcumuladoAnual.ToString.Trim Then
                            PTU_EXEN_ANUAL = 0
                        Else
                            PTU_EXEN_ANUAL = EXEN_UMA - CONC_ANUAL.AcumuladoAnual
                        End If
                    End If
                    ' After clamping, the remainder is never negative, so exactly one of the three
                    ' branches below always runs.
                    If PTU_EXEN_ANUAL < 0 Then PTU_EXEN_ANUAL = 0
                    If PTU_EXEN_ANUAL > mCONCEPTO.Item("21").Total Then
                        mCONCEPTO.Item("EX21").Total = mCONCEPTO.Item("21").Total
                        mCONCEPTO.Item("21").Exento = mCONCEPTO.Item("21").Total
                        mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                    ElseIf PTU_EXEN_ANUAL > 0 Then
                        mCONCEPTO.Item("EX21").Total = PTU_EXEN_ANUAL
                        mCONCEPTO.Item("21").Exento = PTU_EXEN_ANUAL
                        mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                    ElseIf PTU_EXEN_ANUAL = 0 Then
                        mCONCEPTO.Item("EX21").Total = 0
                        mCONCEPTO.Item("21").Exento = 0
                        mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                    End If
                Else
                    ' Without annual data, a positive premium under the per-period limit is wholly
                    ' exempt. Otherwise the full limit is recorded as exempt and the rest is
                    ' taxable.
                    If EXEN_UMA > mCONCEPTO.Item("21").Total And mCONCEPTO.Item("21").Total > 0 Then
                        mCONCEPTO.Item("EX21").Total = mCONCEPTO.Item("21").Total
                        mCONCEPTO.Item("21").Exento = mCONCEPTO.Item("21").Total
                        mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                    Else
                        mCONCEPTO.Item("EX21").Total = EXEN_UMA
                        mCONCEPTO.Item("21").Exento = EXEN_UMA
                        mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                    End If
                End If
            End If

            ' This runs whether or not the premium was paid this period, adding whatever EX21
            ' currently holds.
            mCONCEPTO.Item("EXEN").Total += mCONCEPTO.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes vacation premium 21 only from captured values, then applies the exempt split and the
    ''' EXEN addition used by the other variants.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim CONC_ANUAL As CLS_CONCEPTO = Nothing
            Dim mCONC_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim PTU_EXEN_ANUAL As Double = 0

            Dim EXEN_UMA As Double = IIf(mCONCEPTO.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' A nonzero Cap3 alone also counts as captured. Cap1 days are priced at the worker's
            ' f_pvaca percentage, which is stored back in Cap2, and otherwise Cap3 is the amount.
            ' If neither applies, Total keeps its incoming value.
            If mCONCEPTO.Item("21").Capturado Or mCONCEPTO.Item("21").Cap3 <> 0 Then
                If mCONCEPTO.Item("21").Cap1 <> 0 Then
                    mCONCEPTO.Item("21").Total = mCONCEPTO.Item("21").Cap1 * mTRAB.SueldoDiario * (mTRAB.f_pvaca / 100)
                    mCONCEPTO.Item("21").Cap2 = mTRAB.f_pvaca
                Else
                    mCONCEPTO.Item("21").Total = mCONCEPTO.Item("21").Cap3
                End If
            End If

            If Not mCONC_ANUALES Is Nothing Then
                CONC_ANUAL = mCONC_ANUALES.Item("EX21")
                If mPER.IsAnioInicio Then
                    PTU_EXEN_ANUAL = EXEN_UMA
                Else
                    ' Here the remainder is simply the limit minus the accumulation, and a
                    ' negative result is clamped on the next line.
                    PTU_EXEN_ANUAL = EXEN_UMA - CONC_ANUAL.AcumuladoAnual
                End If
                If PTU_EXEN_ANUAL < 0 Then PTU_EXEN_ANUAL = 0
                If PTU_EXEN_ANUAL > mCONCEPTO.Item("21").Total Then
                    mCONCEPTO.Item("EX21").Total = mCONCEPTO.Item("21").Total
                    mCONCEPTO.Item("21").Exento = mCONCEPTO.Item("21").Total
                    mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                Else
                    If PTU_EXEN_ANUAL > 0 Then
                        mCONCEPTO.Item("EX21").Total = PTU_EXEN_ANUAL
                        mCONCEPTO.Item("21").Exento = PTU_EXEN_ANUAL
                        mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                    Else
                        mCONCEPTO.Item("EX21").Total = 0
                        mCONCEPTO.Item("21").Exento = 0
                        mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                    End If
                End If
            Else
                If EXEN_UMA > mCONCEPTO.Item("21").Total And mCONCEPTO.Item("21").Total > 0 Then
                    mCONCEPTO.Item("EX21").Total = mCONCEPTO.Item("21").Total
                    mCONCEPTO.Item("21").Exento = mCONCEPTO.Item("21").Total
                    mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                Else
                    mCONCEPTO.Item("EX21").Total = EXEN_UMA
                    mCONCEPTO.Item("21").Exento = EXEN_UMA
                    mCONCEPTO.Item("21").Gravado = mCONCEPTO.Item("21").Total - mCONCEPTO.Item("21").Exento
                End If
            End If

            ' EXEN is a running sum shared with other concepts, so this addition must happen once
            ' per calculation.
            mCONCEPTO.Item("EXEN").Total += mCONCEPTO.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 amount replaces Total, and otherwise the incoming Total is used. The amount
    ''' is added to PGR1 and is wholly taxable.
    ''' </summary>
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTO.Item("21A").Capturado Then mCONCEPTO.Item("21A").Total = mCONCEPTO.Item("21A").Cap1
            mCONCEPTO.Item("PGR1").Total += mCONCEPTO.Item("21A").Total
            mCONCEPTO.Item("21A").Exento = 0
            mCONCEPTO.Item("21A").Gravado = mCONCEPTO.Item("21A").Total - mCONCEPTO.Item("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the amount. If all are zero, Total is left
    ''' unchanged rather than cleared. The amount is added to PGR1 and is wholly taxable.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTO.Item("22").Cap1 <> 0 Then
                mCONCEPTO.Item("22").Total = mCONCEPTO.Item("22").Cap1
            ElseIf mCONCEPTO.Item("22").Cap2 <> 0 Then
                mCONCEPTO.Item("22").Total = mCONCEPTO.Item("22").Cap2
            ElseIf mCONCEPTO.Item("22").Cap3 <> 0 Then
                mCONCEPTO.Item("22").Total = mCONCEPTO.Item("22").Cap3
            End If

            mCONCEPTO.Item("PGR1").Total += mCONCEPTO.Item("22").Total
            mCONCEPTO.Item("22").Exento = 0
            mCONCEPTO.Item("22").Gravado = mCONCEPTO.Item("22").Total - mCONCEPTO.Item("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to periods whose category starts with S and to the listed position keys. It
    ''' reads the DNOM, DPEND and SEPD totals, so those must already be set in the collection.
    ''' </summary>
    Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim BASE As Double

            ' SEPD is added only when DNOM plus DPEND is positive, so a zero or negative base
            ' stays as it is.
            BASE = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total
            BASE = IIf(BASE > 0, BASE + mCONCEPTOS.Item("SEPD").Total, BASE)
            If mCONCEPTO.Item("23").Capturado Then
                mCONCEPTO.Item("23").Total = mCONCEPTO.Item("23").Cap1
            Else
                ' Only the first character of the period category is checked.
                If CStr(Mid$(mPERIODO.Categoria, 1, 1)) = "S" Then
                    Dim facTRABAJADOR As String = Trim(mTRABAJADOR.ClavePuesto)
                    '********TRABAJADORES********
                    If facTRABAJADOR = "102020" OrElse facTRABAJADOR = "124020" OrElse facTRABAJADOR = "124021" Then
                        ' The factor is 48 / 12 × 100 / 7 = 4 × 100 / 7 ≈ 57.142857, so a base of
                        ' 7 gives 400. Other positions leave Total unchanged.
                        mCONCEPTO.Item("23").Total = (48.0 / 12.0 * 100.0 / 7.0) * BASE
                    End If

                End If
            End If

            ' A negative total is clamped to zero before it is added to PGR1.
            If mCONCEPTO.Item("23").Total <= 0 Then mCONCEPTO.Item("23").Total = 0
            mCONCEPTO.Item("PGR1").Total += mCONCEPTO.Item("23").Total
            mCONCEPTO.Item("23").Exento = 0
            mCONCEPTO.Item("23").Gravado = mCONCEPTO.Item("23").Total - mCONCEPTO.Item("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same Cap1, Cap2, Cap3 precedence as concept 22. If all are zero, the incoming
    ''' Total is kept and still added to PGR1.
    ''' </summary>
    Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTO.Item("24").Cap1 <> 0 Then
                mCONCEPTO.Item("24").Total = mCONCEPTO.Item("24").Cap1
            ElseIf mCONCEPTO.Item("24").Cap2 <> 0 Then
                mCONCEPTO.Item("24").Total = mCONCEPTO.Item("24").Cap2
            ElseIf mCONCEPTO.Item("24").Cap3 <> 0 Then
                mCONCEPTO.Item("24").Total = mCONCEPTO.Item("24").Cap3
            End If

            mCONCEPTO.Item("PGR1").Total += mCONCEPTO.Item("24").Total
            mCONCEPTO.Item("24").Exento = 0
            mCONCEPTO.Item("24").Gravado = mCONCEPTO.Item("24").Total - mCONCEPTO.Item("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same capture precedence and PGR1 accumulation as concepts 22 and 24, with no
    ''' exempt part.
    ''' </summary>
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTO.Item("25").Cap1 <> 0 Then
                mCONCEPTO.Item("25").Total = mCONCEPTO.Item("25").Cap1
            ElseIf mCONCEPTO.Item("25").Cap2 <> 0 Then
                mCONCEPTO.Item("25").Total = mCONCEPTO.Item("25").Cap2
            ElseIf mCONCEPTO.Item("25").Cap3 <> 0 Then
                mCONCEPTO.Item("25").Total = mCONCEPTO.Item("25").Cap3
            End If

            mCONCEPTO.Item("PGR1").Total += mCONCEPTO.Item("25").Total
            mCONCEPTO.Item("25").Exento = 0
            mCONCEPTO.Item("25").Gravado = mCONCEPTO.Item("25").Total - mCONCEPTO.Item("25").Exento

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured, positive Cap1 counts. Every other case resets Total to zero, so an earlier
    ''' value cannot carry into PGR1.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTO.Item("27").Capturado And mCONCEPTO.Item("27").Cap1 > 0 Then
                mCONCEPTO.Item("27").Total = mCONCEPTO.Item("27").Cap1
            Else
                mCONCEPTO.Item("27").Total = 0
            End If
            mCONCEPTO.Item("PGR1").Total += mCONCEPTO.Item("27").Total
            mCONCEPTO.Item("27").Exento = 0
            mCONCEPTO.Item("27").Gravado = mCONCEPTO.Item("27").Total - mCONCEPTO.Item("27").Exento

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same base and capture rule as concept 23, but with a different set of position keys
    ''' and a lower factor.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim BASE As Integer
            BASE = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total
            BASE = IIf(BASE > 0, BASE + mCONCEPTOS.Item("SEPD").Total, BASE)

            If mCONCEPTO.Item("27B").Capturado Then
                mCONCEPTO.Item("27B").Total = mCONCEPTO.Item("27B").Cap1
            Else
                If CStr(Mid$(mPERIODO.Categoria, 1, 1)) = "S" Then
                    Dim facTRABAJADOR As String = Trim(mTRABAJADOR.ClavePuesto)
                    '********TRABAJADORES********
                    If facTRABAJADOR = "013021" OrElse facTRABAJADOR = "101021" OrElse facTRABAJADOR = "128021" Then
                        ' The factor is 36 / 12 × 100 / 7 = 3 × 100 / 7 ≈ 42.857143, so a base of
                        ' 7 gives 300.
                        mCONCEPTO.Item("27B").Total = (36.0 / 12.0 * 100.0 / 7.0) * BASE
                    End If

                End If
            End If

            If mCONCEPTO.Item("27B").Total <= 0 Then mCONCEPTO.Item("27B").Total = 0
            mCONCEPTO.Item("PGR1").Total += mCONCEPTO.Item("27B").Total
            mCONCEPTO.Item("27B").Exento = 0
            mCONCEPTO.Item("27B").Gravado = mCONCEPTO.Item("27B").Total - mCONCEPTO.Item("27B").Exento

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is reset first, so only a captured Cap1 pays. The amount is added to PGR1 and is
    ''' wholly taxable.
    ''' </summary>
    Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            mCONCEPTO.Item("27D").Total = 0
            If mCONCEPTO.Item("27D").Capturado Then mCONCEPTO.Item("27D").Total = mCONCEPTO.Item("27D").Cap1

            mCONCEPTO.Item("PGR1").Total += mCONCEPTO.Item("27D").Total
            mCONCEPTO.Item("27D").Exento = 0
            mCONCEPTO.Item("27D").Gravado = mCONCEPTO.Item("27D").Total - mCONCEPTO.Item("27D").Exento

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same reset-then-capture rule as concept 27D. An uncaptured concept adds zero to
    ''' PGR1.
    ''' </summary>
    Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            mCONCEPTO.Item("27E").Total = 0
            If mCONCEPTO.Item("27E").Capturado Then mCONCEPTO.Item("27E").Total = mCONCEPTO.Item("27E").Cap1

            mCONCEPTO.Item("PGR1").Total += mCONCEPTO.Item("27E").Total
            mCONCEPTO.Item("27E").Exento = 0
            mCONCEPTO.Item("27E").Gravado = mCONCEPTO.Item("27E").Total - mCONCEPTO.Item("27E").Exento

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same reset-then-capture rule as concepts 27D and 27E, with no exempt part.
    ''' </summary>
    Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            mCONCEPTO.Item("28").Total = 0
            If mCONCEPTO.Item("28").Capturado Then mCONCEPTO.Item("28").Total = mCONCEPTO.Item("28").Cap1

            mCONCEPTO.Item("PGR1").Total += mCONCEPTO.Item("28").Total
            mCONCEPTO.Item("28").Exento = 0
            mCONCEPTO.Item("28").Gravado = mCONCEPTO.Item("28").Total - mCONCEPTO.Item("28").Exento

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a fixed amount. Otherwise Cap2 counts days priced at the daily wage, so 2 days at
    ''' 400 give 800. Unlike the concepts above, this amount is not added to PGR1.
    ''' </summary>
    Function p_28A_PREMIO_MENSUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            mCONCEPTO.Item("28A").Total = 0
            If mCONCEPTO.Item("28A").Capturado Then
                If mCONCEPTO.Item("28A").Cap1 <> 0 Then
                    mCONCEPTO.Item("28A").Total = mCONCEPTO.Item("28A").Cap1
                ElseIf mCONCEPTO.Item("28A").Cap2 <> 0 Then
                    mCONCEPTO.Item("28A").Total = mCONCEPTO.Item("28A").Cap2 * mTRAB.SueldoDiario
                End If
            End If

            mCONCEPTO.Item("28A").Exento = 0
            mCONCEPTO.Item("28A").Gravado = mCONCEPTO.Item("28A").Total - mCONCEPTO.Item("28A").Exento

        Catch ex As Exception
            MessageBox.Show("p_28A_PREMIO_MENSUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the captured Cap1, or zero when nothing is captured. The amount is wholly taxable and,
    ''' like 28A, is not added to PGR1.
    ''' </summary>
    Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            mCONCEPTO.Item("29").Total = 0
            If mCONCEPTO.Item("29").Capturado Then mCONCEPTO.Item("29").Total = mCONCEPTO.Item("29").Cap1

            mCONCEPTO.Item("29").Exento = 0
            mCONCEPTO.Item("29").Gravado = mCONCEPTO.Item("29").Total - mCONCEPTO.Item("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

End Class
