' Computes one worker's payroll deductions for one period by reading and writing the Total of
' entries in a concept collection keyed by code strings. Most methods keep the same shape: when a
' concept is marked Capturado, its first nonzero captured value (Cap1, then Cap2, then Cap3)
' becomes the Total; otherwise a formula builds it from other concepts' totals, worker fields, the
' global parameters in gPARAMS02 and global data tables. Several methods read totals that others
' write: 52 reads 45, which 53 can overwrite; 55 reads 52; and 56B reads 56. Each result therefore
' depends on which methods have already run. Every method catches its own exceptions and shows
' them in a message box with the method name, so any totals written before the failure stay in the
' collection.
Imports System.Math
Partial Public Class CLS_MELVIZO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Calcula la Aportación de los trabajadores al IMSS
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajdor a afectar</param>
    ''' <param name="mPERIODO">Periodo de Nómina</param>
    ''' <param name="mCONCEPTOS">Colección de Conceptos de Nómina con total de percepciones y deducciones </param>
    Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vUMA_Diario As Double = gPARAMS02.UMA_Diario
            Dim vUMA_Vigente As Double = gPARAMS02.UMA_Diario

            ' Days used by the movement branches. When concept 50 is captured, vacation days
            ' (DVAC) and DPXP days are taken out of the worker's days; otherwise the DVIG total is
            ' used. For example, DiasTrabajados 15, DVAC 3 and DPXP 0 give 12.
            Dim vDiasTrabajados As Double
            If vCONCEPTOS("50").Capturado Then
                vDiasTrabajados = vTRABAJADOR.DiasTrabajados - (vCONCEPTOS("DVAC").Total + vCONCEPTOS("DPXP").Total)
            Else
                vDiasTrabajados = vCONCEPTOS("DVIG").Total
            End If

            ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, or 0 when all three
            ' are zero. For example, Cap1 0 and Cap2 250 give 250. The minimum-salary check at the
            ' end can still zero it.
            If vCONCEPTOS("52").Capturado Then
                If vCONCEPTOS("52").Cap1 <> 0 Then
                    vCONCEPTOS("52").Total = vCONCEPTOS("52").Cap1
                ElseIf vCONCEPTOS("52").Cap2 <> 0 Then
                    vCONCEPTOS("52").Total = vCONCEPTOS("52").Cap2
                ElseIf vCONCEPTOS("52").Cap3 <> 0 Then
                    vCONCEPTOS("52").Total = vCONCEPTOS("52").Cap3
                Else
                    vCONCEPTOS("52").Total = 0
                End If
            Else
                'Cálculo por diferencias vacaciones
                If vTRABAJADOR.MovimientoEnPeriodoActual(vTRABAJADOR, vPERIODO.FechaInicial, vPERIODO.FechaFinal) Then
                    ' A movement inside the period splits the charge in two. The days before the
                    ' movement use the previous integrated salary (SubTotal1). The DiasMovimiento
                    ' days after it use the current SueldoIntegrado (SubTotal2).
                    Dim nDiasNOmina, pDias As Integer, rDias As Double
                    Dim DiasCoti As Double
                    Dim nVACPagadasParcial, nPreVacPagadasParcial As Double

                    ' The days before the movement are the worked days minus DiasMovimiento. For
                    ' example, 15 worked and 5 movement days give 10 days at the previous salary.
                    rDias = vDiasTrabajados - vTRABAJADOR.DiasMovimiento

                    DiasCoti = vTRABAJADOR.DiasMovimiento

                    nVACPagadasParcial = ((vCONCEPTOS("DVAC").Total * vCONCEPTOS("21").Total + vCONCEPTOS("30").Total) / 365)
                    nPreVacPagadasParcial = ((vCONCEPTOS("10").Total + vCONCEPTOS("19").Total + vCONCEPTOS("18").Total + vCONCEPTOS("17").Total + vCONCEPTOS("45").Total) / vTRABAJADOR.DiasTrabajados)

                    'Anterior
                    Dim vSueldoIntegrado As Double = vTRABAJADOR.SalarioIntegradoAnterior

                    Dim dPorcIMSS() As System.Data.DataRow
                    Dim dRowPorcIMSS As System.Data.DataRow
                    Dim nCPT As Double
                    Dim PDT As Double
                    Dim CRPT As Double
                    Dim IVT As Double
                    Dim vCVT As Double
                    Dim vTERM_PDT As Double
                    Dim vTERM_CRPT As Double
                    Dim vTERM_IVT As Double
                    Dim vPA_CVT As Integer
                    Dim vPA_IVT As Integer
                    ' Rates come from the newest row dated no later than the period's start
                    ' date. With no such row every rate stays 0 and the
                    ' computed contribution is 0. PDT holds the cpt column and vTERM_PDT the
                    ' pdt column.
                    dPorcIMSS = dbPORCIMSS.Select("FECHA<=#" & vPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If dPorcIMSS.Length > 0 Then
                        dRowPorcIMSS = dPorcIMSS(0)
                        ' IIf evaluates both branches and returns Object, so a DBNull column
                        ' becomes 0 before the implicit conversion. The cvst and ivst values go
                        ' into Integer variables, so fractional values round to the nearest even
                        ' integer.
                        PDT = IIf(Not IsDBNull(dRowPorcIMSS("cpt")), dRowPorcIMSS("cpt"), 0)
                        vTERM_PDT = IIf(Not IsDBNull(dRowPorcIMSS("pdt")), dRowPorcIMSS("pdt"), 0)
                        vTERM_CRPT = IIf(Not IsDBNull(dRowPorcIMSS("crpt")), dRowPorcIMSS("crpt"), 0)
                        vTERM_IVT = IIf(Not IsDBNull(dRowPorcIMSS("ivt")), dRowPorcIMSS("ivt"), 0)
                        vCVT = IIf(Not IsDBNull(dRowPorcIMSS("cvt")), dRowPorcIMSS("cvt"), 0)
                        vPA_CVT = IIf(Not IsDBNull(dRowPorcIMSS("cvst")), dRowPorcIMSS("cvst"), 0)
                        vPA_IVT = IIf(Not IsDBNull(dRowPorcIMSS("ivst")), dRowPorcIMSS("ivst"), 0)
                    End If
                    ' CInt rounds half to even, so 10.5 days become 10 and 11.5 become 12.
                    pDias = CInt(rDias)
                    nDiasNOmina = CInt(vCONCEPTOS("DAUS").Total)
                    Dim nDiasIncap As Integer = CInt(vCONCEPTOS("DINCAP").Total)
                    ' Only the part of the salary above three daily UMA is charged at the cpt
                    ' rate, over pDias plus the DAUS days. For example, salary 500, UMA 100 and
                    ' cpt 1.1 with 10 days give (500-300) × 0.011 × 10 = 22. A salary below three
                    ' UMA gives a negative result, which is clamped to 0 on the next line.
                    Dim nPDT As Double = (vSueldoIntegrado - (vUMA_Diario * 3)) * (PDT / 100) * (pDias + nDiasNOmina)

                    If nPDT < 0 Then nPDT = 0
                    ' The pdt and crpt rates apply to the whole salary over the same pDias plus
                    ' DAUS days. For example, 500 × 0.7% × 10 = 35.
                    Dim nTERM_PDT As Double = (vSueldoIntegrado * (vTERM_PDT / 100)) * (pDias + nDiasNOmina)
                    Dim nTERM_CRPT As Double = (vSueldoIntegrado * (vTERM_CRPT / 100)) * (pDias + nDiasNOmina)
                    Dim nTERM_IVT As Double
                    ' The ivt base is capped at ivst times the UMA, and it is multiplied by pDias
                    ' only, without the DAUS days. With ivst 25 and UMA 100 the cap is 2500, so a
                    ' salary of 500 is charged on 500 and a salary of 3000 on 2500.
                    If vTRABAJADOR.SalarioIntegradoAnterior >= vPA_IVT * vUMA_Diario Then
                        nTERM_IVT = (vUMA_Diario * vPA_IVT * (vTERM_IVT / 100)) * pDias
                    Else
                        nTERM_IVT = (vTRABAJADOR.SalarioIntegradoAnterior * (vTERM_IVT / 100)) * pDias
                    End If
                    Dim nCVT As Double
                    ' The cvt charge uses the same capping rule as ivt, with cvst as the multiple
                    ' of the UMA.
                    If vTRABAJADOR.SalarioIntegradoAnterior >= vPA_CVT * vUMA_Diario Then
                        nCVT = (vUMA_Diario * vPA_CVT * (vCVT / 100)) * pDias
                    Else
                        nCVT = (vTRABAJADOR.SalarioIntegradoAnterior * (vCVT / 100)) * pDias
                    End If
                    If nPDT < 0 Then nPDT = 0
                    ' Sum of the five charges for the days before the movement, all at the
                    ' previous integrated salary.
                    Dim SubTotal1 As Double = nPDT + nTERM_PDT + nTERM_CRPT + nTERM_IVT + nCVT

                    nVACPagadasParcial = ((vCONCEPTOS("DVAC").Total * vCONCEPTOS("21").Total + vCONCEPTOS("30").Total) / 365)
                    nPreVacPagadasParcial = ((vCONCEPTOS("10").Total + vCONCEPTOS("19").Total + vCONCEPTOS("18").Total + vCONCEPTOS("17").Total + vCONCEPTOS("45").Total) / vTRABAJADOR.DiasTrabajados)

                    ' The second part repeats the calculation at the current SueldoIntegrado. The
                    ' same rate row is selected again, because the filter still uses the period's
                    ' start date.
                    Dim vSueldoIntegrado2 As Double = vTRABAJADOR.SueldoIntegrado
                    dPorcIMSS = dbPORCIMSS.Select("FECHA<=#" & vPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If dPorcIMSS.Length > 0 Then
                        dRowPorcIMSS = dPorcIMSS(0)
                        PDT = IIf(Not IsDBNull(dRowPorcIMSS("cpt")), dRowPorcIMSS("cpt"), 0)
                        vTERM_PDT = IIf(Not IsDBNull(dRowPorcIMSS("pdt")), dRowPorcIMSS("pdt"), 0)
                        vTERM_CRPT = IIf(Not IsDBNull(dRowPorcIMSS("crpt")), dRowPorcIMSS("crpt"), 0)
                        vTERM_IVT = IIf(Not IsDBNull(dRowPorcIMSS("ivt")), dRowPorcIMSS("ivt"), 0)
                        vCVT = IIf(Not IsDBNull(dRowPorcIMSS("cvt")), dRowPorcIMSS("cvt"), 0)
                        vPA_CVT = IIf(Not IsDBNull(dRowPorcIMSS("cvst")), dRowPorcIMSS("cvst"), 0)
                        vPA_IVT = IIf(Not IsDBNull(dRowPorcIMSS("ivst")), dRowPorcIMSS("ivst"), 0)
                    End If
                    ' The second part charges DiasMovimiento days only, rounded half to even. The
                    ' DAUS days are not added to any of its terms.
                    pDias = CInt(DiasCoti)
                    nDiasIncap = CInt(vCONCEPTOS("DINCAP").Total)
                    nPDT = (vSueldoIntegrado2 - (vUMA_Diario * 3)) * (PDT / 100) * pDias
                    If nPDT < 0 Then nPDT = 0
                    nTERM_PDT = (vSueldoIntegrado2 * (vTERM_PDT / 100)) * pDias
                    nTERM_CRPT = (vSueldoIntegrado2 * (vTERM_CRPT / 100)) * pDias
                    If vTRABAJADOR.SueldoIntegrado >= vPA_IVT * vUMA_Diario Then
                        nTERM_IVT = (vUMA_Diario * vPA_IVT * (vTERM_IVT / 100)) * pDias
                    Else
                        nTERM_IVT = (vTRABAJADOR.SueldoIntegrado * (vTERM_IVT / 100)) * pDias
                    End If
                    If vTRABAJADOR.SueldoIntegrado >= vPA_CVT * vUMA_Diario Then
                        nCVT = (vUMA_Diario * vPA_CVT * (vCVT / 100)) * pDias
                    Else
                        nCVT = (vTRABAJADOR.SueldoIntegrado * (vCVT / 100)) * pDias
                    End If
                    If nPDT < 0 Then nPDT = 0

                    Dim SubTotal2 As Double = nPDT + nTERM_PDT + nTERM_CRPT + nTERM_IVT + nCVT

                    ' 52A is cleared and 52 receives both parts. For example, SubTotal1 80 and
                    ' SubTotal2 40 give 120.
                    vCONCEPTOS("52A").Total = 0
                    vCONCEPTOS("52").Total = SubTotal1 + SubTotal2
                Else 'Movimientos
                    ' With no movement in the period, a single calculation at the current
                    ' SueldoIntegrado covers the whole period.
                    Dim nDiasNOmina, pDias As Integer, rDias As Double
                    Dim DiasCoti As Double
                    Dim nVACPagadasParcial, nPreVacPagadasParcial As Double

                    nVACPagadasParcial = ((vCONCEPTOS("DVAC").Total * vCONCEPTOS("21").Total + vCONCEPTOS("30").Total) / 365)
                    nPreVacPagadasParcial = ((vCONCEPTOS("10").Total + vCONCEPTOS("19").Total + vCONCEPTOS("18").Total + vCONCEPTOS("17").Total + vCONCEPTOS("45").Total) / vTRABAJADOR.DiasTrabajados)

                    Dim vSueldoIntegrado As Double = vTRABAJADOR.SueldoIntegrado

                    Dim dPorcIMSS() As System.Data.DataRow
                    Dim dRowPorcIMSS As System.Data.DataRow
                    Dim nCPT As Double
                    Dim PDT As Double
                    Dim CRPT As Double
                    Dim IVT As Double
                    Dim vCVT As Double
                    Dim vTERM_PDT As Double
                    Dim vTERM_CRPT As Double
                    Dim vTERM_IVT As Double
                    Dim vPA_CVT As Integer
                    Dim vPA_IVT As Integer
                    dPorcIMSS = dbPORCIMSS.Select("FECHA<=#" & vPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If dPorcIMSS.Length > 0 Then
                        dRowPorcIMSS = dPorcIMSS(0)
                        PDT = IIf(Not IsDBNull(dRowPorcIMSS("cpt")), dRowPorcIMSS("cpt"), 0)
                        vTERM_PDT = IIf(Not IsDBNull(dRowPorcIMSS("pdt")), dRowPorcIMSS("pdt"), 0)
                        vTERM_CRPT = IIf(Not IsDBNull(dRowPorcIMSS("crpt")), dRowPorcIMSS("crpt"), 0)
                        vTERM_IVT = IIf(Not IsDBNull(dRowPorcIMSS("ivt")), dRowPorcIMSS("ivt"), 0)
                        vCVT = IIf(Not IsDBNull(dRowPorcIMSS("cvt")), dRowPorcIMSS("cvt"), 0)
                        vPA_CVT = IIf(Not IsDBNull(dRowPorcIMSS("cvst")), dRowPorcIMSS("cvst"), 0)
                        vPA_IVT = IIf(Not IsDBNull(dRowPorcIMSS("ivst")), dRowPorcIMSS("ivst"), 0)
                    End If
                    ' The charged days are the worked days plus the DPEND and DVAC totals, rounded
                    ' half to even. For example, 12 + 1 + 3 = 16.
                    pDias = CInt(vDiasTrabajados + (vCONCEPTOS("DPEND").Total) + (vCONCEPTOS("DVAC").Total))
                    nDiasNOmina = CInt(vCONCEPTOS("DAUS").Total)
                    Dim nDiasIncap As Integer = CInt(vCONCEPTOS("DINCAP").Total)
                    ' The DAUS days are added for the cpt, pdt and crpt terms. The ivt and cvt
                    ' terms further down use pDias alone.
                    Dim nPDT As Double = (vSueldoIntegrado - (vUMA_Diario * 3)) * (PDT / 100) * (pDias + nDiasNOmina)
                    If nPDT < 0 Then nPDT = 0
                    Dim nTERM_PDT As Double = (vSueldoIntegrado * (vTERM_PDT / 100)) * (pDias + nDiasNOmina)
                    Dim nTERM_CRPT As Double = (vSueldoIntegrado * (vTERM_CRPT / 100)) * (pDias + nDiasNOmina)
                    Dim nTERM_IVT As Double
                    If vTRABAJADOR.SueldoIntegrado >= vPA_IVT * vUMA_Diario Then
                        nTERM_IVT = (vUMA_Diario * vPA_IVT * (vTERM_IVT / 100)) * pDias
                    Else
                        nTERM_IVT = (vTRABAJADOR.SueldoIntegrado * (vTERM_IVT / 100)) * pDias
                    End If
                    Dim nCVT As Double
                    If vTRABAJADOR.SueldoIntegrado >= vPA_CVT * vUMA_Diario Then
                        nCVT = (vUMA_Diario * vPA_CVT * (vCVT / 100)) * pDias
                    Else
                        nCVT = (vTRABAJADOR.SueldoIntegrado * (vCVT / 100)) * pDias
                    End If
                    If (nPDT < 0) Then nPDT = 0

                    ' When the PERC total minus the concept 45 total is exactly zero, no
                    ' contribution is charged. For example, PERC 800 with 45 at 800 clears 52 and
                    ' 52A. Concept 45 can have been rewritten by d_53_VALES_DESPENSA_ before this
                    ' runs.
                    If (vCONCEPTOS("PERC").Total - vCONCEPTOS("45").Total) = 0 Then
                        vCONCEPTOS("52").Total = 0
                        vCONCEPTOS("52A").Total = 0
                    Else
                        vCONCEPTOS("52").Total = nPDT + nTERM_PDT + nTERM_CRPT + nTERM_IVT + nCVT
                        vCONCEPTOS("52A").Total = 0
                    End If


                End If
            End If

            ' This check runs after every branch, captured amounts included. A SueldoIntegrado
            ' below SalarioMinimoDf × 1.0452 zeroes 52 and 52A. For example, a SalarioMinimoDf of
            ' 200 sets the threshold at 209.04.
            If vTRABAJADOR.SueldoIntegrado < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                vCONCEPTOS("52").Total = 0
                vCONCEPTOS("52A").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured nonzero Cap1 is written to both 53 and 45. A captured zero Cap1 leaves both
    ''' totals as they were. When 53 is not captured, it copies the current 45 total.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If vCONCEPTOS("53").Capturado Then
                If vCONCEPTOS("53").Cap1 <> 0 Then
                    vCONCEPTOS("53").Total = vCONCEPTOS("53").Cap1
                    vCONCEPTOS("45").Total = vCONCEPTOS("53").Cap1
                End If
            Else
                vCONCEPTOS("53").Total = vCONCEPTOS("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the method above: a captured nonzero Cap1 sets both 54 and 54A. When 54 is
    ''' not captured, both copy the total of concept 42. A captured zero Cap1 leaves both untouched.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If vCONCEPTOS("54").Capturado Then
                If vCONCEPTOS("54").Cap1 <> 0 Then
                    vCONCEPTOS("54").Total = vCONCEPTOS("54").Cap1
                    vCONCEPTOS("54A").Total = vCONCEPTOS("54").Cap1
                End If
            Else
                vCONCEPTOS("54").Total = vCONCEPTOS("42").Total
                vCONCEPTOS("54A").Total = vCONCEPTOS("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only on a captured 54B, taking Cap1 or 0. When 54B is not captured, its Total keeps
    ''' whatever value it already had.
    ''' </summary>
    Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("54B").Capturado Then
                If mCONCEPTOS("54B").Cap1 <> 0 Then
                    mCONCEPTOS("54B").Total = mCONCEPTOS("54B").Cap1
                Else
                    mCONCEPTOS("54B").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as 54B: a captured 54C takes Cap1 or 0, and an uncaptured one is left unchanged.
    ''' </summary>
    Function d_54C_FONDO_AHORRO_DICIEMBRE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("54C").Capturado Then
                If mCONCEPTOS("54C").Cap1 <> 0 Then
                    mCONCEPTOS("54C").Total = mCONCEPTOS("54C").Cap1
                Else
                    mCONCEPTOS("54C").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " & ex.Message)
        End Try
    End Function

    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            ' Unlike most concepts here, a captured 55 takes Cap1 as it stands, even when Cap1 is
            ' 0.
            If vCONCEPTOS("55").Capturado Then
                vCONCEPTOS("55").Total = vCONCEPTOS("55").Cap1
            Else
                ' The worker's kardex is loaded before the pension calculation. The calculation
                ' receives the current PERC, 51, 51A and 52 totals plus five zeros, so 52 must be
                ' computed first for its value to count.
                vTRABAJADOR.LoadKardexBasico()
                vCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(vTRABAJADOR.ClaveCompania, vTRABAJADOR.Clave, vPERIODO.TipoNomina, vPERIODO.Clave, vCONCEPTOS("PERC").Total, vCONCEPTOS("51").Total, vCONCEPTOS("51A").Total, vCONCEPTOS("52").Total, 0, 0, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vSalarioMinimo As Double
            Dim vDiasBimestre As Integer
            Dim vPorcentajeCredito As Double
            ' Used only for credit type 2 when the period is complete: ValorCredito / (30 / 15)
            ' charges half the value. For example, 1200 gives 600.
            Dim IndicadorBimestre As Integer = 15
            ' The day base removes DVAC and DPXP days, but the type 1, 2 and 3 formulas below add
            ' both totals back. Their effective days are therefore DiasTrabajados + DPEND minus
            ' one day for each absence row.
            Dim vDiasPeriodo As Double = vTRABAJADOR.DiasTrabajados - (vCONCEPTOS("DVAC").Total + vCONCEPTOS("DPXP").Total)

            Dim vFalta As Integer = 0
            Dim vIncap As Integer = 0
            Dim dRowFaltas() As System.Data.DataRow
            Dim dRowIncapacidades() As System.Data.DataRow
            Dim FiniqIMSS As System.Boolean = False

            If vCONCEPTOS("56").Capturado Then
                If vCONCEPTOS("56").Cap1 <> 0 Then
                    vCONCEPTOS("56").Total = vCONCEPTOS("56").Cap1
                Else
                    vCONCEPTOS("56").Total = 0
                End If
            Else
                ' Counts the worker's absence rows of type F, S, P or X between the cut-off dates.
                ' Apostrophes in the worker key are doubled so the filter expression stays valid.
                ' Each matching row later removes one day.
                Dim strFiltroFA As String = "(cve146='" & Replace(vTRABAJADOR.Clave, "'", "''") & "') and (fha194>='" & Format(vPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                dRowFaltas = gdtFALTAS.Select(strFiltroFA)
                vFalta = dRowFaltas.Length

                ' The incapacity count matters only for the credit type 2 check below.
                Dim strFiltroIN As String = "(CLAVE_TRABAJADOR = '" & Replace(vTRABAJADOR.Clave, "'", "''") & "') and (fecha>='" & Format(vPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(vPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                dRowIncapacidades = gdtINCAPACIDADES.Select(strFiltroIN)
                vIncap = dRowIncapacidades.Length

                ' A last movement of type A or R dated inside the period marks the period as
                ' incomplete for credit type 2.
                If (vTRABAJADOR.UltimoMovimiento = "A" Or vTRABAJADOR.UltimoMovimiento = "R") And (vTRABAJADOR.FechaUltimoMov >= vPERIODO.FechaInicial And vTRABAJADOR.FechaUltimoMov <= vPERIODO.FechaFinal) Then
                    FiniqIMSS = True
                End If

                ' Types 1 and 4 charge a percentage of the integrated salary over the effective
                ' days.
                If vTRABAJADOR.TipoCredito = 1 Or vTRABAJADOR.TipoCredito = 4 Then
                    If vTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                        Dim vSalMin As Double = GetSalarioMinimo_(vTRABAJADOR, vPERIODO)
                        ' The salary is expressed in multiples of the minimum salary. For example,
                        ' 600 / 200 = 3.
                        Dim vSueldoEntreSalMin As Double = vTRABAJADOR.SueldoIntegrado / vSalMin
                        Dim row As System.Data.DataRow()
                        ' Picks the table row whose range holds that multiple, with a lower bound
                        ' strictly below it and an upper bound at or above it. A ValorCredito of
                        ' 20, 25 or 30 selects the column of that name; any other value is used as
                        ' the percentage itself. With no matching row the percentage stays 0, and
                        ' so does the total.
                        row = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & vSueldoEntreSalMin & " AND Rango_superior >= " & vSueldoEntreSalMin)
                        If row.Length > 0 Then
                            If vTRABAJADOR.ValorCredito = 20 Then
                                vPorcentajeCredito = row(0)("20%")
                            ElseIf vTRABAJADOR.ValorCredito = 25 Then
                                vPorcentajeCredito = row(0)("25%")
                            ElseIf vTRABAJADOR.ValorCredito = 30 Then
                                vPorcentajeCredito = row(0)("30%")
                            Else
                                vPorcentajeCredito = vTRABAJADOR.ValorCredito
                            End If
                        End If
                        ' For example, percentage 20, salary 500 and 14 effective days give 20 ×
                        ' 500 × 14 / 100 = 1400.
                        vCONCEPTOS("56").Total = ((vPorcentajeCredito * (vTRABAJADOR.SueldoIntegrado * (vDiasPeriodo + vCONCEPTOS("DPEND").Total + vCONCEPTOS("DVAC").Total + vCONCEPTOS("DPXP").Total - vFalta))) / 100)
                    Else
                        vCONCEPTOS("56").Total = ((vTRABAJADOR.ValorCredito * (vTRABAJADOR.SueldoIntegrado * (vDiasPeriodo + vCONCEPTOS("DPEND").Total + vCONCEPTOS("DVAC").Total + vCONCEPTOS("DPXP").Total - vFalta))) / 100)
                    End If

                ElseIf vTRABAJADOR.TipoCredito = 2 Then

                    ' Type 2 charges half of ValorCredito when there are no absences, no
                    ' incapacities and no A or R movement. Otherwise it prorates by 30 days over
                    ' the effective days. For example, 3000 gives 1500 for a clean period, or 3000
                    ' / 30 × 14 = 1400.
                    If vFalta = 0 And vIncap = 0 And FiniqIMSS = False Then
                        vCONCEPTOS("56").Total = ((vTRABAJADOR.ValorCredito) / (30 / IndicadorBimestre))
                    Else
                        vCONCEPTOS("56").Total = (vTRABAJADOR.ValorCredito / 30) * (vDiasPeriodo + vCONCEPTOS("DPEND").Total + vCONCEPTOS("DVAC").Total + vCONCEPTOS("DPXP").Total - vFalta)
                    End If
                ElseIf vTRABAJADOR.TipoCredito = 3 Then
                    ' Type 3 uses the UMA when Aplica_Uma is "SI" and the DF minimum salary
                    ' otherwise. That value times ValorCredito times 2 is spread over the days of
                    ' the bimester. For example, 100 × 10 × 2 / 61 ≈ 32.79 per day, × 14 days ≈
                    ' 459.02. Any other credit type leaves 56 unchanged.
                    vSalarioMinimo = IIf(vTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    vDiasBimestre = DiasBimestre_(vPERIODO.FechaInicial)
                    vCONCEPTOS("56").Total = ((vSalarioMinimo * (vTRABAJADOR.ValorCredito) * 2) / vDiasBimestre) * (vDiasPeriodo + vCONCEPTOS("DPEND").Total + vCONCEPTOS("DVAC").Total + vCONCEPTOS("DPXP").Total - vFalta)
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' No Capturado check is made here. The first nonzero of Cap1, Cap2 and Cap3 becomes the Total,
    ''' and when all three are zero the Total keeps its previous value.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim vConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If vConceptos("56A").Cap1 <> 0 Then
                vConceptos("56A").Total = vConceptos("56A").Cap1
            ElseIf vConceptos("56A").Cap2 <> 0 Then
                vConceptos("56A").Total = vConceptos("56A").Cap2
            ElseIf vConceptos("56A").Cap3 <> 0 Then
                vConceptos("56A").Total = vConceptos("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' The insurance is charged only while the credit deduction 56 has a nonzero total, so
            ' d_56_CREDITO_INFONAVIT_ must run first. A captured 56B with every value zero ends as
            ' Cap1, which is 0.
            If vCONCEPTOS("56").Total <> 0 Then
                If vCONCEPTOS("56B").Capturado Then
                    If vCONCEPTOS("56B").Cap1 <> 0 Then
                        vCONCEPTOS("56B").Total = vCONCEPTOS("56B").Cap1
                    ElseIf vCONCEPTOS("56B").Cap2 <> 0 Then
                        vCONCEPTOS("56B").Total = vCONCEPTOS("56B").Cap2
                    ElseIf vCONCEPTOS("56B").Cap3 <> 0 Then
                        vCONCEPTOS("56B").Total = vCONCEPTOS("56B").Cap3
                    Else
                        vCONCEPTOS("56B").Total = vCONCEPTOS("56B").Cap1
                    End If
                Else
                    ' Uncaptured: the first period of a bimester charges the full policy amount.
                    ' Later periods charge only what remains after the bimester's accumulated 56B.
                    ' For example, policy 300 with 100 accumulated gives 200, and nothing
                    ' accumulated gives the full 300.
                    If vPERIODO.IsBimestreInicio Then
                        vCONCEPTOS("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                    Else
                        If mANUALES("56B").AcumuladoBimestral = 0 Then
                            vCONCEPTOS("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                            vCONCEPTOS("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("56B").AcumuladoBimestral
                        End If
                    End If
                End If
            Else
                ' Without an INFONAVIT credit deduction in this period, the insurance is cleared
                ' even when a value was captured.
                vCONCEPTOS("56B").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
End Class
