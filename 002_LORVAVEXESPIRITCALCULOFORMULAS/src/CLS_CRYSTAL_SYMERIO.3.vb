' Computes payroll concepts for one worker and period by writing Total, Exento and Gravado into
' concept objects held in a collection keyed by code, such as "21", "EX21" and "PGR1". The
' vacation premium ("21") either uses captured values directly or dispatches to a proportional,
' anniversary or captured variant. Those variants cap the exempt part at 15 times the value from
' GetSalarioMinimo_, reduced when an annual collection is given by what EX21 has already
' accumulated in the year. Exempt amounts land in EX21 and are added to EXEN; taxed excess is
' added to PGR1, as are the full totals of most other concepts here. Each method catches its own
' exceptions and shows a message box, so a failure leaves the collection partly updated and the
' caller carries on.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA
Imports System.Windows.Forms
Imports System.Data.DataRow
Imports System.Data.SqlClient


Partial Public Class CLS_CRYSTAL_SYMERIO : Implements I_FORMULARIO

    ''' <summary>
    ''' Entry point for concept 21. A captured premium is computed and split here, and EXEN is not
    ''' touched. Otherwise the work goes to a variant chosen by company and by
    ''' gPARAMS02.TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'PRIMA VACACIONAL
        Try
            With mCONCEPTOS

                With mTRABAJADOR
                    ' Exempt ceiling for the premium: 15 times the minimum-wage value, so a value
                    ' of 100 gives 1500.
                    Dim lng_SALMIN_ As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
      
                    If mCONCEPTOS.Item("21").Capturado Then
                        ' Cap1 is read as a number of days. For example, 6 days × 300 daily salary
                        ' × 25/100 gives 450.
                        If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                            '_______________________________________ >>> PRIMA VACACIONAL <<<< ____________________________________________'
                            ' 31/07/2014
                            mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                            ' With no days captured, Cap2 is taken as a ready-made amount.
                            mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                        Else
                            mCONCEPTOS.Item("21").Total = 0
                        End If

                        ' A zero total leaves EX21, Exento and Gravado as they were.
                        If mCONCEPTOS.Item("21").Total <> 0 Then
                            ' A premium under the ceiling is fully exempt, so Gravado comes out as
                            ' 0. With a ceiling of 1500, a premium of 450 gives Exento 450.
                            If lng_SALMIN_ > mCONCEPTOS.Item("21").Total Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - lng_SALMIN_
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                ' At or over the ceiling, the exempt part is the ceiling and the
                                ' rest is taxed. For example, 2000 against 1500 gives Exento 1500
                                ' and Gravado 500.
                                mCONCEPTOS.Item("EX21").Total = lng_SALMIN_
                                mCONCEPTOS.Item("21").Exento = lng_SALMIN_
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        End If
                    Else

                        ' Company 003 with category "C" always uses the anniversary rule, whatever
                        ' TipoPrimaVacacional says. Other 003 categories get no calculation in
                        ' this branch.
                        If mTRABAJADOR.ClaveCompania.Trim() = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPeriodo, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                            ' Any TipoPrimaVacacional other than "P", "A" or "C" leaves concept 21
                            ' unchanged.
                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            ' The exception is shown and not rethrown, so the caller cannot tell that the
            ' calculation stopped partway.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium as a percentage of vacation pay (concepts 20 and 20A), or from captured values. It
    ''' splits the result into exempt and taxed parts against the yearly or per-period ceiling, then
    ''' adds the exempt part to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim lng_SALMIN_ As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                    ' The captured options are tried in order: days (Cap1), fixed amount (Cap2),
                    ' then a percentage of 20 plus 20A (Cap3).
                    If mCONCEPTOS.Item("21").Capturado Then
                        If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                            '_______________________________________ >>> PRIMA VACACIONAL <<<< ____________________________________________'
                            ' 31/07/2014
                            mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                            mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                        ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                            ' For example, 20 = 1000, 20A = 200 and Cap3 = 25 give 1200 × 0.25 =
                            ' 300.
                            mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                        Else
                            mCONCEPTOS.Item("21").Total = 0
                        End If
                    Else
                        ' Concepts 20 and 20A must already hold their totals for this period. For
                        ' example, 1200 × 25/100 gives a premium of 300.
                        mCONCEPTOS.Item("21").Total = ((mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100))
                        ' Cap1 records the sum of the Cap1 values of 20 and 20A, giving a visible
                        ' base for the premium.
                        mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
                    End If

                    ' Assigning Nothing to a Double gives 0.
                    Dim lng_SM_ANUAL_ As Double = Nothing
                    Dim oConcepto As CLS_CONCEPTO

                    ' With annual data, the ceiling becomes the room left after the exempt premium
                    ' already accumulated in EX21 this year.
                    If mCONCEPTOSANUALES IsNot Nothing Then
                        oConcepto = mCONCEPTOSANUALES.Item("EX21")

                        ' In the first period of the year nothing has accumulated yet, so the full
                        ' ceiling applies.
                        If mPERIODO.IsAnioInicio Then
                            lng_SM_ANUAL_ = lng_SALMIN_
                        Else
                            ' AQUI VOY A PONER LA PRIMA QUE SE HA PAGADO EN EL AÑO 
                            If lng_SALMIN_.ToString() = oConcepto.AcumuladoAnual.ToString() Then 'AQUI VA LO QUE YA PAGUE 
                                lng_SM_ANUAL_ = 0
                            Else
                                ' For example, a ceiling of 1500 with 1200 already exempt leaves
                                ' 300.
                                lng_SM_ANUAL_ = lng_SALMIN_ - oConcepto.AcumuladoAnual
                            End If
                        End If

                        ' When more has been exempted than the ceiling, the remaining room is
                        ' clamped to 0 instead of going negative.
                        If lng_SM_ANUAL_ < 0 Then lng_SM_ANUAL_ = 0

                        ' Enough room is left to exempt the whole premium.
                        If lng_SM_ANUAL_ > mCONCEPTOS.Item("21").Total Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        ElseIf lng_SM_ANUAL_ > 0 Then
                            mCONCEPTOS.Item("EX21").Total = lng_SM_ANUAL_
                            mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - lng_SM_ANUAL_)
                            mCONCEPTOS.Item("21").Exento = lng_SM_ANUAL_
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        Else
                            ' With no room left, Exento and EX21 are set to 0.01 and Gravado is
                            ' set to the full premium.
                            mCONCEPTOS.Item("EX21").Total = 0.01
                            mCONCEPTOS.Item("21").Exento = 0.01
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total
                        End If
                    Else
                        ' Without annual data, only the per-period ceiling is checked, and a
                        ' positive premium under it is fully exempt.
                        If lng_SALMIN_ > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - lng_SALMIN_)
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        Else
                            ' Otherwise the exempt part equals the ceiling, and Gravado is the
                            ' premium minus the ceiling.
                            mCONCEPTOS.Item("EX21").Total = lng_SALMIN_
                            mCONCEPTOS.Item("21").Exento = lng_SALMIN_
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        End If
                    End If
                    ' Every branch above sets EX21, so this addition to the shared EXEN total
                    ' always uses this call's exempt amount.
                    oConcepto = mCONCEPTOS.Item("EXEN")
                    oConcepto.Total += mCONCEPTOS.Item("EX21").Total

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the premium only when the worker's hire anniversary falls inside the current window.
    ''' The window is either the pay period or the accumulation month, chosen by
    ''' gPARAMS02.Frecuencia_PrimaVac. The pay is f_vaca days at the f_pvaca percent of daily
    ''' salary, then split against the ceiling.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim intAniv_ As Integer = 0
        Dim dtFechaProceso_ As Date
        Dim dtFechaLimite_ As Date
        Dim dtFechaLimite2_ As Date
        Dim dtFechaAniv_ As Date
        Dim intAnios_ As Double
        Dim oConcepto As CLS_CONCEPTO
        Dim lng_SALMIN_ As Double
        Dim intPrimavacacional_ As Integer = 0
        Dim sFechaProceso_ As Date
        Dim blnCalculo_ As Boolean = False
        Dim lng_SM_ANUAL_ As Double
        Dim intDias_ As Integer

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Company 003 with category "S" is handed to the proportional variant. That
                    ' variant adds to EXEN itself, because the EXEN lines at the end of this
                    ' method sit in the Else branch.
                    If mTRABAJADOR.ClaveCompania.Trim() = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    Else

                        lng_SALMIN_ = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        ' An unset FechaIngreso (the default date) falls back to FechaAlta, and
                        ' the chosen date is the hire date used for anniversaries.
                        dtFechaProceso_ = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                        ' In a non-leap year a Feb 29 hire date is moved back one day, so the
                        ' anniversary built below is a valid date.
                        If mPERIODO.IsBisiesto = False Then
                            If dtFechaProceso_.Day.ToString() = "29" And dtFechaProceso_.Month.ToString() = "2" Then
                                dtFechaProceso_ = dtFechaProceso_.AddDays(-1)
                            End If
                        End If

                        ' The anniversary in Ejercicio and the month bounds below are built as dates
                        ' from their parts, so they do not depend on the culture's date order.
                        sFechaProceso_ = New Date(mPERIODO.Ejercicio, dtFechaProceso_.Month, dtFechaProceso_.Day)

                        ' With "PA", the window is the pay period itself and the check runs in
                        ' every period.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                            dtFechaLimite_ = mPERIODO.FechaInicial
                            dtFechaLimite2_ = mPERIODO.FechaFinal
                            blnCalculo_ = True
                        End If
                        ' With "IM" or "FM", the window is the whole MesAcumula month of
                        ' Ejercicio. The check runs only in the first period ("IM") or the last
                        ' period ("FM") of that month. Any other Frecuencia value leaves
                        ' blnCalculo_ False, so no premium is computed.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then

                            dtFechaLimite_ = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, 1)
                            ' Dias_Mes must be a valid day count for that month, or New Date
                            ' throws and the catch below reports it.
                            dtFechaLimite2_ = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, mPERIODO.Dias_Mes)

                            If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then blnCalculo_ = True
                            If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then blnCalculo_ = True

                        End If

                        intAniv_ = mTRABAJADOR.f_vaca
                        intPrimavacacional_ = mTRABAJADOR.f_pvaca

                        ' The hire date must lie before the window start, and this year's
                        ' anniversary must lie within the window. For example, a hire on the 10th
                        ' in an earlier year qualifies in a period running from the 1st to the
                        ' 15th of that month. A hire inside the current window is excluded.
                        If blnCalculo_ = True And dtFechaProceso_ < dtFechaLimite_ And dtFechaLimite_ <= sFechaProceso_ And dtFechaLimite2_ >= sFechaProceso_ Then

                            intAnios_ = DateDiff(DateInterval.Day, dtFechaProceso_, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                            intAnios_ = System.Convert.ToDouble(Decimal.Truncate(intAnios_))
                            intAnios_ = intAnios_ + 1 'prima a quien va a cumplir hoy sus años

                            ' For example, 12 days × 300 × 25/100 gives 900. Cap1 keeps the days
                            ' used.
                            mCONCEPTOS("21").Total = intAniv_ * mTRABAJADOR.SueldoDiario * (intPrimavacacional_ / 100)
                            mCONCEPTOS("21").Cap1 = intAniv_

                            'AQUI VOY A INCREMENTAR EL DIA, PARA QUE LA FECHA QUE CUMPLE SEA A PARTIR DEL DIA DE MAÑANA.
                            If mTRABAJADOR.ClaveCompania.Trim() = "009" Then
                                ' For company 009, the premium becomes a per-day amount in Cap3,
                                ' which is then multiplied by intDias_.
                                mCONCEPTOS("21").Cap3 = mCONCEPTOS("21").Total / 365

                                Dim dtAnivAnioActual As Date = New Date(Now.Year, dtFechaProceso_.Month, dtFechaProceso_.Day)
                                Dim diffDays As Long = DateDiff(DateInterval.Day, New Date(2014, 1, 16), dtAnivAnioActual)
                                Dim dtFechaFinal As Date = mPERIODO.FechaFinal

                                intDias_ = diffDays And (dtFechaFinal >= dtAnivAnioActual)

                                mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap3 * intDias_

                            End If

                            ' The annual split works as in the proportional variant. The
                            ' difference is that the partial-room branch here does not add the
                            ' taxed excess to PGR1.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                oConcepto = mCONCEPTOSANUALES("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    lng_SM_ANUAL_ = lng_SALMIN_
                                Else
                                    ' AQUI VOY A PONER LA PRIMA QUE SE HA PAGADO EN EL AÑO 
                                    If lng_SALMIN_.ToString().Trim() = oConcepto.AcumuladoAnual.ToString().Trim() Then 'AQUI VA LO QUE YA PAGUE 
                                        lng_SM_ANUAL_ = 0
                                    Else
                                        lng_SM_ANUAL_ = lng_SALMIN_ - oConcepto.AcumuladoAnual
                                    End If
                                End If

                                If lng_SM_ANUAL_ < 0 Then lng_SM_ANUAL_ = 0

                                If lng_SM_ANUAL_ > mCONCEPTOS("21").Total Then
                                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                ElseIf lng_SM_ANUAL_ > 0 Then
                                    mCONCEPTOS("EX21").Total = lng_SM_ANUAL_
                                    mCONCEPTOS("21").Exento = lng_SM_ANUAL_
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                ElseIf lng_SM_ANUAL_ = 0 Then
                                    mCONCEPTOS.Item("EX21").Total = 0.01
                                    mCONCEPTOS.Item("21").Exento = 0.01
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            Else
                                ' Without annual data, a premium above the ceiling has its excess
                                ' added to PGR1. For example, 2000 against 1500 adds 500.
                                If mCONCEPTOS("21").Total > lng_SALMIN_ Then
                                    mCONCEPTOS("EX21").Total = lng_SALMIN_
                                    oConcepto = mCONCEPTOS("PGR1")
                                    oConcepto.Total += (mCONCEPTOS("21").Total - lng_SALMIN_)
                                    mCONCEPTOS("21").Exento = lng_SALMIN_
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                Else
                                    ' At or under the ceiling, the whole premium is exempt.
                                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                End If
                            End If

                        End If

                        ' This runs even when the anniversary check failed, so it adds whatever
                        ' EX21 already holds.
                        oConcepto = mCONCEPTOS("EXEN")
                        oConcepto.Total += mCONCEPTOS("EX21").Total
                    End If


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The premium comes from captured values only. Cap1 holds days, valued at the worker's f_pvaca
    ''' percent; otherwise Cap3 holds an amount. An uncaptured concept keeps its existing Total,
    ''' which is still split against the ceiling.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim lng_SALMIN_ As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15


                    '_______________________________________ >>> PRIMA VACACIONAL <<<< ____________________________________________'
                    ' 31/07/2014
                    If mCONCEPTOS.Item("21").Capturado Then
                        If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                            ' Cap2 is overwritten with the worker's percentage, so a percentage
                            ' captured in Cap2 is not used here.
                            mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                            mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                        Else
                            mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                        End If
                    End If

                    Dim lng_SM_ANUAL_ As Double = Nothing
                    Dim oConcepto As CLS_CONCEPTO

                    If mCONCEPTOSANUALES IsNot Nothing Then
                        oConcepto = mCONCEPTOSANUALES.Item("EX21")

                        If mPERIODO.IsAnioInicio Then
                            lng_SM_ANUAL_ = lng_SALMIN_
                        Else
                            ' Unlike the other variants, there is no text-equality shortcut, and
                            ' only the clamp below guards against a negative result.
                            lng_SM_ANUAL_ = lng_SALMIN_ - oConcepto.AcumuladoAnual
                        End If

                        If lng_SM_ANUAL_ < 0 Then lng_SM_ANUAL_ = 0

                        ' When the room does not cover the premium, Exento is the room, even 0.
                        ' With room 0 and a premium of 450, PGR1 grows by 450 and Gravado is 450.
                        If lng_SM_ANUAL_ > mCONCEPTOS.Item("21").Total Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        Else
                            mCONCEPTOS.Item("EX21").Total = lng_SM_ANUAL_

                            oConcepto = mCONCEPTOS.Item("PGR1")
                            oConcepto.Total += (mCONCEPTOS.Item("21").Total - lng_SM_ANUAL_)

                            mCONCEPTOS.Item("21").Exento = lng_SM_ANUAL_
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                        End If
                    Else
                        ' Without annual data, a positive premium under the per-period ceiling is
                        ' fully exempt.
                        If lng_SALMIN_ > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total

                            oConcepto = mCONCEPTOS.Item("PGR1")
                            oConcepto.Total += (mCONCEPTOS.Item("21").Total - lng_SALMIN_)

                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        Else
                            ' Otherwise Exento is the ceiling, and Gravado is the premium minus
                            ' the ceiling.
                            mCONCEPTOS.Item("EX21").Total = lng_SALMIN_
                            mCONCEPTOS.Item("21").Exento = lng_SALMIN_
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        End If
                    End If
                    ' EXEN accumulates this call's exempt premium on every path through the
                    ' method.
                    oConcepto = mCONCEPTOS.Item("EXEN")
                    oConcepto.Total += mCONCEPTOS.Item("EX21").Total

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium for earlier fiscal years is fully taxed. A captured Cap1 becomes the total, and an
    ''' uncaptured concept still adds its existing Total to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Prima Vacacional de Ejercicios Anteriores
        Try
            With mCONCEPTOS

                With mCONCEPTOS
                    If mCONCEPTOS.Item("21A").Capturado Then mCONCEPTOS.Item("21A").Total = mCONCEPTOS.Item("21A").Cap1
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21A").Total
                    mCONCEPTOS.Item("21A").Exento = 0
                    mCONCEPTOS.Item("21A").Gravado = mCONCEPTOS.Item("21A").Total - mCONCEPTOS.Item("21A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus taken from the first non-zero of Cap1, Cap2 and Cap3, with no Capturado
    ''' check.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PREMIO X PRODUCTIVIDAD
        Try
            With mCONCEPTOS

                With mCONCEPTOS
                    ' If all three are zero, Total keeps its prior value, and that value is still
                    ' added to PGR1.
                    If mCONCEPTOS.Item("22").Cap1 <> 0 Then
                        mCONCEPTOS.Item("22").Total = mCONCEPTOS.Item("22").Cap1
                    ElseIf mCONCEPTOS.Item("22").Cap2 <> 0 Then
                        mCONCEPTOS.Item("22").Total = mCONCEPTOS.Item("22").Cap2
                    ElseIf mCONCEPTOS.Item("22").Cap3 <> 0 Then
                        mCONCEPTOS.Item("22").Total = mCONCEPTOS.Item("22").Cap3
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("22").Total
                    mCONCEPTOS.Item("22").Exento = 0
                    mCONCEPTOS.Item("22").Gravado = mCONCEPTOS.Item("22").Total - mCONCEPTOS.Item("22").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' May gratification is handled like 21A. A captured Cap1 becomes the total, and the whole
    ''' amount is taxed and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'GRATIFICACION 10 DE MAYO
        Try
            With mCONCEPTOS

                With mCONCEPTOS
                    If mCONCEPTOS.Item("23").Capturado Then mCONCEPTOS.Item("23").Total = mCONCEPTOS.Item("23").Cap1
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("23").Total
                    mCONCEPTOS.Item("23").Exento = 0
                    mCONCEPTOS.Item("23").Gravado = mCONCEPTOS.Item("23").Total - mCONCEPTOS.Item("23").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Overpayment discount is stored as a negative total and, unlike most concepts in this class,
    ''' is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mCONCEPTOS
                    ' For example, a Cap1 of 250 gives a Total and Gravado of -250.
                    If mCONCEPTOS.Item("24").Capturado Then mCONCEPTOS.Item("24").Total = mCONCEPTOS.Item("24").Cap1 * -1
                    mCONCEPTOS.Item("24").Exento = 0
                    mCONCEPTOS.Item("24").Gravado = mCONCEPTOS.Item("24").Total - mCONCEPTOS.Item("24").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive follows the same first-non-zero rule over Cap1, Cap2 and Cap3 as concept 22, and
    ''' is fully taxed.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'INCENTIVO
        Try
            With mCONCEPTOS

                With mCONCEPTOS
                    If mCONCEPTOS.Item("25").Cap1 <> 0 Then
                        mCONCEPTOS.Item("25").Total = mCONCEPTOS.Item("25").Cap1
                    ElseIf mCONCEPTOS.Item("25").Cap2 <> 0 Then
                        mCONCEPTOS.Item("25").Total = mCONCEPTOS.Item("25").Cap2
                    ElseIf mCONCEPTOS.Item("25").Cap3 <> 0 Then
                        mCONCEPTOS.Item("25").Total = mCONCEPTOS.Item("25").Cap3
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("25").Total
                    mCONCEPTOS.Item("25").Exento = 0
                    mCONCEPTOS.Item("25").Gravado = mCONCEPTOS.Item("25").Total - mCONCEPTOS.Item("25").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent aid is prorated by payable days: a monthly Cap1 is divided by a base day count and
    ''' multiplied by the days worked in the period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'AYUDA RENTA

        Try
            With mCONCEPTOS
                With mCONCEPTOS
                    Dim diasCorrespondientes As Double
                    ' This is the real length of the month in which the period starts, used as the
                    ' base when no company or category rule applies.
                    Dim Dias_mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    With mTRABAJADOR
                        ' Days counted as paid come from the DVIG, DVAC, SEPD and DPEND totals, so
                        ' those concepts must be computed before this one.
                        Dim dias As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total _
                        + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        ' Days held in DIASF, DIASP and DIASS are subtracted. For example, 15
                        ' counted days minus 1 gives 14.
                        diasCorrespondientes = (dias - (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASS").Total))
                        If mCONCEPTOS.Item("27").Capturado _
                            Then
                            ' The company check comes first, so company 008 uses a base of 30 even
                            ' in category "C". For example, 3000 / 30 × 14 gives 1400.
                            If .ClaveCompania.Trim() = "008" Then
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 30) * diasCorrespondientes
                            ElseIf .CategoriaFactor.Trim = "C" Then
                                ' Category "C" uses a base of 15. For example, 3000 / 15 × 14
                                ' gives 2800.
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 15) * diasCorrespondientes

                            Else
                                ' Otherwise the base is the month length. For example, in a 31-day
                                ' month, 3000 / 31 × 14 is about 1354.84.
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / Dias_mes) * diasCorrespondientes
                            End If
                        End If

                    End With

                    ' An uncaptured concept keeps its existing Total, which is still added to
                    ' PGR1.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27").Total
                    mCONCEPTOS.Item("27").Exento = 0
                    mCONCEPTOS.Item("27").Gravado = mCONCEPTOS.Item("27").Total - mCONCEPTOS.Item("27").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fuel aid is fully taxed. A captured Cap1 becomes the total, while an uncaptured concept
    ''' keeps its prior Total and still adds it to PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'AYUDA GASOLINA
        Try
            With mCONCEPTOS
                With mCONCEPTOS
                    If mCONCEPTOS.Item("27B").Capturado Then _
                        mCONCEPTOS.Item("27B").Total = mCONCEPTOS.Item("27B").Cap1
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27B").Total
                    mCONCEPTOS.Item("27B").Exento = 0
                    mCONCEPTOS.Item("27B").Gravado = mCONCEPTOS.Item("27B").Total - mCONCEPTOS.Item("27B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Transport aid is fully taxed and taken only from a captured Cap1.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '27D AYUDA_TRANSPORTE_
        Try
            With mCONCEPTOS
                With mCONCEPTOS
                    ' The total is reset first, so an uncaptured concept contributes 0 in each
                    ' call, unlike 27B.
                    mCONCEPTOS.Item("27D").Total = 0

                    If mCONCEPTOS.Item("27D").Capturado Then _
                        mCONCEPTOS.Item("27D").Total = mCONCEPTOS.Item("27D").Cap1

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27D").Total
                    mCONCEPTOS.Item("27D").Exento = 0
                    mCONCEPTOS.Item("27D").Gravado = mCONCEPTOS.Item("27D").Total - mCONCEPTOS.Item("27D").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

End Class
