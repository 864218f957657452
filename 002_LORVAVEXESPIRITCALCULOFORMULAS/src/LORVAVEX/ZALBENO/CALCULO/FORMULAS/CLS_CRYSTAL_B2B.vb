' Computes payroll deduction concepts by changing the Total, Exento and Gravado values of concept
' objects in the concepts collection passed to each function. None of the functions returns a
' value, so results travel only through those objects. Most functions first honour a captured
' entry, where a manually entered Cap1, or the first nonzero of Cap1 to Cap3, replaces any
' calculation. Several functions read totals set by others, so call order matters: d_52_Imss fills
' 52 and 52A before d_52A can override 52A, d_53 must run before d_53D, and 52 must be final
' before d_55. Rates and parameters come from the globals gPARAMS02, dbPORCIMSS and MOD_TABLAS,
' and each function catches its own exceptions and shows them in a message box instead of
' rethrowing.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports CN_Negocios
Imports CN_DATOS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO
Imports LORVAVEX.ZALBENO.CALCULO

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_B2B : Implements I_FORMULARIO

#Region " Conceptos Deducciones "

    ''' <summary>
    ''' Builds deduction 52 as the sum of five contributions, each a rate from the latest dbPORCIMSS
    ''' row times a daily salary base times a day count, and stores the last two contributions alone
    ''' in 52A.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cACUMULADOS As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim SUA_mensual As Integer
            Dim FaltasTrabajadas As Integer
            Dim Afy As Integer

            Dim SUA_actual As Integer
            Dim UMA As Double
            Dim UMA_Actual As Double

            '---------------------------------
            UMA = gPARAMS02.UMA_Diario
            UMA_Actual = gPARAMS02.UMA_Diario

            Dim iDiasMes As Integer
            ' The day count of the month containing the period start is used only for the 31-day
            ' test that can add one paid day.
            iDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            '------------------------------------
            SUA_mensual = mANUALES("DAUS").AcumuladoMensual
            ' Subtracts the monthly accumulations of DINCAP, DIASM and DIAST from the monthly DAUS
            ' accumulation.
            SUA_mensual = SUA_mensual - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)
            If Afy >= 7 Then
                SUA_mensual = SUA_mensual - 7
            Else
                SUA_mensual = 0
            End If

            SUA_actual = mCONCEPTOS("DAUS").Total
            ' Applies the same subtraction to the current period's totals of DAUS, DINCAP, DIASM
            ' and DIAST.
            SUA_actual = SUA_actual - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

            Dim SUATotal As Integer

            SUATotal = SUA_mensual + SUA_actual
            ' IIf clamps a negative day count to zero.
            SUATotal = IIf(SUATotal < 0, 0, SUATotal)

            '-------------------------------------
            Dim INC As Integer
            Dim VacBono As Integer

            Dim SUA_TOTAL_MES As Integer

            ' Base days for the contribution terms are the DVIG and DPEND totals; assigning totals
            ' to Integer variables rounds any fraction.
            SUA_TOTAL_MES = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total


            Dim VACPAG As Integer
            VACPAG = 0

            ' Adds one day only when all of these hold: the month has 31 days, the period category
            ' starts with Q or M, the period ends a month, the worker's CategoriaFactor is C, and
            ' PagoConfianza is set. For example, 15 base days become 16.
            If ((iDiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin) And cTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                VACPAG = 1
            Else
                VACPAG = 0
            End If

            Dim cCONCEPTOS52 As CLS_CONCEPTO = mCONCEPTOS("52")

            SUA_TOTAL_MES = (SUA_TOTAL_MES + VACPAG)

            ' INC, SUA_mensual and VacBono receive the same value, the base days minus the current
            ' DINCAP, DIASM and DIAST totals. For example, 16 base days with 2 of those days gives
            ' 14 for each.
            INC = SUA_TOTAL_MES - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            SUA_mensual = SUA_TOTAL_MES - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            VacBono = SUA_TOTAL_MES - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)


            ' FaltasTrabajadas takes SUA_actual before the next line overwrites it, so these two
            ' lines must stay in this order. For example, 16 base days minus 14 minus 2 gives 0.
            FaltasTrabajadas = SUA_TOTAL_MES - SUA_actual - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            SUA_actual = SUA_TOTAL_MES - SUA_actual - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

            INC = IIf(INC < 0, 0, INC)
            SUA_mensual = IIf(SUA_mensual < 0, 0, SUA_mensual)
            VacBono = IIf(VacBono < 0, 0, VacBono)

            FaltasTrabajadas = IIf(FaltasTrabajadas < 0, 0, FaltasTrabajadas)
            SUA_actual = IIf(SUA_actual < 0, 0, SUA_actual)

            Dim factor As Double


            ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, or 0, and ends the
            ' function, so 52A keeps whatever it held before.
            If cCONCEPTOS52.Capturado Then
                If cCONCEPTOS52.Cap1 <> 0 Then
                    cCONCEPTOS52.Total = cCONCEPTOS52.Cap1
                ElseIf cCONCEPTOS52.Cap2 <> 0 Then
                    cCONCEPTOS52.Total = cCONCEPTOS52.Cap2
                ElseIf cCONCEPTOS52.Cap3 <> 0 Then
                    cCONCEPTOS52.Total = cCONCEPTOS52.Cap3
                Else
                    cCONCEPTOS52.Total = 0
                End If
                Exit Function
            End If

            ' Workers whose daily salary is below SalarioMinimoDf times 1.0452 get a zero 52, and
            ' 52A is left unchanged.
            If cTRABAJADOR.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                mCONCEPTOS("52").Total = 0
                Exit Function
            End If

            Dim DV As Double
            DV = ((mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total) + mCONCEPTOS("30").Total) / 365

            factor = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / SUA_TOTAL_MES

            Dim oRow As DataRow, Cat1 As Double, Cat2 As Double, Cat3 As Double, Cat4 As Double, Cat5 As Double

            Dim SDI As Double
            Dim UMAST As Integer, UMAIV As Integer, STIV2 As Integer

            SDI = cTRABAJADOR.SueldoIntegrado
            ' Sorting by FECHA descending makes the first row the most recent rate row dated no
            ' later than now. If no row matches, every rate and both multipliers stay 0, and all
            ' five contributions come out 0.
            Dim oRows As Data.DataRow() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If oRows.Length > 0 Then
                oRow = oRows(0)

                ' A null rate column is read as 0.
                Cat1 = IIf(IsDBNull(oRow.Item("cpt")) = False, oRow.Item("cpt"), 0)
                Cat2 = IIf(IsDBNull(oRow.Item("pdt")) = False, oRow.Item("pdt"), 0)
                Cat3 = IIf(IsDBNull(oRow.Item("crpt")) = False, oRow.Item("crpt"), 0)
                Cat4 = IIf(IsDBNull(oRow.Item("ivt")) = False, oRow.Item("ivt"), 0)
                Cat5 = IIf(IsDBNull(oRow.Item("cvt")) = False, oRow.Item("cvt"), 0)

                ' UMAST and UMAIV are UMA multipliers held as Integer, so fractional column values
                ' are not kept.
                UMAST = IIf(IsDBNull(oRow.Item("cvst")) = False, oRow.Item("cvst"), 0)

                UMAIV = IIf(IsDBNull(oRow.Item("ivst")) = False, oRow.Item("ivst"), 0)

            End If

            Dim CPT As Double
            ' Only the part of SDI above three UMA attracts this rate. For example, SDI 500, UMA
            ' 100, Cat1 20 and 15 days give (500 − 300) × 0.20 × 15 = 600, and an SDI at or below
            ' 300 gives 0.
            CPT = (SDI - (UMA * 3)) * (Cat1 / 100) * INC
            If CPT < 0 Then CPT = 0
            Dim PDT As Double
            ' PDT and CRCA apply their rates to the whole integrated salary with no ceiling.
            PDT = SDI * (Cat2 / 100) * SUA_mensual
            Dim CRCA As Double
            CRCA = SDI * (Cat3 / 100) * VacBono
            Dim RIV As Double

            ' The salary base is capped at UMAIV times UMA. For example, UMA 100 and UMAIV 25 cap
            ' the base at 2500, so an integrated salary of 3000 is charged on 2500 and one of 2000
            ' is charged on 2000.
            If cTRABAJADOR.SueldoIntegrado >= (UMAIV * UMA) Then
                RIV = UMA * UMAIV * (Cat4 / 100) * FaltasTrabajadas
            Else
                RIV = cTRABAJADOR.SueldoIntegrado * (Cat4 / 100) * FaltasTrabajadas
            End If

            Dim UMARetiro As Double

            ' Same ceiling rule as above, using the UMAST multiplier and the SUA_actual day count.
            If cTRABAJADOR.SueldoIntegrado >= (UMAST * UMA) Then
                UMARetiro = UMA * UMAST * (Cat5 / 100) * SUA_actual
            Else
                UMARetiro = cTRABAJADOR.SueldoIntegrado * (Cat5 / 100) * SUA_actual
            End If

            If CPT < 0 Then CPT = 0
            ' 52 holds all five contributions, while 52A receives only the two capped ones.
            mCONCEPTOS("52").Total = CPT + PDT + CRCA + RIV + UMARetiro
            mCONCEPTOS("52A").Total = RIV + UMARetiro

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 52A replaces the value that d_52_Imss wrote, so this function must run after
    ''' d_52_Imss. Exento and Gravado are zeroed whether or not 52A was captured.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("52A").Capturado Then
                cCONCEPTOS("52A").Total = cCONCEPTOS("52A").Cap1
            End If

            cCONCEPTOS("52A").Exento = 0
            cCONCEPTOS("52A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps 52D's total unless it was captured, in which case Cap1 replaces it, and always zeroes
    ''' its Exento and Gravado parts.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("52D").Capturado Then
                cCONCEPTOS("52D").Total = cCONCEPTOS("52D").Cap1
            End If

            cCONCEPTOS("52D").Exento = 0
            cCONCEPTOS("52D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value is written to both 53 and 45, so later readers of 45 see the captured
    ''' amount. Otherwise 53 copies the current total of 45.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                With mPERIODO
                    If cCONCEPTOS("53").Capturado Then
                        cCONCEPTOS("53").Total = cCONCEPTOS("53").Cap1
                        cCONCEPTOS("45").Total = cCONCEPTOS("53").Cap1

                    Else
                        cCONCEPTOS("53").Total = cCONCEPTOS("45").Total
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as 52A: the captured Cap1 replaces the total, and Exento and
    ''' Gravado are always zeroed.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("53A").Capturado Then
                cCONCEPTOS("53A").Total = cCONCEPTOS("53A").Cap1
            End If

            cCONCEPTOS("53A").Exento = 0
            cCONCEPTOS("53A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Changes 53B only when it was captured; otherwise its Total is left as it was.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If cCONCEPTOS("53B").Capturado Then
                cCONCEPTOS("53B").Total = cCONCEPTOS("53B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Changes 53C only when it was captured; otherwise its Total is left as it was.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If cCONCEPTOS("53C").Capturado Then
                cCONCEPTOS("53C").Total = cCONCEPTOS("53C").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads the total of 53, so it must run after d_53.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            If cCONCEPTOS("53D").Capturado Then
                cCONCEPTOS("53D").Total = cCONCEPTOS("53D").Cap1
            Else

                ' Without a capture, a value is set only for company 002 at month end with
                ' TipoFactor SPA, SNA or SMB, as 53 times 0.001. In every other case 53D is left
                ' unchanged.
                If cTRABAJADOR.ClaveCompania.Trim = "002" And cPERIODO.IsMesFin And (cTRABAJADOR.TipoFactor.Trim = "SPA" Or cTRABAJADOR.TipoFactor.Trim = "SNA" Or cTRABAJADOR.TipoFactor.Trim = "SMB") Then
                    cCONCEPTOS("53D").Total = cCONCEPTOS("53").Total * 0.001
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 54 and its mirror 54A together, either from a nonzero Cap1 or from the total of 42.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            If cCONCEPTOS("54").Capturado Then
                ' A captured 54 whose Cap1 is zero leaves both 54 and 54A unchanged rather than
                ' copying 42.
                If cCONCEPTOS("54").Cap1 <> 0 Then
                    cCONCEPTOS("54").Total = cCONCEPTOS("54").Cap1
                    cCONCEPTOS("54A").Total = cCONCEPTOS("54").Cap1

                End If
            Else
                cCONCEPTOS("54").Total = cCONCEPTOS("42").Total
                cCONCEPTOS("54A").Total = cCONCEPTOS("42").Total

                ' In a complementary fortnight, both 54 and 54A are forced to zero after they have
                ' been copied from 42.
                If cPERIODO.TipoNomina = enumTipoNomina.quincena_Complementaria Then
                    'ya no se debe timbrar, este director debe estar en otro formulario
                    cCONCEPTOS("54").Total = 0
                    cCONCEPTOS("54A").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Changes 54D only when it was captured; otherwise its Total is left as it was.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If cCONCEPTOS("54D").Capturado Then
                cCONCEPTOS("54D").Total = cCONCEPTOS("54D").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, passes the PERC total, the sum of 51, 51B and 51C, and the totals of 51A
    ''' and 52 to CalculaPensionAlimenticia, so all of these must already be final.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            If cCONCEPTOS("55").Capturado Then
                cCONCEPTOS("55").Total = cCONCEPTOS("55").Cap1
            Else
                Dim D55 As Double
                D55 = cCONCEPTOS("51").Total + cCONCEPTOS("51B").Total + cCONCEPTOS("51C").Total

                '-------------------------------------------------
                cTRABAJADOR.LoadKardexBasico()
                cCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(cTRABAJADOR.ClaveCompania,
                                                     cTRABAJADOR.Clave,
                                                     cPERIODO.TipoNomina,
                                                     cPERIODO.Clave,
                                                     cCONCEPTOS("PERC").Total,
                                                     D55,
                                                     cCONCEPTOS("51A").Total,
                                                     cCONCEPTOS("52").Total, 0, 0, 0, 0, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the credit deduction 56 from the credit type and a day count, after applying the
    ''' same captured override and the same extra 31-day paid day used in d_52_Imss.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cACUMULADOS As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim dias As Double
            Dim DiasMes As Double
            Dim faltas As Double

            DiasMes = DateTime.DaysInMonth(cPERIODO.FechaInicial.Year, cPERIODO.FechaInicial.Month)
            Dim VacPag As Integer = 0
            Dim Dias30 As Double = 0
            If ((DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin) And cTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                VacPag = 1
            End If

            Dim c56 As CLS_CONCEPTO = mCONCEPTOS("56")
            If c56.Capturado Then
                If c56.Cap1 <> 0 Then
                    c56.Total = c56.Cap1
                ElseIf c56.Cap2 <> 0 Then
                    c56.Total = c56.Cap2
                ElseIf c56.Cap3 <> 0 Then
                    c56.Total = c56.Cap3
                Else
                    c56.Total = 0
                End If
                Exit Function
            End If

            ' Tipo_mov_infonavit equal to 1 forces 56 to zero. A credit type outside 1 to 4 leaves
            ' 56 untouched.
            If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then ' 1 imss o bajas
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                    ' In proportional mode, the worker's DiasCalculoInfonavit is reduced by one
                    ' for each absence row of type F, O, P, R or S and each incapacity row of type
                    ' I, M or T dated from the credit start through the period end. The result is
                    ' floored at zero.
                    If mTRABAJADOR.InfonavitProporcional Then
                        dias = mTRABAJADOR.DiasCalculoInfonavit
                        Dim sql As String

                        sql = "(cve146='" & cTRABAJADOR.Clave.Trim & _
                                "') and (fha194>='" & _
                                Format(cTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & _
                                Format(cPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                        Dim FaltasRows() As DataRow
                        Dim c As Integer

                        ' Select filters the in-memory absences table; the dates are compared as
                        ' text built in day/month/year format.
                        FaltasRows = MOD_TABLAS.gdtFALTAS.Select(sql)
                        c = FaltasRows.Length

                        sql = "(CLAVE_TRABAJADOR='" & cTRABAJADOR.Clave.Trim & _
                                "') and (FECHA>='" & _
                                Format(cTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & _
                                Format(cPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        Dim INCAPS() As DataRow

                        INCAPS = MOD_TABLAS.gdtINCAPACIDADES.Select(sql)
                        c = c + INCAPS.Length
                        dias = dias - c
                        If dias <= 0 Then dias = 0

                    Else
                        ' In non-proportional mode, the day count is the sum of the DNOM, DVAC,
                        ' DIASC, DPEND and SEPD totals plus the possible extra day.
                        dias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                        dias += VacPag
                    End If

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                        Dim PorcDescuento As Double = 0
                        ' For credits granted on or before a fixed date, the percentage comes from
                        ' the discount table row whose range holds the integrated salary divided
                        ' by the minimum wage from GetSalarioMinimo_. The column used is 20%, 25%
                        ' or 30%, chosen by ValorCredito. Any other ValorCredito is used directly
                        ' as the percentage, and when no row matches the percentage stays 0.
                        If cTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                            Dim numSMNnominativo As Double = GetSalarioMinimo_(cTRABAJADOR, cPERIODO)
                            Dim varRango As Double = cTRABAJADOR.SueldoIntegrado / numSMNnominativo
                            Dim Row() As DataRow = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & varRango & " AND Rango_superior >= " & varRango)
                            If Row.Length > 0 Then
                                If cTRABAJADOR.ValorCredito = 20 Then
                                    PorcDescuento = Row(0).Item("20%")
                                ElseIf cTRABAJADOR.ValorCredito = 25 Then
                                    PorcDescuento = Row(0).Item("25%")
                                ElseIf cTRABAJADOR.ValorCredito = 30 Then
                                    PorcDescuento = Row(0).Item("30%")
                                Else
                                    PorcDescuento = mTRABAJADOR.ValorCredito
                                End If

                            End If
                        Else
                            PorcDescuento = mTRABAJADOR.ValorCredito
                        End If

                        ' The percentage deduction equals the percentage of the salary over the
                        ' days. For example, 20% with an integrated salary of 400 over 15 days
                        ' gives 20 × 6000 / 100 = 1200.
                        c56.Total = PorcDescuento * (mTRABAJADOR.SueldoIntegrado * dias) / 100
                        faltas = mTRABAJADOR.SueldoIntegrado * DiasMes * (PorcDescuento / 100)


                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        ' A fixed monthly amount is prorated by calendar days. For example, 3000
                        ' over a 30-day month for 15 days gives 1500.
                        c56.Total = (mTRABAJADOR.ValorCredito / DiasMes) * dias
                        faltas = mTRABAJADOR.ValorCredito 'MOnto fijo
                        faltas = faltas / 30 * DiasMes

                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        Dim UMA_ As Double

                        ' The daily value is the UMA when Aplica_Uma is SI and the minimum wage
                        ' otherwise.
                        UMA_ = IIf(cTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Two months of the daily value times ValorCredito are spread over the
                        ' period's Dias_Bim. For example, 100 × 10 × 2 / 60 × 15 gives 500.
                        c56.Total = UMA_ * mTRABAJADOR.ValorCredito * 2 / cPERIODO.Dias_Bim * dias
                        faltas = UMA_ * mTRABAJADOR.ValorCredito
                        faltas = faltas / 30 * DiasMes

                    End If
                End If

            Else
                c56.Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If cCONCEPTOS("56B").Capturado Then
                cCONCEPTOS("56B").Total = cCONCEPTOS("56B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. When all three
    ''' are zero, the existing Total is kept.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cc56a As CLS_CONCEPTO = mCONCEPTOS("56A")
            If cc56a.Cap1 <> 0 Then
                cc56a.Total = cc56a.Cap1
            ElseIf cc56a.Cap2 <> 0 Then
                cc56a.Total = cc56a.Cap2
            ElseIf cc56a.Cap3 <> 0 Then
                cc56a.Total = cc56a.Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
End Namespace
