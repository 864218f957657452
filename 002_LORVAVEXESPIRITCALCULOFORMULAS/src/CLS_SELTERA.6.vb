' Computes payroll deduction concepts for one worker and period. Each method reads and writes
' entries of the shared concept collection, keyed by codes such as "51B", "52" or "56". Most
' methods follow one pattern: a captured concept takes its Total from Cap1, or from the first
' nonzero of Cap1, Cap2 and Cap3, and otherwise a formula derives it from other concepts, worker
' data, period flags, balances, annual accumulations or gPARAMS02 parameters. Several methods read
' totals that others write (for example "51B", "45", "51", "51A" and "52"), so the caller's order
' decides which values they see. Every method traps its own exceptions and shows them in a message
' box, and none assigns a return value, so the results exist only as changes to the collection.
Imports LORVAVEX.ESPIRIT.CALCULO.PISTAS_AUDITORIA


Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets "51B" to the extra tax caused by concept "30" and by concept "21", each counted only
    ''' when that concept's Reglamento is 86. The baseline is the tax on 30 days of daily salary.
    ''' Each component's taxable part is its Total minus its "EX" counterpart, prorated to one month
    ''' and added to the baseline. The extra tax divided by the prorated amount gives a rate, and
    ''' that rate is applied to the whole taxable part.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim mSalarioDomingo As Double
        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Dim mFactoDias As Integer

        Dim mIsrDiarioCalculado2 As Double
        Dim mIsrDiarioCalculado3 As Double
        Dim mImpuesto2 As Double
        Dim mImpuesto3 As Double

        ' Three separate tax objects keep the baseline ISPT in objImpuesto1 available after each
        ' component's own tax has been computed.
        Dim objImpuesto1 As New CLS_IMPUESTOS
        Dim objImpuesto2 As New CLS_IMPUESTOS
        Dim objImpuesto3 As New CLS_IMPUESTOS


        Dim mDomingosDeReposo2 As Double
        Dim mDomingosDeReposo3 As Double
        Dim mREPOSO2 As Double
        Dim mREPOSO3 As Double
        Dim mBASE2 As Double
        Dim mBASE3 As Double


        Try

            mCON = mCONCEPTOS


            ' The same factor of 30 scales the daily salary to a month and prorates the annual
            ' amounts, which are first divided by 365.
            mFactoDias = 30


            '***************************************************************************
            mSalarioDomingo = mTRABAJADOR.SueldoDiario * mFactoDias

            ' Tax on salary alone; both marginal calculations below subtract this ISPT from their
            ' own.
            Call objImpuesto1.CalculoReglamento113_(mSalarioDomingo)

            '***************************************************************************

            If mCON.Item("30").Reglamento = 86 Then

                ' A captured "51B", checked first, or else a captured "51D", overrides the
                ' formula: its Cap1 becomes this component directly, with no tax calculation.
                If mCONCEPTOS.Item("51B").Capturado Then
                    mDomingosDeReposo2 = mCONCEPTOS.Item("51B").Cap1

                ElseIf mCONCEPTOS.Item("51D").Capturado Then
                    mDomingosDeReposo2 = mCONCEPTOS.Item("51D").Cap1

                Else
                    '********************************************************************************
                    '*** D O M I N G O S   D E  R E P O S O (AUTORIZADOS y NO AUTORIZADO POR IMSS)

                    '*** DOMINGOS DE REPOSO SON LOS AUTORIZADOS y NO AUTORIZADOS POR IMSS
                    mREPOSO2 = (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                    ' Monthly share of the annual taxable amount. Example: 3650 taxable gives 3650
                    ' / 365 * 30 = 300.
                    mDomingosDeReposo2 = (mREPOSO2 / 365) * mFactoDias

                    '***************************************************************************
                    mBASE2 = mSalarioDomingo + mDomingosDeReposo2

                    ' Tax on salary plus the monthly share; subtracting the baseline leaves the
                    ' tax that the share alone adds.
                    Call objImpuesto2.CalculoReglamento113_(mBASE2)

                    '* Monto del impuesto 2

                    mImpuesto2 = objImpuesto2.ISPT - objImpuesto1.ISPT


                    ' A zero share occurs when Total equals the exempt amount. The guard avoids
                    ' dividing by it, and the component becomes 0.
                    If mDomingosDeReposo2 <> 0 Then

                        mIsrDiarioCalculado2 = mImpuesto2 / mDomingosDeReposo2

                        mDomingosDeReposo2 = mREPOSO2 * mIsrDiarioCalculado2

                    Else
                        mDomingosDeReposo2 = 0

                    End If

                End If

            Else
                ' When "30" is not under Reglamento 86, its component adds nothing to "51B".
                mDomingosDeReposo2 = 0
            End If

            If mCON.Item("21").Reglamento = 86 Then

                ' For "21", only a captured "51B" overrides. If "30" is also under 86, the first
                ' component already took that Cap1, so this one is 0 and the captured value enters
                ' the sum once.
                If mCONCEPTOS.Item("51B").Capturado Then
                    If mCON.Item("30").Reglamento = 86 Then
                        mDomingosDeReposo3 = 0
                    Else
                        mDomingosDeReposo3 = mCONCEPTOS.Item("51B").Cap1
                    End If
                Else
                    '********************************************************************************
                    '*** P R I M A   D O M I N I C A L  N O   R E G L A M E N T A D A

                    '*** PRIMA DOMINICAL NO REGLAMENTADA SON LOS AUTORIZADOS y NO AUTORIZADOS POR IMSS      
                    mREPOSO3 = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("EX21").Total)

                    ' Same monthly proration as for "30", applied to the taxable part of "21".
                    mDomingosDeReposo3 = (mREPOSO3 / 365) * mFactoDias

                    '***************************************************************************
                    mBASE3 = mSalarioDomingo + mDomingosDeReposo3

                    Call objImpuesto3.CalculoReglamento113_(mBASE3)

                    '* Monto del impuesto 3
                    mImpuesto3 = objImpuesto3.ISPT - objImpuesto1.ISPT

                    If mDomingosDeReposo3 <> 0 Then

                        ' Effective rate of the "21" share, then applied to its full taxable part,
                        ' as in the first component.
                        mIsrDiarioCalculado3 = mImpuesto3 / mDomingosDeReposo3

                        mDomingosDeReposo3 = mREPOSO3 * mIsrDiarioCalculado3
                    Else
                        mDomingosDeReposo3 = 0
                    End If

                End If
            Else
                mDomingosDeReposo3 = 0
            End If

            ' Replaces any earlier "51B" total with the sum of both components. Each component is
            ' 0 when its concept is not under Reglamento 86.
            mCONCEPTOS.Item("51B").Total = mDomingosDeReposo2 + mDomingosDeReposo3


            '*** ESPECIALES *******************************************************************************************
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                mCONCEPTOS.Item("51A").Total = 0
                mCONCEPTOS.Item("51").Total = 0
                mCONCEPTOS.Item("IMP1").Total = 0
                mCONCEPTOS.Item("CRED").Total = 0
            End If
            '************************************************************************************************************


        Catch Ex As Exception
            ' The error is only shown. Totals written before the failure stay in the collection,
            ' and the remaining steps are skipped.
            MessageBox.Show("d__REGLAMENTO_86_ : " & Ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets "51C". A captured concept uses the first nonzero of Cap1, Cap2 and Cap3, or 0.
    ''' Otherwise the average tax rate of one full month's salary is applied to the "PGR3" total.
    ''' Example: a daily salary of 500 in a 31-day month gives 15500; if its ISPT is 1550 the rate
    ''' is 0.1, and a "PGR3" total of 2000 yields 200.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mDiasDelMes As Integer
        Dim mSueldoPromedio As Double
        Dim mIsrPromedio As Double = 0
        Dim mISR_REGULAR As Double
        Dim CALC_IMP As New CLS_IMPUESTOS
        Dim mCON As CLS_CONCEPTO
        Dim mIsrCalculado As Double


        Try

            mCON = mCONCEPTOS.Item("51C")

            If mCON.Capturado Then
                If mCON.Cap1 <> 0 Then
                    mCON.Total = mCON.Cap1
                ElseIf mCON.Cap2 <> 0 Then
                    mCON.Total = mCON.Cap2
                ElseIf mCON.Cap3 <> 0 Then
                    mCON.Total = mCON.Cap3
                Else
                    mCON.Total = 0
                End If

            Else
                ' The month is taken from the period's start date, so the base uses that calendar
                ' month's real day count rather than a fixed 30.
                mDiasDelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                mSueldoPromedio = (mTRABAJADOR.SueldoDiario * mDiasDelMes)

                Call CALC_IMP.CalculoReglamento113_(mSueldoPromedio)

                ' With a zero daily salary the divisor is zero. Double division then yields NaN or
                ' infinity instead of raising an exception, so the Catch is not reached.
                mIsrPromedio = (CALC_IMP.ISPT / mSueldoPromedio)

                mISR_REGULAR = mCONCEPTOS.Item("PGR3").Total

                mIsrCalculado = (mISR_REGULAR * mIsrPromedio)

                mCON.Total = mIsrCalculado

            End If

        Catch Ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & Ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Acts only on a captured "51D": Cap1 becomes the total when Cap3 is 0, and any nonzero Cap3
    ''' sets the total to 0.01. A "51D" that is not captured keeps whatever total it already had.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS.Item("51D")
                If .Capturado Then

                    If .Cap3 = 0 Then

                        .Total = .Cap1
                    Else
                        .Total = 0.01
                    End If

                End If
            End With

        Catch Ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & Ex.Message)
        End Try


    End Function


    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Try

            mCON = mCONCEPTOS

            ' Capturado is not consulted here. The first nonzero capture field wins, and if all
            ' three are 0 the existing "51B" total, such as the one d_51x_REGLAMENTO_86_ writes,
            ' is kept.
            If mCON.Item("51B").Cap1 <> 0 Then
                mCON.Item("51B").Total = mCON.Item("51B").Cap1
            ElseIf mCON.Item("51B").Cap2 <> 0 Then
                mCON.Item("51B").Total = mCON.Item("51B").Cap2
            ElseIf mCON.Item("51B").Cap3 <> 0 Then
                mCON.Item("51B").Total = mCON.Item("51B").Cap3
            End If

        Catch Ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & Ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets "51C" from a capture, or else from every balance record whose ClaveConcepto is "51C".
    ''' When the balance exceeds the scheduled discount, the discount is charged and the remainder
    ''' kept; otherwise the whole balance is charged and Saldo becomes 0. Example: Saldo 300 with
    ''' Descuento 100 adds 100 and leaves 200; Saldo 80 with Descuento 100 adds 80 and leaves 0.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim SALDOS_ As CLS_SALDOS
        Dim mSALDO_APLICADO_DESCUENTO As Double

        Try

            If mCONCEPTOS.Item("51C").Capturado Then
                ' A captured concept with zero Cap1 is set to 0; Cap2 and Cap3 are not considered
                ' here.
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If

            Else
                ' A missing balance collection leaves the "51C" total as it already was.
                If Not mSALDOS Is Nothing Then
                    For Each SALDOS_ In mSALDOS
                        If SALDOS_.ClaveConcepto = "51C" Then

                            mSALDO_APLICADO_DESCUENTO = SALDOS_.Saldo - SALDOS_.Descuento

                            With mCONCEPTOS.Item("51C")

                                ' The += means several matching records accumulate onto whatever
                                ' "51C" already held, while Saldo is overwritten, so the last
                                ' matching record decides it.
                                .Total += IIf(mSALDO_APLICADO_DESCUENTO > 0, SALDOS_.Descuento, SALDOS_.Saldo)

                                mCONCEPTOS.Item("51C").Saldo = IIf(mSALDO_APLICADO_DESCUENTO > 0, mSALDO_APLICADO_DESCUENTO, 0)
                            End With

                        End If
                    Next
                End If

            End If


        Catch Ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & Ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes the employer IMSS dues in "52" from the newest applicable rate row, the integrated
    ''' salary, the daily UMA and several day-count concepts. A capture overrides the calculation,
    ''' and workers at or below the minimum-wage parameter get 0.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim mTRA As CLS_TRABAJADORc
        Dim mDiaTotal As Integer
        Dim mDiaExcento As Integer
        Dim mDiaEspecie As Integer
        Dim mDivisor As Integer
        Dim mDiasImss As Integer


        Dim mCuotaPatron_ExcedenteEsp As Double
        Dim mCuotaPatron_PrestDineroEsp As Double
        Dim mCuotaPatron_AsegMedInv As Double
        Dim mCuotaPatron_EnfMat As Double

        Dim mSUELDO_IMSS As Double
        Dim xUMA As Double
        Dim xUMA_SueldoTope As Double
        Dim mCON_1 As CLS_CONCEPTO


        Dim mVariableCPT As Double
        Dim mVariablePDT As Double
        Dim mVariableCRPT As Double
        Dim mVariableIvt As Double
        Dim mVariableCvt As Double
        Dim mVariableCvst As Integer
        Dim mVariableIvst As Integer

        Dim mVacPrt As Double
        Dim mPromedio As Double

        '***************************************************************************************************************
        Dim mDataRow() As DataRow
        Dim mPorcImssRow As DataRow

        Dim mCuotaPatronal2 As Double


        Try

            mCON = mCONCEPTOS
            mPER = mPERIODO
            mTRA = mTRABAJADOR
            '***************************************************************************************************************

            xUMA = gPARAMS02.UMA_Diario()			 '*** UMA (UNIDAD DE MEDIDA DE ACTUALIZACION)

            xUMA_SueldoTope = gPARAMS02.UMA_Diario()		 '*** UMA (UNIDAD DE MEDIDA DE ACTUALIZACION)


            mDivisor = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            mDiaTotal = (mCON.Item("DVIG").Total + mCON.Item("DPXP").Total)
            '*****************************************************************************


            mCON_1 = mCONCEPTOS.Item("52")

            If mCON_1.Capturado Then

                If mCON_1.Cap1 <> 0 Then
                    mCON_1.Total = mCON_1.Cap1
                    ' Only a Cap1 capture also raises the "DVIG" day total by the captured amount;
                    ' Cap2 and Cap3 captures set "52" alone.
                    mCONCEPTOS.Item("DVIG").Total += mCON_1.Cap1

                ElseIf mCON_1.Cap2 <> 0 Then
                    mCON_1.Total = mCON_1.Cap2

                ElseIf mCON_1.Cap3 <> 0 Then
                    mCON_1.Total = mCON_1.Cap3
                Else

                    mCON_1.Total = 0

                End If

            Else
                ' At or below the minimum-wage parameter, "52" is 0 and "52A" is not touched. Only
                ' the computed branch zeroes "52A".
                If mTRA.SueldoDiario <= gPARAMS02.SalarioMinimoDf() Then

                    mCON.Item("52").Total = 0
                Else


                    '*** POR NORMATIVIDAD EL SUELDO NO PUEDE SER MENOR A UN SMDF 
                    '*** EXCEDENTE
                    mVacPrt = (((mCON.Item("DVAC").Total * mCON.Item("21").Total) + mCON.Item("30").Total) / 365)

                    mPromedio = ((mCON.Item("10").Total + mCON.Item("19").Total + mCON.Item("18").Total + mCON.Item("17").Total + mCON.Item("45").Total) / mTRA.DiasTrabajados)

                    mSUELDO_IMSS = mTRA.SueldoIntegrado

                    ' The newest rate row dated on or before the period's start is used. With no
                    ' row, every rate stays 0 and the dues total is 0.
                    mDataRow = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    If mDataRow.Length > 0 Then

                        mPorcImssRow = mDataRow(0)
                        ' Each rate falls back to 0 when its column is DBNull, so a partly filled
                        ' row still yields a result, with the missing parts contributing nothing.
                        mVariableCPT = IIf(Not IsDBNull(mPorcImssRow.Item("cpt")), mPorcImssRow.Item("cpt"), 0)
                        mVariablePDT = IIf(Not IsDBNull(mPorcImssRow.Item("pdt")), mPorcImssRow.Item("pdt"), 0)
                        mVariableCRPT = IIf(Not IsDBNull(mPorcImssRow.Item("crpt")), mPorcImssRow.Item("crpt"), 0)
                        mVariableIvt = IIf(Not IsDBNull(mPorcImssRow.Item("ivt")), mPorcImssRow.Item("ivt"), 0)


                        mVariableCvt = IIf(Not IsDBNull(mPorcImssRow.Item("cvt")), mPorcImssRow.Item("cvt"), 0)
                        ' Cvst and Ivst are Integer variables, so the row values are converted to
                        ' whole numbers before they multiply the UMA as salary caps.
                        mVariableCvst = IIf(Not IsDBNull(mPorcImssRow.Item("cvst")), mPorcImssRow.Item("cvst"), 0)
                        mVariableIvst = IIf(Not IsDBNull(mPorcImssRow.Item("ivst")), mPorcImssRow.Item("ivst"), 0)

                    End If


                    ' Sum of the DVIG, DPEND, DVAC and DPXP day totals, stored in an Integer, so
                    ' fractional day totals are rounded.
                    mDiaExcento = mCON.Item("DVIG").Total _
                                      + mCON.Item("DPEND").Total _
                                      + mCON.Item("DVAC").Total _
                                      + mCON.Item("DPXP").Total

                    ' DAUS and DINCAP totals are also held as Integers. Only DAUS enters the
                    ' formulas below, and only in the first three parts.
                    mDiaEspecie = mCON.Item("DAUS").Total
                    mDiasImss = mCON.Item("DINCAP").Total

                    ' Charged only on the part of the integrated salary above three daily UMA,
                    ' over both day groups. Example: salary 400, UMA 100, rate 1.1 and 30 days
                    ' give (400 - 300) * 0.011 * 30 = 33. A salary under the threshold makes this
                    ' negative, and it is clamped to 0.
                    mCuotaPatron_ExcedenteEsp = (((mSUELDO_IMSS - (xUMA * 3)) * (mVariableCPT / 100) * (mDiaExcento + mDiaEspecie)))

                    If mCuotaPatron_ExcedenteEsp < 0 Then
                        mCuotaPatron_ExcedenteEsp = 0
                    End If

                    '*** PRESTACION EN DINERO
                    mCuotaPatron_PrestDineroEsp = (((mSUELDO_IMSS) * (mVariablePDT / 100) * (mDiaExcento + mDiaEspecie)))

                    mCuotaPatron_AsegMedInv = (((mSUELDO_IMSS) * (mVariableCRPT / 100) * (mDiaExcento + mDiaEspecie)))

                    ' The salary is capped at Ivst times UMA, and only mDiaExcento days count.
                    ' Example: Ivst 25 and UMA 100 cap the salary at 2500, so a salary of 3000 is
                    ' charged as 2500.
                    If mTRA.SueldoIntegrado >= (mVariableIvst * xUMA) Then
                        mCuotaPatronal2 = ((xUMA * mVariableIvst) * (mVariableIvt / 100) * mDiaExcento)
                    Else
                        mCuotaPatronal2 = ((mTRA.SueldoIntegrado) * (mVariableIvt / 100) * mDiaExcento)
                    End If

                    ' Same capping rule as above, with Cvst as the multiple and Cvt as the rate.
                    If mTRA.SueldoIntegrado >= (mVariableCvst * xUMA) Then
                        mCuotaPatron_EnfMat = ((xUMA * mVariableCvst) * (mVariableCvt / 100) * mDiaExcento)
                    Else
                        mCuotaPatron_EnfMat = ((mTRA.SueldoIntegrado) * (mVariableCvt / 100) * mDiaExcento)
                    End If


                    If mCuotaPatron_ExcedenteEsp < 0 Then
                        mCuotaPatron_ExcedenteEsp = 0
                    End If


                    '*** (TOTAL DERECHO) 
                    mCON.Item("52").Total = mCuotaPatron_ExcedenteEsp _
                                                      + mCuotaPatron_PrestDineroEsp _
                                                      + mCuotaPatron_AsegMedInv _
                                                      + mCuotaPatronal2 _
                                                      + mCuotaPatron_EnfMat

                    '*** IMPORTE DELTRABAJADOR BOT
                    mCON.Item("52A").Total = 0

                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & Ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' A captured nonzero Cap1 sets "53" and also replaces "45" with it; a captured zero Cap1
    ''' leaves both unchanged. Otherwise "53" is "45" plus "45A", so those must be filled first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Try
            mCON = mCONCEPTOS

            If mCON.Item("53").Capturado Then

                If mCON.Item("53").Cap1 <> 0 Then
                    mCON.Item("53").Total = mCON.Item("53").Cap1
                    mCON.Item("45").Total = mCON.Item("53").Cap1 '*** VALES DE DESPENSA (UNIFICA 45 + 45A)

                End If
            Else
                mCON.Item("53").Total = ((mCON.Item("45").Total) + (mCON.Item("45A").Total))

            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured "53B" takes Cap1 even when it is zero. Otherwise the total is set to 1 only in
    ''' periods flagged IsMesFin and is left unchanged in any other period.
    ''' </summary>
    Public Function d_53B_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Try

            mCON = mCONCEPTOS

            If mCON.Item("53B").Capturado Then
                mCON.Item("53B").Total = mCON.Item("53B").Cap1


            ElseIf mPERIODO.IsMesFin Then
                mCON.Item("53B").Total = 1

            End If

        Catch ex As Exception
            MessageBox.Show("d_53B_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Savings concept "54" and its twin "54A" both take Cap1 when captured and nonzero, or
    ''' otherwise the "42" total. In the computed case, each Saldo is the annual accumulation plus
    ''' this period minus half of the annual "54B". Example: 1000 accumulated, 100 this period and
    ''' 400 in "54B" give 1100 - 200 = 900.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS


        Try

            mCON = mCONCEPTOS

            If mCON.Item("54").Capturado Then

                If mCON.Item("54").Cap1 <> 0 Then
                    mCON.Item("54").Total = mCON.Item("54").Cap1
                    mCON.Item("54A").Total = mCON.Item("54").Cap1

                End If
            Else

                mCON.Item("54").Total = mCON.Item("42").Total
                mCON.Item("54A").Total = mCON.Item("42").Total

                ' Only the presence of annual "54" is tested before the annual "54A" and "54B"
                ' entries are read.
                If Not mANUALES.Item("54") Is Nothing Then
                    mCON.Item("54").Saldo = (mANUALES.Item("54").AcumuladoAnual + mCON.Item("54").Total) - (mANUALES.Item("54B").AcumuladoAnual / 2)
                    mCON.Item("54A").Saldo = (mANUALES.Item("54A").AcumuladoAnual + mCON.Item("54A").Total) - (mANUALES.Item("54B").AcumuladoAnual / 2)
                Else
                    ' Without an annual "54" entry, each Saldo is simply this period's total.
                    mCON.Item("54").Saldo = mCON.Item("54").Total
                    mCON.Item("54A").Saldo = mCON.Item("54A").Total
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try


    End Function


    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim mTRA As CLS_TRABAJADORc


        Try
            mTRA = mTRABAJADOR
            mCON = mCONCEPTOS
            mPER = mPERIODO

            If mCON.Item("55").Capturado Then

                mCON.Item("55").Total = mCON.Item("55").Cap1

            Else
                ' LoadKardexBasico is called before the calculation. The calculation reads the
                ' "PERC", "51", "51A" and "52" totals, so their values at call time decide the
                ' result; the last five arguments are passed as 0.
                mTRA.LoadKardexBasico()
                mCON.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRA.ClaveCompania, _
                                                                            mTRA.Clave, _
                                                                            mPER.TipoNomina, _
                                                                            mPER.Clave, _
                                                                            mCON.Item("PERC").Total, _
                                                                            mCON.Item("51").Total, _
                                                                            mCON.Item("51A").Total, _
                                                                            mCON.Item("52").Total, _
                                                                            0, 0, 0, 0, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Sets credit "56" by TipoCredito. Types 1 and 4 charge a percentage of the integrated salary
    ''' over the DVIG plus DVAC days. Type 2 prorates a fixed amount, over bimester days when the
    ''' credit starts on or after a cutoff and over month days otherwise. Type 3 charges
    ''' ValorCredito in UMA units over the bimester. Any other type leaves the total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mANU As CLS_COLLECTION_CONCEPTOS
        Dim mTRA As CLS_TRABAJADORc
        Dim mDiasDelMes As Double
        Dim mDiasTrabajados As Double
        Dim mDiasPeriodo As Integer
        Dim mDiasTotal As Double
        Dim mCredito As CLS_CONCEPTO
        Dim mPER As CLS_PERIODO
        Dim VIDA_UMA As Double
        Dim mDescuentoMensual As Double


        Try

            mPER = mPERIODO
            mANU = mANUALES
            mTRA = mTRABAJADOR
            mCON = mCONCEPTOS

            mDiasDelMes = DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month)

            ' Worked days minus vacation days; only type 3 uses this value, and it adds DPEND and
            ' DVAC back.
            mDiasTrabajados = mTRA.DiasTrabajados - mCON.Item("DVAC").Total

            ' DiasBimestre_ for the period start supplies the divisor for types 2 and 3.
            mDiasPeriodo = DiasBimestre_(mPER.FechaInicial)

            mCredito = mCONCEPTOS.Item("56")

            If mCredito.Capturado Then
                If mCredito.Cap1 <> 0 Then
                    mCredito.Total = mCredito.Cap1
                ElseIf mCredito.Cap2 <> 0 Then
                    mCredito.Total = mCredito.Cap2
                ElseIf mCredito.Cap3 <> 0 Then
                    mCredito.Total = mCredito.Cap3
                Else
                    mCredito.Total = 0
                End If
            Else

                '*** DIAS EXTRA CREDITO
                mDiasTotal = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total)

                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                    ' ValorCredito acts as a percentage. Example: 20 with an integrated salary of
                    ' 300 over 15 days gives 20 * 4500 / 100 = 900.
                    mCredito.Total = (mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * mDiasTotal)) / 100
                    mDescuentoMensual = (mTRABAJADOR.SueldoIntegrado * mDiasDelMes) * (mTRABAJADOR.ValorCredito / 100)

                ElseIf mTRABAJADOR.TipoCredito = 2 Then

                    If mTRABAJADOR.FechaIniciaCredito.Date >= "01/01/2015" Then
                        ' The doubled amount is spread over the bimester divisor and multiplied by
                        ' the period days. Example: ValorCredito 500, divisor 60 and 15 days give
                        ' 1000 / 60 * 15 = 250.
                        mCredito.Total = ((mTRABAJADOR.ValorCredito * 2) / mDiasPeriodo) * mDiasTotal
                    Else
                        ' Equivalent to ValorCredito * mDiasTotal / mDiasDelMes. With zero days
                        ' the inner Double division is infinite, so the total becomes 0 without an
                        ' exception.
                        mCredito.Total = (mTRABAJADOR.ValorCredito / (mDiasDelMes / mDiasTotal))
                        mDescuentoMensual = mTRABAJADOR.ValorCredito
                    End If

                ElseIf mTRABAJADOR.TipoCredito = 3 Then

                    VIDA_UMA = gPARAMS02.UMA_Diario()
                    mDiasPeriodo = DiasBimestre_(mPER.FechaInicial)
                    ' Example: UMA 100, ValorCredito 3, divisor 60 and 15 counted days give 100 *
                    ' 3 * 2 / 60 * 15 = 150.
                    mCON.Item("56").Total = (VIDA_UMA * mTRA.ValorCredito * 2 / mDiasPeriodo) _
                                                   * (mDiasTrabajados + mCON.Item("DPEND").Total + mCON.Item("DVAC").Total)
                End If

            End If


            '*** CARGAR RECARGO DE POLIZA DE SEGURO 
            If mPER.IsBimestreFin Then
                If mCredito.Total > 0 Then
                    mCredito.Total += gPARAMS02.PolizaSeguroInfonavit
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & Ex.Message)

        End Try

    End Function

    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Try

            mCON = mCONCEPTOS

            ' As in d_51B_AJUSTE_ISPT_, Capturado is ignored here; if all three fields are 0,
            ' "56A" keeps its prior total.
            If mCON.Item("56A").Cap1 <> 0 Then
                mCON.Item("56A").Total = mCON.Item("56A").Cap1
            ElseIf mCON.Item("56A").Cap2 <> 0 Then
                mCON.Item("56A").Total = mCON.Item("56A").Cap2
            ElseIf mCON.Item("56A").Cap3 <> 0 Then
                mCON.Item("56A").Total = mCON.Item("56A").Cap3
            End If

        Catch Ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & Ex.Message)
        End Try


    End Function


    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Try

            mCON = mCONCEPTOS

            ' Cap1 is used whenever it is nonzero or the concept is captured, so a captured zero
            ' Cap1 sets the total to 0. Cap2 and Cap3 apply only to a concept that is not captured
            ' and has Cap1 equal to 0.
            If (mCON.Item("57").Cap1 <> 0) Or mCON.Item("57").Capturado Then
                mCON.Item("57").Total = mCON.Item("57").Cap1
            ElseIf mCON.Item("57").Cap2 <> 0 Then
                mCON.Item("57").Total = mCON.Item("57").Cap2
            ElseIf mCON.Item("57").Cap3 <> 0 Then
                mCON.Item("57").Total = mCON.Item("57").Cap3
            End If

        Catch Ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & Ex.Message)

        End Try

    End Function

    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO


        Try

            mCON = mCONCEPTOS
            mPER = mPERIODO


            If mCON.Item("58").Capturado Then

                ' A captured concept with zero Cap1 is forced to 0 rather than falling back to the
                ' automatic fee.
                If mCON.Item("58").Cap1 <> 0 Then
                    mCON.Item("58").Total = mCON.Item("58").Cap1
                Else
                    mCON.Item("58").Total = 0
                End If
            Else

                ' The fee from gPARAMS02 applies only in month-end periods, to workers with
                ' CategoriaFactor "S" and a positive "01" total; otherwise "58" is left unchanged.
                If mPER.IsMesFin() Then
                    If (mTRABAJADOR.CategoriaFactor.Trim = "S") And (mCON.Item("01").Total > 0) Then
                        mCON.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End If


        Catch Ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & Ex.Message)
        End Try
    End Function


    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Try

            mCON = mCONCEPTOS

            If mCON.Item("58A").Capturado Then

                If mCON.Item("58A").Cap1 <> 0 Then
                    mCON.Item("58A").Total = mCON.Item("58A").Cap1
                Else
                    mCON.Item("58A").Total = 0
                End If
            Else

                ' The sign-up fee applies only to "S" workers with no annual "PERC" accumulated,
                ' hired after the period's FechaCorteInicial, whose last movement is "A". And
                ' evaluates every condition, so the annual "PERC" entry is read even when the
                ' first test fails.
                If (mTRABAJADOR.CategoriaFactor.Trim = "S") And (mANUALES.Item("PERC").AcumuladoAnual = 0) And (mTRABAJADOR.FechaIngreso > mPERIODO.FechaCorteInicial) And (mTRABAJADOR.UltimoMovimiento = "A") Then
                    mCON.Item("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If


        Catch Ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & Ex.Message)
        End Try
    End Function

    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO


        Try

            mCON = mCONCEPTOS
            mPER = mPERIODO

            If mCON.Item("58B").Capturado Then

                If mCON.Item("58B").Cap1 <> 0 Then
                    mCON.Item("58B").Total = mCON.Item("58B").Cap1
                Else
                    mCON.Item("58B").Total = 0
                End If
            Else

                ' The fixed 2.5 is charged in every period to "S" workers with a positive "01"
                ' total, with no month-end condition, unlike d_58_CUOTA_SINDICAL_.
                If (mTRABAJADOR.CategoriaFactor.Trim = "S") And (mCON.Item("01").Total > 0) Then
                    mCON.Item("58B").Total = 2.5
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & Ex.Message)
        End Try
    End Function

End Class
