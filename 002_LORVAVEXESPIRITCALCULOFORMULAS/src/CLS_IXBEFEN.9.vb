' Computes one worker's payroll deduction concepts for one period by writing Total, Exento and
' Gravado into concept objects taken from the collection passed in, so results travel through
' those shared objects. Most methods first check Capturado, or for some the Cap1 to Cap3 fields,
' and take a manual value; otherwise they derive the amount from other concepts' Totals, worker
' fields, and global tables and parameters such as gPARAMS02, dbPORCIMSS, gdtFALTAS,
' gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. Several methods read Totals set elsewhere, for
' example 45, 42, PERC and 52, so they depend on those concepts being filled earlier in the run.
' Every method catches its own exceptions and shows a message box, keeping whatever was assigned
' before the failure.
Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO


    ''' <summary>
    ''' When 52 is not captured and SueldoDiario is above SalarioMinimoDf, sums five contributions,
    ''' each a salary base times a rate percentage times a day factor. The rates come from the rate
    ''' table row that applies to the period.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lcANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lVALUE As Double

            Dim ldtPORCIMSS() As System.Data.DataRow
            Dim drPORCIMSS As System.Data.DataRow
            Dim lCRPT As Double, lIVT As Double, lCVT As Double
            Dim lCVST As Integer, lIVST As Integer


            Dim lSDI As Double, lSDI25 As Double

            lSDI = gPARAMS02.UMA_Diario
            lSDI25 = gPARAMS02.UMA_Diario

            Dim lDIAS_MES As Double
            lDIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim lDADEFINITIVA As Double
            Dim lDiasIncapacidad As Double
            Dim ldFAUSENTISMO As Double
            Dim ldAPRTRABAJO As Double


            lDADEFINITIVA = lcANUALES("DAUS").AcumuladoMensual - lcANUALES("DIASP").AcumuladoMensual
            lDADEFINITIVA = lDADEFINITIVA - (lcANUALES("DINCAP").AcumuladoMensual + lcANUALES("DIASM").AcumuladoMensual + lcANUALES("DIAST").AcumuladoMensual)

            If lDiasIncapacidad >= 7 Then lDADEFINITIVA = lDADEFINITIVA - 7 Else lDADEFINITIVA = 0

            ldFAUSENTISMO = lCONCEPTOS("DAUS").Total - lCONCEPTOS("DIASP").Total
            ldFAUSENTISMO = ldFAUSENTISMO - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)

            lVALUE = lDADEFINITIVA + ldFAUSENTISMO

            lVALUE = IIf(lVALUE < 0, 0, lVALUE)

            ' Base day count for all five factors: the sum of the day concepts minus DIASP. For
            ' example DVIG 15 with every other term 0 gives 15.
            ldAPRTRABAJO = lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total + lCONCEPTOS("DIASC").Total + _
                     lCONCEPTOS("SEPD").Total + lCONCEPTOS("DFXV").Total - lCONCEPTOS("DIASP").Total + lCONCEPTOS("DPXP").Total + lCONCEPTOS("DIASX").Total

            ''Para la otra quincena'
            Dim lIdarIntegrado As Double = 0
            If lDIAS_MES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(lTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then lIdarIntegrado = 1


            Dim lCCIMSS As CLS_CONCEPTO = mCONCEPTOS.Item("52")
            ' Day factors. The IMSS, RETIRO and INFONAVIT factors are worked days minus incapacity
            ' days, while GUARDERIA and CESANTIA also subtract absences. For example 15 days, 2
            ' incapacity and 1 absence give 13 and 12. Despite the names, RETIRO multiplies pdt,
            ' INFONAVIT multiplies crpt, GUARDERIA multiplies ivt and CESANTIA multiplies cvt.
            Dim lFACTmIMSS As Double = (ldAPRTRABAJO - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total))
            Dim lFACTmRETIRO As Double = (ldAPRTRABAJO - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total))
            Dim lFACTmINFONAVIT As Double = (ldAPRTRABAJO - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total))
            Dim lFACTMGUARDERIA As Double = (ldAPRTRABAJO - ldFAUSENTISMO - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total))
            Dim lFACTmCESANTIA As Double = (ldAPRTRABAJO - ldFAUSENTISMO - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total))

            ' A captured 52 takes Cap1 as its Total and skips the whole calculation.
            If lCCIMSS.Capturado Then
                lCCIMSS.Total = lCCIMSS.Cap1
            Else

                ' A daily salary at or below the minimum gives a Total of 0, and on this path 52A
                ' is left unchanged.
                If lTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    lCONCEPTOS("52").Total = 0
                Else
                    Dim lPADM As Double 'Prima vacacional
                    Dim lPADMD As Double 'Percepcion devengada en el cobro de las vacaciones
                    Dim lFltasMes As Double
                    lPADM = (lCONCEPTOS("DVAC").Total * lCONCEPTOS("21").Total + lCONCEPTOS("30").Total) / 365
                    lPADMD = ((lCONCEPTOS("10").Total + lCONCEPTOS("19").Total + lCONCEPTOS("18").Total + lCONCEPTOS("17").Total + lCONCEPTOS("45").Total)) / ldAPRTRABAJO
                    Dim lCPT1 As Double
                    Dim lPRIMEROS_25_UMA As Double

                    Dim lCP_CUOTA_PATRONAL As Double
                    Dim lPDT_PRESTAMO_DIRECTO As Double
                    Dim lCRPT_RIESGO_DE_TRABAJO As Double
                    Dim lIVT_INVALIDEZ_VIDA As Double
                    Dim lCVT_INVALIDEZ_VIDA As Double

                    Dim lINTEGRADO As Double = lTRABAJADOR.SueldoIntegrado

                    ' The newest rate row dated on or before the period's start date is used.
                    ' Recalculating an old period therefore takes the rates valid for it.
                    ldtPORCIMSS = dbPORCIMSS.Select("FECHA<=#" & lPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    ' With no rate row on or before the period start, every rate and both caps
                    ' stay 0. Each part then evaluates to 0, including the capped ones, because 0
                    ' times UMA is 0 and that branch still multiplies by a zero rate.
                    If ldtPORCIMSS.Length > 0 Then
                        drPORCIMSS = ldtPORCIMSS(0)
                        lCP_CUOTA_PATRONAL = IIf(IsDBNull(drPORCIMSS("cpt")), 0, drPORCIMSS("cpt"))
                        lPDT_PRESTAMO_DIRECTO = IIf(IsDBNull(drPORCIMSS("pdt")), 0, drPORCIMSS("pdt"))
                        lCRPT_RIESGO_DE_TRABAJO = IIf(IsDBNull(drPORCIMSS("crpt")), 0, drPORCIMSS("crpt"))
                        lIVT_INVALIDEZ_VIDA = IIf(IsDBNull(drPORCIMSS("ivt")), 0, drPORCIMSS("ivt"))
                        lCVT_INVALIDEZ_VIDA = IIf(IsDBNull(drPORCIMSS("cvt")), 0, drPORCIMSS("cvt"))
                        lCVST = IIf(IsDBNull(drPORCIMSS("cvst")), 0, drPORCIMSS("cvst"))
                        lIVST = IIf(IsDBNull(drPORCIMSS("ivst")), 0, drPORCIMSS("ivst"))
                    End If

                    Dim lFaltas As Double
                    Dim lIncapasidades As Double

                    lFaltas = (lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total + lCONCEPTOS("DIASC").Total + lCONCEPTOS("SEPD").Total + lIdarIntegrado) + lCONCEPTOS("DFXV").Total + lCONCEPTOS("DPXP").Total + lCONCEPTOS("DIASX").Total
                    lIncapasidades = (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)

                    ' AQUI INICIA

                    If lPERIODO.Categoria = "QUINCENAL" And lIncapasidades >= 15 Then
                        lFaltas = lFaltas - lIdarIntegrado
                    End If
                    lFltasMes = lCONCEPTOS("DAUS").Total - lIncapasidades


                    lFaltas = IIf(lFaltas <= 0, 0, lFaltas)
                    lIncapasidades = IIf(lIncapasidades <= 0, 0, lIncapasidades)
                    lFltasMes = IIf(lFltasMes <= 0, 0, lFltasMes)

                    If lFaltas < lIncapasidades + lFltasMes Then

                        lIncapasidades = 0
                    End If

                    ' Only the part of the integrated salary above 3 UMA pays the cpt rate. For
                    ' example integrated 500, UMA 100 and cpt 0.4 give (500 - 300) × 0.004 = 0.8
                    ' per day, and 0.8 × 15 days = 12. A salary below 3 UMA gives a negative
                    ' value, which is clamped to 0.
                    lCPT1 = ((lINTEGRADO - (lSDI * 3)) * (lCP_CUOTA_PATRONAL / 100)) * lFACTmIMSS
                    If lCPT1 < 0 Then lCPT1 = 0

                    ' The pdt rate applies to the full integrated salary, with no threshold or
                    ' cap.
                    lPRIMEROS_25_UMA = lINTEGRADO * (lPDT_PRESTAMO_DIRECTO / 100) * lFACTmRETIRO

                    ' The crpt rate applies to the full integrated salary times the factor named
                    ' INFONAVIT.
                    lCRPT = lINTEGRADO * (lCRPT_RIESGO_DE_TRABAJO / 100) * lFACTmINFONAVIT

                    ' The base is the integrated salary capped at lIVST × UMA. For example with
                    ' lIVST 25 and UMA 100 the cap is 2500, so an integrated salary of 3000 uses
                    ' 2500 and one of 2000 uses 2000.
                    If lTRABAJADOR.SueldoIntegrado >= (lIVST * lSDI) Then
                        lIVT = ((lSDI * lIVST) * (lIVT_INVALIDEZ_VIDA / 100)) * lFACTMGUARDERIA
                    Else
                        lIVT = (lTRABAJADOR.SueldoIntegrado * (lIVT_INVALIDEZ_VIDA / 100)) * lFACTMGUARDERIA
                    End If

                    If lTRABAJADOR.SueldoIntegrado >= (lCVST * lSDI) Then
                        lCVT = (lSDI * lCVST * (lCVT_INVALIDEZ_VIDA / 100)) * lFACTmCESANTIA
                    Else
                        lCVT = (lTRABAJADOR.SueldoIntegrado * (lCVT_INVALIDEZ_VIDA / 100)) * lFACTmCESANTIA
                    End If

                    If lCPT1 < 0 Then lCPT1 = 0

                    ' The Total of 52 is the plain sum of the five parts, and 52A is reset to 0
                    ' only on this computed path.
                    lCONCEPTOS("52").Total = lCPT1 + lPRIMEROS_25_UMA + lCRPT + lIVT + lCVT

                    lCONCEPTOS("52A").Total = 0


                End If

            End If


        Catch ex As Exception
            ' Any exception ends the method here, and Totals assigned before it stay as they were.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 53 writes Cap1 into both 53 and 45, overwriting 45. Otherwise 53 copies the Total
    ''' of 45, so it reflects whatever 45 holds at call time.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS.Item("53").Capturado Then
                lCONCEPTOS.Item("53").Total = lCONCEPTOS.Item("53").Cap1
                lCONCEPTOS.Item("45").Total = lCONCEPTOS.Item("53").Cap1
            Else
                lCONCEPTOS.Item("53").Total = lCONCEPTOS.Item("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total comes from Cap1 only when captured, otherwise the existing Total is kept. It is then
    ''' added into PGR1 with +=, so calling this twice in one run adds it twice. The whole amount is
    ''' taxed, since Exento is forced to 0.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        '24/Jun/2021
        'Modificacion Marzo para que memórice la captura y corra en Centro'
        '
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS.Item("53A").Capturado Then lCONCEPTOS.Item("53A").Total = lCONCEPTOS.Item("53A").Cap1
            lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("53A").Total
            lCONCEPTOS.Item("53A").Exento = 0
            lCONCEPTOS.Item("53A").Gravado = lCONCEPTOS.Item("53A").Total - lCONCEPTOS.Item("53A").Exento

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 53A: an optional Cap1, accumulation into PGR1 and a fully taxed amount.
    ''' </summary>
    Public Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        '24/Jun/2021'
        'Modificacion Marzo para que memórice la captura y corra en Centro
        '
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS.Item("53B").Capturado Then lCONCEPTOS.Item("53B").Total = lCONCEPTOS.Item("53B").Cap1
            lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("53B").Total
            lCONCEPTOS.Item("53B").Exento = 0
            lCONCEPTOS.Item("53B").Gravado = lCONCEPTOS.Item("53B").Total - lCONCEPTOS.Item("53B").Exento
        Catch ex As Exception
            MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' With no capture, 25 is charged only when CategoriaFactor starts with S and ClavePuesto is
    ''' not one of the four excluded codes. EVENTUAL workers pay 25 / 30.4166 per day of DVIG, SEPD
    ''' and DFXV, so 15 days give about 12.33. Other workers pay the full 25 only in a month-end
    ''' period, and otherwise the Total stays as it was.
    ''' </summary>
    Public Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        '24/Jun/2021'
        '17/Jun/2021
        'El calculo debe de realizarse con 30.4, YA que esta calculando quincenas y en 
        'algunas quincenas donde hay 16 este ingresa con TOTAL = 30P de auxilio'
        '
        Try
            Dim lDescontar As Integer = 25
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            If lCONCEPTOS.Item("53C").Capturado Then
                lCONCEPTOS.Item("53C").Total = lCONCEPTOS.Item("53C").Cap1

            Else

                ' Loads contract and Infonavit data onto the worker before CategoriaFactor,
                ' ClavePuesto and TipoContratacion are read.
                lTRABAJADOR.GetTrabajadorDatosContrato()
                lTRABAJADOR.GetTrabajadorDatosInfonavit()

                If Mid(lTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                    If lTRABAJADOR.ClavePuesto.Trim() <> "0700" And lTRABAJADOR.ClavePuesto.Trim() <> "0700A" And lTRABAJADOR.ClavePuesto.Trim() <> "0700B" And lTRABAJADOR.ClavePuesto.Trim() <> "0700C" Then
                        If lTRABAJADOR.TipoContratacion.Trim = "EVENTUAL" Then
                            lCONCEPTOS.Item("53C").Total = (lDescontar / 30.4166) * (lCONCEPTOS.Item("DVIG").Total + lCONCEPTOS.Item("SEPD").Total + lCONCEPTOS("DFXV").Total)
                        Else
                            If lPERIODO.IsMesFin Then

                                lCONCEPTOS.Item("53C").Total = lDescontar
                            End If


                        End If
                    End If
                End If
                lCONCEPTOS.Item("53C").Total = lCONCEPTOS.Item("53C").Total

            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 54 with a nonzero Cap1 sets both 54 and 54A. A capture with Cap1 at 0 changes
    ''' nothing. Without a capture, both copy the Total of 42.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS.Item("54").Capturado Then

                If lCONCEPTOS.Item("54").Cap1 <> 0 Then
                    lCONCEPTOS.Item("54").Total = lCONCEPTOS.Item("54").Cap1
                    lCONCEPTOS.Item("54A").Total = lCONCEPTOS.Item("54").Cap1
                End If
            Else

                lCONCEPTOS.Item("54").Total = lCONCEPTOS.Item("42").Total
                lCONCEPTOS.Item("54A").Total = lCONCEPTOS.Item("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, loads the worker's kardex and then passes the Totals of PERC, 51, 51A and
    ''' 52 to CalculaPensionAlimenticia, so 52 must already be computed. The last five arguments are
    ''' fixed at 0.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If lCONCEPTOS.Item("55").Capturado Then
                lCONCEPTOS.Item("55").Total = lCONCEPTOS.Item("55").Cap1
            Else
                lTRABAJADOR.LoadKardexBasico()
                lCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(lTRABAJADOR.ClaveCompania, lTRABAJADOR.Clave, lPERIODO.TipoNomina, lPERIODO.Clave, lCONCEPTOS.Item("PERC").Total, lCONCEPTOS.Item("51").Total, lCONCEPTOS.Item("51A").Total, lCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0)

            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured value is applied; otherwise the Total of 55A is left untouched.
    ''' </summary>
    Public Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS.Item("55A").Capturado Then lCONCEPTOS.Item("55A").Total = lCONCEPTOS.Item("55A").Cap1
        Catch ex As Exception
            MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses a captured amount as the first nonzero of Cap1, Cap2 and Cap3, or 0. Without a
    ''' capture, a Tipo_mov_infonavit of 1 gives 0. TipoCredito 1 to 4 each compute an amount, and
    ''' any other type leaves the Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        '28/Jun/2021
        'Modificacion Marzo para que memórice la captura y corra en Centro'
        '
        '
        'Se debe de tomar el bimestre correspondiente para determinar la cantidad a 
        'Descontar sin importar si es quincenal, semanal o mensual. La forma de pago '
        '
        '
        'Editado: 20 de junio del 2021 '
        'Entre más alto es el integrado del empleado, menor es el descuento que se le
        'le hace para Infonavit o Fonacot.'
        '
        Dim lDescuento As Double
        Dim lDT As Double = 0
        Dim lRangos() As DataRow

        Dim lDT_TOPE As Double

        Try
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim FTSM As Double

            Dim lDIAS_MES As Double
            lDIAS_MES = DateTime.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month)

            Dim lCCInfo As CLS_CONCEPTO = mCONCEPTOS.Item("56")

            Dim ldFaltasInfo As Double
            If lCCInfo.Capturado Then
                If lCCInfo.Cap1 <> 0 Then
                    lCCInfo.Total = lCCInfo.Cap1
                ElseIf lCCInfo.Cap2 <> 0 Then
                    lCCInfo.Total = lCCInfo.Cap2
                ElseIf lCCInfo.Cap3 <> 0 Then
                    lCCInfo.Total = lCCInfo.Cap3
                Else
                    lCCInfo.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    ' 
                    ' EXISTE CREDITO DE INFONAVIT 
                    ' 
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' 
                        ' NO  TIPO DE FONACOT 
                        ' 
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' In proportional mode the day count is DiasCalculoInfonavit plus
                            ' DFXV, minus one day per absence row (types F, O, P, R, S) and per
                            ' incapacity row (types I, M, T) dated from the credit start to the
                            ' period end. For example 15 - 2 - 1 = 12. The result is clamped at 0.
                            ldFaltasInfo = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS("DFXV").Total
                            Dim lsql As String
                            lsql = "(cve146='" & lTrabajador.Clave.Trim() & "') and (fha194>='" & Format(lTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(lPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            Dim ldtFALTAS() As DataRow = gdtFALTAS.Select(lsql)
                            Dim ldFaltasQuincena As Integer = ldtFALTAS.Length
                            lsql = "(CLAVE_TRABAJADOR='" & lTrabajador.Clave.Trim() & "') and (FECHA>='" & Format(lTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(lPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                            ldtFALTAS = gdtINCAPACIDADES.Select(lsql)
                            ldFaltasQuincena += ldtFALTAS.Length
                            ldFaltasInfo -= ldFaltasQuincena
                            If ldFaltasInfo <= 0 Then ldFaltasInfo = 0
                        Else
                            ' In non-proportional mode the day count is the period's day concepts
                            ' minus DAUS. Unlike the proportional branch, no clamp to zero is
                            ' applied here.
                            ldFaltasInfo = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total + mCONCEPTOS("DIASX").Total
                            ldFaltasInfo -= mCONCEPTOS("DAUS").Total
                        End If
                        ' CAMBIO DE TOPES-17/Jun/2021
                        lDT_TOPE = mTRABAJADOR.DiasTopeInfonavit

                        ' Types 1 and 4 charge a percentage lDT of the integrated salary per
                        ' counted day. Credits granted on or before the fixed cutoff date take the
                        ' percentage from the discount table.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            If CDate(lTrabajador.FechaOtorgamiento) <= CDate("30/1/1998") Then
                                Dim lSMG As Double
                                Dim lRESULTADO As Double

                                'Buscamos el salario minimo general del trabajador.
                                lSMG = GetSalarioMinimo_(lTrabajador, lPERIODO)

                                'Obtenemos el resultado de dividir el salario integrado y el total del salario minimo general.
                                lRESULTADO = lTrabajador.SueldoIntegrado / lSMG

                                ' Buscar el intervalo de los factores.
                                lRangos = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & lRESULTADO & " AND Rango_superior >= " & lRESULTADO)

                                ' The table row chosen is the one whose range holds integrated ÷
                                ' minimum wage, with a lower bound below it and an upper bound at
                                ' or above it. For example 600 / 200 = 3. A ValorCredito of 20, 25
                                ' or 30 selects that column, and any other value is used as the
                                ' percentage directly. With no matching row, lDT stays 0 and the
                                ' Total becomes 0.
                                If lRangos.Length > 0 Then
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        lDT = lRangos(0).Item("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        lDT = lRangos(0).Item("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        lDT = lRangos(0).Item("30%")
                                    Else
                                        lDT = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ' Later credits use ValorCredito itself as the percentage.
                                lDT = mTRABAJADOR.ValorCredito
                            End If


                            ' For example lDT 20, an integrated salary of 500 and 15 days give 20
                            ' × 500 × 15 / 100 = 1500.
                            lCCInfo.Total = lDT * (mTRABAJADOR.SueldoIntegrado * ldFaltasInfo) / 100
                            lDescuento = (mTRABAJADOR.SueldoIntegrado * lDT_TOPE) * (lDT / 100)
                        Else
                            If mTRABAJADOR.TipoCredito = 2 Then

                                Dim lImporteFijo As Double
                                ' Type 2 charges ValorCredito as a fixed Total, not prorated by
                                ' the day count.
                                lCCInfo.Total = mTRABAJADOR.ValorCredito
                                lDescuento = mTRABAJADOR.ValorCredito

                                lDescuento = (lDescuento / 30) * lDT_TOPE
                            Else
                                'credito en VSM y días
                                If mTRABAJADOR.TipoCredito = 3 Then
                                    Dim lUMA_DT As Double
                                    ' The daily base is the UMA when Aplica_Uma is "SI" and the
                                    ' minimum wage otherwise.
                                    lUMA_DT = IIf(lTrabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                    ' Type 3 turns the credit into a daily charge of base ×
                                    ' ValorCredito × 2 divided by 60 for CategoriaFactor C, or by
                                    ' the period's Dias_Bim otherwise, then multiplies by the
                                    ' days. For example 100 × 30 × 2 / 60 × 15 = 1500.
                                    If Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "C" Then
                                        ' Determinamos el valor del credito de infonavit empleando semanas de 6 dias
                                        lCCInfo.Total = lUMA_DT * mTRABAJADOR.ValorCredito * 2 / (12 * 5) * ldFaltasInfo
                                    Else
                                        ' Determinamos el valor del credito de infonavit empleando los dias del bimestre
                                        lCCInfo.Total = lUMA_DT * mTRABAJADOR.ValorCredito * 2 / lPERIODO.Dias_Bim * ldFaltasInfo
                                    End If
                                    lDescuento = (lUMA_DT * mTRABAJADOR.ValorCredito)
                                    lDescuento = (lDescuento / 30) * lDT_TOPE
                                End If
                            End If
                        End If
                    End If
                Else
                    ' A Tipo_mov_infonavit of 1 zeroes the concept regardless of credit type.
                    lCCInfo.Total = 0
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. When all three
    ''' are 0 the Total is left unchanged rather than zeroed.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        '24/Jun/2021
        'Modificacion Marzo para que memórice la captura y corra en Centro'
        '---Se calcula normal'
        '
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS.Item("56A").Cap1 <> 0 Then
                lCONCEPTOS.Item("56A").Total = lCONCEPTOS.Item("56A").Cap1
            ElseIf lCONCEPTOS.Item("56A").Cap2 <> 0 Then
                lCONCEPTOS.Item("56A").Total = lCONCEPTOS.Item("56A").Cap2

            ElseIf lCONCEPTOS.Item("56A").Cap3 <> 0 Then
                lCONCEPTOS.Item("56A").Total = lCONCEPTOS.Item("56A").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same selection as 56A, the first nonzero capture field, leaving the Total untouched when all
    ''' are 0.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        '20/Jun/2021
        'Modificacion Marzo para que memórice la captura y corra en Centro'
        '--Se calcula normal
        '
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS.Item("56C").Cap1 <> 0 Then
                lCONCEPTOS.Item("56C").Total = lCONCEPTOS.Item("56C").Cap1
            ElseIf lCONCEPTOS.Item("56C").Cap2 <> 0 Then
                lCONCEPTOS.Item("56C").Total = lCONCEPTOS.Item("56C").Cap2
            ElseIf lCONCEPTOS.Item("56C").Cap3 <> 0 Then
                lCONCEPTOS.Item("56C").Total = lCONCEPTOS.Item("56C").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured value is applied; otherwise the Total of 57A is left as it was.
    ''' </summary>
    Public Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS.Item("57A").Capturado Then lCONCEPTOS.Item("57A").Total = lCONCEPTOS.Item("57A").Cap1

        Catch ex As Exception
            MessageBox.Show("d_57A_FONACOT2 : " & ex.Message)
        End Try
    End Function

End Class
