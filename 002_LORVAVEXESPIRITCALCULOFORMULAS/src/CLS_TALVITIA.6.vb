' Computes payroll deduction concepts for one worker and one period. Each method reads and writes
' entries of the shared concept collection, keyed by codes such as "52", "56" or "DVIG". Most
' follow one pattern: when a concept is Capturado, its captured Cap1 (or Cap2) value becomes the
' Total; otherwise the amount is derived from worker and period fields, gPARAMS02 settings and
' global data tables. Some methods read totals that others write: d_55 reads "52" and d_66 reads
' "56". Those concepts must therefore be computed first. Exceptions are caught inside each method
' and shown in a message box, so a failure leaves totals as far as they were set and does not
' reach the caller.
Partial Public Class CLS_TALVITIA : Implements I_FORMULARIO

    ''' <summary>
    ''' Builds concept 52 from the worker's SueldoIntegrado, percentage rates from dbPORCIMSS and
    ''' day counts from the period's day concepts, and also writes the 52A share.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                              , ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CAPTURADOS As Double
            Dim Diasmes As Integer

            Dim objRes As CLS_CONCEPTO
            Dim mSUBTOTAL_10_17_18_19 As Double
            Dim TotalSalario As Double
            Dim TotalDiasPeriodo As Integer
            Dim DiasCotizados As Integer

            ' Used only as a threshold at the salary check below. With a SalarioMinimoDf of 100, a
            ' SueldoIntegrado below 104.52 makes concept 52 zero.
            Const FactorIntegr As Double = 1.0452

            Dim adtPorcImss As System.Data.DataRow()
            Dim adtPorc As System.Data.DataRow
            ' Assigning Nothing to a numeric variable yields 0.
            Dim cpt As Double = Nothing
            Dim pdt As Double = Nothing
            Dim crpt As Double = Nothing
            Dim ivt As Double = Nothing
            Dim cvt As Double = Nothing
            Dim cvst As Integer = Nothing
            Dim ivst As Integer = Nothing

            Dim capital_pensiones As Double
            Dim cesantia_vejez As Double
            Dim invalidez_vida As Double
            Dim invalidez_vida2 As Double
            Dim cesantia_vejez2 As Double

            Dim VARIABLE As Double


            Dim mUMA_ As Double

            Dim vent As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPER As CLS_PERIODO = mPERIODO
            Dim vTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim vMAN As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' The base is the daily UMA when concept 52 has AplicaUma "SI", otherwise
            ' SalarioMinimoDf. It sets the 3x floor in capital_pensiones and the ivst/cvst
            ' ceilings.
            mUMA_ = IIf(vent("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            VARIABLE = IIf(vent("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Days in the month of the period start, used only to detect 31-day months.
            Diasmes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Monthly accumulated absence days, minus the accumulated DINCAP, DIASM and DIAST
            ' days, so only the remaining absences are kept.
            Dim Acum_Faltas As Integer = vMAN("DAUS").AcumuladoMensual
            Acum_Faltas -= (vMAN("DINCAP").AcumuladoMensual + vMAN("DIASM").AcumuladoMensual + vMAN("DIAST").AcumuladoMensual)
            If DiasCotizados >= 7 Then Acum_Faltas -= 7 Else Acum_Faltas = 0

            ' Net absences of this period: DAUS minus DINCAP, DIASM and DIAST. With DAUS 3 and
            ' DINCAP 2 this gives 1. It can go below zero when the excluded days exceed DAUS.
            Dim DAUS As Integer = vent("DAUS").Total
            DAUS -= (vent("DINCAP").Total + vent("DIASM").Total + vent("DIAST").Total)
            Dim DFalt As Integer = Acum_Faltas + DAUS
            DFalt = IIf(DFalt < 0, 0, DFalt)

            ' Paid days of the period, summed from worked, pending, vacation and separation day
            ' concepts.
            TotalDiasPeriodo = (vent("DVIG").Total) + (vent("DPEND").Total) + (vent("DVAC").Total) + (vent("SEPD").Total) + (vent("DVAA").Total) + (vent("SEPVA").Total)

            Dim mDiasPago As Integer = 0

            'special case when month have 31 days
            If ((Diasmes = 31) And _
                    ((Mid(vPER.Categoria, 1, 1) = "Q") Or (Mid(vPER.Categoria, 1, 1) = "M")) And _
                    (vPER.IsMesFin = True And _
                    vTRA.CategoriaFactor = "C" And _
                    gPARAMS02.PagoConfianza = True)) Then
                ' The extra day applies only when all of these hold: the month has 31 days, the
                ' period category starts with Q or M, IsMesFin is true, the worker's
                ' CategoriaFactor is "C", and gPARAMS02.PagoConfianza is on.
                mDiasPago = 1
            End If

            objRes = mCONCEPTOS("52")

            'Dias. Periodo 
            TotalDiasPeriodo += mDiasPago

            'dias a pagar
            Dim diaspago1 As Integer = TotalDiasPeriodo - (vent("DINCAP").Total + vent("DIASM").Total + vent("DIAST").Total)

            Dim diaspago2 As Integer = TotalDiasPeriodo - (vent("DINCAP").Total + vent("DIASM").Total + vent("DIAST").Total)

            Dim diaspago3 As Integer = TotalDiasPeriodo - (vent("DINCAP").Total + vent("DIASM").Total + vent("DIAST").Total)

            ' diaspago4 and diaspago5 also subtract the net absences DAUS, so the two
            ' ceiling-capped terms use fewer days than the other three. Example: with 15 period
            ' days, DINCAP 2 and DAUS total 3 (net 1), diaspago1 is 13 and diaspago4 is 12.
            Dim diaspago4 As Integer = TotalDiasPeriodo - DAUS - (vent("DINCAP").Total + vent("DIASM").Total + vent("DIAST").Total)

            Dim diaspago5 As Integer = TotalDiasPeriodo - DAUS - (vent("DINCAP").Total + vent("DIASM").Total + vent("DIAST").Total)

            ' Each day count is floored at zero so no term turns negative when the excluded days
            ' exceed the period days.
            diaspago1 = IIf(diaspago1 < 0, 0, diaspago1)
            diaspago2 = IIf(diaspago2 < 0, 0, diaspago2)
            diaspago3 = IIf(diaspago3 < 0, 0, diaspago3)
            diaspago4 = IIf(diaspago4 < 0, 0, diaspago4)
            diaspago5 = IIf(diaspago5 < 0, 0, diaspago5)

            ' A captured value replaces the whole calculation; 52A is not written in this branch.
            If objRes.Capturado Then
                objRes.Total = objRes.Cap1
            Else


                ' At or below the threshold, 52 is set to zero and 52A is not written.
                If vTRA.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * FactorIntegr Then
                    mCONCEPTOS("52").Total = 0
                Else

                    CAPTURADOS = (CDbl(mCONCEPTOS("DVAC").Total + mCONCEPTOS("DVAA").Total + mCONCEPTOS("SEPVA").Total) * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365


                    'Factor Integracion  FI=(Aguinaldo + Antiguedad +Prima vacacional)
                    'Dividir el subtotal Entre los días a pagar
                    mSUBTOTAL_10_17_18_19 = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / TotalDiasPeriodo


                    TotalSalario = vTRA.SueldoIntegrado
                    ' The newest rate row with FECHA not after the period's start date is used. With no
                    ' row, every rate stays 0, so every term is 0. Rates are percentages and are
                    ' divided by 100 below. cvst and ivst are Integer, so fractional table values
                    ' are rounded.
                    adtPorcImss = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If adtPorcImss.Length > 0 Then
                        adtPorc = adtPorcImss(0)
                        ' IsDBNull turns a missing cell into 0, so a row with a blank rate
                        ' contributes nothing for that rate.
                        cpt = IIf(Not IsDBNull(adtPorc.Item("cpt")), adtPorc.Item("cpt"), 0)
                        pdt = IIf(Not IsDBNull(adtPorc.Item("pdt")), adtPorc.Item("pdt"), 0)
                        crpt = IIf(Not IsDBNull(adtPorc.Item("crpt")), adtPorc.Item("crpt"), 0)
                        ivt = IIf(Not IsDBNull(adtPorc.Item("ivt")), adtPorc.Item("ivt"), 0)
                        cvt = IIf(Not IsDBNull(adtPorc.Item("cvt")), adtPorc.Item("cvt"), 0)
                        cvst = IIf(Not IsDBNull(adtPorc.Item("cvst")), adtPorc.Item("cvst"), 0)
                        ivst = IIf(Not IsDBNull(adtPorc.Item("ivst")), adtPorc.Item("ivst"), 0)
                    End If

                    ' Only the part of the integrated salary above three times the base is
                    ' charged. Example: salary 500, base 100, cpt 1.1 and 15 days give (500 - 300)
                    ' × 0.011 × 15 = 33. A salary under three times the base gives a negative
                    ' value, which is reset to zero below.
                    capital_pensiones = ((TotalSalario - (mUMA_ * 3)) * (cpt / 100)) * diaspago1

                    'CASO ESPECIAL SI ES NEGATIVO DEBE SER CERO EN DEVENGADO
                    If capital_pensiones < 0 Then
                        capital_pensiones = 0
                    End If

                    ' Unlike capital_pensiones, these two terms apply pdt and crpt to the whole
                    ' integrated salary, with no floor or ceiling.
                    cesantia_vejez = ((TotalSalario) * (pdt / 100)) * diaspago2
                    invalidez_vida = ((TotalSalario) * (crpt / 100)) * diaspago3

                    ' ivst acts as a ceiling in multiples of the base. With ivst 25 and base 100,
                    ' a salary of 3000 is charged as 2500, while a salary of 2000 is charged in
                    ' full. Both cases then multiply by ivt/100 and diaspago4.
                    If vTRA.SueldoIntegrado >= ivst * mUMA_ Then
                        invalidez_vida2 = (mUMA_ * ivst * (ivt / 100)) * diaspago4
                    Else
                        invalidez_vida2 = ((vTRA.SueldoIntegrado * (ivt / 100)) * diaspago4)
                    End If


                    ' Same ceiling rule as above, using cvst, cvt and diaspago5.
                    If vTRA.SueldoIntegrado >= cvst * mUMA_ Then

                        cesantia_vejez2 = (mUMA_ * cvst * (cvt / 100)) * diaspago5
                    Else

                        cesantia_vejez2 = (vTRA.SueldoIntegrado * (cvt / 100)) * diaspago5

                    End If


                    If capital_pensiones < 0 Then
                        capital_pensiones = 0
                    End If

                    ' 52 is the sum of all five terms. 52A holds only the two ceiling-capped
                    ' terms, so it is always a part of 52 when this branch runs.
                    mCONCEPTOS("52").Total = capital_pensiones + cesantia_vejez + invalidez_vida + invalidez_vida2 + cesantia_vejez2
                    mCONCEPTOS("52A").Total = invalidez_vida2 + cesantia_vejez2

                End If


            End If

        Catch ex As System.Exception

            ' The message names the method. The exception is not rethrown, so the payroll run
            ' continues with whatever totals were already set.
            System.Windows.Forms.MessageBox.Show("d_52_IMSS_ : " & ex.Message)

        End Try
    End Function

    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim vent As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Without a capture, the Total is left as it was loaded.
            If vent("53A").Capturado Then
                vent("53A").Total = vent("53A").Cap1
            End If

            ' Exento and Gravado are zeroed in every case, captured or not.
            vent("53A").Exento = 0
            vent("53A").Gravado = 0

        Catch ex As System.Exception

            System.Windows.Forms.MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' The parameter order differs from the other methods: mSALDOS comes before mANUALES and there
    ''' is no mTIEMPoEXTRA, so callers must pass arguments in this order.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            If mCONCEPTOS_("54").Capturado Then
                mCONCEPTOS_("54").Total = mCONCEPTOS_("54").Cap1
                mCONCEPTOS_("54A").Total = mCONCEPTOS_("54").Cap1
            Else
                If mCONCEPTOS_("54").Capturado Then

                    mCONCEPTOS_("54").Total = mCONCEPTOS_("54").Cap1
                    mCONCEPTOS_("54A").Total = mCONCEPTOS_("54").Cap1
                Else
                    ' Without a capture, both 54 and 54A copy concept 42's total, so 42 must
                    ' already be computed for the period.
                    mCONCEPTOS_("54").Total = mCONCEPTOS_("42").Total
                    mCONCEPTOS_("54A").Total = mCONCEPTOS_("42").Total

                    'se agrega asi para guardar el saldo del trabajador para el reporte
                    If Not mSALDOS("54") Is Nothing Then
                        mCONCEPTOS_("54").Saldo = mSALDOS("54").Saldo
                    End If

                    If Not mSALDOS("54A") Is Nothing Then
                        mCONCEPTOS_("54A").Saldo = mSALDOS("54A").Saldo
                    End If

                End If


            End If

        Catch ex As System.Exception

            System.Windows.Forms.MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)

        End Try
    End Function

    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                             , ByVal mPERIODO As CLS_PERIODO _
                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim vTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim vent As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPER As CLS_PERIODO = mPERIODO

            If vent("55").Capturado Then
                vent("55").Total = vent("55").Cap1
            Else


                ' DTOTA sums concepts 51, 51B and 51C. It is passed with PERC, 51A, 52 and NOGR to
                ' the shared calculation, so all of those must be computed before this method
                ' runs.
                Dim DTOTA As Double = vent("51").Total + vent("51B").Total + vent("51C").Total
                vTRA.LoadKardexBasico()
                vent("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(vTRA.ClaveCompania, vTRA.Clave, vPER.TipoNomina, vPER.Clave, vent("PERC").Total, DTOTA, vent("51A").Total, vent("52").Total _
                                                                       , 0, 0 _
                                                                       , 0 _
                                                                       , 0 _
                                                                       , 0 _
                                                                       , 0 _
                                                                       , vent("NOGR").Total)

            End If

        Catch ex As System.Exception

            System.Windows.Forms.MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Computes concept 56 by credit type: a percentage of integrated salary (types 1 and 4), a
    ''' fixed monthly amount (type 2), or a multiple of the base (type 3). Each is prorated by the
    ''' days in totalS.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim objRes As CLS_CONCEPTO
            Dim Deduc As Double
            Dim Deduc_ As Double

            Dim RegInfonavit1 As System.Data.DataRow()

            Dim SalarioMIN As Double
            Dim VecesSlMN As Double

            Dim DiasBimestre As Double

            Dim vMAN As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim vPER As CLS_PERIODO = mPERIODO
            Dim vTRA As CLS_TRABAJADORc = mTRABAJADOR


            ' Holds the number of days in the month of the period start. It divides the type 2
            ' monthly amount and detects the 31-day case.
            DiasBimestre = Date.DaysInMonth(vPER.FechaInicial.Year, vPER.FechaInicial.Month)

            Dim mDiasPago As Integer = 0
            'special case when month have 31 days
            If (DiasBimestre = 31 And _
                    ((Mid(vPER.Categoria, 1, 1) = "Q") Or (Mid(vPER.Categoria, 1, 1) = "M")) And _
                    (vPER.IsMesFin = True And _
                    vTRA.CategoriaFactor = "C" And _
                    gPARAMS02.PagoConfianza = True)) Then
                mDiasPago = 1
            End If

            objRes = mCONCEPTOS("56")

            If objRes.Capturado Then
                objRes.Total = objRes.Cap1
            Else
                ' A Tipo_mov_infonavit of 1 forces a zero deduction and leaves the method at once.
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    objRes.Total = 0
                    Exit Function
                End If

                ' Only credit types 1 to 4 are calculated. For any other type, the Total keeps its
                ' loaded value.
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                    Dim totalS As Double
                    Dim faltas As Integer

                    If mTRABAJADOR.InfonavitProporcional Then
                        'si es credito "proporcional al salario" entonces el calculo se hara solo por dias laborados
                        'y los dias de faltas e incapacidades se restaran de los dias no laborados
                        totalS = mTRABAJADOR.DiasCalculoInfonavit

                        Dim qry As String
                        ' Doubling single quotes keeps the worker key inside the filter's string
                        ' literal. Each absence record of type F, O, P, R or S between the credit
                        ' start date and the period end counts as one day.
                        qry = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                        Dim adtArry() As System.Data.DataRow = gdtFALTAS.Select(qry)
                        faltas = adtArry.Length

                        ' Incapacity records of type I, M or T in the same date range are added to
                        ' the count. Example: 15 calculation days, 2 absence rows and 1 incapacity
                        ' row leave 12 days.
                        qry = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        adtArry = gdtINCAPACIDADES.Select(qry)
                        faltas = faltas + adtArry.Length

                        totalS -= faltas
                        ' The floor at zero keeps the deduction from turning negative when
                        ' absences exceed the calculation days.
                        If totalS <= 0 Then totalS = 0.0

                    Else
                        'SI es normal sobre el valor de salario diario ya sea normal
                        totalS = mCONCEPTOS("DNOM").Total _
                        + mCONCEPTOS("DVAC").Total _
                        + mCONCEPTOS("DIASC").Total _
                        + mCONCEPTOS("DPEND").Total _
                        + mCONCEPTOS("SEPD").Total _
                        + mCONCEPTOS("DVAA").Total _
                        + mCONCEPTOS("SEPVA").Total

                        ' The 31st-day adjustment is added only on the non-proportional path.
                        totalS += mDiasPago
                    End If

                    ' For types 1 and 4, Deduc_ is a percentage of the integrated salary.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then


                        ' Credits granted on or before this date take the percentage from the
                        ' gdtDESCUENTOsINFONAVIT table by salary band. Later credits use
                        ' ValorCredito directly as the percentage.
                        If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then


                            VecesSlMN = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Expresses the integrated salary as a multiple of the base. For
                            ' example, 450 over a base of 150 gives 3.
                            Dim VSSDF As Double = mTRABAJADOR.SueldoIntegrado / VecesSlMN

                            ' Picks the band whose lower bound is below VSSDF and whose upper
                            ' bound is at or above it. If no band matches, Deduc_ stays 0 and the
                            ' deduction is zero.
                            RegInfonavit1 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & VSSDF & " AND Rango_superior >= " & VSSDF)

                            If RegInfonavit1.Length > 0 Then
                                ' A ValorCredito of 20, 25 or 30 selects the matching column. Any
                                ' other value is used as the percentage itself.
                                If mTRABAJADOR.ValorCredito = 20 Then
                                    Deduc_ = RegInfonavit1(0).Item("20%")
                                ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                    Deduc_ = RegInfonavit1(0).Item("25%")
                                ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                    Deduc_ = RegInfonavit1(0).Item("30%")
                                Else
                                    Deduc_ = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            Deduc_ = mTRABAJADOR.ValorCredito
                        End If

                        ' Example: 20 percent, an integrated salary of 300 and 15 days give 20 ×
                        ' (300 × 15) / 100 = 900.
                        objRes.Total = Deduc_ * (mTRABAJADOR.SueldoIntegrado * totalS) / 100
                        Deduc = mTRABAJADOR.SueldoIntegrado * DiasBimestre * (Deduc_ / 100)

                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        ' ValorCredito is a monthly amount prorated by day. With 1500, a 30-day
                        ' month and 15 days, the result is 750.
                        objRes.Total = mTRABAJADOR.ValorCredito / DiasBimestre * totalS
                        Deduc = mTRABAJADOR.ValorCredito
                        Deduc = (Deduc / 30) * DiasBimestre

                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        SalarioMIN = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The base times ValorCredito times 2 is spread over the period's
                        ' Dias_Bim. With base 100, ValorCredito 30, Dias_Bim 60 and 15 days, the
                        ' result is 100 × 30 × 2 / 60 × 15 = 1500.
                        objRes.Total = SalarioMIN * mTRABAJADOR.ValorCredito * 2 / vPER.Dias_Bim * totalS
                        Deduc = SalarioMIN * mTRABAJADOR.ValorCredito
                        Deduc = (Deduc / 30) * DiasBimestre
                    End If


                End If

            End If

        Catch ex As System.Exception

            System.Windows.Forms.MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)

        End Try
    End Function


    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim vent As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Only a captured value is applied; otherwise the Total is left as loaded.
            If vent("56A").Capturado Then
                vent("56A").Total = vent("56A").Cap1
            End If

        Catch ex As System.Exception

            System.Windows.Forms.MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)

        End Try
    End Function

    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                             , ByVal mPERIODO As CLS_PERIODO _
                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim vent As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPER As CLS_PERIODO = mPERIODO
            Dim vTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim vMAN As CLS_COLLECTION_CONCEPTOS = mANUALES

            If vent("58").Capturado Then
                vent("58").Total = vent("58").Cap1

            Else
                ' A fixed union fee from parameters sets the Total when it is positive.
                If gPARAMS02.CuotaSindicalMonto > 0 Then

                    vent("58").Total = gPARAMS02.CuotaSindicalMonto
                End If

                ' The percentage rule runs after the fixed amount, so when both parameters are
                ' positive the percentage result replaces the fixed fee. When neither is positive,
                ' the Total is left unchanged.
                If gPARAMS02.CuotaSindicalPorcentaje > 0 Then

                    Dim mSueldo As Double
                    ' Days charged are DVIG plus SEPD minus absence days.
                    mSueldo = vent("DVIG").Total + vent("SEPD").Total - vent("DAUS").Total

                    ' The parameter is multiplied directly, so it is a fraction: 14 days ×
                    ' SueldoDiario 200 × 0.02 gives 56.
                    vent("58").Total = mSueldo * vTRA.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje

                End If

            End If

        Catch ex As System.Exception

            System.Windows.Forms.MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)

        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                 , ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim vent As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPER As CLS_PERIODO = mPERIODO
            ' Reset first, so an uncaptured concept ends at zero rather than keeping a loaded
            ' value.
            vent("59").Total = 0.0
            If vent("59").Capturado Then
                ' A nonzero Cap1 is taken as the amount. Otherwise Cap2 is multiplied by
                ' gPARAMS02.Alimentos: Cap2 10 with Alimentos 25 gives 250.
                If vent("59").Cap1 <> 0 Then
                    vent("59").Total = vent("59").Cap1
                ElseIf vent("59").Cap2 <> 0 Then
                    vent("59").Total = vent("59").Cap2 * gPARAMS02.Alimentos
                Else
                    vent("59").Total = 0
                End If

            End If

        Catch ex As System.Exception

            System.Windows.Forms.MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)

        End Try
    End Function

    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim vent As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRA As CLS_TRABAJADORc = mTRABAJADOR

            ' Reset first, then overwritten by the captured value or by the parameter amount.
            vent("60A").Total = 0.0
            If vent("60A").Capturado Then
                vent("60A").Total = vent("60A").Cap1
            Else

                ' A CategoriaFactor of "S" takes the union amount; every other value takes the
                ' SeguroVidaConfianza amount.
                If vTRA.CategoriaFactor = "S" Then
                    vent("60A").Total = gPARAMS02.SeguroVidaSindicato
                Else
                    vent("60A").Total = gPARAMS02.SeguroVidaConfianza
                End If

            End If
        Catch ex As System.Exception

            System.Windows.Forms.MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)

        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim vTRA As CLS_TRABAJADORc = mTRABAJADOR

            Dim vent As CLS_COLLECTION_CONCEPTOS
            vent = mCONCEPTOS
            If vent("61").Capturado Then
                ' A nonzero Cap1 is a number of days paid at SueldoDiario (3 days at 200 gives
                ' 600). Otherwise Cap2 is taken as a direct amount. Without a capture, the Total
                ' is left unchanged.
                If vent("61").Cap1 <> 0 Then
                    vent("61").Total = vTRA.SueldoDiario * vent("61").Cap1
                ElseIf vent("61").Cap2 <> 0 Then
                    vent("61").Total = vent("61").Cap2
                Else
                    vent("61").Total = 0
                End If
            End If

        Catch ex As System.Exception

            System.Windows.Forms.MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)

        End Try
    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                         , ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim vent As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Only a captured value is applied; otherwise the Total is left as loaded.
            If vent("63").Capturado Then
                vent("63").Total = vent("63").Cap1
            End If

        Catch ex As System.Exception

            System.Windows.Forms.MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)

        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim vent As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Only a captured value is applied; otherwise the Total is left as loaded.
            If vent("65").Capturado Then
                vent("65").Total = vent("65").Cap1
            End If

        Catch ex As System.Exception

            System.Windows.Forms.MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)

        End Try
    End Function

    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim vTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPER As CLS_PERIODO = mPERIODO
            Dim vent As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vMAN As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' The housing insurance is charged only when concept 56 is nonzero, so d_56 must run
            ' first.
            If Not vent("56").Total = 0 Then
                If vent("66").Capturado Then
                    vent("66").Total = vent("66").Cap1
                Else
                    ' The policy amount is spread across the bimester's periods. Example: policy
                    ' 30 and 4 periods charge 7.5 per period. At the bimester's last period, the
                    ' remainder still owed is charged, which also catches up earlier periods that
                    ' charged nothing. Once the accumulated amount reaches the policy, the charge
                    ' is zero.
                    If vMAN("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If vPER.IsBimestreFin Then
                            vent("66").Total = gPARAMS02.PolizaSeguroInfonavit - vMAN("66").AcumuladoBimestral
                        Else
                            vent("66").Total = gPARAMS02.PolizaSeguroInfonavit / vPER.PeriodosBimestre
                        End If
                    Else
                        vent("66").Total = 0
                    End If
                End If
            Else
                vent("66").Total = 0
            End If

        Catch ex As System.Exception

            System.Windows.Forms.MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)

        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vent As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Only a captured value is applied; otherwise the Total is left as loaded.
            If vent("68").Capturado Then
                vent("68").Total = vent("68").Cap1
            End If

        Catch ex As System.Exception

            System.Windows.Forms.MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)

        End Try
    End Function

End Class
