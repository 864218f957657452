' Computes payroll deductions for one worker and period. It reads and writes the Total, Cap1–Cap3,
' Exento and Gravado fields of concepts in the shared concept collection, which it looks up by
' code strings. Each method either takes a manually captured amount when the concept's Capturado
' flag is set, or derives the total from other concepts' totals, the global parameters in
' gPARAMS02 and global data tables. Any concept a method reads (such as "45", "42", "51" or "52")
' must therefore already be computed when it runs. Some methods also write into other concepts:
' the IMSS calculation fills "52A", and a captured "53" feeds "45". Every method catches any
' exception, shows its own name and the message in a message box, and returns without rethrowing,
' so totals keep whatever was written before the failure.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_CALDENOR_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept "52" from the worker's integrated salary, the rate rows in dbPORCIMSS and
    ''' day counts from the concept and annual collections. Outside capture it also writes the sum
    ''' of the two capped components into "52A". The operacion argument only affects the extra-day
    ''' rule below.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim cIMSS As LORVAVEX.ESPIRIT.CLS_CONCEPTO
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO
            Dim cCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            Dim cANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            Dim i As Integer

            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            cTRABAJADOR = mTRABAJADOR
            cANUALES = mANUALES

            ' Reference daily amount used by the floors and caps below: the UMA daily value when
            ' concept "52" has AplicaUma = "SI", otherwise the minimum-wage parameter.
            Dim valorUMA As Double = IIf(cCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim inte_uma As Double = IIf(cCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim cpt As Double, pdt As Double, crpt As Double, ivt As Double, cvt As Double
            Dim cvst As Integer, ivst As Integer


            Dim vDiasMes As Integer
            ' Calendar length of the month in which the period starts, used only to test for a
            ' 31-day month.
            vDiasMes = DateTime.DaysInMonth(Year(cPERIODO.FechaInicial), Month(cPERIODO.FechaInicial))


            Dim vDiasPagar As Integer
            Dim vDiasDIASM As Integer
            Dim vDiasDIAST As Integer

            Dim diasacumula As Integer
            ' Accumulated days are the month's "DAUS" accumulation less the "DINCAP", "DIASM" and
            ' "DIAST" accumulations, then reduced by 7 or reset to 0 depending on vDiasPagar.
            diasacumula = cANUALES.Item("DAUS").AcumuladoMensual
            diasacumula = diasacumula - (cANUALES.Item("DINCAP").AcumuladoMensual + cANUALES.Item("DIASM").AcumuladoMensual + cANUALES.Item("DIAST").AcumuladoMensual)
            If vDiasPagar >= 7 Then
                diasacumula = diasacumula - 7
            Else
                diasacumula = 0
            End If

            Dim diasdeahora As Integer

            ' Current-period counterpart of the accumulated figure, built from the same four
            ' concepts' Total instead of AcumuladoMensual.
            diasdeahora = cCONCEPTOS.Item("DAUS").Total
            diasdeahora = diasdeahora - (cCONCEPTOS.Item("DINCAP").Total + cCONCEPTOS.Item("DIASM").Total + cCONCEPTOS.Item("DIAST").Total)

            Dim diasparadescontar As Integer
            diasparadescontar = diasacumula + diasdeahora

            ' A negative sum is floored at zero; for example, 0 accumulated and -2 current gives
            ' 0.
            diasparadescontar = IIf(diasparadescontar < 0, 0, diasparadescontar)

            Dim TotalDiasPagar52 = 0
            ' Base day count for the contributions: the "DVIG" total plus the "DPEND" total.
            TotalDiasPagar52 = cCONCEPTOS.Item("DVIG").Total + cCONCEPTOS.Item("DPEND").Total


            Dim vacacionespagadas As Integer = 0
            ' Adds one day only when all of these hold: the period starts in a 31-day month, its
            ' category begins with Q or M, it is a month-end period, the worker's CategoriaFactor
            ' is "C", PagoConfianza is on and operacion is "N".
            If vDiasMes = 31 And (Mid(cPERIODO.Categoria, 1, 1) = "Q" Or Mid(cPERIODO.Categoria, 1, 1) = "M") And cPERIODO.IsMesFin And cTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                vacacionespagadas = 1
            End If

            cIMSS = mCONCEPTOS.Item("52")

            TotalDiasPagar52 = TotalDiasPagar52 + vacacionespagadas
            Dim dias1bim As Integer
            Dim dias2bim As Integer
            Dim dias3bim As Integer
            Dim TotalDiasPagar52A = 0
            Dim TotalDiasPagar52B = 0
            ' The three component day counts are the same figure: base days less the "DINCAP",
            ' "DIASM" and "DIAST" totals. Example: DVIG 15, DPEND 0 and the extra day give 16;
            ' with DINCAP 2, DIASM 0 and DIAST 1, each count is 13.
            dias1bim = TotalDiasPagar52 - (cCONCEPTOS.Item("DINCAP").Total + cCONCEPTOS.Item("DIASM").Total + cCONCEPTOS.Item("DIAST").Total)
            dias2bim = TotalDiasPagar52 - (cCONCEPTOS.Item("DINCAP").Total + cCONCEPTOS.Item("DIASM").Total + cCONCEPTOS.Item("DIAST").Total)
            dias3bim = TotalDiasPagar52 - (cCONCEPTOS.Item("DINCAP").Total + cCONCEPTOS.Item("DIASM").Total + cCONCEPTOS.Item("DIAST").Total)

            ' The two capped components also subtract diasdeahora; continuing the example with
            ' diasdeahora 10 gives 16 - 10 - 3 = 3 days.
            TotalDiasPagar52A = TotalDiasPagar52 - diasdeahora - (cCONCEPTOS.Item("DINCAP").Total + cCONCEPTOS.Item("DIASM").Total + cCONCEPTOS.Item("DIAST").Total)
            TotalDiasPagar52B = TotalDiasPagar52 - diasdeahora - (cCONCEPTOS.Item("DINCAP").Total + cCONCEPTOS.Item("DIASM").Total + cCONCEPTOS.Item("DIAST").Total)

            ' Every day count is clamped at zero, so subtracting days cannot turn a component
            ' negative.
            dias1bim = IIf(dias1bim < 0, 0, dias1bim)
            dias2bim = IIf(dias2bim < 0, 0, dias2bim)
            dias3bim = IIf(dias3bim < 0, 0, dias3bim)

            TotalDiasPagar52A = IIf(TotalDiasPagar52A < 0, 0, TotalDiasPagar52A)
            TotalDiasPagar52B = IIf(TotalDiasPagar52B < 0, 0, TotalDiasPagar52B)
            ' Captured path: the first nonzero of Cap1, Cap2 and Cap3 becomes the total, or 0 if
            ' all are zero. Only the Cap1 case also adds the amount into the "DNOM" total, and
            ' this path never writes "52A".
            If cIMSS.Capturado Then
                If (cIMSS.Cap1 <> 0) Then
                    cIMSS.Total = cIMSS.Cap1
                    mCONCEPTOS.Item("DNOM").Total += cIMSS.Cap1
                ElseIf (cIMSS.Cap2 <> 0) Then
                    cIMSS.Total = cIMSS.Cap2
                ElseIf (cIMSS.Cap3 <> 0) Then
                    cIMSS.Total = cIMSS.Cap3
                Else
                    cIMSS.Total = 0
                End If
            Else
                ' A worker whose daily salary does not exceed the minimum-wage parameter gets a
                ' zero total, and "52A" is not written in that case.
                If cTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOS.Item("52").Total = 0
                Else
                    Dim InfoBim1 As Double
                    Dim InfoBim2 As Double
                    Dim SB As Double
                    Dim ImpBim As Double
                    Dim ImpBim2 As Double
                    Dim Impbim3 As Double
                    Dim ImpTBim As Double
                    Dim Dtbim As DataRow()
                    Dim drTasa As DataRow

                    Dim vCPP As Double = 0
                    SB = cTRABAJADOR.SueldoIntegrado
                    InfoBim1 = (((mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total) + mCONCEPTOS.Item("30").Total) / 365)
                    InfoBim2 = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / TotalDiasPagar52
                    ' Picks the rate row with the latest FECHA not after the current time. If no
                    ' row matches, every rate stays 0 and so does every component below.
                    Dtbim = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If Dtbim.Length > 0 Then
                        drTasa = Dtbim(0)
                        ' DBNull columns fall back to 0. The values cpt, pdt, crpt, ivt and cvt
                        ' are percentages (divided by 100 below), while ivst and cvst multiply the
                        ' reference amount to form caps.
                        cpt = IIf(Not IsDBNull(drTasa.Item("cpt")), drTasa.Item("cpt"), 0)
                        pdt = IIf(Not IsDBNull(drTasa.Item("pdt")), drTasa.Item("pdt"), 0)
                        crpt = IIf(Not IsDBNull(drTasa.Item("crpt")), drTasa.Item("crpt"), 0)
                        ivt = IIf(Not IsDBNull(drTasa.Item("ivt")), drTasa.Item("ivt"), 0)
                        cvt = IIf(Not IsDBNull(drTasa.Item("cvt")), drTasa.Item("cvt"), 0)
                        cvst = IIf(Not IsDBNull(drTasa.Item("cvst")), drTasa.Item("cvst"), 0)
                        ivst = IIf(Not IsDBNull(drTasa.Item("ivst")), drTasa.Item("ivst"), 0)
                    End If
                    ' Excess component: only the part of the integrated salary above three times
                    ' the reference amount is charged, clamped at zero. Example: SB 500, reference
                    ' 100, cpt 1.1 and 13 days give (500 - 300) × 0.011 × 13 = 28.6.
                    ImpBim = (SB - (valorUMA * 3)) * (cpt / 100) * dias1bim
                    ImpBim = If(ImpBim < 0, 0, ImpBim)
                    ' These two components are charged on the full integrated salary over the same
                    ' day count.
                    ImpBim2 = SB * (pdt / 100) * dias2bim
                    Impbim3 = SB * (crpt / 100) * dias3bim
                    ' Capped component: the daily base is the integrated salary limited to ivst
                    ' times the reference amount. Example: ivst 25 and reference 100 cap the base
                    ' at 2500, so a salary of 3000 is charged as 2500 × ivt/100 ×
                    ' TotalDiasPagar52A.
                    If cTRABAJADOR.SueldoIntegrado >= ivst * valorUMA Then
                        ImpTBim = valorUMA * ivst * (ivt / 100) * TotalDiasPagar52A
                    Else
                        ImpTBim = cTRABAJADOR.SueldoIntegrado * (ivt / 100) * TotalDiasPagar52A
                    End If
                    ' The same cap rule, using cvst and cvt over TotalDiasPagar52B.
                    If cTRABAJADOR.SueldoIntegrado >= cvst * valorUMA Then
                        vCPP = valorUMA * cvst * (cvt / 100) * TotalDiasPagar52B
                    Else
                        vCPP = cTRABAJADOR.SueldoIntegrado * (cvt / 100) * TotalDiasPagar52B
                    End If
                    If ImpBim < 0 Then ImpBim = 0
                    ' The total is the sum of all five components. The two capped ones are also
                    ' stored in "52A", which d_52A keeps unless "52A" was captured.
                    cIMSS.Total = ImpBim + ImpBim2 + Impbim3 + ImpTBim + vCPP
                    mCONCEPTOS.Item("52A").Total = ImpTBim + vCPP

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps the "52A" total written by d_52_Imss unless "52A" is captured, in which case Cap1
    ''' replaces it. Exento and Gravado are reset to 0 in both cases.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then .Item("52A").Total = .Item("52A").Cap1
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces the "52D" total; otherwise the existing total stays. Exento and
    ''' Gravado are zeroed either way.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then .Item("52D").Total = .Item("52D").Cap1

                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Links "53" and "45" in both directions. A captured Cap1 is written into both; otherwise "53"
    ''' copies the "45" total, so "45" must be computed first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO
            Dim cCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            cCONCEPTOS = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            With cCONCEPTOS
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
    ''' A captured Cap1 replaces the "53A" total, and the exempt and taxed parts are zeroed
    ''' regardless.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces the total; otherwise the "53B" total is left as found.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then .Item("53B").Total = .Item("53B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The same capture-only rule, applied to "53C".
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then .Item("53C").Total = .Item("53C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without capture, "53D" is one thousandth of the "53" total (1500 gives 1.5), so
    ''' d_53_VALES_DESPENSA_ must run first.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO
            Dim cCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            cCONCEPTOS = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            With cCONCEPTOS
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
    ''' A captured Cap1 of zero leaves both "54" and "54A" untouched; a nonzero Cap1 is written into
    ''' both.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO
            Dim cCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            With cCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Without capture, both concepts mirror the "42" total, except that TipoNomina
                    ' 6 forces both to 0.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If cPERIODO.TipoNomina = 6 Then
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
    ''' The same capture-only rule, applied to "54D".
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then .Item("54D").Total = .Item("54D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without capture, the amount comes from CLS_CONCEPTO.CalculaPensionAlimenticia. It receives
    ''' the "PERC" total, the combined "51", "51B" and "51C" totals, the "51A", "52" and "NOGR"
    ''' totals and six zero arguments, so all those concepts must be final before this method runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            Dim cPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            Dim SuperTotal As Double
            Dim i As Integer

            With mCONCEPTOS


                If cCONCEPTOS.Item("55").Capturado Then


                    cCONCEPTOS.Item("55").Total = cCONCEPTOS.Item("55").Cap1
                Else

                    SuperTotal = cCONCEPTOS.Item("51").Total + cCONCEPTOS.Item("51B").Total + cCONCEPTOS.Item("51C").Total
                    ' Called on the worker before the shared calculation, which itself receives
                    ' only keys and amounts.
                    cTRABAJADOR.LoadKardexBasico()
                    cCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(cTRABAJADOR.ClaveCompania, cTRABAJADOR.Clave, cPERIODO.TipoNomina, cPERIODO.Clave, cCONCEPTOS.Item("PERC").Total, SuperTotal, cCONCEPTOS.Item("51A").Total, cCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, cCONCEPTOS.Item("NOGR").Total)

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

#Region "Infonavit"
    ''' <summary>
    ''' Computes the credit discount "56" for the period. Captured amounts take precedence, then
    ''' Tipo_mov_infonavit 1 forces 0, and credit types 1 to 4 each have their own formula built on
    ''' the day count vDias.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            Dim cCONCEPTO As LORVAVEX.ESPIRIT.CLS_CONCEPTO
            Dim cPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO
            Dim cANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim vDias As Double
            Dim vlvc As Double = 0
            Dim vSB As Double
            Dim dtINCAPACIDADES As DataRow()

            cPERIODO = mPERIODO
            cANUALES = mANUALES
            cTRABAJADOR = mTRABAJADOR

            Dim vDiasMes As Integer
            ' Month length for the type 2 and type 3 formulas: a fixed 30 for CategoriaFactor "C",
            ' otherwise the calendar days of the starting month.
            vDiasMes = IIf(cTRABAJADOR.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(cPERIODO.FechaInicial.Year, cPERIODO.FechaInicial.Month))
            Dim comparaConf As Double = 0

            ' Same extra-day condition as in d_52_Imss but without the operacion test; the day is
            ' added only on the non-proportional path.
            If DateTime.DaysInMonth(cPERIODO.FechaInicial.Year, cPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And cTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                comparaConf = 1
            End If

            Dim dtFALTAS As DataRow()

            cCONCEPTO = mCONCEPTOS.Item("56")


            ' Same first-nonzero capture rule as concept "52", but without touching "DNOM".
            If cCONCEPTO.Capturado Then


                If cCONCEPTO.Cap1 <> 0 Then


                    cCONCEPTO.Total = cCONCEPTO.Cap1


                ElseIf cCONCEPTO.Cap2 <> 0 Then


                    cCONCEPTO.Total = cCONCEPTO.Cap2


                ElseIf cCONCEPTO.Cap3 <> 0 Then


                    cCONCEPTO.Total = cCONCEPTO.Cap3


                Else

                    cCONCEPTO.Total = 0


                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then


                    cCONCEPTO.Total = 0


                Else
                    If cTRABAJADOR.TipoCredito = 1 Or cTRABAJADOR.TipoCredito = 2 Or cTRABAJADOR.TipoCredito = 3 Or cTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional = True Then
                            ' Proportional credits start from DiasCalculoInfonavit and subtract
                            ' one day per matching row. Matches are absence rows of types F, O, P,
                            ' R and S and incapacity rows of types I, M and T, dated from the
                            ' credit start to the period end. Example: 15 days with two absences
                            ' and one incapacity gives 12, and the result is floored at 0.
                            vDias = mTRABAJADOR.DiasCalculoInfonavit
                            Dim strFiltroFal As String = "(cve146='" & cTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(cTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(cPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            dtFALTAS = gdtFALTAS.Select(strFiltroFal)
                            Dim nColFa As Integer = dtFALTAS.Length

                            Dim strFiltroInc As String = "(CLAVE_TRABAJADOR='" & cTRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(cTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(cPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            dtINCAPACIDADES = gdtINCAPACIDADES.Select(strFiltroInc)
                            Dim nColInc As Integer = dtINCAPACIDADES.Length

                            nColFa += nColInc
                            vDias = vDias - nColFa
                            If vDias <= 0 Then vDias = 0.0
                        Else

                            ' Otherwise the days are the "DNOM", "DVAC", "DIASC", "DPEND" and
                            ' "SEPD" totals plus the extra day.
                            vDias = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total

                            vDias = vDias + comparaConf
                        End If
                        If cTRABAJADOR.TipoCredito = 1 Or cTRABAJADOR.TipoCredito = 4 Then
                            ' For types 1 and 4 with a grant date on or before the cutoff in the
                            ' code, the percentage comes from the discount-table row whose range
                            ' contains the salary-to-reference ratio (lower bound exclusive, upper
                            ' bound inclusive). ValorCredito 20, 25 or 30 picks the matching
                            ' column; any other value is used directly.
                            If cTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                Dim vDAback As Double
                                vDAback = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                Dim vSDIvsSMcre As Double
                                vSDIvsSMcre = cTRABAJADOR.SueldoIntegrado / vDAback


                                Dim dtDESCUENTO As DataRow()

                                dtDESCUENTO = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & vSDIvsSMcre & " AND Rango_superior >= " & vSDIvsSMcre)

                                ' If no table row matches, vlvc stays 0 and the discount is 0.
                                If dtDESCUENTO.Length > 0 Then
                                    If cTRABAJADOR.ValorCredito = 20 Then
                                        vlvc = dtDESCUENTO(0).Item("20%")
                                    ElseIf cTRABAJADOR.ValorCredito = 25 Then
                                        vlvc = dtDESCUENTO(0).Item("25%")
                                    ElseIf cTRABAJADOR.ValorCredito = 30 Then
                                        vlvc = dtDESCUENTO(0).Item("30%")
                                    Else
                                        vlvc = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                vlvc = mTRABAJADOR.ValorCredito

                            End If


                            ' Percentage discount: vlvc percent of the integrated salary times the
                            ' days. For example, vlvc 20, salary 400 and 14 days give 1120.
                            cCONCEPTO.Total = vlvc * (mTRABAJADOR.SueldoIntegrado * vDias) / 100

                            vSB = mTRABAJADOR.SueldoIntegrado * vDiasMes * (vlvc / 100)

                        ElseIf cTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 spreads the fixed monthly ValorCredito over vDiasMes; 3000
                            ' over 30 days, for 15 days, gives 1500.
                            cCONCEPTO.Total = mTRABAJADOR.ValorCredito / vDiasMes * vDias
                            vSB = mTRABAJADOR.ValorCredito
                            vSB = vSB / 30 * vDiasMes
                        ElseIf cTRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 multiplies ValorCredito by FactorSubcidio when that is
                            ' positive, otherwise by the UMA or minimum-wage value chosen by
                            ' AplicaUma. The product is doubled and prorated over the period's
                            ' Dias_Bim. Example: factor 100, ValorCredito 30, Dias_Bim 61 and 15
                            ' days give 100 × 30 × 2 / 61 × 15 ≈ 1475.41.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim Factorsubsidio As Double
                                Factorsubsidio = gPARAMS02.FactorSubcidio


                                cCONCEPTO.Total = Factorsubsidio * mTRABAJADOR.ValorCredito * 2 / cPERIODO.Dias_Bim * vDias
                                vSB = Factorsubsidio * mTRABAJADOR.ValorCredito

                                vSB = vSB / 30 * vDiasMes


                            Else
                                Dim datoInfo As Double
                                datoInfo = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                                cCONCEPTO.Total = datoInfo * mTRABAJADOR.ValorCredito * 2 / cPERIODO.Dias_Bim * vDias
                                vSB = datoInfo * mTRABAJADOR.ValorCredito

                                vSB = vSB / 30 * vDiasMes
                            End If
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 changes "56B"; otherwise its total is left as found.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO
            Dim cCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            cCONCEPTOS = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            With cCONCEPTOS
                If .Item("56B").Capturado Then .Item("56B").Total = .Item("56B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other concepts here, this one ignores Capturado. The first nonzero of Cap1, Cap2
    ''' and Cap3 becomes the total, and if all three are zero the existing total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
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

#End Region

End Class
