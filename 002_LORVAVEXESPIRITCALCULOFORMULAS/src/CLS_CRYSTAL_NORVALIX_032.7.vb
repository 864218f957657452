' Calculates payroll concepts for one worker and period by reading and writing entries of the
' mCONCEPTOS collection, which are keyed by concept codes. mANUALES supplies accumulated monthly
' values and gPARAMS02 supplies rates and switches. Each routine derives a concept's Total from
' day counts, daily salary or tax tables, and where relevant its Exento and Gravado split; a
' captured value (Capturado, Cap1, Cap2, Cap3) generally overrides the computed figure.
' p_45_ValesDespensa, p_50 and p_56B add to PSGR or PGR1, which d_51_ISPT_ and d_51_ISPT_Proyecta
' read as their taxable base, so those must run first for the additions to count. Failures are
' shown in a message box and swallowed, so the caller continues with whatever was written before
' the error.
Imports LORVAVEX.ESPIRIT
Imports MINETRA.APLICACION
Imports MINETRA.INFORMACION
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

    '45_VALES_DESPENSA_()
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes concept 45, caps it, and splits off an exempt part that is mirrored into 49 and
        ' EX49. The taxable remainder is added to PSGR. Nothing is written when the resulting
        ' amount is zero or less.
        Dim uTRABAJADOR As CLS_TRABAJADORc
        Try
            uTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS

                Dim _factor As Double
                Dim Exento As Double
                Dim valr As Double
                Dim uVDUMA As Double
                Dim uVDUMA_Exento As Double

                '(concepto)
                Dim _Dias_Laborados As Double

                ' The current-period day count is DVIG + DVAC + SEPD + DPEND, minus DAUS, plus
                ' DIASO. This figure drives both the salary-based amount and the BaseMensual-based
                ' amount below.
                _Dias_Laborados = !DVIG.Total + !DVAC.Total + !SEPD.Total + !DPEND.Total

                _Dias_Laborados = _Dias_Laborados - !DAUS.Total  '05_05_2008
                _Dias_Laborados = _Dias_Laborados + !DIASO.Total  '27_05_2005

                '04/02/2002
                '08/02/2002
                '05/09/2005
                If (mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal) Then
                    ' A hire date inside the period replaces the whole count, including the DAUS
                    ' and DIASO adjustments, with the calendar days from hire to period end
                    ' inclusive. For example, hiring on the 10th of a period ending the 31st gives
                    ' 31 - 10 + 1 = 22.
                    _Dias_Laborados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                End If

                '(acumulados)

                Dim _Dias_Laborados_Acumulado As Double
                Dim _Dias_Laborados_Total As Double

                _Dias_Laborados_Acumulado = mANUALES!DVIG.AcumuladoMensual + mANUALES!DVAC.AcumuladoMensual + mANUALES!SEPD.AcumuladoMensual + mANUALES!DPEND.AcumuladoMensual
                _Dias_Laborados_Acumulado = _Dias_Laborados_Acumulado - mANUALES!DAUS.AcumuladoMensual
                _Dias_Laborados_Acumulado = _Dias_Laborados_Acumulado + mANUALES!DIASO.AcumuladoMensual

                '(depurar)

                _Dias_Laborados_Total = _Dias_Laborados + _Dias_Laborados_Acumulado

                '(proyectados)
                Dim Diasdelmes As Integer
                ' Calendar days of the month containing the period start, used as the divisor when
                ' BaseMensual is prorated.
                Diasdelmes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                '(anuales)

                uVDUMA = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                uVDUMA_Exento = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' The upper cap valr is rate × (15 + DPEND days); for example, a rate of 100 with
                ' DPEND 0 gives 1500.
                valr = uVDUMA * (15 + !DPEND.Total)
                ' The exempt room is 30 days at the exemption rate, minus what EX49 has already
                ' accumulated, floored at zero. For example, 100 × 30 = 3000, minus 1000 already
                ' exempt, leaves 2000.
                Exento = uVDUMA_Exento * 30
                Exento = Exento - mANUALES!EX49.AcumuladoMensual
                Exento = IIf(Exento <= 0, 0, Exento)

                '(pro)

                Dim BaseMensual As Double
                Dim CC_36 As Double
                Dim Exento_Final As Double

                CC_36 = 0
                ' A captured 45 takes Cap1 as the amount and skips the valr cap. Its exempt part
                ' is still limited to the remaining exempt room.
                If (mCONCEPTOS("45").Capturado = True) Then
                    If (mCONCEPTOS("45").Cap1 <> 0) Then CC_36 = mCONCEPTOS("45").Cap1 Else CC_36 = 0
                    If (CC_36 > Exento) Then
                        Exento_Final = Exento
                    Else
                        Exento_Final = CC_36
                    End If
                    '27_11_2004
                Else
                    ' Category "S" uses a fixed monthly base prorated by days. BaseMensual stays 0
                    ' unless the company is "002" with TipoFactor "SPA" or "SNA", so other S
                    ' workers get 0 and nothing is written.
                    If (mTRABAJADOR.CategoriaFactor.Trim = "S") Then
                        If (mTRABAJADOR.ClaveCompania.Trim = "002") And
                           (mTRABAJADOR.TipoFactor.Trim = "SPA") Then
                            BaseMensual = 580
                        End If
                        '03_03_2005
                        If (mTRABAJADOR.ClaveCompania.Trim = "002") And
                           (mTRABAJADOR.TipoFactor.Trim = "SNA") Then
                            BaseMensual = 625
                        End If
                        ' For example, BaseMensual 580 in a 30-day month with 15 days gives 580 /
                        ' 30 × 15 = 290.
                        CC_36 = (BaseMensual / Diasdelmes) * _Dias_Laborados
                    Else
                        ' Other categories get daily salary × days × ValesDespensaCp; for example,
                        ' 400 × 15 × 0.1 = 600 when the parameter is 0.1.
                        _factor = gPARAMS02.ValesDespensaCp
                        CC_36 = (mTRABAJADOR.SueldoDiario * _Dias_Laborados) * _factor
                    End If

                    ' The computed amount is capped at valr. The exempt part is then the lesser of
                    ' the amount and the remaining exempt room, so 600 against a room of 2000 is
                    ' entirely exempt.
                    If (CC_36 > valr) Then CC_36 = valr

                    If (CC_36 > Exento) Then
                        Exento_Final = Exento
                    Else
                        Exento_Final = CC_36
                    End If

                End If

                '03_03_2005

                If (CC_36 > 0) Then

                    ' 45 Total, 45 Exento, 49 Total and EX49 Total are all set here. PSGR grows
                    ' only by 45 Total minus 45 Exento, so a fully exempt 600 adds 0.
                    mCONCEPTOS("45").Total = CC_36
                    mCONCEPTOS("45").Exento = Exento_Final
                    mCONCEPTOS("49").Total = Exento_Final

                    '26_11_2004

                    !EX49.Total = Exento_Final
                    !PSGR.Total = !PSGR.Total + (mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento)
                End If

            End With

        Catch MY_ERROR As Exception
            ' The error message includes the worker's Clave and the error is swallowed. Concepts
            ' already written before the failure keep their new values.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & uTRABAJADOR.Clave.Trim & "): " & MY_ERROR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 45A as a share of daily salary for periods whose category starts with "M". It caps
    ''' the result at the daily rate times the current days and records it as fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim uTRABAJADOR As CLS_TRABAJADORc
        Try
            ' 45A Total is cleared first, so a period with another category and no capture ends
            ' with 0.
            With mCONCEPTOS
                '11_11_2004

                mCONCEPTOS("45A").Total = 0

                uTRABAJADOR = mTRABAJADOR
                uTRABAJADOR.LoadKardexBasico()

                Dim uVSMx As Double

                Dim BaseCalculoAnual As Double '07_03_2005

                '(proporciones)

                Dim Diasdelmes As Integer
                Diasdelmes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                '(concepto)

                Dim _Dias_Laborados As Double
                ' Subtracting (DAUS - DIASO) removes DAUS and adds DIASO back to the current day
                ' count.
                _Dias_Laborados = !DVIG.Total + !DVAC.Total + !SEPD.Total + !DPEND.Total
                _Dias_Laborados = _Dias_Laborados - (!DAUS.Total - !DIASO.Total)

                '(acumulados)

                Dim _Dias_Laborados_Acumulado As Double
                _Dias_Laborados_Acumulado = mANUALES!DVIG.AcumuladoMensual + mANUALES!DVAC.AcumuladoMensual + mANUALES!SEPD.AcumuladoMensual + mANUALES!DPEND.AcumuladoMensual
                _Dias_Laborados_Acumulado = _Dias_Laborados_Acumulado - (mANUALES!DAUS.AcumuladoMensual + mANUALES!DIASO.AcumuladoMensual)

                '(depurar)

                Dim _Dias_Laborados_Total As Double
                _Dias_Laborados_Total = _Dias_Laborados + _Dias_Laborados_Acumulado

                '(anual)

                uVSMx = IIf(mCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap is the daily rate (UMA_Diario when AplicaUma is "SI", else
                ' SalarioMinimoDf) × current days; for example, 100 × 15 = 1500.
                BaseCalculoAnual = uVSMx * _Dias_Laborados
                '(pro)

                If mCONCEPTOS("45A").Capturado = True Then
                    ' A captured Cap1 jumps past the category rule but not past the cap at
                    ' AsignaVarios. A captured value above the cap is therefore reduced to it.
                    mCONCEPTOS("45A").Total = mCONCEPTOS("45A").Cap1
                    GoTo AsignaVarios
                End If

                ' Only a Categoria whose first character is "M" gets daily salary × days × 0.1;
                ' for example, 400 × 15 × 0.1 = 600, which stays under a 1500 cap.
                If Mid(mPERIODO.Categoria, 1, 1) = "M" Then
                    mCONCEPTOS("45A").Total = uTRABAJADOR.SueldoDiario * _Dias_Laborados * 0.1
                End If

AsignaVarios:
                If mCONCEPTOS("45A").Total > BaseCalculoAnual Then mCONCEPTOS("45A").Total = BaseCalculoAnual

                ' 45A is recorded with Exento 0 and Gravado equal to the capped Total. Unlike 45,
                ' it is not added to PGR1 or PSGR here.
                mCONCEPTOS("45A").Exento = 0
                mCONCEPTOS("45A").Gravado = mCONCEPTOS("45A").Total - mCONCEPTOS("45A").Exento

            End With
        Catch MY_ERROR As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & MY_ERROR.Message)
        End Try
    End Function
    '_________________________________________________________________________________________________________________________
    '46_SUBSIDIO_POR_INCAP_()
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Computes 46 from one of three captured inputs and sets its exempt and taxable split from
        ' the Subsidio_Incap parameter. A parameter of 0 leaves 46 untouched.
        Dim uTRABAJADOR As CLS_TRABAJADORc
        Try

            With mCONCEPTOS
                uTRABAJADOR = mTRABAJADOR

                '---------------------------------------------------------------------------------------------
                If Not gPARAMS02.Subsidio_Incap = 0 Then
                    ' The first nonzero capture wins. Cap1 is multiplied by 0.4 × daily salary,
                    ' Cap2 by daily salary, and Cap3 is taken as the amount. For example, salary
                    ' 500 with Cap1 3 gives 600. When all three are zero, Total keeps its prior
                    ' value.
                    If Not mCONCEPTOS("46").Cap1 = 0 Then
                        mCONCEPTOS("46").Total = uTRABAJADOR.SueldoDiario * 0.4 * mCONCEPTOS("46").Cap1
                    ElseIf Not mCONCEPTOS("46").Cap2 = 0 Then
                        mCONCEPTOS("46").Total = uTRABAJADOR.SueldoDiario * mCONCEPTOS("46").Cap2
                    ElseIf Not mCONCEPTOS("46").Cap3 = 0 Then
                        mCONCEPTOS("46").Total = mCONCEPTOS("46").Cap3
                    End If

                    ' Subsidio_Incap 1 makes the whole Total taxable and 2 makes it wholly exempt.
                    ' Any other nonzero value sets Total but leaves Exento and Gravado as they
                    ' were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        mCONCEPTOS("46").Exento = 0
                        mCONCEPTOS("46").Gravado = mCONCEPTOS("46").Total
                    End If

                    If gPARAMS02.Subsidio_Incap = 2 Then
                        mCONCEPTOS("46").Exento = mCONCEPTOS("46").Total
                        mCONCEPTOS("46").Gravado = 0
                    End If
                End If
                '---------------------------------------------------------------------------------------------

            End With


        Catch MY_ERROR As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & MY_ERROR.Message)
        End Try

    End Function
    '____________________________________________________________________________________________________________________________
    '50_AJUSTE_SUELDOS_NETOS_()
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets 50 from the first nonzero of Cap1, Cap2 and Cap3 and records it with Exento 0, so
        ' Gravado equals Total. It adds 50 Total to PGR1, the base the ISR routines read. The
        ' addition uses whatever 50 Total holds, including a prior value when no capture is set.
        Try

            With mCONCEPTOS
                '50 --------------------------------------------------------------
                If Not mCONCEPTOS("50").Cap1 = 0 Then
                    mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                ElseIf Not mCONCEPTOS("50").Cap2 = 0 Then
                    mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                ElseIf Not mCONCEPTOS("50").Cap3 = 0 Then
                    mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                End If
                '50 ---------------------------------------------
                !PGR1.Total = !PGR1.Total + mCONCEPTOS("50").Total
                mCONCEPTOS("50").Exento = 0
                mCONCEPTOS("50").Gravado = mCONCEPTOS("50").Total - mCONCEPTOS("50").Exento

            End With

        Catch MY_ERROR As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & MY_ERROR.Message)
        End Try
    End Function
    '____________________________________________________________________________________________________________________________
    '56B_Rembolso_Infonavit
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Follows the same pattern as p_50 for 56B: the first nonzero capture becomes Total, and
        ' Total is added to PGR1 even when no capture is set. It is recorded as fully taxable.
        Try

            With mCONCEPTOS
                '56B --------------------------------------------------------------
                If Not mCONCEPTOS("56B").Cap1 = 0 Then
                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap1
                ElseIf Not mCONCEPTOS("56B").Cap2 = 0 Then
                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap2
                ElseIf Not mCONCEPTOS("56B").Cap3 = 0 Then
                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap3
                End If
                '56B ---------------------------------------------
                !PGR1.Total = !PGR1.Total + mCONCEPTOS("56B").Total
                mCONCEPTOS("56B").Exento = 0
                mCONCEPTOS("56B").Gravado = mCONCEPTOS("56B").Total - mCONCEPTOS("56B").Exento

            End With

        Catch MY_ERROR As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & MY_ERROR.Message)
        End Try
    End Function
    '____________________________________________________________________________________________________________________________
    '890Z_AJUSTE_
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 890Z takes Cap1 only when it is captured; otherwise its Total is left as found.
        Try
            Dim uTRABAJADOR As CLS_TRABAJADORc
            uTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                If mCONCEPTOS("890Z").Capturado Then mCONCEPTOS("890Z").Total = mCONCEPTOS("890Z").Cap1

            End With

        Catch MY_ERROR As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & MY_ERROR.Message)
        End Try
    End Function
    '____________________________________________________________________________________________________________________________
    '590Z_AJUSTE_
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Mirrors p_890Z_AJUSTE_ for 590Z: Cap1 is used only when captured, otherwise Total is
        ' untouched.
        Try
            Dim uTRABAJADOR As CLS_TRABAJADORc
            uTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                If mCONCEPTOS("590Z").Capturado Then mCONCEPTOS("590Z").Total = mCONCEPTOS("590Z").Cap1
            End With
        Catch MY_ERROR As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & MY_ERROR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B, an extra tax on 08A, 31 and 31A amounts whose Reglamento is 86. Each amount is
    ''' spread over a month, and the extra tax that monthly share causes on top of a baseline salary
    ''' is found. That effective rate is then applied to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ufd As Double
        Dim uTD As Double
        Dim uTDU As Double
        Dim uTDTotal As Double
        Dim uIMP1 As Double
        Dim uISP As Double
        Dim uAJU As Double
        Dim uANUAL As Double

        Dim uTablas As CLS_IMPUESTOS
        uTablas = New CLS_IMPUESTOS
        Dim uTablasSinSubs As CLS_IMPUESTOS
        uTablasSinSubs = New CLS_IMPUESTOS
        Dim uMay0 As CLS_IMPUESTOS
        uMay0 = New CLS_IMPUESTOS

        Try

            With mCONCEPTOS


                Dim diasdelmes As Integer
                diasdelmes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' The baseline monthly income is daily salary × 30. uMay0 holds its ISPT, which is
                ' computed once and subtracted in each block below.
                uTD = mTRABAJADOR.SueldoDiario * 30

                'ISR proyectado normal
                '----------------------------------------------------------------------------

                uANUAL = 0
                uAJU = 0

                uMay0.CalculoReglamento113SinSubsEmp_(uTD)


                ' A captured 51B takes Cap1 and skips every computation below.
                If mCONCEPTOS("51B").Capturado = True Then
                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
                    GoTo termina
                End If


                '51 --------------------------------------------------------------
                If mCONCEPTOS("08A").Reglamento = 86 Then

                    ufd = mCONCEPTOS("08A").Total
                    ' The monthly share is amount / 365 × 30.4; for example, 3650 gives 304.
                    uTDU = ufd / 365 * 30.4

                    '----    'isr proyectado Aguinaldo
                    uTDTotal = uTD + uTDU
                    uTablasSinSubs.CalculoReglamento113SinSubsEmp_(uTDTotal)
                    '----

                    uIMP1 = uTablasSinSubs.ISPT - uMay0.ISPT
                    ' The effective rate is extra ISPT / monthly share, then multiplied by the
                    ' full amount. For example, an extra 60 over a share of 304 gives about 0.197,
                    ' times 3650 is about 720. A zero share yields 0 instead of dividing.
                    If Not uTDU = 0 Then
                        uISP = uIMP1 / uTDU
                        uAJU = ufd * uISP
                    Else
                        uAJU = 0
                    End If

                Else
                    uAJU = 0

                End If


                '51 ---------------------------------------------
                If mCONCEPTOS("31").Reglamento = 86 Then
                    ' For 31, only the part above EX31 is used, so the amount is 31 Total minus
                    ' EX31 Total.
                    ufd = mCONCEPTOS("31").Total - !EX31.Total

                    uTDU = ufd / 365 * 30.4

                    uTDTotal = uTD + uTDU

                    ' uTablasSinSubs is reused by each block. Its ISPT is read right after each
                    ' call, so every block sees the tax for its own uTDTotal.
                    uTablasSinSubs.CalculoReglamento113SinSubsEmp_(uTDTotal)

                    uIMP1 = uTablasSinSubs.ISPT - uMay0.ISPT

                    If Not uTDU = 0 Then
                        uISP = uIMP1 / uTDU
                        uANUAL = uANUAL + ufd * uISP
                    Else
                        uANUAL = uANUAL + 0
                    End If
                Else
                    uANUAL = uANUAL + 0
                End If

                '51A ---------------------------------------------
                If mCONCEPTOS("31A").Reglamento = 86 Then
                    ufd = mCONCEPTOS("31A").Total
                    uTDU = ufd / 365 * 30.4

                    uTDTotal = uTD + uTDU

                    uTablasSinSubs.CalculoReglamento113SinSubsEmp_(uTDTotal)

                    uIMP1 = uTablasSinSubs.ISPT - uMay0.ISPT

                    If Not uTDU = 0 Then
                        uISP = uIMP1 / uTDU
                        uANUAL = uANUAL + ufd * uISP
                    Else
                        uANUAL = uANUAL + 0
                    End If
                Else
                    uANUAL = uANUAL + 0
                End If
                ' 51B is the 08A result in uAJU plus the 31 and 31A results accumulated in uANUAL,
                ' floored at zero.
                mCONCEPTOS("51B").Total = uANUAL + uAJU

                If mCONCEPTOS("51B").Total < 0 Then mCONCEPTOS("51B").Total = 0

termina:
            End With
        Catch MY_ERROR As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & MY_ERROR.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates this period's ISR to MOD_FUNCIONES.CalculaISRNominaSegunTabla; being Overridable,
    ''' a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch MY_ERROR As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & MY_ERROR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes IMP1 and CRED from a monthly base made of PGR1 and PSGR, then nets them into 51
    ''' when positive or 51A when negative. Month-end settlement follows, and captured 51 and 51A
    ''' values are applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim uTRABAJADOR As CLS_TRABAJADORc
        Try
            uTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS

                Dim uPGR1 As Double
                Dim uCred As Double

                Dim _Dias_Laborados As Double
                Dim _Dias_Laborados_Acumulado As Double
                Dim _Dias_Laborados_Total As Double

                Dim Diferencia As Double

                Dim TB113 As CLS_TABLAS_IMPUESTOS
                Dim TB114 As CLS_TABLAS_IMPUESTOS
                Dim TB115 As CLS_TABLAS_IMPUESTOS

                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim Porcentaje As Double
                Dim TotalImpuesto As Double

                Dim _Dias_Proporciones As Double
                ' DiasProyecta is the day count a partial period's base is projected to, and the
                ' divisor used to prorate the tax back.
                _Dias_Proporciones = gPARAMS02.DiasProyecta

                '(concepto)
                _Dias_Laborados = !DVIG.Total + !SEPD.Total + !DPEND.Total + !DVAC.Total + !DIASC.Total
                _Dias_Laborados = _Dias_Laborados - !DAUS.Total

                '(acumulado)
                _Dias_Laborados_Acumulado = mANUALES!DVIG.AcumuladoMensual + mANUALES!SEPD.AcumuladoMensual + mANUALES!DPEND.AcumuladoMensual + mANUALES!DVAC.AcumuladoMensual + mANUALES!DIASC.AcumuladoMensual
                _Dias_Laborados_Acumulado = _Dias_Laborados_Acumulado - mANUALES!DAUS.AcumuladoMensual
                _Dias_Laborados_Total = _Dias_Laborados + _Dias_Laborados_Acumulado

                ' With no PGR1 or PSGR in the period, IMP1, SUBS and CRED are all zeroed instead.
                If (mCONCEPTOS!PGR1.Total + mCONCEPTOS!PSGR.Total > 0) Then
                    ' At month end the base is the actual month: accumulated plus current PGR1 and
                    ' PSGR. Otherwise it is projected; for example, 6000 over 15 days with
                    ' DiasProyecta 30 gives 12000. IIf evaluates both branches, so zero days makes
                    ' the Double division give Infinity or NaN, but the 0 branch is the one
                    ' returned.
                    If mPERIODO.IsMesFin Then
                        uPGR1 = IIf(_Dias_Laborados > 0, mANUALES!PGR1.AcumuladoMensual + mCONCEPTOS!PGR1.Total + mANUALES!PSGR.AcumuladoMensual + mCONCEPTOS!PSGR.Total, 0)
                    Else
                        uPGR1 = IIf(_Dias_Laborados > 0, (((mANUALES!PGR1.AcumuladoMensual + mCONCEPTOS!PGR1.Total + mANUALES!PSGR.AcumuladoMensual + mCONCEPTOS!PSGR.Total) / _Dias_Laborados) * _Dias_Proporciones), 0)
                    End If

                    ' The first nonzero PGR1 capture replaces both PGR1 Total and the base, with
                    ' no projection.
                    If Not mCONCEPTOS!PGR1.Cap1 = 0 Then
                        mCONCEPTOS!PGR1.Total = mCONCEPTOS!PGR1.Cap1
                        uPGR1 = mCONCEPTOS!PGR1.Total
                    ElseIf Not mCONCEPTOS!PGR1.Cap2 = 0 Then
                        mCONCEPTOS!PGR1.Total = mCONCEPTOS!PGR1.Cap2
                        uPGR1 = mCONCEPTOS!PGR1.Total
                    ElseIf Not mCONCEPTOS!PGR1.Cap3 = 0 Then
                        mCONCEPTOS!PGR1.Total = mCONCEPTOS!PGR1.Cap3
                        uPGR1 = mCONCEPTOS!PGR1.Total
                    End If

                    TB113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(uPGR1)
                    TB114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(uPGR1)
                    TB115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(uPGR1)

                    LimiteInferior = TB113.LimiteInferior
                    CuotaFija = TB113.CuotaFija

                    Porcentaje = TB113.Excedente / 100

                    ' Bracket tax from TB113 is (base - LimiteInferior) × Excedente / 100 +
                    ' CuotaFija. For example, base 12000, limit 10000, rate 20 and fixed 800 give
                    ' 1200.
                    TotalImpuesto = ((uPGR1 - LimiteInferior) * Porcentaje) + CuotaFija

                    ' At month end, the IMP1 already accumulated is subtracted. Otherwise the
                    ' projected tax is scaled back to the days worked, for example 1200 / 30 × 15
                    ' = 600.
                    If mPERIODO.IsMesFin Then
                        TotalImpuesto = TotalImpuesto - mANUALES!IMP1.AcumuladoMensual
                    Else
                        TotalImpuesto = TotalImpuesto / _Dias_Proporciones * _Dias_Laborados
                    End If

                    !IMP1.Total = TotalImpuesto

                    ' A captured IMP1 replaces the computed tax.
                    If !IMP1.Capturado Then !IMP1.Total = !IMP1.Cap1

                    !SUBS.Total = 0
                    ' The credit is TB115 CuotaFija. At month end it is taken net of accumulated
                    ' CRED and prorated by days over the period's Dias; otherwise it is prorated
                    ' over DiasProyecta.
                    uCred = TB115.CuotaFija

                    If mPERIODO.IsMesFin Then
                        uCred = uCred - mANUALES!CRED.AcumuladoMensual
                        uCred = uCred / mPERIODO.Dias * _Dias_Laborados
                    Else
                        uCred = uCred / _Dias_Proporciones * _Dias_Laborados
                    End If

                    !CRED.Total = uCred
                    If !CRED.Capturado Then !CRED.Total = !CRED.Cap1

                Else
                    !IMP1.Total = 0
                    !SUBS.Total = 0
                    !CRED.Total = 0

                End If

                '(pro)
                Diferencia = !IMP1.Total - !CRED.Total
                ' A positive IMP1 - CRED goes to 51 and a negative one to 51A as a negative value.
                ' Exactly zero writes neither, so both keep their earlier values.
                If Diferencia > 0 Then

                    mCONCEPTOS("51").Total = Diferencia
                    mCONCEPTOS("51A").Total = 0

                ElseIf Diferencia < 0 Then
                    '(en cada periodo)
                    mCONCEPTOS("51").Total = 0

                    mCONCEPTOS("51A").Total = Diferencia
                End If

                ' Month-end settlement runs when PERC is positive. DiasEfect counts current plus
                ' accumulated days, subtracting DAUS and the absolute value of DINCAP.
                If mPERIODO.IsMesFin And !PERC.Total > 0 Then

                    Dim DiasDelMes As Integer
                    DiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                    Dim DiasEfect As Double = 0

                    DiasEfect += !DVIG.Total + !SEPD.Total + !DPEND.Total + !DVAC.Total
                    DiasEfect -= (!DAUS.Total + IIf(!DINCAP.Total < 0, !DINCAP.Total * -1, !DINCAP.Total))
                    DiasEfect += mANUALES!DVIG.AcumuladoMensual + mANUALES!SEPD.AcumuladoMensual + mANUALES!DPEND.AcumuladoMensual + mANUALES!DVAC.AcumuladoMensual
                    DiasEfect -= (mANUALES!DAUS.AcumuladoMensual + IIf(mANUALES!DINCAP.AcumuladoMensual < 0, mANUALES!DINCAP.AcumuladoMensual * -1, mANUALES!DINCAP.AcumuladoMensual))


                    ' With Aplica_Dev_ISR and a negative IMP1, the tax moves to 800 as a positive
                    ' amount and 51 is cleared. 51A becomes the negated credit prorated by
                    ' DiasEfect over calendar days; for example, CRED 300 with 31 days and
                    ' DiasEfect 31 gives -300.
                    If mTRABAJADOR.Aplica_Dev_ISR = True And !IMP1.Total < 0 Then

                        mCONCEPTOS("800").Total = !IMP1.Total * -1
                        mCONCEPTOS("51").Total = 0
                        mCONCEPTOS("51A").Total = (!CRED.Total / DiasDelMes) * DiasEfect * -1

                        If !PERC.Total <= 0 Then
                            !IMP1.Total = 0
                            !CRED.Total = 0
                            mCONCEPTOS("800").Total = 0
                        End If
                    ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And !IMP1.Total < 0 Then
                        !IMP1.Total = 0
                        !CRED.Total = 0
                        ' Without Aplica_Dev_ISR, a negative IMP1 clears IMP1, CRED, 51 and 51A.
                        mCONCEPTOS("51").Total = 0
                        mCONCEPTOS("51A").Total = 0
                    End If
                End If

                ' These captures run last and win over everything above. When both are captured,
                ' 51A is checked second, so 51 ends at 0.
                If (mCONCEPTOS("51").Capturado = True) Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                    mCONCEPTOS("51A").Total = 0
                End If

                If (mCONCEPTOS("51A").Capturado = True) Then
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                End If

            End With
        Catch MY_ERROR As Exception
            ' The message includes the worker's Clave and the error is swallowed.
            MessageBox.Show("d_51_ISR_ (" & uTRABAJADOR.Clave.Trim & "): " & MY_ERROR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the tax over the remaining sequences of the month. The current PGR1 is repeated for
    ''' each remaining sequence and added to the accumulated base. Tax and credit are taken on that
    ''' total, net of amounts already accumulated, and then spread evenly over those sequences.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim uTRABAJADOR As CLS_TRABAJADORc
        Try
            uTRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                Dim uPGR1 As Double

                Dim TB113 As CLS_TABLAS_IMPUESTOS
                Dim TB114 As CLS_TABLAS_IMPUESTOS
                Dim TB115 As CLS_TABLAS_IMPUESTOS

                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim Porcentaje As Double
                Dim TotalImpuesto As Double

                Dim Credito As Double

                'Obtengo los meses restantes
                Dim SecMes As Integer
                ' Counts the remaining sequences including the current one; for example,
                ' SecuenciasMes 4 and SecuenciaActual 2 give 3. Results of 0 or less become 1, so
                ' the divisions below never divide by zero.
                SecMes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If Not SecMes > 0 Then SecMes = 1


                If Not mCONCEPTOS!PGR1.Capturado = True Then
                    ' For example, PGR1 5000 × 3 + 8000 accumulated = 23000. A captured PGR1 uses
                    ' Cap1 alone as the whole base, without accumulated values.
                    uPGR1 = mCONCEPTOS!PGR1.Total * SecMes
                    uPGR1 = uPGR1 + mANUALES!PGR1.AcumuladoMensual
                Else
                    mCONCEPTOS!PGR1.Total = mCONCEPTOS!PGR1.Cap1
                    uPGR1 = mCONCEPTOS!PGR1.Total
                End If


                ' The test uses the current PGR1 Total, not the projected base. A period with no
                ' current PGR1 therefore gets zero tax even when amounts are accumulated.
                If mCONCEPTOS!PGR1.Total > 0 Then
                    TB113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(uPGR1)
                    TB114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(uPGR1)
                    TB115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(uPGR1)

                    If mCONCEPTOS!IMP1.Capturado = True Then
                        mCONCEPTOS!IMP1.Total = mCONCEPTOS!IMP1.Cap1
                    Else
                        LimiteInferior = TB113.LimiteInferior
                        CuotaFija = TB113.CuotaFija

                        Porcentaje = TB113.Excedente / 100

                        TotalImpuesto = ((uPGR1 - LimiteInferior) * Porcentaje) + CuotaFija

                        ' IMP1 is the bracket tax on the projected base minus the IMP1 already
                        ' accumulated.
                        mCONCEPTOS!IMP1.Total = TotalImpuesto - mANUALES!IMP1.AcumuladoMensual

                    End If

                    If mCONCEPTOS!CRED.Capturado = True Then
                        mCONCEPTOS!CRED.Total = mCONCEPTOS!CRED.Cap1
                    Else
                        Credito = TB115.CuotaFija

                        mCONCEPTOS!CRED.Total = Credito - mANUALES!CRED.AcumuladoMensual

                    End If


                    ' Both values are divided by SecMes after the capture checks, so captured IMP1
                    ' or CRED values are split too; for example, 900 over 3 sequences gives 300.
                    mCONCEPTOS!IMP1.Total = mCONCEPTOS!IMP1.Total / SecMes
                    mCONCEPTOS!CRED.Total = mCONCEPTOS!CRED.Total / SecMes


                Else

                    mCONCEPTOS!IMP1.Total = 0
                    mCONCEPTOS!CRED.Total = 0
                    mCONCEPTOS!SUBS.Total = 0

                End If

                '(pro)
                Dim _Prop As Double
                ' A positive IMP1 - CRED goes to 51 and a negative one to 51A. Zero leaves both
                ' unchanged.
                _Prop = mCONCEPTOS!IMP1.Total - mCONCEPTOS!CRED.Total
                If _Prop > 0 Then

                    mCONCEPTOS("51").Total = _Prop
                    mCONCEPTOS("51A").Total = 0

                ElseIf _Prop < 0 Then

                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = _Prop
                End If
                '(pro 51)
                If mCONCEPTOS("51").Capturado = True Then

                    ' When 51 is captured, the first nonzero of Cap1, Cap2 and Cap3 replaces it.
                    ' If all three are zero the computed value stays, and 51A is cleared either
                    ' way.
                    If Not mCONCEPTOS("51").Cap1 = 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                    ElseIf Not mCONCEPTOS("51").Cap2 = 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2
                    ElseIf Not mCONCEPTOS("51").Cap3 = 0 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3
                    End If

                    mCONCEPTOS("51A").Total = 0
                End If
                '(pro 51A)
                If mCONCEPTOS("51A").Capturado = True Then

                    ' The same rule applies to 51A, checked after 51, so when both are captured 51
                    ' ends at 0.
                    If Not mCONCEPTOS("51A").Cap1 = 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                    ElseIf Not mCONCEPTOS("51A").Cap2 = 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2
                    ElseIf Not mCONCEPTOS("51A").Cap3 = 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3
                    End If

                    mCONCEPTOS("51").Total = 0

                End If

            End With
        Catch MY_ERROR As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & uTRABAJADOR.Clave.Trim & "): " & MY_ERROR.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, passing Operacion through
    ''' unchanged. Errors are shown in a message box and swallowed.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        '(inciso C por Mixto)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch MY_ERROR As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & MY_ERROR.Message)
        End Try
    End Function


End Class
