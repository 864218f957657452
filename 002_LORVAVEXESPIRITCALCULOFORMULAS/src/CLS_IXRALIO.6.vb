' Calculates payroll deductions and employer contributions, each function handling one concept
' code in the shared concept collection. Each function first checks whether the concept was
' captured. If so, a captured value (Cap1, then Cap2, then Cap3) becomes the Total. If not, the
' Total is computed from the worker, the period, rate tables and the Totals of other concepts.
' Those inputs must already be set, so concepts such as 01, 42, 45, 45A, 52 and PERC have to be
' calculated before the functions that read them. Every function catches its own exceptions, shows
' the message in a message box and returns Nothing, so concepts written before the failure keep
' their new Totals.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports System.Math
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms

Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes concept 52 from the current period's day concepts and the employer rates in
    ''' dbPORCIMSS. It sums an IMSS surplus term, two salary-based terms and two capped terms. A
    ''' captured 52 skips all of this. Workers whose integrated salary is below the minimum-wage
    ''' threshold get 0. For SAB workers in company 003, branch 043, it also writes the negated
    ''' result to 52D.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim nDiasAusentismo As Integer
        Dim nDiasFaltas As Integer
        Dim nDiasTrab As Integer
        Dim mCONCEPTOSN As CLS_COLLECTION_CONCEPTOS
        Dim nDiasPeriodo As Integer
        Try
            Dim nDiasIncapacidad As Integer
            Dim nDiasCapturados As Integer
            Dim dsdPATRONAL As Double = 0
            Dim nDiasAus As Integer
            Dim nDiasDescuento As Integer
            Dim nDiasIncap As Integer
            Dim nDiasIncap_rec As Integer
            Dim nDiasFalt As Integer
            Dim nDiasAusPat As Integer
            Dim nDiasAusObr As Integer
            Dim nDiasIncObr As Integer
            Dim nDiasIncPat As Integer
            Dim nDiasFalObr As Integer
            Dim nDiasFalPat As Integer
            Dim gConc As CLS_CONCEPTO
            Dim mPERIODOANT As CLS_PERIODO
            Dim mCONCEPTOSANT As CLS_COLLECTION_CONCEPTOS
            Dim nDiasImss As Double
            Dim nDiasDespensa As Double
            Dim nDiasTarde As Double
            Dim prctPATIMSS As Double
            Dim prctPATRCAV As Double
            Dim prctPATINFO As Double
            Dim prctPATEDO As Double
            Dim MontoPatronalImss As Double
            Dim MontoPatronalRCAV As Double
            Dim MontoPatronalInfonavit As Double
            Dim MontoPatronalEstatal As Double
            Dim cvt As Double
            Dim ivt As Double
            Dim cvst As Integer
            Dim ivst As Integer


            mCONCEPTOSN = mCONCEPTOS
            mPERIODOANT = mPERIODO

            Dim mTRABAJADORANT As CLS_TRABAJADORc
            Dim SalarioDiarioTope As Double

            mTRABAJADORANT = mTRABAJADOR
            mCONCEPTOSANT = mANUALES

            ' The daily base is the UMA daily value. It is tripled for the IMSS surplus and
            ' multiplied by ivst and cvst to form the two salary caps further down.
            SalarioDiarioTope = gPARAMS02.UMA_Diario

            Dim SalarioMinimo As Double
            SalarioMinimo = gPARAMS02.UMA_Diario

            nDiasPeriodo = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


            ' Monthly absence days from the accumulated collection, less the monthly
            ' incapacity-type days (DINCAP, DIASM, DIAST), so only plain absences remain.
            nDiasAusObr = mCONCEPTOSANT("DAUS").AcumuladoMensual
            nDiasAusObr = nDiasAusObr - (mCONCEPTOSANT("DINCAP").AcumuladoMensual + mCONCEPTOSANT("DIASM").AcumuladoMensual + mCONCEPTOSANT("DIAST").AcumuladoMensual)

            ' nDiasAusentismo is not assigned before this test, so it holds 0 and the Else branch
            ' runs. That zeroes nDiasAusObr, and nDiasAusPat becomes just the current period's net
            ' absences.
            If nDiasAusentismo >= 7 Then
                nDiasAusObr = nDiasAusObr - 7
            Else
                nDiasAusObr = 0
            End If
            ' Net absences for this period: DAUS minus the three incapacity-type concepts. For
            ' example, DAUS 2 and DINCAP 1 give 1.
            nDiasAus = mCONCEPTOSN("DAUS").Total
            nDiasAus = nDiasAus - (mCONCEPTOSN("DINCAP").Total + mCONCEPTOSN("DIASM").Total + mCONCEPTOSN("DIAST").Total)
            ' Negative sums are clamped to 0 so that larger incapacity totals cannot turn absences
            ' negative.
            nDiasAusPat = nDiasAusObr + nDiasAus
            nDiasAusPat = IIf(nDiasAusPat < 0, 0, nDiasAusPat)

            ' Paid days in the period are the sum of the six day concepts. This is the day base
            ' that every contribution below is scaled from.
            nDiasTrab = mCONCEPTOSN("DVIG").Total + mCONCEPTOSN("DVAC").Total + mCONCEPTOSN("DPEND").Total + mCONCEPTOSN("DIASC").Total + mCONCEPTOSN("SEPD").Total + mCONCEPTOSN("DPXP").Total
            gConc = mCONCEPTOS("52")

            ' The first three counts subtract both net absences and incapacity days; FalPat and
            ' Incap subtract only incapacity days. Example: 15 paid days, DAUS 2, DINCAP 1 gives
            ' nDiasAus 1, nDiasIncObr/IncPat/FalObr = 15 - 1 - 1 = 13, and nDiasFalPat/Incap = 15
            ' - 1 = 14.
            nDiasIncObr = nDiasTrab - nDiasAus - (mCONCEPTOSN("DINCAP").Total + mCONCEPTOSN("DIASM").Total + mCONCEPTOSN("DIAST").Total)
            nDiasIncPat = nDiasTrab - nDiasAus - (mCONCEPTOSN("DINCAP").Total + mCONCEPTOSN("DIASM").Total + mCONCEPTOSN("DIAST").Total)
            nDiasFalObr = nDiasTrab - nDiasAus - (mCONCEPTOSN("DINCAP").Total + mCONCEPTOSN("DIASM").Total + mCONCEPTOSN("DIAST").Total)
            nDiasFalPat = nDiasTrab - (mCONCEPTOSN("DINCAP").Total + mCONCEPTOSN("DIASM").Total + mCONCEPTOSN("DIAST").Total)
            nDiasIncap = nDiasTrab - (mCONCEPTOSN("DINCAP").Total + mCONCEPTOSN("DIASM").Total + mCONCEPTOSN("DIAST").Total)

            ' When absences use up all paid days, every day count is forced to 0. Every
            ' contribution formula multiplies by one of these counts, so all terms then come out
            ' 0.
            If nDiasTrab - nDiasAus <= 0 Then
                nDiasIncObr = 0
                nDiasIncPat = 0
                nDiasFalObr = 0
                nDiasFalPat = 0
                nDiasIncap = 0

            End If

            ' For a captured 52, the first non-zero of Cap1, Cap2, Cap3 becomes the Total, and all
            ' zero gives 0. Only a Cap1 value is also added to DNOM; Cap2 and Cap3 are not.
            If gConc.Capturado Then
                If gConc.Cap1 <> 0 Then
                    gConc.Total = gConc.Cap1
                    mCONCEPTOS("DNOM").Total = mCONCEPTOS("DNOM").Total + gConc.Cap1
                Else
                    If gConc.Cap2 <> 0 Then
                        gConc.Total = gConc.Cap2
                    Else
                        If gConc.Cap3 <> 0 Then
                            gConc.Total = gConc.Cap3
                        Else
                            gConc.Total = 0
                        End If
                    End If
                End If

            Else
                ' Below the minimum wage times the factor shown, concept 52 is set to 0. The
                ' function then exits, so 52A and 52D keep their previous values.
                If mTRABAJADOR.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mCONCEPTOS("52").Total = 0
                    Exit Function
                End If
                Dim mDVac As Double
                Dim DPEND As Double
                Dim DFS As Integer
                Dim dbRow As DataRow
                Dim vpdt As DataRow()
                mDVac = mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total

                mDVac = mDVac / 365
                DPEND = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total)
                DPEND = DPEND / (nDiasTrab)
                Dim SDC As Double
                SDC = mTRABAJADOR.SueldoIntegrado
                Dim PrcCPT As Double
                Dim PrcPDT As Double
                Dim PrcCRPT As Double
                Dim nDiasHabiles As Double


                ' Picks the newest rate row dated on or before the period's start date, so
                ' recalculating a past period uses the rates valid for that period. With no
                ' matching row every rate stays 0 and every contribution below comes out 0.
                vpdt = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                If vpdt.Length > 0 Then
                    dbRow = vpdt(0)
                    ' DBNull columns become 0. With Option Strict Off the column values convert
                    ' implicitly, so cvst and ivst, being Integer, receive rounded whole numbers.
                    PrcCPT = IIf(Not IsDBNull(dbRow("cpt")), dbRow("cpt"), 0)
                    PrcPDT = IIf(Not IsDBNull(dbRow("pdt")), dbRow("pdt"), 0)
                    PrcCRPT = IIf(Not IsDBNull(dbRow("crpt")), dbRow("crpt"), 0)
                    ivt = IIf(Not IsDBNull(dbRow("ivt")), dbRow("ivt"), 0)
                    cvt = IIf(Not IsDBNull(dbRow("cvt")), dbRow("cvt"), 0)
                    cvst = IIf(Not IsDBNull(dbRow("cvst")), dbRow("cvst"), 0)
                    ivst = IIf(Not IsDBNull(dbRow("ivst")), dbRow("ivst"), 0)
                End If
                Dim DVT As Integer
                Dim DINCAPPAT As Integer
                Dim DINCAPTRAB As Integer

                DVT = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("SEPD").Total + DFS + mCONCEPTOS("DPXP").Total
                DINCAPTRAB = mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total
                DINCAPPAT = mCONCEPTOS("DAUS").Total - DINCAPTRAB

                DVT = IIf(DVT <= 0, 0, DVT)
                DINCAPTRAB = IIf(DINCAPTRAB <= 0, 0, DINCAPTRAB)
                DINCAPPAT = IIf(DINCAPPAT <= 0, 0, DINCAPPAT)


                If nDiasAusPat > 7 Then

                End If
                If (DVT < (DINCAPTRAB + DINCAPPAT)) Then
                    DINCAPTRAB = 0
                End If

                Dim IMSS_SM As Double

                ' Applies PrcCPT only to the part of the integrated salary above three times the
                ' UMA. Example: SDC 450, UMA 100, PrcCPT 1.1, 13 days gives (450 - 300) × 0.011 ×
                ' 13 = 21.45. Salaries at or below three UMAs give a negative product, which is
                ' clamped to 0.
                IMSS_SM = (SDC - (SalarioDiarioTope * 3)) * (PrcCPT / 100) * nDiasIncObr
                If IMSS_SM < 0 Then IMSS_SM = 0
                ' These two terms apply their rates to the full integrated salary, using
                ' nDiasIncPat and nDiasFalObr, which hold the same value. Example: SDC 450, PrcPDT
                ' 1.05, 13 days gives 61.425.
                MontoPatronalImss = SDC * (PrcPDT / 100) * nDiasIncPat
                MontoPatronalRCAV = SDC * (PrcCRPT / 100) * nDiasFalObr


                ' The salary is capped at ivst UMAs. Example: ivst 25, UMA 100 caps at 2500, so a
                ' 3000 salary is charged on 2500. If no rate row was found, ivst is 0, this branch
                ' is taken and the term is 0.
                If mTRABAJADOR.SueldoIntegrado >= ivst * SalarioDiarioTope Then
                    MontoPatronalInfonavit = SalarioDiarioTope * ivst * (ivt / 100) * nDiasFalPat
                Else
                    MontoPatronalInfonavit = mTRABAJADOR.SueldoIntegrado * (ivt / 100) * nDiasFalPat
                End If


                ' Same cap rule with cvst and cvt, but over nDiasIncap, which, unlike most of the
                ' counts above, does not subtract plain absences.
                If mTRABAJADOR.SueldoIntegrado >= cvst * SalarioDiarioTope Then
                    MontoPatronalEstatal = SalarioDiarioTope * cvst * (cvt / 100) * nDiasIncap
                Else
                    MontoPatronalEstatal = mTRABAJADOR.SueldoIntegrado * (cvt / 100) * nDiasIncap
                End If

                If IMSS_SM < 0 Then IMSS_SM = 0
                ' The five terms are summed into 52, and 52A is reset to 0 on every computed run.
                mCONCEPTOS("52").Total = (IMSS_SM + MontoPatronalImss + MontoPatronalRCAV + MontoPatronalInfonavit + MontoPatronalEstatal)
                mCONCEPTOS("52A").Total = 0
                ' Only SAB workers in company 003, branch 043 get 52D set to the negative of 52;
                ' other workers' 52D is left as it was.
                If mTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        mCONCEPTOS("52D").Total = mCONCEPTOS("52").Total * (-1)
                    End If
                End If
            End If
        Catch errLOparam As Exception
            ' Any failure above, such as a missing concept key, is reported here. Concepts already
            ' written keep their new Totals.
            MessageBox.Show("d_52_IMSS_ : " & errLOparam.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 53 mirrors other concepts, so 45 and 45A must already be calculated. A captured 53
    ''' overwrites 45 with Cap1 and returns early.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSN As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOSN = mCONCEPTOS
            If mCONCEPTOSN("53").Capturado Then
                mCONCEPTOSN("53").Total = mCONCEPTOSN("53").Cap1
                mCONCEPTOSN("45").Total = mCONCEPTOSN("53").Cap1
                Return Nothing
            End If
            ' Not captured: 53 is the sum of 45 and 45A.
            mCONCEPTOSN("53").Total = mCONCEPTOSN("45").Total + mCONCEPTOSN("45A").Total
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 53B to Cap1 only when all of these hold: it is captured, the period category starts
    ''' with Q, the worker is in company 003, branch 043, the period starts a month, and
    ''' CategoriaFactor starts with S. Otherwise 53B keeps its previous Total.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_B_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSN As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODON As CLS_PERIODO
        Dim mTRABAJADORN As CLS_TRABAJADORc
        Try
            mCONCEPTOSN = mCONCEPTOS
            mPERIODON = mPERIODO
            Dim SalMinimo As Boolean
            mTRABAJADORN = mTRABAJADOR

            If mCONCEPTOSN("53B").Capturado Then
                ' VB's And does not short-circuit, so every operand is evaluated and any Nothing
                ' string among them raises an error that the Catch reports.
                If Mid(mPERIODON.Categoria.Trim, 1, 1) = "Q" And mTRABAJADORN.ClaveCompania.Trim = "003" And mTRABAJADORN.ClaveSucursal.Trim = "043" Then
                    If mPERIODON.IsMesInicio Then
                        SalMinimo = Mid(mTRABAJADORN.CategoriaFactor, 1, 1) = "S"
                        If SalMinimo Then
                            mCONCEPTOSN("53B").Total = mCONCEPTOSN("53B").Cap1
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_B_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 53B applied to concept 53C: Cap1 is taken only under the same category,
    ''' company, branch, month-start and S-factor conditions, otherwise the Total is untouched.
    ''' </summary>
    Public Function d_53C_CUOTA_SINDICAL_C_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSN As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODON As CLS_PERIODO
        Dim mTRABAJADORN As CLS_TRABAJADORc
        Try
            mCONCEPTOSN = mCONCEPTOS
            mPERIODON = mPERIODO
            Dim SalMinimo As Boolean
            mTRABAJADORN = mTRABAJADOR
            If mCONCEPTOSN("53C").Capturado Then
                If Mid(mPERIODON.Categoria.Trim, 1, 1) = "Q" And mTRABAJADORN.ClaveCompania.Trim = "003" And mTRABAJADORN.ClaveSucursal.Trim = "043" Then
                    If mPERIODON.IsMesInicio Then
                        SalMinimo = Mid(mTRABAJADORN.CategoriaFactor, 1, 1) = "S"
                        If SalMinimo Then
                            mCONCEPTOSN("53C").Total = mCONCEPTOSN("53C").Cap1
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTA_SINDICAL_C_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 54 and its twin 54A always receive the same value. 54 is taken from captured Cap1 or
    ''' from concept 42, so 42 must be calculated first.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSN As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTOSN = mCONCEPTOS
            If mCONCEPTOSN("54").Capturado Then
                ' A captured 54 with Cap1 of 0 leaves both 54 and 54A at whatever they held.
                If mCONCEPTOSN("54").Cap1 <> 0 Then
                    mCONCEPTOSN("54").Total = mCONCEPTOSN("54").Cap1
                    mCONCEPTOSN("54A").Total = mCONCEPTOSN("54").Cap1
                End If
            Else
                mCONCEPTOSN("54").Total = mCONCEPTOSN("42").Total
                mCONCEPTOSN("54A").Total = mCONCEPTOSN("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 55 is Cap1 when captured; otherwise it is delegated to CalculaPensionAlimenticia.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSN As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODON As CLS_PERIODO
        Dim mTRABAJADORN As CLS_TRABAJADORc
        Dim PorcentajePension As Double
        Try
            mTRABAJADORN = mTRABAJADOR
            mCONCEPTOSN = mCONCEPTOS
            mPERIODON = mPERIODO
            If mCONCEPTOSN("55").Capturado Then
                mCONCEPTOSN("55").Total = mCONCEPTOSN("55").Cap1
            Else
                ' The basic kardex is loaded on the worker before the calculation call. The call
                ' receives PERC, 51, 51A and 52, so those, including d_52_Imss, must run before
                ' this function; the last five arguments are passed as 0.
                mTRABAJADORN.LoadKardexBasico()
                mCONCEPTOSN("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADORN.ClaveCompania, mTRABAJADORN.Clave,
                                                                                 mPERIODON.TipoNomina, mPERIODON.Clave,
                                                                                 mCONCEPTOSN("PERC").Total, mCONCEPTOSN("51").Total, mCONCEPTOSN("51A").Total, mCONCEPTOSN("52").Total,
                                                                                 0, 0, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 56 from the worker's credit type (1 to 4). It uses day counts that are
    ''' either the worker's own proportional days net of incapacity records or the period's paid
    ''' days net of DINCAP. A captured 56 uses the first non-zero of Cap1, Cap2, Cap3.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim PDT As Double
        Dim DVGAusenteGoce As Double
        Dim nDiasPeriodo As Double
        Dim vpdt As DataRow()


        Dim gConc As CLS_CONCEPTO
        Dim aIncap As Double
        Dim DINCAP As Integer

        Dim mPERIODON As CLS_PERIODO

        Dim PorcentajeCredito As Double = 0


        Dim vDESCUENTO As DataRow()

        Dim Base As Double
        Dim mANUALESN As CLS_COLLECTION_CONCEPTOS

        Dim DINFONAVIT As Double

        Dim AlicuotaDiaria As Double
        Dim DVT As Double
        Dim dbRow As DataRow
        Dim n As Integer
        Dim sqlIncap As String
        Dim Acumulado As Double

        Dim gTrabajador As CLS_TRABAJADORc
        Dim Proporcion As Double
        Dim vMINIMO As Double
        Dim Factores As DataRow()
        Dim IntegradoSM As Double

        Try

            mPERIODON = mPERIODO
            mANUALESN = mANUALES
            gTrabajador = mTRABAJADOR

            nDiasPeriodo = Date.DaysInMonth(mPERIODON.FechaInicial.Year, mPERIODON.FechaInicial.Month)
            gConc = mCONCEPTOS("56")

            If gConc.Capturado Then
                If gConc.Cap1 <> 0 Then
                    gConc.Total = gConc.Cap1
                Else
                    If gConc.Cap2 <> 0 Then
                        gConc.Total = gConc.Cap2
                    Else
                        If gConc.Cap3 <> 0 Then
                            gConc.Total = gConc.Cap3
                        Else
                            gConc.Total = 0
                        End If
                    End If
                End If
            Else
                ' Tipo_mov_infonavit 1 forces 56 to 0 and exits. Any credit type outside 1 to 4
                ' leaves the Total unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    gConc.Total = 0
                    Exit Function
                End If


                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                    If mTRABAJADOR.InfonavitProporcional Then
                        ' Proportional mode starts from the worker's stored day count and
                        ' subtracts one day for each incapacity row of type I, M or T dated from
                        ' the credit start through the period end. Rows are counted, not their day
                        ' values, and the result is floored at 0.
                        DINFONAVIT = mTRABAJADOR.DiasCalculoInfonavit
                        'Obtener dias de incapacidades.
                        n = 0
                        sqlIncap = "(CLAVE_TRABAJADOR='" & gTrabajador.Clave.Trim & "') and (FECHA>='" & Format(gTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODON.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        vDESCUENTO = gdtINCAPACIDADES.Select(sqlIncap)
                        n += vDESCUENTO.Length
                        DINFONAVIT = DINFONAVIT - n
                        If DINFONAVIT <= 0 Then DINFONAVIT = 0
                    Else
                        ' Non-proportional mode uses the period's paid day concepts (without DPXP)
                        ' minus DINCAP, floored at 0.
                        DINFONAVIT = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                        DINFONAVIT = DINFONAVIT - mCONCEPTOS("DINCAP").Total
                        If DINFONAVIT <= 0 Then DINFONAVIT = 0
                    End If
                    nDiasPeriodo = mTRABAJADOR.DiasTopeInfonavit


                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                        '4) FACTORES DE DESCUENTO 

                        If gTrabajador.FechaOtorgamiento <= "30/1/1998" Then
                            vMINIMO = GetSalarioMinimo_(gTrabajador, mPERIODON)
                            'Obtener factor de descuento.
                            Proporcion = gTrabajador.SueldoIntegrado / vMINIMO
                            Factores = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Proporcion & " AND Rango_superior >= " & Proporcion)

                            If Factores.Length > 0 Then
                                ' Credit values 20, 25 and 30 select the matching percentage
                                ' column. Any other value, no matching row, or a later grant date
                                ' uses ValorCredito directly as the percentage.
                                If gTrabajador.ValorCredito = 20 Then
                                    PorcentajeCredito = Factores(0)("20%")
                                ElseIf gTrabajador.ValorCredito = 25 Then
                                    PorcentajeCredito = Factores(0)("25%")
                                ElseIf gTrabajador.ValorCredito = 30 Then
                                    PorcentajeCredito = Factores(0)("30%")
                                Else
                                    PorcentajeCredito = mTRABAJADOR.ValorCredito
                                End If
                            Else
                                PorcentajeCredito = mTRABAJADOR.ValorCredito
                            End If
                        Else
                            PorcentajeCredito = mTRABAJADOR.ValorCredito
                        End If
                        ' Percentage of salary over the days. Example: 20 × (300 × 15) / 100 =
                        ' 900.
                        gConc.Total = (PorcentajeCredito * (mTRABAJADOR.SueldoIntegrado * DINFONAVIT)) / 100
                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        ' Type 2 spreads twice ValorCredito over the period's PeriodosBimestre,
                        ' then divides by 7 to get a daily amount. Example: 700 × 2 / 8 = 175, /7
                        ' = 25, × 14 days = 350.
                        AlicuotaDiaria = (mTRABAJADOR.ValorCredito * 2) / mPERIODON.PeriodosBimestre
                        AlicuotaDiaria = AlicuotaDiaria / 7
                        gConc.Total = (AlicuotaDiaria * DINFONAVIT)
                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        ' Type 3 uses the same spreading, but multiplies ValorCredito by the UMA
                        ' when Aplica_Uma is "SI", or by the minimum wage otherwise.
                        IntegradoSM = IIf(gTrabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, _
                                   gPARAMS02.SalarioMinimoDf)
                        AlicuotaDiaria = (IntegradoSM * mTRABAJADOR.ValorCredito) * 2 / mPERIODON.PeriodosBimestre
                        AlicuotaDiaria = AlicuotaDiaria / 7
                        gConc.Total = (AlicuotaDiaria * DINFONAVIT)
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 56A takes the first non-zero of Cap1, Cap2, Cap3 whether or not it is flagged as
    ''' captured. When all three are 0 the Total is left untouched rather than reset.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSN As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOSN = mCONCEPTOS
            If mCONCEPTOSN("56A").Cap1 <> 0 Then
                mCONCEPTOSN("56A").Total = mCONCEPTOSN("56A").Cap1
            Else
                If mCONCEPTOSN("56A").Cap2 <> 0 Then
                    mCONCEPTOSN("56A").Total = mCONCEPTOSN("56A").Cap2
                Else
                    If mCONCEPTOSN("56A").Cap3 <> 0 Then
                        mCONCEPTOSN("56A").Total = mCONCEPTOSN("56A").Cap3
                        Exit Function
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56C follows the same rule as 56A: the first non-zero of Cap1, Cap2, Cap3 wins
    ''' regardless of the captured flag, and all zeros leave the Total unchanged.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOSN As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOSN = mCONCEPTOS
            If mCONCEPTOSN("56C").Cap1 <> 0 Then
                mCONCEPTOSN("56C").Total = mCONCEPTOSN("56C").Cap1
            Else
                If mCONCEPTOSN("56C").Cap2 <> 0 Then
                    mCONCEPTOSN("56C").Total = mCONCEPTOSN("56C").Cap2
                Else
                    If mCONCEPTOSN("56C").Cap3 <> 0 Then
                        mCONCEPTOSN("56C").Total = mCONCEPTOSN("56C").Cap3
                        Exit Function
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58 is reset to 0 first, so a run that meets no condition below still yields 0 rather
    ''' than a stale value.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSN As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODON As CLS_PERIODO
        Try
            mCONCEPTOSN = mCONCEPTOS
            mPERIODON = mPERIODO

            mCONCEPTOSN("58").Total = 0
            If mCONCEPTOSN("58").Capturado Then
                If mCONCEPTOSN("58").Cap1 <> 0 Then
                    mCONCEPTOSN("58").Total = mCONCEPTOSN("58").Cap1
                Else
                    mCONCEPTOSN("58").Total = 0
                End If
            Else
                ' Uncaptured, the fixed union fee from gPARAMS02 is charged only at month end,
                ' only to CategoriaFactor "S", and only when concept 01 is positive; 01 must
                ' therefore be calculated before this.
                If mPERIODON.IsMesFin Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mCONCEPTOSN("01").Total > 0 Then
                        mCONCEPTOSN("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike 58, concept 58A is not reset. Captured, it takes Cap1 or 0.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSN As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTOSN = mCONCEPTOS

            If mCONCEPTOSN("58A").Capturado Then
                If mCONCEPTOSN("58A").Cap1 <> 0 Then
                    mCONCEPTOSN("58A").Total = mCONCEPTOSN("58A").Cap1
                Else
                    mCONCEPTOSN("58A").Total = 0
                End If
            Else
                ' Uncaptured, the enrolment fee applies to CategoriaFactor "S" workers whose
                ' annual PERC accumulation is still 0. In every other case the previous Total
                ' remains.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                    mCONCEPTOSN("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58B has no computed path. It is reset to 0 and then replaced only by a non-zero
    ''' captured Cap1.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSN As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODON As CLS_PERIODO


        Try
            mCONCEPTOSN = mCONCEPTOS
            mPERIODON = mPERIODO
            mCONCEPTOSN("58B").Total = 0

            If mCONCEPTOSN("58B").Capturado Then
                If mCONCEPTOSN("58B").Cap1 <> 0 Then
                    mCONCEPTOSN("58B").Total = mCONCEPTOSN("58B").Cap1
                Else
                    mCONCEPTOSN("58B").Total = 0
                End If
                Exit Function
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

End Class
