' Computes payroll deductions for one worker and period: the social security contribution and its
' retirement share, union and death-insurance fees, grocery vouchers, the savings fund, child
' support and the housing credit. Each method reads and writes totals in the shared concept
' collection, keyed by concept code. Several methods read totals that other methods write:
' d_52A_IMSS_CESENTIA_VEJEZ_ keeps the "52A" value left by d_52_Imss, d_53D_VALES_DESPENSA_ scales
' the "53" total set by d_53_VALES_DESPENSA_, and d_55_PENSION_ALIMENTICIA_ passes the "52" total
' along. Each method catches its own exceptions and shows the message in a dialog box, so the
' payroll run goes on with whatever totals were already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CALDENOR_034
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds the "52" total from five parts: the excess over three reference wages, a fixed share,
    ''' retirement, a capped part and a second capped part. The last two parts are also stored in
    ''' "52A". A captured value, or a daily salary at or below the minimum wage, ends the method
    ''' early, and "52A" is then left as it was.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)

        Try

            With mCONCEPTOS
                ' The daily reference wage is the UMA value when concept "52" is flagged "SI", and
                ' the Mexico City minimum wage otherwise. It is used for the three-wage threshold
                ' and for the caps below.
                Dim vVALOR_UMA As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim vDIAS_CESANTIA_EXENTO As Integer
                Dim vDIAS_CESANTIA_GRAVAB As Integer
                Dim vDIAS_RETIRO_EXENTO As Integer
                Dim vDIAS_RETIRO_GRAVAB As Integer
                Dim vDIAS_CESANTIA As Integer
                Dim vDIAS_INFONAVIT As Integer
                Dim Eximision As Double
                Dim Grabable As Double
                Dim vRETIRO As Double
                Dim vINVALIDEZ As Double
                Dim vCESANTIA As Double
                'calculo de dias restantes
                Dim mDIAS_DEL_MES As Integer

                ' Days in the calendar month of the period start, such as 31 for a period starting
                ' in January. Only a 31-day month can earn the extra day further down.
                mDIAS_DEL_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                Dim dias_Faltas As Integer
                Dim Dias_Acumulados As Integer

                ' Takes the monthly running totals of absence days, then subtracts the incapacity,
                ' maternity and work-risk day totals.
                dias_Faltas = mANUALES.Item("DAUS").AcumuladoMensual

                dias_Faltas = dias_Faltas - (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)

                'los 7 dias de vacaciones siempre pagar el iMSS

                Dim Dias_Feal As Integer = 0
                ' Dias_Feal is set to 0 just above, so this test fails, the Else branch runs and
                ' dias_Faltas ends up 0. Dias_Faltas_Dias_Sb alone then decides the day counts
                ' below.
                If Dias_Feal >= 7 Then
                    dias_Faltas = dias_Faltas - 7
                Else
                    dias_Faltas = 0
                End If


                Dim Dias_Faltas_Dias_Sb As Integer


                'los dias de incapacidades de consti o material y paternales no se les paga Imss
                'por lo que no se cobra Imss
                Dias_Faltas_Dias_Sb = .Item("DAUS").Total
                ' Absence days in this period that are not incapacity days. For example, DAUS 3
                ' and DINCAP 2 give 1.
                Dias_Faltas_Dias_Sb = Dias_Faltas_Dias_Sb - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dias_Acumulados = dias_Faltas + Dias_Faltas_Dias_Sb
                Dias_Acumulados = IIf(Dias_Acumulados < 0, 0, Dias_Acumulados)

                ' The base contribution days are the valid days plus the pending days of this
                ' period.
                vDIAS_INFONAVIT = .Item("DVIG").Total + .Item("DPEND").Total

                'agregar el concepto de prima dominical
                Dim vDIAS_PRIMA_DOMINICAL As Integer
                vDIAS_PRIMA_DOMINICAL = 0
                ' Adds one paid day only when all of these hold: the month has 31 days, the period
                ' category starts with "Q" or "M", the period closes the month, the worker factor
                ' is "C", payment to confidence staff is enabled, and the operation is "N".
                If mDIAS_DEL_MES = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And operacion = "N" Then
                    vDIAS_PRIMA_DOMINICAL = 1
                End If

                With mCONCEPTOS.Item("52")

                    vDIAS_INFONAVIT = vDIAS_INFONAVIT + vDIAS_PRIMA_DOMINICAL
                    ' The first three day counts drop only incapacity days, while the last two
                    ' also drop non-incapacity absences. For example, 15 valid days plus 1 extra
                    ' day, with DINCAP 2 and one absence, give 14 days for the first three counts
                    ' and 13 for the last two.
                    vDIAS_CESANTIA_EXENTO = (vDIAS_INFONAVIT - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))
                    vDIAS_CESANTIA_GRAVAB = (vDIAS_INFONAVIT - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))
                    vDIAS_RETIRO_EXENTO = (vDIAS_INFONAVIT - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))
                    vDIAS_RETIRO_GRAVAB = (vDIAS_INFONAVIT - Dias_Faltas_Dias_Sb - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))
                    vDIAS_CESANTIA = (vDIAS_INFONAVIT - Dias_Faltas_Dias_Sb - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))


                    ' Clamps each day count at zero, so that large incapacity totals cannot
                    ' produce a negative charge.
                    vDIAS_CESANTIA_EXENTO = IIf(vDIAS_CESANTIA_EXENTO < 0, 0, vDIAS_CESANTIA_EXENTO)
                    vDIAS_CESANTIA_GRAVAB = IIf(vDIAS_CESANTIA_GRAVAB < 0, 0, vDIAS_CESANTIA_GRAVAB)
                    vDIAS_RETIRO_EXENTO = IIf(vDIAS_RETIRO_EXENTO < 0, 0, vDIAS_RETIRO_EXENTO)
                    vDIAS_RETIRO_GRAVAB = IIf(vDIAS_RETIRO_GRAVAB < 0, 0, vDIAS_RETIRO_GRAVAB)
                    vDIAS_CESANTIA = IIf(vDIAS_CESANTIA < 0, 0, vDIAS_CESANTIA)
                    '**********************************************************************************

                    'validar si el concepto tiene capturas
                    'para sobreescribir el total con la captura
                    If .Capturado Then
                        ' Capture slots are checked in order and the first nonzero one wins. Only
                        ' Cap1 is also added to the "DNOM" days total, so a concept recalculated
                        ' with Cap1 adds to DNOM again each time.
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                            mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                        ' Leaves early before the rate lookup, so "52A" keeps its earlier value.
                        Exit Function
                    End If
                    ' A worker earning at most the minimum wage gets a zero deduction.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS.Item("52").Total = 0
                        Exit Function
                    End If

                    'variables de calculo
                    Dim FACTOR_DIE_M As Double
                    Dim FACTOR_FIJO As Double
                    Dim SALARIO_COTIZADO As Double

                    FACTOR_DIE_M = ((mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365)
                    FACTOR_FIJO = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / vDIAS_INFONAVIT
                    SALARIO_COTIZADO = mTRABAJADOR.SueldoIntegrado

                    'toma de porcentajes
                    Dim CPT As Double
                    Dim FIJA As Double
                    Dim RPT As Double
                    Dim CETRB As Double
                    Dim RCVT As Double
                    Dim VT As Integer
                    Dim EXTR As Integer
                    Dim drCUOTAS2() As DataRow
                    Dim drCUOTA2 As DataRow
                    ' Rows with a date up to now, sorted newest first, so row 0 holds the rates in
                    ' force. If no row matches, every rate stays 0 and every part below comes out
                    ' 0.
                    drCUOTAS2 = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If drCUOTAS2.Length > 0 Then
                        drCUOTA2 = drCUOTAS2(0)
                        ' Null cells become 0. The last two values are whole multiples of the
                        ' reference wage and are used as salary caps.
                        CPT = IIf(Not IsDBNull(drCUOTA2("cpt")), drCUOTA2("cpt"), 0)
                        FIJA = IIf(Not IsDBNull(drCUOTA2("pdt")), drCUOTA2("pdt"), 0)
                        RPT = IIf(Not IsDBNull(drCUOTA2("crpt")), drCUOTA2("crpt"), 0)
                        CETRB = IIf(Not IsDBNull(drCUOTA2("ivt")), drCUOTA2("ivt"), 0)
                        RCVT = IIf(Not IsDBNull(drCUOTA2("cvt")), drCUOTA2("cvt"), 0)
                        VT = IIf(Not IsDBNull(drCUOTA2("cvst")), drCUOTA2("cvst"), 0)
                        EXTR = IIf(Not IsDBNull(drCUOTA2("ivst")), drCUOTA2("ivst"), 0)

                    End If
                    ' Only the part of the integrated salary above three reference wages is
                    ' charged. For example, a salary of 500, a wage of 100, a rate of 0.4 and 14
                    ' days give (500 - 300) × 0.004 × 14 = 11.2. A salary below the threshold
                    ' gives a negative value, which is then clamped to 0.
                    Eximision = (((SALARIO_COTIZADO - (vVALOR_UMA * 3)) * (CPT / 100)) * vDIAS_CESANTIA_EXENTO)


                    If Eximision < 0 Then
                        Eximision = 0
                    End If


                    ' These two parts are charged on the full integrated salary, each with its own
                    ' rate and day count.
                    Grabable = (SALARIO_COTIZADO * (FIJA / 100)) * vDIAS_CESANTIA_GRAVAB
                    vRETIRO = (SALARIO_COTIZADO * (RPT / 100)) * vDIAS_RETIRO_EXENTO


                    ' Caps the salary base at EXTR times the reference wage. For example, with
                    ' EXTR 25 and a wage of 100 the cap is 2500, so a salary of 3000 is charged on
                    ' 2500 and a salary of 2000 on 2000.
                    If mTRABAJADOR.SueldoIntegrado >= (EXTR * vVALOR_UMA) Then
                        vINVALIDEZ = ((vVALOR_UMA * EXTR) * (CETRB / 100)) * vDIAS_RETIRO_GRAVAB
                    Else
                        vINVALIDEZ = (mTRABAJADOR.SueldoIntegrado * (CETRB / 100)) * vDIAS_RETIRO_GRAVAB
                    End If


                    ' The same capping, using VT as the multiple and RCVT as the rate, over the
                    ' days that also drop absences.
                    If mTRABAJADOR.SueldoIntegrado >= (VT * vVALOR_UMA) Then
                        vCESANTIA = ((vVALOR_UMA * VT) * (RCVT / 100)) * vDIAS_CESANTIA
                    Else
                        vCESANTIA = (mTRABAJADOR.SueldoIntegrado * (RCVT / 100)) * vDIAS_CESANTIA
                    End If

                    If Eximision < 0 Then
                        Eximision = 0
                    End If

                    ' "52" gets the sum of all five parts, and "52A" gets only the two capped
                    ' parts, which d_52A_IMSS_CESENTIA_VEJEZ_ later keeps unless a value was
                    ' captured.
                    mCONCEPTOS.Item("52").Total = Eximision + Grabable + vRETIRO + vINVALIDEZ + vCESANTIA
                    mCONCEPTOS.Item("52A").Total = vINVALIDEZ + vCESANTIA

                End With


            End With
        Catch ex As Exception
            ' The error is shown and not raised again, so any totals written before the failure
            ' stay in the collection.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces the "52A" total. Otherwise the value written by d_52_Imss stays.
    ''' Exempt and taxable amounts are cleared in every case.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the refund total only from a captured Cap1 and always clears its exempt and taxable
    ''' amounts.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Grocery vouchers follow concept "45". A captured Cap1 is written to both "53" and "45", so
    ''' later readers of "45" see the captured amount too. Without a capture, "53" copies the
    ''' current "45" total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                'validar si el concepto tiene capturas
                'para sobreescribir el total con la captura
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the extraordinary union fee only from a captured Cap1 and always clears its exempt and
    ''' taxable amounts.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the total only from a captured Cap1. Otherwise the total is left untouched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the total only from a captured Cap1. Otherwise the total is left untouched.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture the total is one thousandth of the voucher total "53", for example 1 for
    ''' vouchers of 1000. d_53_VALES_DESPENSA_ has to run first for this to use the current figure.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                'validar si el concepto tiene capturas
                'para sobreescribir el total con la captura
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' "54" and its pair "54A" always receive the same amount. A capture whose Cap1 is 0 changes
    ''' neither of them.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                'validar si el concepto tiene capturas
                'para sobreescribir el total con la captura
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Without a capture both totals mirror concept "42". Payroll type 6 then
                    ' forces both to zero.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the total only from a captured Cap1. Otherwise the total is left untouched.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                'validar si el concepto tiene capturas
                'para sobreescribir el total con la captura
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, the amount comes from the shared support calculation. It receives the
    ''' company and worker keys, the payroll type and period, total perceptions, the sum of "51",
    ''' "51B" and "51C", the "51A" total, the social security deduction "52" and the "NOGR" total.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mtrabajador_ As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                'validar si el concepto tiene capturas
                'para sobreescribir el total con la captura
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    'calcular concepto
                    Dim vTOTAL_P_GRAV As Double
                    vTOTAL_P_GRAV = .Item("51").Total + .Item("51B").Total + .Item("51C").Total


                    ' Loads the worker's basic record before the calculation that uses the
                    ' worker's keys.
                    mtrabajador_.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mtrabajador_.ClaveCompania, mtrabajador_.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, vTOTAL_P_GRAV, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the housing credit deduction for the period in one of three ways: a percentage of
    ''' salary (credit types 1 and 4), a fixed monthly amount (type 2) or a multiple of a daily wage
    ''' (type 3). The number of days is either the worker's proportional day count less absences, or
    ''' the days paid in this period.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mFactor As Double = 0
        Dim vPORCENTAJE_DESCUENTO As Double = 0
        Try

            Dim vDIAS_MES As Double
            ' Month length is a flat 30 for factor "C" workers and the real calendar length
            ' otherwise. It is used to prorate the fixed monthly amounts.
            vDIAS_MES = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month))
            Dim mDIAS As Double
            Dim mSUELDO_MINIMO As Double
            Dim vDIAS_MES_AYUDA As Integer = 0
            ' Same extra-day rule as in d_52_Imss but without the operation check, so it also
            ' applies to operations other than "N".
            If Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                vDIAS_MES_AYUDA = 1
            End If
            With mCONCEPTOS.Item("56")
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
                Else
                    ' Movement type 1 zeroes the deduction. Credit types outside 1 to 4 leave the
                    ' total as it was.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                            Dim mValorDia As Double
                            Dim qDiasIncapacidades As Integer
                            Dim qDiasFaltas As Integer
                            Dim mValor_() As DataRow
                            Dim mFaltas As String
                            If mTRABAJADOR.InfonavitProporcional Then
                                mDIAS = mTRABAJADOR.DiasCalculoInfonavit

                                'descontar las faltas y las incapacidades para calcular el numero de dias
                                mFaltas = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                ' Each matching absence row (types F, O, P, R, S) and incapacity
                                ' row (I, M, T) from the credit start to the period end counts as
                                ' one day off the worker's proportional day count. The result is
                                ' floored at zero.
                                mValor_ = gdtFALTAS.Select(mFaltas)
                                qDiasFaltas = mValor_.Length
                                mFaltas = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                mValor_ = gdtINCAPACIDADES.Select(mFaltas)
                                qDiasIncapacidades = qDiasFaltas + mValor_.Length
                                mDIAS = mDIAS - qDiasIncapacidades
                                If mDIAS <= 0 Then mDIAS = 0
                            Else
                                ' Without proportional handling, days are the paid, vacation,
                                ' DIASC, pending and SEPD days of the period, plus the extra day
                                ' when it applies.
                                mDIAS = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                mDIAS = mDIAS + vDIAS_MES_AYUDA
                            End If
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                ' For credits granted on or before that date, the percentage comes
                                ' from a table. The integrated salary is divided by the reference
                                ' wage, and the row whose lower bound is below that ratio and
                                ' whose upper bound is at or above it is picked. For example, a
                                ' salary of 400 with a wage of 100 gives ratio 4.
                                If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                    Dim mVSM As Double, qSBCNB As Double
                                    mVSM = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    qSBCNB = mTRABAJADOR.SueldoIntegrado / mVSM
                                    Dim rTBLINF() As DataRow
                                    rTBLINF = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & qSBCNB & " AND Rango_superior >= " & qSBCNB)
                                    If rTBLINF.Length > 0 Then
                                        ' A credit value of 20, 25 or 30 picks the matching
                                        ' column. Any other value is used as the percentage
                                        ' directly. If no table row matches, the percentage stays
                                        ' 0 and so does the total.
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            vPORCENTAJE_DESCUENTO = rTBLINF(0)("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            vPORCENTAJE_DESCUENTO = rTBLINF(0)("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            vPORCENTAJE_DESCUENTO = rTBLINF(0)("30%")
                                        Else
                                            vPORCENTAJE_DESCUENTO = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    vPORCENTAJE_DESCUENTO = mTRABAJADOR.ValorCredito
                                End If
                                ' Percentage of the integrated salary over the days. For example,
                                ' 20% × 400 × 15 days = 1200.
                                .Total = vPORCENTAJE_DESCUENTO * (mTRABAJADOR.SueldoIntegrado * mDIAS) / 100
                                mValorDia = mTRABAJADOR.SueldoIntegrado * vDIAS_MES * (vPORCENTAJE_DESCUENTO / 100)

                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' A fixed monthly amount prorated by days. For example, 3000 / 30
                                ' × 15 = 1500.
                                .Total = mTRABAJADOR.ValorCredito / vDIAS_MES * mDIAS
                                mValorDia = mTRABAJADOR.ValorCredito
                                mValorDia = mValorDia / 30 * vDIAS_MES
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                If gPARAMS02.FactorSubcidio > 0 Then
                                    mFactor = gPARAMS02.FactorSubcidio
                                    ' The bimonthly amount is the factor times the credit value
                                    ' times 2, spread over the period's bimonthly days. For
                                    ' example, factor 100 and value 15 give 3000, which over 60
                                    ' days is 50 a day, or 750 for 15 days.
                                    .Total = mFactor * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * mDIAS
                                    mValorDia = mFactor * mTRABAJADOR.ValorCredito
                                    mValorDia = mValorDia / 30 * vDIAS_MES
                                Else


                                    ' With no positive subsidy factor, the reference wage takes
                                    ' its place, using UMA or the minimum wage as in d_52_Imss.
                                    mSUELDO_MINIMO = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    .Total = mSUELDO_MINIMO * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * mDIAS
                                    mValorDia = mSUELDO_MINIMO * mTRABAJADOR.ValorCredito
                                    mValorDia = mValorDia / 30 * vDIAS_MES
                                End If


                            End If
                        End If
                    Else

                        .Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the total only from a captured Cap1. Otherwise the total is left untouched.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' There is no capture-flag check here: the first nonzero slot of Cap1, Cap2 and Cap3 becomes
    ''' the total, and when all three are zero the existing total is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                'validar si el concepto tiene capturas
                'para sobreescribir el total con la captura
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function


End Class
