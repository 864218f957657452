' Computes earning concepts for one worker and one period: Sunday premium, vacation pay, vacation
' premium, and several captured fixed amounts. Each method reads its concept's captured values
' Cap1 to Cap3 from the shared concept collection and sets that concept's Total, Exento and
' Gravado. It then adds the taxed excess to the running PGR1 total and, where there is an
' exemption, the exempt amount to EXEN. Because PGR1 and EXEN are added to rather than assigned,
' each method must run once per calculation pass. The premium methods read totals of 20 and 20A,
' so those must be computed first. Any exception is caught and shown in a MessageBox, and whatever
' was already written to the collection stays in place.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MINETRA.Tools
Imports LORVAVEX.ESPIRIT.MINETRA.DB


Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO

#Region "p_19 PRIMA DOMINICAL  Definida"
    ''' <summary>
    ''' Prices concept 19 as Sunday count times daily wage times gPARAMS02.PrimaDominical. The
    ''' exempt part is capped at one GetSalarioMinimo_ amount per Sunday. That exempt amount goes to
    ''' EX19 and onward to EXEN, and any excess goes to PGR1.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miSalMin As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A concept flagged Capturado with Cap1 and Cap2 both zero passes this
                        ' test but matches neither branch below. In that case concept 19 is left
                        ' as it was and only the EXEN step runs.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                            ' Cap2 takes precedence over Cap1, and this branch skips the
                            ' worker-type, department, job and rest-day exclusions that the Cap1
                            ' branch applies.
                            If .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                miSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                ' A total exactly equal to the cap falls to the Else branch, which
                                ' makes it fully exempt. That gives the same result the first
                                ' branch would give with a zero excess.
                                If .Item("19").Total > (miSalMin * .Item("19").Cap2) Then
                                    .Item("EX19").Total = (miSalMin * .Item("19").Cap2)
                                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (miSalMin * .Item("19").Cap2))
                                    .Item("19").Exento = (miSalMin * .Item("19").Cap2)
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            ' Cap1 is used only when Cap2 is zero. Each Exit Function in this
                            ' branch leaves concept 19 untouched and also skips the EXEN update at
                            ' the end.
                            ElseIf .Item("19").Cap1 <> 0 Then
                                ' A blank key matches nothing, and a key matches only a whole entry
                                ' of the comma-separated list, so "1" does not match "12".
                                If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                                If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                                If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                                ' A worker whose Descanso1 or Descanso2 is DOMINGO after trimming
                                ' gets no premium from Cap1.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function
                                ' Example: Cap1 = 2, SueldoDiario = 2000 and PrimaDominical = 0.25
                                ' give a Total of 1000. With a minimum of 200, the cap is 400. So
                                ' EX19 and Exento are 400, Gravado is 600, and PGR1 grows by 600.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                miSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                If .Item("19").Total > (miSalMin * .Item("19").Cap1) Then
                                    .Item("EX19").Total = (miSalMin * .Item("19").Cap1)
                                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (miSalMin * .Item("19").Cap1))
                                    .Item("19").Exento = (miSalMin * .Item("19").Cap1)
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If

                        ' This line runs on every path that does not exit early. It adds whatever
                        ' EX19 holds, even when no branch above assigned it in this call.
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX19").Total

                    End With
                End With
            End With
        Catch ex As Exception
            ' The error is only displayed. The caller continues with any partial changes already
            ' made to the collection.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_20 VACACIONES  Definida"
    ''' <summary>
    ''' Prices concept 20 as a day count times SueldoDiario. The day count comes from the first
    ''' nonzero of Cap1, Cap2 and Cap3, falling back to DVAC's Total. The whole amount is taxed and
    ''' added to PGR1.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Only the Cap1 path copies the day count into DVAC.Cap1. Days captured in
                        ' Cap2 or Cap3 leave DVAC unchanged.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ' With nothing captured and DVAC.Total zero or negative, no branch matches,
                    ' and Total keeps its previous value.
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        ' The computed day count is written back to Cap1. The proportional
                        ' vacation premium then sums 20.Cap1 with 20A.Cap1 to get its own day
                        ' count.
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                    ' This runs even when no branch matched, so any Total already present on
                    ' concept 20 is added to PGR1 again.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20").Total

                    ' Vacation pay has no exempt portion, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

