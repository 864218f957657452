' Computes payroll deduction concepts for one employee and period by reading and writing entries
' of a shared concept collection keyed by code, so each routine's results show up only as changed
' Total, Exento or Gravado values and never as return values. Most routines first honor a captured
' value (Cap1, or the first non-zero of Cap1 to Cap3) and otherwise derive the amount from other
' concepts, employee and period data, the gPARAMS02 parameters and global lookup tables. Several
' routines read totals that others write: 53D reads 53, 54 reads 42, and 55 reads 52, 51, 51A, 51B
' and 51C. Those source concepts must therefore be computed first in the calling order. Every
' routine traps its own exceptions and shows them in a message box, keeping whatever totals were
' already written before the failure.
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_IXNOMEX_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the employee's IMSS deduction (concept 52) and its 52A share.
    ''' The function has no return type and never returns a
    ''' value, so callers must read the results from the concept collection.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        ' A concept code missing from either collection, or a failed conversion, jumps to the
        ' catch below; concepts 52 and 52A keep whatever values they held at that point.
        Try
            Dim Concepto As CLS_CONCEPTO
            Dim T As CLS_TRABAJADORc
            Dim P As CLS_PERIODO
            Dim COLCON As CLS_COLLECTION_CONCEPTOS
            Dim ANU As CLS_COLLECTION_CONCEPTOS
            Dim dr() As DataRow
            Dim drp As DataRow
            Dim SD As Double
            Dim SV As Integer
            Dim IV As Integer
            Dim CP As Double
            Dim CPP As Double
            Dim CRP As Double
            Dim APR As Double
            Dim DV As Double
            Dim UMAF As Double
            Dim _d52 As Double
            Dim _d54 As Double
            Dim _d56 As Double
            Dim Uma As Double
            Dim d48 As Double
            Dim d49 As Double
            Dim ExentoEnfermedadMaternidad As Double
            Dim ExcedenteEnfermedadMaternidad As Double

            Dim DiasNomBimestre As Integer
            Dim diasmesact As Integer
            Dim DiasMesSueldo As Integer
            Dim DiasBimestreSueldo As Integer
            Dim BonoConfianza As Integer
            Dim DiasCuotaExcedente As Integer
            Dim DiasPrestacionesDinero As Integer
            Dim DiasGastosMedicos As Integer
            Dim DiasInvalidezVida As Integer
            Dim DiasCesantiaVejez As Integer

            COLCON = mCONCEPTOS
            P = mPERIODO
            T = mTRABAJADOR
            ANU = mANUALES

            UMAF = IIf(COLCON.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Uma is the UMA when concept 52 is flagged AplicaUma = "SI" and the minimum-wage
            ' parameter otherwise; every cap and excess threshold below is a multiple of it.
            Uma = IIf(COLCON.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Number of days in the calendar month of the period's start date; it is used only to
            ' test for a 31-day month in the extra-day rule.
            diasmesact = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            DiasMesSueldo = ANU.Item("DAUS").AcumuladoMensual
            DiasMesSueldo = DiasMesSueldo - (ANU.Item("DINCAP").AcumuladoMensual + ANU.Item("DIASM").AcumuladoMensual + ANU.Item("DIAST").AcumuladoMensual)

            Dim DiasBimestreSueldoini As Integer

            If DiasBimestreSueldoini < 7 Then
                DiasMesSueldo = 0
            Else
                DiasMesSueldo -= 7
            End If

            ' Salary days over the accumulated period: DAUS minus the DINCAP, DIASM and DIAST day
            ' concepts. For example, DAUS 10 and DINCAP 2 give 8. The result can be negative and
            ' is subtracted again below.
            DiasBimestreSueldo = COLCON.Item("DAUS").Total
            DiasBimestreSueldo = DiasBimestreSueldo - (COLCON.Item("DINCAP").Total + COLCON.Item("DIASM").Total + COLCON.Item("DIAST").Total)

            Dim ValDIAuS As Integer
            ValDIAuS = DiasMesSueldo + DiasBimestreSueldo
            ValDIAuS = IIf(ValDIAuS < 0, 0, ValDIAuS)

            ' Base day count for every contribution: DVIG plus DPEND totals, before the possible
            ' extra day is added.
            DiasNomBimestre = COLCON.Item("DVIG").Total + COLCON.Item("DPEND").Total
            BonoConfianza = 0
            ' Adds one extra day only when all of these hold: the period starts in a 31-day month,
            ' its category begins with Q or M, it is a month-end period, the employee's
            ' CategoriaFactor is "C", the PagoConfianza parameter is set and operacion is "N".
            If diasmesact = 31 And (Mid$(mPERIODO.Categoria, 1, 1) = "Q" Or Mid$(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                BonoConfianza = 1
            End If

            Concepto = mCONCEPTOS.Item("52")

            DiasNomBimestre = DiasNomBimestre + BonoConfianza

            ' The first three day counts are the base days less incapacity and absence days. For
            ' example, DVIG 15, DPEND 0, extra day 1 and DINCAP 2 give 14.
            DiasCuotaExcedente = DiasNomBimestre - (COLCON.Item("DINCAP").Total + COLCON.Item("DIASM").Total + COLCON.Item("DIAST").Total)
            DiasPrestacionesDinero = DiasNomBimestre - (COLCON.Item("DINCAP").Total + COLCON.Item("DIASM").Total + COLCON.Item("DIAST").Total)
            DiasGastosMedicos = DiasNomBimestre - (COLCON.Item("DINCAP").Total + COLCON.Item("DIASM").Total + COLCON.Item("DIAST").Total)
            ' The last two counts also subtract the salary days. Continuing the example with
            ' DiasBimestreSueldo 8 gives 16 - 8 - 2 = 6.
            DiasInvalidezVida = DiasNomBimestre - DiasBimestreSueldo - (COLCON.Item("DINCAP").Total + COLCON.Item("DIASM").Total + COLCON.Item("DIAST").Total)
            DiasCesantiaVejez = DiasNomBimestre - DiasBimestreSueldo - (COLCON.Item("DINCAP").Total + COLCON.Item("DIASM").Total + COLCON.Item("DIAST").Total)

            ' Negative day counts are floored at 0, so no contribution can turn negative through
            ' its days.
            DiasCuotaExcedente = IIf(DiasCuotaExcedente < 0, 0, DiasCuotaExcedente)
            DiasPrestacionesDinero = IIf(DiasPrestacionesDinero < 0, 0, DiasPrestacionesDinero)
            DiasGastosMedicos = IIf(DiasGastosMedicos < 0, 0, DiasGastosMedicos)
            DiasInvalidezVida = IIf(DiasInvalidezVida < 0, 0, DiasInvalidezVida)
            DiasCesantiaVejez = IIf(DiasCesantiaVejez < 0, 0, DiasCesantiaVejez)

            ' A captured concept overrides the calculation. The first non-zero value among
            ' Cap1, Cap2 and Cap3 wins, and all zeros give 0.
            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            Else
                ' At or below the minimum-wage parameter, concept 52 is set to 0 and 52A is not
                ' written, so 52A keeps its earlier value.
                If T.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    COLCON.Item("52").Total = 0
                Else

                    d48 = (COLCON.Item("DVAC").Total * COLCON.Item("21").Total + COLCON.Item("30").Total) / 365

                    d49 = (COLCON.Item("10").Total + COLCON.Item("19").Total + COLCON.Item("18").Total + COLCON.Item("17").Total + COLCON.Item("45").Total) / DiasNomBimestre

                    ' The integrated salary is the base for the excess part and both full-salary
                    ' parts.
                    SD = T.SueldoIntegrado

                    ' Takes the newest rate row dated on or before the period's start date. If no
                    ' row exists, every rate stays 0 and the whole deduction comes out as 0.
                    dr = dbPORCIMSS.Select("FECHA<=#" & P.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    ' Each missing rate column counts as 0. SV and IV are Integers, so their
                    ' column values are rounded to whole numbers when assigned; they act as Uma
                    ' multiples for the caps.
                    If dr.Length > 0 Then

                        drp = dr(0)

                        CP = IIf(Not IsDBNull(drp("cpt")), drp("cpt"), 0)
                        CPP = IIf(Not IsDBNull(drp("pdt")), drp("pdt"), 0)
                        CRP = IIf(Not IsDBNull(drp("crpt")), drp("crpt"), 0)
                        APR = IIf(Not IsDBNull(drp("ivt")), drp("ivt"), 0)
                        DV = IIf(Not IsDBNull(drp("cvt")), drp("cvt"), 0)
                        SV = IIf(Not IsDBNull(drp("cvst")), drp("cvst"), 0)
                        IV = IIf(Not IsDBNull(drp("ivst")), drp("ivst"), 0)

                    End If

                    ' Only the salary above three times Uma is charged, at CP percent per day. For
                    ' example, SD 500, Uma 100, CP 0.4 and 14 days give (500 - 300) × 0.004 × 14 =
                    ' 11.2. Salaries below 3 × Uma give a negative value that is then floored at
                    ' 0.
                    _d52 = (SD - (Uma * 3)) * (CP / 100) * (DiasCuotaExcedente)

                    If _d52 < 0 Then _d52 = 0

                    ' These two parts charge the full integrated salary at CPP and CRP percent for
                    ' their day counts, with no cap.
                    _d54 = SD * (CPP / 100) * (DiasPrestacionesDinero)
                    _d56 = SD * (CRP / 100) * (DiasGastosMedicos)

                    ' The salary is capped at IV times Uma. For example, IV 25 and Uma 100 give a
                    ' cap of 2500, so an integrated salary of 3000 is charged as 2500 × APR / 100
                    ' × days.
                    If T.SueldoIntegrado >= IV * Uma Then
                        ExentoEnfermedadMaternidad = (Uma * IV) * (APR / 100) * (DiasInvalidezVida)
                    Else
                        ExentoEnfermedadMaternidad = (T.SueldoIntegrado) * (APR / 100) * (DiasInvalidezVida)
                    End If

                    ' Same capping as above, but with SV as the Uma multiple and DV as the
                    ' percent, over the DiasCesantiaVejez days.
                    If T.SueldoIntegrado >= SV * Uma Then
                        ExcedenteEnfermedadMaternidad = (Uma * SV) * (DV / 100) * (DiasCesantiaVejez)
                    Else
                        ExcedenteEnfermedadMaternidad = (T.SueldoIntegrado) * (DV / 100) * (DiasCesantiaVejez)
                    End If

                    If _d52 < 0 Then _d52 = 0

                    ' Concept 52 is the sum of all five parts. 52A gets only the two capped parts,
                    ' so on this path 52A never exceeds 52. The captured path above never writes
                    ' 52A.
                    COLCON.Item("52").Total = _d52 + _d54 + _d56 + ExentoEnfermedadMaternidad + ExcedenteEnfermedadMaternidad
                    COLCON.Item("52A").Total = ExentoEnfermedadMaternidad + ExcedenteEnfermedadMaternidad

                End If

            End If

        Catch ex As Exception
            ' Errors are only shown to the user, not rethrown, so payroll processing continues
            ' after a failure here.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Keeps the 52A total written by d_52_Imss unless the concept is captured, in which case Cap1
    ''' replaces it.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim COL_CON As CLS_COLLECTION_CONCEPTOS

        Try

            COL_CON = mCONCEPTOS

            If COL_CON.Item("52A").Capturado Then
                COL_CON.Item("52A").Total = COL_CON.Item("52A").Cap1
            End If


            ' Exento and Gravado are reset to 0 on every call, whether or not the value was
            ' captured.
            COL_CON.Item("52A").Exento = 0
            COL_CON.Item("52A").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the 52A routine: a captured Cap1 sets the total, and otherwise the existing total
    ''' is left unchanged.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim COL_CON As CLS_COLLECTION_CONCEPTOS

        Try

            COL_CON = mCONCEPTOS

            If COL_CON.Item("52D").Capturado Then
                COL_CON.Item("52D").Total = COL_CON.Item("52D").Cap1
            End If

            ' Both tax splits are cleared on every call, including the captured case.
            COL_CON.Item("52D").Exento = 0
            COL_CON.Item("52D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Links concepts 53 and 45 so that they end with the same total whichever side supplies the
    ''' value.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL_CON As CLS_COLLECTION_CONCEPTOS
        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO

        Try

            COL_CON = mCONCEPTOS
            T = mTRABAJADOR
            P = mPERIODO

            If COL_CON.Item("53").Capturado Then
                COL_CON.Item("53").Total = COL_CON.Item("53").Cap1
                ' A captured value is also written into 45, so the two concepts stay equal instead
                ' of 53 being overwritten from 45.
                COL_CON.Item("45").Total = COL_CON.Item("53").Cap1
            Else
                ' Without a capture, 53 simply copies 45, so 45 must already hold its final total.
                COL_CON.Item("53").Total = COL_CON.Item("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Follows the capture-only pattern: the total changes only when captured, and both tax splits
    ''' are always cleared.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim COL_CON As CLS_COLLECTION_CONCEPTOS

        Try

            COL_CON = mCONCEPTOS

            If COL_CON.Item("53A").Capturado Then
                COL_CON.Item("53A").Total = COL_CON.Item("53A").Cap1
            End If

            ' Exento and Gravado are cleared even when nothing was captured.
            COL_CON.Item("53A").Exento = 0
            COL_CON.Item("53A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: without a capture, the total of 53B stays as it was, and its Exento and
    ''' Gravado are not touched.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL_CON As CLS_COLLECTION_CONCEPTOS
        Dim P As CLS_PERIODO
        Dim T As CLS_TRABAJADORc

        Try

            COL_CON = mCONCEPTOS
            P = mPERIODO
            T = mTRABAJADOR

            If COL_CON.Item("53B").Capturado Then
                COL_CON.Item("53B").Total = COL_CON.Item("53B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: 53C changes only when captured, and its tax splits are left untouched.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim COL_CON As CLS_COLLECTION_CONCEPTOS
        Dim P As CLS_PERIODO
        Dim T As CLS_TRABAJADORc

        Try

            COL_CON = mCONCEPTOS
            P = mPERIODO
            T = mTRABAJADOR

            If COL_CON.Item("53C").Capturado Then
                COL_CON.Item("53C").Total = COL_CON.Item("53C").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 53D as a fixed fraction of concept 53, so d_53_VALES_DESPENSA_ must run first.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL_CON As CLS_COLLECTION_CONCEPTOS
        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO

        Try

            COL_CON = mCONCEPTOS
            T = mTRABAJADOR
            P = mPERIODO

            If COL_CON.Item("53D").Capturado Then
                COL_CON.Item("53D").Total = COL_CON.Item("53D").Cap1
            Else
                ' The total is written only for company key "002" at month end with TipoFactor
                ' SPA, SNA or SMB. For example, a 53 total of 2000 gives 2. In any other case the
                ' existing 53D total is kept.
                If T.ClaveCompania.Trim = "002" And P.IsMesFin And (T.TipoFactor.Trim = "SPA" Or T.TipoFactor.Trim = "SNA" Or T.TipoFactor.Trim = "SMB") Then
                    COL_CON.Item("53D").Total = COL_CON.Item("53").Total * 0.001
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors concept 42 into both 54 and 54A, unless a non-zero capture or the payroll type
    ''' overrides it.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim COL_CON As CLS_COLLECTION_CONCEPTOS
        Dim P As CLS_PERIODO

        Try

            COL_CON = mCONCEPTOS
            P = mPERIODO

            ' A capture whose Cap1 is 0 leaves both 54 and 54A unchanged instead of zeroing them.
            If COL_CON.Item("54").Capturado Then
                If COL_CON.Item("54").Cap1 <> 0 Then
                    COL_CON.Item("54").Total = COL_CON.Item("54").Cap1
                    COL_CON.Item("54A").Total = COL_CON.Item("54").Cap1
                End If
            Else
                COL_CON.Item("54").Total = COL_CON.Item("42").Total
                COL_CON.Item("54A").Total = COL_CON.Item("42").Total
                ' Payroll type 6 forces both totals to 0 after the copy from concept 42.
                If P.TipoNomina = 6 Then
                    COL_CON.Item("54").Total = 0
                    COL_CON.Item("54A").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: 54D changes only when captured.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL_CON As CLS_COLLECTION_CONCEPTOS
        Dim P As CLS_PERIODO
        Dim T As CLS_TRABAJADORc

        Try

            COL_CON = mCONCEPTOS
            P = mPERIODO
            T = mTRABAJADOR

            If COL_CON.Item("54D").Capturado Then
                COL_CON.Item("54D").Total = COL_CON.Item("54D").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the captured amount, or else delegates the amount to the shared
    ''' CalculaPensionAlimenticia calculation using other concept totals from this payroll.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim T As CLS_TRABAJADORc
        Dim COL_CON As CLS_COLLECTION_CONCEPTOS
        Dim P As CLS_PERIODO

        Try
            T = mTRABAJADOR
            COL_CON = mCONCEPTOS
            P = mPERIODO

            If COL_CON.Item("55").Capturado Then
                COL_CON.Item("55").Total = COL_CON.Item("55").Cap1
            Else
                Dim SDICT As Double

                ' Sums three salary-related totals into one argument, while 51A is passed on
                ' separately.
                SDICT = COL_CON.Item("51").Total + COL_CON.Item("51B").Total + COL_CON.Item("51C").Total
                T.LoadKardexBasico()

                ' Passes the company, employee, payroll-type and period keys, the PERC and NOGR
                ' totals and the 52 total, plus six zero arguments. It therefore relies on
                ' d_52_Imss and the 51 concepts having run first.
                COL_CON.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(T.ClaveCompania, T.Clave, P.TipoNomina, P.Clave, COL_CON.Item("PERC").Total, SDICT, COL_CON.Item("51A").Total,
                COL_CON.Item("52").Total, 0, 0, 0, 0, 0, 0, COL_CON.Item("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Computes the concept 56 credit discount by credit type: a percent of salary (types 1 and
        ' 4), a fixed monthly amount (type 2), or a multiple of a factor spread over Dias_Bim
        ' (type 3).
        Dim Concepto As CLS_CONCEPTO
        Dim ValorBase As Double
        Dim P As CLS_PERIODO
        Dim ANU As CLS_COLLECTION_CONCEPTOS
        Dim Uma As Double
        Dim UmaCalculo As Double
        Dim FactorCalculo As Object
        Dim ValorCredito As Double = 0
        Dim dr() As DataRow
        Dim T As CLS_TRABAJADORc
        Dim _Val As Double
        Dim DiasMes As Double
        Dim BonoConfianza As Integer
        Dim NumDiasCalculo As Double

        Try
            P = mPERIODO
            ANU = mANUALES
            T = mTRABAJADOR
            ' Employees with CategoriaFactor "C" use a 30-day month, and everyone else uses the
            ' real length of the period's starting month.
            DiasMes = IIf(T.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(P.FechaInicial.Year, P.FechaInicial.Month))

            BonoConfianza = 0

            ' Same extra-day rule as in d_52_Imss, except that the operacion check is absent.
            If DateTime.DaysInMonth(P.FechaInicial.Year, P.FechaInicial.Month) = 31 And (Mid$(mPERIODO.Categoria, 1, 1) = "Q" Or Mid$(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                BonoConfianza = 1
            End If
            Concepto = mCONCEPTOS.Item("56")

            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            Else

                ' Tipo_mov_infonavit equal to 1 zeroes the discount. Credit types outside 1 to 4
                ' leave the total unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' The proportional mode starts from the employee's DiasCalculoInfonavit
                        ' and removes one day for each matching absence or incapacity row.
                        If mTRABAJADOR.InfonavitProporcional Then
                            NumDiasCalculo = mTRABAJADOR.DiasCalculoInfonavit

                            ''Inicio Descontar Faltas por DD Enfermedad
                            Dim DiasDescInfo As Integer
                            Dim filtro As String
                            Dim Drfalt() As DataRow

                            ' Matches absence rows of the types F, O, P, R and S from the credit
                            ' start date to the period end. Each row counts as one day.
                            filtro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(T.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(P.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            Drfalt = gdtFALTAS.Select(filtro)
                            DiasDescInfo = Drfalt.Length

                            ' Incapacity rows of the types I, M and T over the same date span add
                            ' to the same count.
                            filtro = "(CLAVE_TRABAJADOR='" & T.Clave.Trim & "') and (FECHA>='" & Format(T.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(P.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            Drfalt = gdtINCAPACIDADES.Select(filtro)
                            DiasDescInfo += Drfalt.Length
                            ''Fin Descontar Faltas por DD Enfermedad
                            NumDiasCalculo -= DiasDescInfo

                            ' The day count is floored at 0, so more excluded days than available
                            ' days gives a 0 discount.
                            If NumDiasCalculo <= 0 Then NumDiasCalculo = 0
                        Else
                            ' The non-proportional mode counts the DNOM, DVAC, DIASC, DPEND and
                            ' SEPD days, plus the extra day when it applies.
                            NumDiasCalculo = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                            NumDiasCalculo = NumDiasCalculo + BonoConfianza
                        End If
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' For credits granted on or before the fixed cutoff date, a
                            ' ValorCredito of 20, 25 or 30 selects the matching percent column of
                            ' the row whose range holds the salary in Uma multiples. For example,
                            ' a salary of 450 with Uma 100 gives 4.5. If no row matches,
                            ' ValorCredito stays 0 and the discount is 0.
                            If mTRABAJADOR.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                                Uma = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                _Val = mTRABAJADOR.SueldoIntegrado / Uma
                                dr = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & CStr(_Val) & " AND Rango_superior >= " & CStr(_Val))
                                If dr.Length > 0 Then
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        ValorCredito = dr(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        ValorCredito = dr(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        ValorCredito = dr(0)("30%")
                                    Else
                                        ValorCredito = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ValorCredito = mTRABAJADOR.ValorCredito
                            End If

                            ' The percent applies to the integrated salary times the days. For
                            ' example, 20 percent × 450 × 15 days / 100 gives 1350.
                            Concepto.Total = ValorCredito * (mTRABAJADOR.SueldoIntegrado * NumDiasCalculo) / 100
                            ValorBase = (mTRABAJADOR.SueldoIntegrado * DiasMes * (ValorCredito / 100))
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' A fixed monthly amount is prorated by days. For example, 3000 / 30 ×
                            ' 15 days gives 1500.
                            Concepto.Total = ((mTRABAJADOR.ValorCredito / DiasMes) * NumDiasCalculo)
                            ValorBase = (mTRABAJADOR.ValorCredito)
                            ValorBase = (ValorBase / 30) * DiasMes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' The factor is FactorSubcidio when it is positive, otherwise the UMA
                            ' or minimum wage. Factor × ValorCredito × 2 is spread over Dias_Bim
                            ' days. For example, 100 × 15 × 2 / 60 × 15 days gives 750.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                FactorCalculo = gPARAMS02.FactorSubcidio
                                Concepto.Total = ((FactorCalculo * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * NumDiasCalculo
                                ValorBase = FactorCalculo * mTRABAJADOR.ValorCredito
                                ValorBase = (ValorBase / 30) * DiasMes
                            Else
                                UmaCalculo = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Concepto.Total = ((UmaCalculo * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * NumDiasCalculo
                                ValorBase = UmaCalculo * mTRABAJADOR.ValorCredito
                                ValorBase = (ValorBase / 30) * DiasMes
                            End If
                        End If
                    End If
                Else
                    Concepto.Total = 0
                End If

            End If

        Catch ex As Exception
            ' The message label differs from the method name, which matters when searching logs or
            ' screenshots for this routine.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: 56B changes only when captured, and its tax splits are left untouched.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL_CON As CLS_COLLECTION_CONCEPTOS
        Dim P As CLS_PERIODO
        Dim T As CLS_TRABAJADORc

        Try

            COL_CON = mCONCEPTOS
            P = mPERIODO
            T = mTRABAJADOR

            If COL_CON.Item("56B").Capturado Then
                COL_CON.Item("56B").Total = COL_CON.Item("56B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

End Class
