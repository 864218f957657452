' Computes the totals of several deduction concepts for one worker and period by reading and
' writing entries of a concept collection keyed by code strings such as "52", "53" or "DAUS". Each
' method first honours a captured value (Cap1, and for concept 52 also Cap2 and Cap3). Otherwise
' it derives the total from other concepts' totals, so call order matters: 52 is read by 55, 45
' must be set before 53, 53 before 53D, and 42 before 54. Concept 52 alone is computed from a
' dated rate table, salary caps and day counts. Each method catches its own exceptions, shows the
' message in a dialog and returns normally, so callers never see a failure.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports Osidrac
Imports LORVAVEX.ZALBENO.CALCULO.reglas
Imports LORVAVEX.ZALBENO.CALCULO.COLLECTIONS
Imports LORVAVEX.ZALBENO.CALCULO.CALCULOS
Imports LORVAVEX.ZALBENO.CALCULO.CALCULOS.Formulas

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

#Region "Conceptos 5=P 4=v"

    ''' <summary>
    ''' Computes concept 52 and its part 52A from the worker's integrated salary (SueldoIntegrado),
    ''' the newest rate row in effect at the period start, and day counts taken from the period's
    ''' concept totals. The total is X (the salary above three reference wages) plus z1 and z2
    ''' (rates on the full salary) plus Z3 and Z4 (rates on a salary capped at IVST or CVST
    ''' reference wages). 52A receives only Z3 + Z4. Nothing is returned; results live in the
    ''' collection.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        '********************************************************************************************
        'IMSS 
        Try
            Dim oConceptoIMSS As CLS_CONCEPTO

            Dim _strCliente As String
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS

            Dim KIMSSE As System.Data.DataRow()
            Dim KIMSS As System.Data.DataRow
            Dim ValorUMA As Double, DiasIMSSEXC3SM As Integer
            Dim SBCD, SBC, SD, SBCM, SB As Double

            Dim z1, z2, CPT, pdt, CRPT, IVT, CVT As Double

            Dim CVST, IVST As Integer

            '********************************************************************************************

            Dim TotalExentoIMSS As Double
            Dim TotalGravadoSMG, TotalGravadoUMA As Double
            Dim tDias As Double
            Dim X As Double
            Dim Z3 As Double
            Dim Z4 As Double
            Dim ValorSM As Double
            Dim ValorUMAoSM As Double

            'R188

            Dim iDiasUsados As Integer
            Dim iDiasIncapacidad As Integer
            Dim iDiasInasistencia As Integer
            Dim iDiasSDM As Integer
            Dim iDiasIMSS1, iDiasIMSS2, iDiasIMSS3 As Integer
            Dim iDiasIMSS1_UMA, iDiasIMSS2_UMA, iDiasIMSS3_UMA As Integer

            With mCONCEPTOS
                oPERIODO = mPERIODO
                oTRABAJADOR = mTRABAJADOR
                oANUALES = mANUALES
                ' The daily reference wage is the UMA when concept 52 has AplicaUma = "SI", and
                ' the general minimum wage otherwise. It drives the three-wage threshold of X and
                ' the IVST/CVST caps below.
                ValorUMAoSM = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ValorSM = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Days in the month of the period's start date. Only the value 31 matters, as one
                ' condition for adding the extra day below.
                DiasIMSSEXC3SM = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                iDiasUsados = oANUALES.Item("DAUS").AcumuladoMensual
                Dim iFaltaDIAG As Integer

                ' Year-to-date used days net of the accumulated DINCAP, DIASM and DIAST absences.
                iDiasUsados = iDiasUsados - (oANUALES.Item("DINCAP").AcumuladoMensual + oANUALES.Item("DIASM").AcumuladoMensual + oANUALES.Item("DIAST").AcumuladoMensual)
                ' iFaltaDIAG is declared without a value, so it holds 0 here and the Else branch
                ' sets iDiasUsados to 0. The subtraction of 7 only applies once iFaltaDIAG reaches
                ' 7.
                If iFaltaDIAG >= 7 Then
                    iDiasUsados = iDiasUsados - 7
                Else
                    iDiasUsados = 0
                End If
                'Acumulado 52

                Dim DIAS_GUARDIA As Integer

                ' Days of the current period from DAUS, minus DINCAP, DIASM and DIAST. For
                ' example, DAUS 2 with 1 absence day gives 1.
                Dim iDiasIMSS As Integer = .Item("DAUS").Total
                iDiasIMSS = iDiasIMSS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim iDiasIMSSxd_52 As Integer = iDiasUsados + iDiasIMSS
                iDiasIMSSxd_52 = IIf(iDiasIMSSxd_52 < 0, 0, iDiasIMSSxd_52)

                ' Base day count for the period: DVIG plus DPEND, before the optional extra day is
                ' added.
                iDiasIMSS3_UMA = (.Item("DVIG").Total + .Item("DPEND").Total)

                Dim sextodia As Integer = 0
                ' One extra day (sextodia) is added in a 31-day month when the period category
                ' starts with Q or M and the period closes the month. The worker's CategoriaFactor
                ' must also be "C", PagoConfianza must be on and operacion must be "N". VB's And
                ' evaluates every operand, so all these properties are read even after an earlier
                ' test fails.
                If DiasIMSSEXC3SM = 31 And _
                (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And operacion = "N" Then
                    sextodia = 1
                End If
                oConceptoIMSS = mCONCEPTOS("52")

                iDiasIMSS3_UMA = iDiasIMSS3_UMA + sextodia
                ' Days for X, z1 and z2 are the base minus absences. With DVIG + DPEND of 15, no
                ' extra day and DINCAP 1, each gets 14.
                iDiasIMSS1 = iDiasIMSS3_UMA - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                iDiasIMSS2 = iDiasIMSS3_UMA - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                iDiasIMSS3 = iDiasIMSS3_UMA - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)


                ' The capped branches subtract iDiasIMSS as well as the absences. Because
                ' iDiasIMSS already excludes the absences, the net effect is base minus DAUS: with
                ' base 15, DAUS 2 and 1 absence day, iDiasIMSS is 1 and iDiasIMSS1_UMA is 15 - 1 -
                ' 1 = 13.
                iDiasIMSS1_UMA = iDiasIMSS3_UMA - iDiasIMSS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                iDiasIMSS2_UMA = iDiasIMSS3_UMA - iDiasIMSS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)


                ' Negative day counts are clamped to 0, so a period with more absences than days
                ' contributes nothing rather than a negative amount.
                iDiasIMSS1 = IIf(iDiasIMSS1 < 0, 0, iDiasIMSS1)
                iDiasIMSS2 = IIf(iDiasIMSS2 < 0, 0, iDiasIMSS2)
                iDiasIMSS3 = IIf(iDiasIMSS3 < 0, 0, iDiasIMSS3)

                iDiasIMSS1_UMA = IIf(iDiasIMSS1_UMA < 0, 0, iDiasIMSS1_UMA)

                iDiasIMSS2_UMA = IIf(iDiasIMSS2_UMA < 0, 0, iDiasIMSS2_UMA)


                ' A captured value replaces the calculation: the first nonzero of Cap1, Cap2 and
                ' Cap3 becomes the total, or 0 if all are zero. Only Cap1 is also added to DNOM.
                ' The early exit leaves 52A untouched, so it keeps any earlier value.
                If oConceptoIMSS.Capturado Then
                    If oConceptoIMSS.Cap1 <> 0 Then
                        oConceptoIMSS.Total = oConceptoIMSS.Cap1
                        .Item("DNOM").Total += oConceptoIMSS.Cap1
                    ElseIf oConceptoIMSS.Cap2 <> 0 Then
                        oConceptoIMSS.Total = oConceptoIMSS.Cap2
                    ElseIf oConceptoIMSS.Cap3 <> 0 Then
                        oConceptoIMSS.Total = oConceptoIMSS.Cap3
                    Else
                        oConceptoIMSS.Total = 0
                    End If
                    Exit Function
                End If

dinamico:
                ' Workers whose daily salary is below the minimum wage times 1.0452 get a 52 total
                ' of 0. 52A is not written on this path.
                If oTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    .Item("52").Total = 0
                    Exit Function
                End If
                SBCD = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                SBCM = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / iDiasIMSS3_UMA
                SB = oTRABAJADOR.SueldoIntegrado
                ' Takes the rate row with the latest FECHA not after the period's start. If no row
                ' qualifies, every rate stays 0 and the computed total is 0.
                KIMSSE = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                If KIMSSE.Length > 0 Then
                    KIMSS = KIMSSE(0)
                    ' Each DBNull column becomes 0. IIf evaluates both branches and returns
                    ' Object, so the value is converted on assignment. CVST and IVST are Integers,
                    ' so a fractional value stored there is rounded.
                    CPT = IIf(Not IsDBNull(KIMSS.Item("cpt")), KIMSS.Item("cpt"), 0)
                    pdt = IIf(Not IsDBNull(KIMSS.Item("pdt")), KIMSS.Item("pdt"), 0)
                    CRPT = IIf(Not IsDBNull(KIMSS.Item("crpt")), KIMSS.Item("crpt"), 0)
                    IVT = IIf(Not IsDBNull(KIMSS.Item("ivt")), KIMSS.Item("ivt"), 0)
                    CVT = IIf(Not IsDBNull(KIMSS.Item("cvt")), KIMSS.Item("cvt"), 0)
                    CVST = IIf(Not IsDBNull(KIMSS.Item("cvst")), KIMSS.Item("cvst"), 0)
                    IVST = IIf(Not IsDBNull(KIMSS.Item("ivst")), KIMSS.Item("ivst"), 0)
                End If

                ' X charges only the part of the integrated salary above three reference wages.
                ' With SB 500, wage 100, CPT 1 and 14 days, X = (500 - 300) × 0.01 × 14 = 28. A
                ' salary at or below 300 gives a product of 0 or less, and the next line clamps a
                ' negative product to 0.
                X = ((SB - (ValorUMAoSM * 3)) * (CPT / 100) * iDiasIMSS1)

                If X < 0 Then X = 0

                ' z1 and z2 apply the pdt and CRPT percentages to the whole integrated salary,
                ' each with its own day count.
                z1 = SB * (pdt / 100) * iDiasIMSS2
                z2 = SB * (CRPT / 100) * iDiasIMSS3

                ' The salary base is capped at IVST reference wages. With IVST 25 and wage 100 the
                ' cap is 2500, so a salary of 3000 is charged on 2500 while 2000 is charged on
                ' itself. The day count is iDiasIMSS1_UMA.
                If oTRABAJADOR.SueldoIntegrado >= IVST * ValorUMAoSM Then
                    Z3 = ValorUMAoSM * IVST * (IVT / 100) * iDiasIMSS1_UMA
                Else
                    Z3 = oTRABAJADOR.SueldoIntegrado * (IVT / 100) * iDiasIMSS1_UMA
                End If

                ' Same cap rule with CVST and CVT, counted over iDiasIMSS2_UMA days.
                If oTRABAJADOR.SueldoIntegrado >= CVST * ValorUMAoSM Then
                    Z4 = ValorUMAoSM * CVST * (CVT / 100) * iDiasIMSS2_UMA
                Else
                    Z4 = oTRABAJADOR.SueldoIntegrado * (CVT / 100) * iDiasIMSS2_UMA
                End If

                If X < 0 Then X = 0
                ' 52 receives all five parts. 52A receives only the capped parts, which
                ' d_52A_IMSS_CESENTIA_VEJEZ_ keeps unless 52A was captured.
                .Item("52").Total = X + z1 + z2 + Z3 + Z4

                .Item("52A").Total = Z3 + Z4
            End With

        Catch ex As Exception
            ' Any error, such as a code missing from the collection, is shown with this prefix.
            ' The method then returns with totals as far as they were set.
            MessageBox.Show("d_52_IMSS_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Variant of d_52_Imss without the operacion parameter. The extra day requires a Q category,
    ''' and the worker test uses the first character of the trimmed TipoTrabajador. Day counts add
    ''' the period days instead of subtracting them.
    ''' </summary>
    Public Function d_52_Imss_Especial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '********************************************************************************************
        'IMSS 
        Try
            Dim oConceptoIMSS As CLS_CONCEPTO

            Dim _strCliente As String
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS

            Dim KIMSSE As System.Data.DataRow()
            Dim KIMSS As System.Data.DataRow
            Dim ValorUMA As Double, DiasIMSSEXC3SM As Integer
            Dim SBCD, SBC, SD, SBCM, SB As Double

            Dim z1, z2, CPT, pdt, CRPT, IVT, CVT As Double

            Dim CVST, IVST As Integer

            '********************************************************************************************

            Dim TotalExentoIMSS As Double
            Dim TotalGravadoSMG, TotalGravadoUMA As Double
            Dim tDias As Double
            Dim X As Double
            Dim Z3 As Double
            Dim Z4 As Double
            Dim ValorSM As Double
            Dim ValorUMAoSM As Double

            'R188

            Dim iDiasUsados As Integer
            Dim iDiasIncapacidad As Integer
            Dim iDiasInasistencia As Integer
            Dim iDiasSDM As Integer
            Dim iDiasIMSS1, iDiasIMSS2, iDiasIMSS3 As Integer
            Dim iDiasIMSS1_UMA, iDiasIMSS2_UMA, iDiasIMSS3_UMA As Integer

            With mCONCEPTOS
                oPERIODO = mPERIODO
                oTRABAJADOR = mTRABAJADOR
                oANUALES = mANUALES
                ValorUMAoSM = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ValorSM = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                DiasIMSSEXC3SM = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                iDiasUsados = oANUALES.Item("DAUS").AcumuladoMensual
                Dim iFaltaDIAG As Integer

                iDiasUsados = iDiasUsados - (oANUALES.Item("DINCAP").AcumuladoMensual + oANUALES.Item("DIASM").AcumuladoMensual + oANUALES.Item("DIAST").AcumuladoMensual)
                If iFaltaDIAG >= 7 Then
                    iDiasUsados = iDiasUsados - 7
                Else
                    iDiasUsados = 0
                End If
                'Acumulado 52

                Dim DIAS_GUARDIA As Integer

                Dim iDiasIMSS As Integer = .Item("DAUS").Total
                iDiasIMSS = iDiasIMSS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim iDiasIMSSxd_52 As Integer = iDiasUsados + iDiasIMSS
                iDiasIMSSxd_52 = IIf(iDiasIMSSxd_52 < 0, 0, iDiasIMSSxd_52)

                iDiasIMSS3_UMA = (.Item("DVIG").Total + .Item("DPEND").Total)

                Dim sextodia As Integer = 0
                ' Unlike d_52_Imss, an M category does not qualify here, and operacion is not
                ' checked.
                If DiasIMSSEXC3SM = 31 And _
                (Mid(mPERIODO.Categoria, 1, 1) = "Q") And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    sextodia = 1
                End If
                oConceptoIMSS = mCONCEPTOS("52")
                ' Here the period days are added to the base. With base 15, DAUS 2 and 1 absence
                ' day, iDiasIMSS is 1 and iDiasIMSS1 is 15 + 1 - 1 = 15.
                iDiasIMSS1 = iDiasIMSS3_UMA + iDiasIMSS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + sextodia
                iDiasIMSS2 = iDiasIMSS3_UMA + iDiasIMSS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + sextodia
                iDiasIMSS3 = iDiasIMSS3_UMA + iDiasIMSS - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + sextodia

                ' The capped day counts are base minus absences plus the extra day, which gives 14
                ' in the example above.
                iDiasIMSS1_UMA = iDiasIMSS3_UMA - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + sextodia
                iDiasIMSS2_UMA = iDiasIMSS3_UMA - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + sextodia

                iDiasIMSS1 = IIf(iDiasIMSS1 < 0, 0, iDiasIMSS1)

                iDiasIMSS2 = IIf(iDiasIMSS2 < 0, 0, iDiasIMSS2)

                iDiasIMSS3 = IIf(iDiasIMSS3 < 0, 0, iDiasIMSS3)

                iDiasIMSS1_UMA = IIf(iDiasIMSS1_UMA < 0, 0, iDiasIMSS1_UMA)

                iDiasIMSS2_UMA = IIf(iDiasIMSS2_UMA < 0, 0, iDiasIMSS2_UMA)

                ' Same captured-value precedence as in d_52_Imss; only Cap1 is also added to DNOM.
                If oConceptoIMSS.Capturado Then
                    If oConceptoIMSS.Cap1 <> 0 Then
                        oConceptoIMSS.Total = oConceptoIMSS.Cap1
                        .Item("DNOM").Total += oConceptoIMSS.Cap1
                    ElseIf oConceptoIMSS.Cap2 <> 0 Then
                        oConceptoIMSS.Total = oConceptoIMSS.Cap2
                    ElseIf oConceptoIMSS.Cap3 <> 0 Then
                        oConceptoIMSS.Total = oConceptoIMSS.Cap3
                    Else
                        oConceptoIMSS.Total = 0
                    End If
                    Exit Function
                End If

