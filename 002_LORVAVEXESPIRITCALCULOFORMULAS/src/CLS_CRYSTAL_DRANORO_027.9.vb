' Computes a group of payroll deduction concepts, each function writing the Total of one or more
' entries in the concept collection it receives, keyed by codes such as "52", "53" or "56". Every
' function first checks whether its concept was captured by hand and, if so, takes the captured
' amount instead of a formula. Otherwise the amount is derived from other concepts' totals, the
' worker's salary data, the global parameter object gPARAMS02 and global data tables. Because
' results are read back from the same collection, calling order matters: 53 must be filled before
' 53D, and 52 before 55, which also expects 45, 42, PERC and the 51-series totals to be ready.
' Every function catches any exception, shows it in a message box and returns, keeping whatever
' totals were already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MODELO.DATOS
Imports LORVAVEX.ESPIRIT.MODELO.ENTIDAD
Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO
#Region "Campos"
#End Region
    ''' <summary>
    ''' Calculates the worker's social-security contribution as concept 52 and the two capped
    ''' branches again as 52A. The day count starts from the current period's DVIG plus DPEND, plus
    ''' an extra day in the month-end case below, minus DINCAP, DIASM and DIAST. Each branch
    ''' multiplies the integrated daily salary SueldoIntegrado by a percentage from the newest row
    ''' of dbPORCIMSS and by its day count. The operacion argument only matters for the extra-day
    ''' rule, which needs it to be "N".
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim dbCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim dbTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dbMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' Base daily amount used for the thresholds and ceilings below: UMA_Diario when
            ' concept 52 has AplicaUma = "SI", otherwise SalarioMinimoDf from gPARAMS02.
            Dim SalarioMinimo As Double = IIf(dbCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SbcEventual As Double = IIf(dbCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DiasImss, DiasPagarImss As Integer
            Dim DiasMes As Integer
            ' Calendar days in the month of the period's start date, e.g. 31 for a period starting
            ' in a 31-day month; only compared against 31 in the extra-day rule.
            DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            'sacando dias imss y dias a pgar imss
            DiasPagarImss = mANUALES("DAUS").AcumuladoMensual
            DiasPagarImss = DiasPagarImss - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)
            Dim DiasMesN As Integer
            If DiasMesN >= 7 Then
                DiasPagarImss = DiasPagarImss - 7
            Else
                DiasPagarImss = 0
            End If
            Dim DiasIncapacidadIMSS, DiasPagarImssActual As Integer
            ' Same subtraction on the current period's totals: DAUS minus DINCAP, DIASM and DIAST.
            ' The result is later also taken out of the day counts for the two capped branches.
            DiasIncapacidadIMSS = dbCONCEPTOS("DAUS").Total
            DiasIncapacidadIMSS = DiasIncapacidadIMSS - (dbCONCEPTOS("DINCAP").Total + dbCONCEPTOS("DIASM").Total + dbCONCEPTOS("DIAST").Total)
            DiasPagarImssActual = DiasPagarImss + DiasIncapacidadIMSS
            DiasPagarImssActual = IIf(DiasPagarImssActual < 0, 0, DiasPagarImssActual)
            ' Days the contribution is charged for: DVIG plus DPEND from the current period.
            DiasImss = dbCONCEPTOS("DVIG").Total + dbCONCEPTOS("DPEND").Total
            Dim SumarDiasFin As Integer = 0
            ' Adds one day only when the month has 31 days, the period category starts with Q or
            ' M, the period closes the month, CategoriaFactor is "C", gPARAMS02.PagoConfianza is
            ' on and operacion is "N". E.g. DVIG 15 and DPEND 0 become 16 days.
            If (DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And dbTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                SumarDiasFin = 1
            End If
            Dim dbCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("52")
            DiasImss = DiasImss + SumarDiasFin
            Dim DiasPagarCat, DiasPagarSem, DiasPagarIvt, DiasPagarCvt, DiasPagarCvst, DiasPagarIvst As Integer
            ' Per-branch day counts. The first three are DiasImss minus DINCAP, DIASM and DIAST,
            ' and the two capped branches also subtract DiasIncapacidadIMSS. E.g. DiasImss 16,
            ' DINCAP 2, the others 0 and DiasIncapacidadIMSS 0 give 14 for all five.
            DiasPagarCat = DiasImss - (dbCONCEPTOS("DINCAP").Total + dbCONCEPTOS("DIASM").Total + dbCONCEPTOS("DIAST").Total)
            DiasPagarSem = DiasImss - (dbCONCEPTOS("DINCAP").Total + dbCONCEPTOS("DIASM").Total + dbCONCEPTOS("DIAST").Total)
            DiasPagarIvt = DiasImss - (dbCONCEPTOS("DINCAP").Total + dbCONCEPTOS("DIASM").Total + dbCONCEPTOS("DIAST").Total)
            DiasPagarCvt = DiasImss - DiasIncapacidadIMSS - (dbCONCEPTOS("DINCAP").Total + dbCONCEPTOS("DIASM").Total + dbCONCEPTOS("DIAST").Total)
            DiasPagarCvst = DiasImss - DiasIncapacidadIMSS - (dbCONCEPTOS("DINCAP").Total + dbCONCEPTOS("DIASM").Total + dbCONCEPTOS("DIAST").Total)
            ' Negative counts are floored to zero, so a period with more absence days than charged
            ' days produces no contribution instead of a negative one.
            DiasPagarCat = IIf(DiasPagarCat < 0, 0, DiasPagarCat)
            DiasPagarSem = IIf(DiasPagarSem < 0, 0, DiasPagarSem)
            DiasPagarIvt = IIf(DiasPagarIvt < 0, 0, DiasPagarIvt)
            DiasPagarCvt = IIf(DiasPagarCvt < 0, 0, DiasPagarCvt)
            DiasPagarCvst = IIf(DiasPagarCvst < 0, 0, DiasPagarCvst)
            ' A captured value overrides the formula: the first nonzero of Cap1, Cap2 and Cap3
            ' becomes the total. Only Cap1 is also added to DNOM's total, and 52A is left
            ' untouched on this path.
            If dbCONCEPTO.Capturado Then
                If dbCONCEPTO.Cap1 <> 0 Then
                    dbCONCEPTO.Total = dbCONCEPTO.Cap1
                    dbCONCEPTOS("DNOM").Total += dbCONCEPTO.Cap1
                ElseIf dbCONCEPTO.Cap2 <> 0 Then
                    dbCONCEPTO.Total = dbCONCEPTO.Cap2
                ElseIf dbCONCEPTO.Cap3 <> 0 Then
                    dbCONCEPTO.Total = dbCONCEPTO.Cap3
                Else
                    dbCONCEPTO.Total = 0
                End If
                Exit Function
            End If
            ' Workers whose daily salary is below SalarioMinimoDf times 1.0452 get a zero
            ' deduction and the rest is skipped. E.g. with a minimum of 100 the limit is 104.52,
            ' so a salary of 104 returns 0 while 105 continues.
            If dbTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                dbCONCEPTOS("52").Total = 0
                Exit Function
            End If
            Dim MES As Double = (dbCONCEPTOS("DVAC").Total * dbCONCEPTOS("21").Total + dbCONCEPTOS("30").Total) / 365
            Dim DIAS_12MESES As Double = (dbCONCEPTOS("10").Total + dbCONCEPTOS("19").Total + dbCONCEPTOS("18").Total + dbCONCEPTOS("17").Total + dbCONCEPTOS("45").Total) / DiasImss
            Dim SIB As Double = dbTRABAJADOR.SueldoIntegrado
            ' Rates in force: rows of dbPORCIMSS with FECHA up to the current moment, newest
            ' first, and only the first row is read. If no row matches, every rate and multiplier
            ' stays 0, so every branch and the total come out 0.
            Dim rsP As DataRow() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            Dim rP As DataRow, CPT As Double
            Dim PDT As Double, CRPT As Double, IVT As Double, CVT As Double
            Dim I As Integer, N As Integer, SBC_SMDF As Double
            If rsP.Length > 0 Then
                rP = rsP(0)
                CPT = IIf(Not IsDBNull(rP("cpt")), rP("cpt"), 0)
                PDT = IIf(Not IsDBNull(rP("pdt")), rP("pdt"), 0)
                CRPT = IIf(Not IsDBNull(rP("crpt")), rP("crpt"), 0)
                IVT = IIf(Not IsDBNull(rP("ivt")), rP("ivt"), 0)
                CVT = IIf(Not IsDBNull(rP("cvt")), rP("cvt"), 0)
                I = IIf(Not IsDBNull(rP("cvst")), rP("cvst"), 0)
                N = IIf(Not IsDBNull(rP("ivst")), rP("ivst"), 0)
            End If
            ' Charged only on the salary above three times the base. E.g. SIB 500, base 100, CPT
            ' 1.1 and 14 days give (500-300)*0.011*14 = 30.8. A salary under three times the base
            ' would give a negative result, which is set to 0.
            Dim P_CO As Double = ((SIB - (SalarioMinimo * 3)) * (CPT / 100)) * DiasPagarCat
            If P_CO < 0 Then P_CO = 0
            ' These two branches charge the whole integrated salary times their percentage for
            ' their day count, with no ceiling.
            Dim P_PD As Double = (SIB * (PDT / 100)) * DiasPagarSem ' dias pagar 2019.10.18
            Dim P_CR As Double = (SIB * (CRPT / 100)) * DiasPagarIvt
            Dim P_IVCM As Double, P_IVEE As Double
            ' Caps the salary at N times the base: at or above the cap the cap itself is charged,
            ' below it the actual salary. E.g. N 25, base 100 and SIB 3000 charge 2500*IVT/100 per
            ' day over DiasPagarCvt.
            If dbTRABAJADOR.SueldoIntegrado >= (N * SalarioMinimo) Then
                P_IVCM = SalarioMinimo * N * (IVT / 100) * DiasPagarCvt
            Else
                P_IVCM = (dbTRABAJADOR.SueldoIntegrado * (IVT / 100)) * DiasPagarCvt
            End If
            If dbTRABAJADOR.SueldoIntegrado >= (I * SalarioMinimo) Then
                P_IVEE = SalarioMinimo * I * (CVT / 100) * DiasPagarCvst
            Else
                P_IVEE = (dbTRABAJADOR.SueldoIntegrado * (CVT / 100)) * DiasPagarCvst
            End If
            If P_CO < 0 Then P_CO = 0
            ' Concept 52 is the sum of all five branches. 52A receives only the two capped
            ' branches, and d_52A_IMSS_CESENTIA_VEJEZ_ keeps that value unless 52A was captured.
            dbCONCEPTOS("52").Total = P_CO + P_PD + P_CR + P_IVCM + P_IVEE
            dbCONCEPTOS("52A").Total = P_IVCM + P_IVEE
        Catch ex As Exception
            ' The message names the function; execution then returns normally, so totals already
            ' assigned in this call remain.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Keeps 52A as set by d_52_Imss unless it was captured, in which case Cap1 replaces it. In
    ''' either case its exempt and taxable parts are set to zero.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dbCONCPETOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If dbCONCPETOS("52A").Capturado Then
                dbCONCPETOS("52A").Total = dbCONCPETOS("52A").Cap1
            End If
            dbCONCPETOS("52A").Exento = 0
            dbCONCPETOS("52A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 52D has no formula: only a captured Cap1 sets its total. Its exempt and taxable
    ''' parts are set to zero in either case.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dbCONCPETOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If dbCONCPETOS("52D").Capturado Then
                dbCONCPETOS("52D").Total = dbCONCPETOS("52D").Cap1

            End If
            dbCONCPETOS("52D").Exento = 0
            dbCONCPETOS("52D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 53 mirrors concept 45. A captured Cap1 is written to both 53 and 45; otherwise 53
    ''' copies 45's current total, so 45 must already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dbCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dbTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dbPERIODO As CLS_PERIODO = mPERIODO
            If dbCONCEPTOS("53").Capturado Then
                dbCONCEPTOS("53").Total = dbCONCEPTOS("53").Cap1
                dbCONCEPTOS("45").Total = dbCONCEPTOS("53").Cap1
                Exit Function
            End If
            dbCONCEPTOS("53").Total = dbCONCEPTOS("45").Total
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets 53A. Its exempt and taxable parts are reset to zero either way.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dbCONCPETOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If dbCONCPETOS("53A").Capturado Then
                dbCONCPETOS("53A").Total = dbCONCPETOS("53A").Cap1

            End If
            dbCONCPETOS("53A").Exento = 0
            dbCONCPETOS("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 53B only from a captured Cap1; otherwise its total keeps its prior value.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dbCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, dbPERIODO As CLS_PERIODO = mPERIODO, dbTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If dbCONCEPTOS("53B").Capturado Then
                dbCONCEPTOS("53B").Total = dbCONCEPTOS("53B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 53C only from a captured Cap1; otherwise its total keeps its prior value.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dbCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, dbPERIODO As CLS_PERIODO = mPERIODO, dbTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If dbCONCEPTOS("53C").Capturado Then
                dbCONCEPTOS("53C").Total = dbCONCEPTOS("53C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 53D is Cap1 when captured. Otherwise it is computed only for company key "002" at month end
    ''' with TipoFactor SPA, SNA or SMB, as 53's total times 0.001 (e.g. 2000 gives 2), so
    ''' d_53_VALES_DESPENSA_ must run first. For any other worker 53D keeps its prior value.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTrabajador As CLS_TRABAJADORc, ByVal mPeriodo As CLS_PERIODO, ByVal mConceptos As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dbCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mConceptos
            Dim dbTRABAJADOR As CLS_TRABAJADORc = mTrabajador
            Dim dbPERIODO As CLS_PERIODO = mPeriodo


            If dbCONCEPTOS("53D").Capturado Then
                dbCONCEPTOS("53D").Total = dbCONCEPTOS("53D").Cap1
            Else
                '2019.07.09
                If dbTRABAJADOR.ClaveCompania.Trim = "002" And (dbPERIODO.IsMesFin = True) And (dbTRABAJADOR.TipoFactor.Trim = "SPA" Or dbTRABAJADOR.TipoFactor.Trim = "SNA" Or dbTRABAJADOR.TipoFactor.Trim = "SMB") Then
                    dbCONCEPTOS("53D").Total = dbCONCEPTOS("53").Total * 0.001
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 54 and 54A both take concept 42's total, or a nonzero captured Cap1. A captured Cap1 of 0
    ''' leaves both unchanged. In the uncaptured path, payrolls of type enuTipoNomina.FINIQUITO
    ''' force both to zero.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dbCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, dbPERIODO As CLS_PERIODO = mPERIODO

            If dbCONCEPTOS("54").Capturado Then
                If dbCONCEPTOS("54").Cap1 <> 0 Then
                    dbCONCEPTOS("54").Total = dbCONCEPTOS("54").Cap1
                    dbCONCEPTOS("54A").Total = dbCONCEPTOS("54").Cap1
                End If
            Else
                dbCONCEPTOS("54").Total = dbCONCEPTOS("42").Total
                dbCONCEPTOS("54A").Total = dbCONCEPTOS("42").Total
                If dbPERIODO.TipoNomina = enuTipoNomina.FINIQUITO Then
                    dbCONCEPTOS("54").Total = 0
                    dbCONCEPTOS("54A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 54D only from a captured Cap1; otherwise its total keeps its prior value.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dbCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, dbPERIODO As CLS_PERIODO = mPERIODO, dbTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If dbCONCEPTOS("54D").Capturado Then
                dbCONCEPTOS("54D").Total = dbCONCEPTOS("54D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 55 is delegated to CLS_CONCEPTO.CalculaPensionAlimenticia. The call passes PERC, the
    ''' taxable sum of 51, 51B and 51C, 51A, the concept 52 deduction and NOGR, with six zero
    ''' arguments in between, so 52 and those totals must be computed before this runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dbTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, dbCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dbPERIODO As CLS_PERIODO = mPERIODO
            If dbCONCEPTOS("55").Capturado Then
                dbCONCEPTOS("55").Total = dbCONCEPTOS("55").Cap1
                Exit Function
            End If
            Dim PercepcionesGrav As Double = dbCONCEPTOS("51").Total + dbCONCEPTOS("51B").Total + dbCONCEPTOS("51C").Total
            ' Called on the worker before the shared calculation, which otherwise receives the
            ' worker only through its company and worker keys.
            dbTRABAJADOR.LoadKardexBasico()
            dbCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(dbTRABAJADOR.ClaveCompania,
                                                                                dbTRABAJADOR.Clave,
                                                                                dbPERIODO.TipoNomina,
                                                                                dbPERIODO.Clave,
                                                                                dbCONCEPTOS("PERC").Total,
                                                                                PercepcionesGrav,
                                                                                dbCONCEPTOS("51A").Total,
                                                                                dbCONCEPTOS("52").Total,
                                                                                0, 0, 0, 0, 0, 0,
                                                                                dbCONCEPTOS("NOGR").Total
                                                                               )
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the credit deduction concept 56. After the captured override and the
    ''' Tipo_mov_infonavit check, credit types 1 to 4 first choose a day count and then apply one of
    ''' three rules: a percentage of salary, a fixed monthly amount, or a multiple of a daily
    ''' factor. Any other TipoCredito leaves the total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim SbcEventual As Double
        Dim dbCONCEPTO As CLS_CONCEPTO
        Dim dbCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dbPERIODO As CLS_PERIODO
        Dim dbTRABAJADOR As CLS_TRABAJADORc
        Dim ValorCreditoFactor As Double = 0
        Try
            dbPERIODO = mPERIODO
            dbCONCEPTOS = mANUALES
            dbTRABAJADOR = mTRABAJADOR

            ' Monthly divisor: 30 when CategoriaFactor is "C", otherwise the calendar days of the
            ' start month, e.g. 28 for a 28-day February.
            Dim F_Calculo As Double = IIf(dbTRABAJADOR.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(dbPERIODO.FechaInicial.Year, dbPERIODO.FechaInicial.Month))
            Dim ExcepcionFinConfianza As Integer = 0
            ' Same extra-day rule as in d_52_Imss, without the operacion check. It only adds to
            ' the non-proportional day count.
            If (DateTime.DaysInMonth(dbPERIODO.FechaInicial.Year, dbPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And dbTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                ExcepcionFinConfianza = 1
            End If
            dbCONCEPTO = mCONCEPTOS("56")
            ' Same first-nonzero choice of captured values as concept 52, but nothing is added to
            ' DNOM.
            If dbCONCEPTO.Capturado Then
                If dbCONCEPTO.Cap1 <> 0 Then
                    dbCONCEPTO.Total = dbCONCEPTO.Cap1
                ElseIf dbCONCEPTO.Cap2 <> 0 Then
                    dbCONCEPTO.Total = dbCONCEPTO.Cap2
                ElseIf dbCONCEPTO.Cap3 <> 0 Then
                    dbCONCEPTO.Total = dbCONCEPTO.Cap3
                Else
                    dbCONCEPTO.Total = 0
                End If
                Exit Function
            End If


            If mTRABAJADOR.Tipo_mov_infonavit = 1 Then    'indica si no tiene credito
                dbCONCEPTO.Total = 0
                Exit Function
            End If


            'indica que tiene credito infonavit
            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                Dim rsF As DataRow()
                Dim rF As DataRow
                Dim rsI As DataRow()
                Dim rI As DataRow
                Dim dbTRABAJADOR_DIAS_COTIZADOS_INFONAVIT As Double
                Dim dbTRABAJADOR_DIFERENCIA As Double
                Dim FactorApartirDe, AjusteCobroCreditoInfonavit, SbcMensual As Double
                ' Proportional mode starts from DiasCalculoInfonavit. It subtracts one day per
                ' gdtFALTAS row of type F, O, P, R or S and per gdtINCAPACIDADES row of type I, M
                ' or T, dated from the credit start to the period end, and floors the result at 0.
                ' E.g. 30 days with 2 absences and 1 incapacity leaves 27.
                If mTRABAJADOR.InfonavitProporcional Then
                    dbTRABAJADOR_DIAS_COTIZADOS_INFONAVIT = mTRABAJADOR.DiasCalculoInfonavit
                    Dim cSQL As String
                    cSQL = "(cve146='" & dbTRABAJADOR.Clave.Trim & "')" & _
                           " and (fha194>='" & Format(dbTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "'" & _
                           " and fha194<='" & Format(dbPERIODO.FechaFinal, "dd/MM/yyyy") & "')" & _
                           " and (tipo IN ('F','O','P','R','S'))"
                    rsF = gdtFALTAS.Select(cSQL)
                    FactorApartirDe = rsF.Length
                    cSQL = "(CLAVE_TRABAJADOR='" & dbTRABAJADOR.Clave.Trim & "')" & _
                           " and (FECHA>='" & Format(dbTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "'" & _
                           " and FECHA<='" & Format(dbPERIODO.FechaFinal, "dd/MM/yyyy") & "')" & _
                           " and (tipo in ('I','M','T'))"
                    rsI = gdtINCAPACIDADES.Select(cSQL)
                    FactorApartirDe += rsI.Length
                    dbTRABAJADOR_DIAS_COTIZADOS_INFONAVIT -= FactorApartirDe
                    If dbTRABAJADOR_DIAS_COTIZADOS_INFONAVIT <= 0 Then dbTRABAJADOR_DIAS_COTIZADOS_INFONAVIT = 0
                Else
                    ' Otherwise the days are DNOM, DVAC, DIASC, DPEND and SEPD from the period
                    ' concepts, plus the month-end extra day.
                    dbTRABAJADOR_DIAS_COTIZADOS_INFONAVIT = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                    dbTRABAJADOR_DIAS_COTIZADOS_INFONAVIT += ExcepcionFinConfianza

                End If
                ' Percentage credits (types 1 and 4). When FechaOtorgamiento is on or before the
                ' fixed cutoff literal, the salary is expressed as a multiple of the base daily
                ' amount, and the rate comes from the gdtDESCUENTOsINFONAVIT row covering that
                ' multiple, using the 20%, 25% or 30% column matching ValorCredito. Any other
                ' ValorCredito, or a later grant date, uses ValorCredito itself; if no range row
                ' matches, the factor stays 0 and so does the total.
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                    If Date.Compare(dbTRABAJADOR.FechaOtorgamiento, "30/1/1998") <= 0 Then
                        SbcEventual = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        SbcMensual = dbTRABAJADOR.SueldoIntegrado / SbcEventual
                        ' Ranges are lower-exclusive and upper-inclusive, so a multiple exactly
                        ' equal to a row's upper bound falls in that row.
                        Dim rsDescuentoInfonavit As DataRow() = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SbcMensual & " AND Rango_superior >= " & SbcMensual)
                        If rsDescuentoInfonavit.Length > 0 Then
                            If dbTRABAJADOR.ValorCredito = 20 Then
                                ValorCreditoFactor = rsDescuentoInfonavit(0)("20%")
                            ElseIf dbTRABAJADOR.ValorCredito = 25 Then
                                ValorCreditoFactor = rsDescuentoInfonavit(0)("25%")
                            ElseIf dbTRABAJADOR.ValorCredito = 30 Then
                                ValorCreditoFactor = rsDescuentoInfonavit(0)("30%")
                            Else
                                ValorCreditoFactor = mTRABAJADOR.ValorCredito
                            End If
                        End If
                    Else
                        ValorCreditoFactor = mTRABAJADOR.ValorCredito
                    End If
                    ' Percentage of the integrated daily salary times the counted days. E.g.
                    ' factor 20, salary 400 and 15 days give 20*400*15/100 = 1200.
                    dbCONCEPTO.Total = ((ValorCreditoFactor * (mTRABAJADOR.SueldoIntegrado * dbTRABAJADOR_DIAS_COTIZADOS_INFONAVIT)) / 100)
                    AjusteCobroCreditoInfonavit = (dbTRABAJADOR.SueldoIntegrado * F_Calculo) * (ValorCreditoFactor / 100)

                ElseIf mTRABAJADOR.TipoCredito = 2 Then 'fijo
                    ' Fixed monthly amount spread over F_Calculo days and charged for the counted
                    ' days. E.g. 3000 over 30 days for 15 days gives 1500.
                    dbCONCEPTO.Total = (mTRABAJADOR.ValorCredito / F_Calculo * dbTRABAJADOR_DIAS_COTIZADOS_INFONAVIT)
                    AjusteCobroCreditoInfonavit = mTRABAJADOR.ValorCredito
                    AjusteCobroCreditoInfonavit = (AjusteCobroCreditoInfonavit / 30) * F_Calculo
                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                    ' Type 3 charges ValorCredito times twice a daily factor, spread over the
                    ' period's Dias_Bim and charged for the counted days. The factor is
                    ' gPARAMS02.FactorSubcidio when positive, else the base daily amount. E.g.
                    ' factor 100, ValorCredito 10, Dias_Bim 61 and 15 days give 100*10*2/61*15 ≈
                    ' 491.80.
                    If gPARAMS02.FactorSubcidio > 0 Then
                        Dim FactorSubsidio = gPARAMS02.FactorSubcidio
                        dbCONCEPTO.Total = ((FactorSubsidio * mTRABAJADOR.ValorCredito * 2) / dbPERIODO.Dias_Bim) * dbTRABAJADOR_DIAS_COTIZADOS_INFONAVIT
                        AjusteCobroCreditoInfonavit = (FactorSubsidio * mTRABAJADOR.ValorCredito)
                        AjusteCobroCreditoInfonavit = (AjusteCobroCreditoInfonavit / 30) * F_Calculo
                    Else
                        SbcEventual = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        dbCONCEPTO.Total = (SbcEventual * mTRABAJADOR.ValorCredito * 2) / dbPERIODO.Dias_Bim * dbTRABAJADOR_DIAS_COTIZADOS_INFONAVIT
                        AjusteCobroCreditoInfonavit = (SbcEventual * mTRABAJADOR.ValorCredito)
                        AjusteCobroCreditoInfonavit = (AjusteCobroCreditoInfonavit / 30) * F_Calculo
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 56B only from a captured Cap1; otherwise its total keeps its prior value.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dbCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, dbPERIODO As CLS_PERIODO = mPERIODO, dbTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If dbCONCEPTOS("56B").Capturado Then
                dbCONCEPTOS("56B").Total = dbCONCEPTOS("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
End Class