#End Region


#Region "p_20A VAC_NO_DISF Definida"
    ''' <summary>
    ''' Prices concept 20A from days times SueldoDiario. The days come from Cap1 when the concept is
    ''' captured, otherwise from DVAC's Total. The whole amount is taxed and added to PGR1.
    ''' </summary>
    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Unlike concept 20, this method does not look at Cap2 or Cap3. The Capturado flag
                ' alone decides between the captured day count and DVAC.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        ' Captured with Cap1 = 0 forces a zero Total and sets DVAC.Cap1 to 0. A
                        ' captured zero therefore overrides DVAC.
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' When not captured, DVAC.Total is used even if it is zero, which yields a
                    ' zero Total. The days used are then recorded in Cap1.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try

    End Function

#End Region


#Region "p_21 PRIMA_VACACIONAL Definida"

#Region "p_21 PRIMA_VACACIONAL Definida"
    ''' <summary>
    ''' A captured concept is priced here directly as Cap1 days times the daily wage times the
    ''' f_pvaca percent. Its exempt part in EX21 is capped by the annual ceiling, the excess is
    ''' taxed into PGR1, Exento and Gravado are set and EX21 is added to EXEN. Otherwise
    ''' gPARAMS02.TipoPrimaVacacional picks P, A or C, and any other value computes nothing.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            'Revisamos principalmente si fue capturado
                            If mCONCEPTOS.Item("21").Capturado Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ' Example: a minimum of 200 gives a ceiling of 3000. With 2500
                                ' already exempted in the year, 500 remains. A Total of 800 then
                                ' yields EX21 = 500, with 300 added to PGR1 and Gravado = 300.
                                Dim miTopeExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                                ' The accumulated exemption is subtracted only when an annual
                                ' collection was supplied and the period does not start the year.
                                ' Otherwise the full ceiling of fifteen minimums applies.
                                If Not mCONCEPTOSANUALES Is Nothing AndAlso Not mPERIODO.IsAnioInicio Then miTopeExento = miTopeExento - mCONCEPTOSANUALES.Item("EX21").AcumuladoAnual
                                If miTopeExento < 0 Then miTopeExento = 0
                                If miTopeExento > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                Else
                                    mCONCEPTOS.Item("EX21").Total = miTopeExento
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - miTopeExento)
                                End If
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("EX21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                ' Only this captured branch updates EXEN here. The P, A and C
                                ' routines each add EX21 to EXEN themselves.
                                mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total
                            ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then 'Parametro para saber si Paga prima vacacional como propocional o aniversario
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then 'Parametro para saber si Paga prima vacacional como propocional o aniversario
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then 'Parametro para saber si Paga prima vacacional como propocional o aniversario
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function
#End Region

#Region "p_21 PRIMA_VACACIONAL_PROPORCIONAL Definida"
    ''' <summary>
    ''' Computes the vacation premium as a percentage of the vacation pay already computed for
    ''' concepts 20 and 20A, unless concept 21 was captured. It then splits the result against the
    ''' annual exempt ceiling and updates EX21, PGR1 and EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim miTotalAnualExento As Double
                            Dim myExentoAcumuladoAnual As Double
                            ' The annual ceiling is fifteen times the GetSalarioMinimo_ amount for
                            ' this worker and period.
                            miTotalAnualExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                            'Revisamos principalmente si fue capturado

                            If mCONCEPTOS.Item("21").Capturado Then
                                ' When captured, the first nonzero capture decides: Cap1 is days
                                ' priced at f_pvaca percent, Cap2 is a fixed amount, and Cap3 is a
                                ' percentage. If all three are zero, Total is set to zero.
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                    ' Example: 20.Total = 3000, 20A.Total = 0 and Cap3 = 25 give a
                                    ' Total of 750.
                                    mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                                Else
                                    mCONCEPTOS.Item("21").Total = 0
                                End If
                            Else
                                ' Reads the Totals of 20 and 20A, so p_20_VACACIONES_ and
                                ' p_20A_VAC_NO_DISF_ must already have run in this pass. Example:
                                ' 3000 plus 0 at f_pvaca = 25 gives 750.
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                ' The day count recorded here is the sum of the days those two
                                ' concepts stored in their Cap1.
                                mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
                            End If

                            ' With an annual collection, the remaining ceiling is the full ceiling
                            ' minus the EX21 already accumulated this year. It is clamped at zero
                            ' so that an exhausted ceiling makes everything taxable.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                With mCONCEPTOSANUALES.Item("EX21")
                                    ' In the first period of the year, any prior accumulated value
                                    ' is ignored and the full ceiling is available.
                                    If mPERIODO.IsAnioInicio Then
                                        myExentoAcumuladoAnual = miTotalAnualExento
                                    Else
                                        myExentoAcumuladoAnual = miTotalAnualExento - .AcumuladoAnual
                                    End If
                                    If myExentoAcumuladoAnual < 0 Then myExentoAcumuladoAnual = 0


                                    ' A Total equal to the remaining ceiling takes the Else
                                    ' branch, which adds zero to PGR1 and gives the same split.
                                    If myExentoAcumuladoAnual > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = myExentoAcumuladoAnual
                                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - myExentoAcumuladoAnual)
                                        mCONCEPTOS.Item("21").Exento = myExentoAcumuladoAnual
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End With
                            Else
                                ' Without an annual collection, the whole ceiling is compared
                                ' against this single payment, with no deduction for earlier
                                ' exemptions.
                                If mCONCEPTOS.Item("21").Total > miTotalAnualExento And mCONCEPTOS.Item("21").Total > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = miTotalAnualExento
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - miTotalAnualExento)
                                    mCONCEPTOS.Item("21").Exento = miTotalAnualExento
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If

                            ' EXEN receives EX21 on every path through this method.
                            mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function
#End Region

#Region "p_21 PRIMA_VACACIONAL_ANIVERSARIO Definida"
    ''' <summary>
    ''' Pays the premium for the f_vaca days at f_pvaca percent, but only in the period that
    ''' contains the worker's hiring anniversary. The result is then split against the annual exempt
    ''' ceiling as in the proportional routine.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim pANIOS_ANT As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim miTotalAnualExento As Double
                            Dim myExentoAcumuladoAnual As Double

                            Dim myDias_Vaca As Integer = 0
                            Dim myPorc_Vaca As Integer = 0
                            ' A FechaIngreso equal to Date.MinValue is treated as unset, and
                            ' FechaAlta is used in its place.
                            Dim myFechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                            miTotalAnualExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                            myDias_Vaca = mTRABAJADOR.f_vaca
                            ' The test below builds the anniversary from the hire day and month
                            ' in the period's year, Feb 29 falling on Feb 28. It requires
                            ' the hire date to precede FechaInicial and the anniversary to fall
                            ' between FechaInicial and FechaFinal.
                            myPorc_Vaca = mTRABAJADOR.f_pvaca

                            'Revisamos si la fecha de ingreso es menor al Inicio de año
                            'Tomamos en cuenta los dias de vacaciones anuales, como aliciente para todo el año

                            Dim myAniversario As Date = New Date(mPERIODO.FechaInicial.Year, myFechaIngreso.Month, Math.Min(myFechaIngreso.Day, Date.DaysInMonth(mPERIODO.FechaInicial.Year, myFechaIngreso.Month)))
                            ' This handles periods that cross a year end. Example: a period
                            ' running from Dec 28 to Jan 3 with hire day Jan 2 first yields Jan 2
                            ' of the start year, which is earlier than FechaInicial. It is rebuilt
                            ' in the end year, so the anniversary falls inside the period.
                            If myAniversario < mPERIODO.FechaInicial Then myAniversario = New Date(mPERIODO.FechaFinal.Year, myFechaIngreso.Month, Math.Min(myFechaIngreso.Day, Date.DaysInMonth(mPERIODO.FechaFinal.Year, myFechaIngreso.Month)))
                            ' The comparison with FechaInicial is strict. A worker hired on the
                            ' period's first day does not match, and neither does one whose
                            ' anniversary lies outside the period.
                            If (myFechaIngreso < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= myAniversario) And (mPERIODO.FechaFinal >= myAniversario) Then

                                pANIOS_ANT = DateDiff(DateInterval.Day, myFechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                                pANIOS_ANT = Decimal.Truncate(pANIOS_ANT)
                                pANIOS_ANT = pANIOS_ANT + 1

                                ' Example: f_vaca = 12, SueldoDiario = 500 and f_pvaca = 25 give a
                                ' Total of 1500 and Cap1 = 12.
                                mCONCEPTOS.Item("21").Total = myDias_Vaca * mTRABAJADOR.SueldoDiario * (myPorc_Vaca / 100)
                                mCONCEPTOS.Item("21").Cap1 = myDias_Vaca

                                'TOMAMOS EN CUENTA EL EXENTO


                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    ' The remaining ceiling is computed exactly as in the
                                    ' proportional routine: the full ceiling in the year's first
                                    ' period, otherwise the ceiling minus the accumulated EX21,
                                    ' floored at zero.
                                    With mCONCEPTOSANUALES.Item("EX21")

                                        If mPERIODO.IsAnioInicio Then
                                            myExentoAcumuladoAnual = miTotalAnualExento
                                        Else
                                            myExentoAcumuladoAnual = miTotalAnualExento - .AcumuladoAnual
                                        End If
                                        If myExentoAcumuladoAnual < 0 Then myExentoAcumuladoAnual = 0


                                        If myExentoAcumuladoAnual > mCONCEPTOS.Item("21").Total Then
                                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        Else
                                            mCONCEPTOS.Item("EX21").Total = myExentoAcumuladoAnual
                                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - myExentoAcumuladoAnual)
                                            mCONCEPTOS.Item("21").Exento = myExentoAcumuladoAnual
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        End If
                                    End With
                                Else
                                    If mCONCEPTOS.Item("21").Total > miTotalAnualExento And mCONCEPTOS.Item("21").Total > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = miTotalAnualExento
                                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - miTotalAnualExento)
                                        mCONCEPTOS.Item("21").Exento = miTotalAnualExento
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If

                            End If

                            ' This runs even when the anniversary is outside the period. It then
                            ' adds whatever EX21 already holds, because nothing above assigned it.
                            mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total


                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function
#End Region


#Region "p_21 PRIMA_VACACIONAL_CAPTURADA_ Definida"
    ''' <summary>
    ''' Uses only captured values for concept 21, then applies the same annual ceiling split as the
    ''' other premium routines.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            Dim miTotalAnualExento As Double
                            Dim myExentoAcumuladoAnual As Double
                            miTotalAnualExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                            'Revisamos principalmente si fue capturado
                            If mCONCEPTOS.Item("21").Capturado Then
                                ' The percentage form needs both Cap1 (days) and Cap2 (percent).
                                ' Example: 10 days at a wage of 400 and 30 percent give 1200.
                                If mCONCEPTOS.Item("21").Cap1 <> 0 AndAlso mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                    ' Cap3 is taken as a fixed amount. When neither form applies,
                                    ' or the concept is not captured, Total keeps whatever value
                                    ' it already had.
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                                End If
                            End If

                            ' The exempt split runs regardless of the Capturado flag, on the Total
                            ' as it stands after the block above.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                With mCONCEPTOSANUALES.Item("EX21")
                                    If mPERIODO.IsAnioInicio Then
                                        myExentoAcumuladoAnual = miTotalAnualExento
                                    Else
                                        myExentoAcumuladoAnual = miTotalAnualExento - .AcumuladoAnual
                                    End If
                                    If myExentoAcumuladoAnual < 0 Then myExentoAcumuladoAnual = 0


                                    If myExentoAcumuladoAnual > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = myExentoAcumuladoAnual
                                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - myExentoAcumuladoAnual)
                                        mCONCEPTOS.Item("21").Exento = myExentoAcumuladoAnual
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End With
                            Else
                                ' Without an annual collection, the full ceiling of fifteen
                                ' minimums is compared against this payment alone.
                                If mCONCEPTOS.Item("21").Total > miTotalAnualExento And mCONCEPTOS.Item("21").Total > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = miTotalAnualExento
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - miTotalAnualExento)
                                    mCONCEPTOS.Item("21").Exento = miTotalAnualExento
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If

                            ' EX21 is added to EXEN on every path, including when the Total was
                            ' left unchanged above.
                            mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total


                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function