dinamico:
            End With
        Catch ex As Exception
            ' The message reuses the prefix "d_52_IMSS_", so the dialog does not tell which of the
            ' two methods failed.
            MessageBox.Show("d_52_IMSS_ : " + ex.Message)
        End Try

    End Function
    '----CUOTA PATRONALES IMSS CESENTIA VEJEZ
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 52A takes Cap1. Otherwise the total keeps whatever earlier code stored, such
        ' as Z3 + Z4 from d_52_Imss. Exento and Gravado are zeroed either way, so this concept
        ' never carries an exempt or taxed split.
        Try

            With mCONCEPTOS

                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " + ex.Message)
        End Try

    End Function

    '----DEVOLUCION DE IMSS
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 52D is only set when captured and is otherwise left as it was. Its exempt and
        ' taxed parts are always reset to 0.
        Try

            With mCONCEPTOS

                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " + ex.Message)
        End Try

    End Function
    '---VALES DE DESPENSA

    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '********************************************************************************************
        'VALES DESPENSA, REGLA 3, PARAMETRO A
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                ' A captured amount is copied to both 53 and 45, so later readers of 45 see the
                ' captured figure. When not captured, 53 mirrors 45, which must already be set by
                ' the time this runs.
                If .Item("53").Capturado Then
                    'concepto 53 tiene prioridad de lo contrario se aplica la regla3 
                    'Parametros
                    'Parametro tipo de calculo A, sobre el neto del periodo
                    'Parametro tipo de calculo B, sobre el neto del año

                    '1		Según Reglamento	P3-1
                    '2		Días de Vacaciones	P3-2
                    '3		Salario Mínimo General anual	P3-3
                    '10		5 Salarios mínimos anuales	
                    '20		15 Días de Salario Mínimo General	P3-10
                    '30		40% Salario Mínimo	

                    'PARAMETRO A
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1


                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function
    '----CUOTA SINDICAL EXTRAORDINARIA
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                ' Same captured-or-unchanged rule for 53A, with Exento and Gravado always reset to
                ' 0.
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " + ex.Message)
        End Try

    End Function
    '---CUOTA SINDICAL DEFUNCION
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                ' 53B changes only when captured; without a capture its total stays as it was on
                ' entry.
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " + ex.Message)
        End Try

    End Function


    '---SEGURO DEFUNCION
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                ' 53C follows the same captured-or-unchanged rule as 53B.
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " + ex.Message)
        End Try

    End Function


    '----VALES DE DESPENSA EMBARGO
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                ' A captured 53D takes Cap1. Otherwise it is derived from concept 53, so
                ' d_53_VALES_DESPENSA_ must run first.
                If .Item("53D").Capturado Then
                    'concepto 53 tiene prioridad de lo contrario se aplica la regla3 
                    'Parametros
                    'Parametro tipo de calculo A, sobre el neto del periodo
                    'Parametro tipo de calculo B, sobre el neto del año

                    '1		Según Reglamento	P3-1
                    '2		Días de Vacaciones	P3-2
                    '3		Salario Mínimo General anual	P3-3
                    '10		5 Salarios mínimos anuales	
                    '20		15 Días de Salario Mínimo General	P3-10
                    '30		40% Salario Mínimo	

                    'PARAMETRO A
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    ' Default is 0.001 of concept 53. For example, a 53 total of 1000 gives 1.
                    .Item("53D").Total = (.Item("53").Total * 0.001)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    '----FONDO AHORRO
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                ' A capture with Cap1 of 0 leaves both 54 and 54A unchanged instead of zeroing
                ' them.
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Without a capture, 54 and 54A both copy 42. A TipoNomina of 6 then forces
                    ' both to 0, overriding the copy.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If oPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function
    '---ANTICIPO FONDO DE AHORRO
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                ' 54D changes only when captured and otherwise keeps its incoming total.
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " + ex.Message)
        End Try

    End Function

    '-----------PENSION ALIMENTICIA
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                ' A captured pension replaces the calculation. Otherwise the amount comes from
                ' CLS_CONCEPTO.CalculaPensionAlimenticia.
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Dim totalotros As Double
                    ' Concepts 51, 51B and 51C are summed into one argument, while 51A and 52 are
                    ' passed separately. All of them, plus PERC and NOGR, must already hold this
                    ' period's totals.
                    totalotros = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    ' LoadKardexBasico is called on the worker on every uncaptured run, before the
                    ' pension is calculated. The six arguments after 52 are always passed as 0.
                    oTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(oTRABAJADOR.ClaveCompania, oTRABAJADOR.Clave, oPERIODO.TipoNomina, oPERIODO.Clave, _
                                                                               .Item("PERC").Total, totalotros, .Item("51A").Total, .Item("52").Total, _
                                                                               0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If

            End With

        Catch ex As Exception
            ' As in the other methods, a failure only shows this dialog and leaves 55 at whatever
            ' value it had.
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try

    End Function

#End Region

End Class
End Namespace