#End Region

#End Region

#Region "p_22 PREMIOxPRODUCTIVIDAD Definida"
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as a fixed amount. The whole amount is taxed
    ''' and added to PGR1.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Any nonzero capture counts, including a negative one, which would then lower
                ' PGR1. With all three captures zero, Total keeps its prior value.
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                ' This runs unconditionally, so a Total left over from before this call is added
                ' to PGR1 again.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "p_23 COMPENSACION Definida"
    ''' <summary>
    ''' Cap1 is a direct amount. Cap2 is an amount prorated by DNOM's Total over 30. Cap3 is not
    ''' read at all.
    ''' </summary>
    Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    ' Example: Cap2 = 3000 and DNOM.Total = 15 give 3000 / 30 * 15 = 1500. A DNOM
                    ' Total of zero gives zero.
                    .Item("23").Total = .Item("23").Cap2 / 30 * .Item("DNOM").Total
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "p_24 Fondo Fijo Definida"
    ''' <summary>
    ''' Applies the same first-nonzero capture rule as concept 22. The amount is fully taxed and
    ''' added to PGR1.
    ''' </summary>
    Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "p_25 INCENTIVO Definida"
    ''' <summary>
    ''' Applies the same first-nonzero capture rule as concept 22. The amount is fully taxed and
    ''' added to PGR1.
    ''' </summary>
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "p_27 AYUDA_RENTA Definida"
    ''' <summary>
    ''' Pays the first nonzero capture of concept 27, but only in a period whose IsMesFin is set. In
    ''' any other period it contributes zero.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                    ' Resetting Total first keeps a value left from an earlier call from being
                    ' added to PGR1 in a period that pays nothing.
                    mCONCEPTOS.Item("27").Total = 0
                    ' Outside month-end periods, Total stays zero, so the PGR1 update below adds
                    ' nothing and Gravado is zero.
                    If .IsMesFin Then
                        If mCONCEPTOS.Item("27").Cap1 <> 0 Then
                            mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1
                        ElseIf mCONCEPTOS.Item("27").Cap2 <> 0 Then
                            mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap2
                        ElseIf mCONCEPTOS.Item("27").Cap3 <> 0 Then
                            mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap3
                        End If
                    End If

                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("27").Total
                    mCONCEPTOS.Item("27").Exento = 0
                    mCONCEPTOS.Item("27").Gravado = mCONCEPTOS.Item("27").Total - mCONCEPTOS.Item("27").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "p_28 INTERESES Definida"
    ''' <summary>
    ''' Applies the same first-nonzero capture rule as concept 22. The amount is fully taxed and
    ''' added to PGR1.
    ''' </summary>
    Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "p_29 OTRAS PERCEPCIONES Definida"
    ''' <summary>
    ''' Applies the same first-nonzero capture rule as concept 22. The amount is fully taxed and
    ''' added to PGR1.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function
#End Region
End Class
