' Computes payroll deduction concepts for one worker and period. Every method reads entries by
' code key from the shared concepts collection (sometimes also the annual one) and writes results
' back into their Total, and at times Exento and Gravado, fields. The calculated paths also read
' global parameter and data tables. When an entry is marked Capturado, a hand-entered Cap value
' replaces the calculation. Several methods read totals that other methods write, so call order
' matters: d_53D needs d_53's result for 53, d_55 reads 52, and d_52A's captured override of 52A
' only holds if it runs after d_52. Each method catches its own exception and shows it in a
' message box, so totals already written before the failure stay in place.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CONCEPTODATA
Imports System.Windows.Forms
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.Data
Imports MinetraLogic

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds concept 52 from five parts and writes the sum to 52. The last two parts also go to
    ''' 52A. Each part is a salary base times a percent rate times a day count. The rates come from
    ''' the newest dbPORCIMSS row. The day counts come from period and accumulated concept totals.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try

            'seccion de factores
            Dim mCONC As CLS_CONCEPTO
            Dim CatFactor As String


            'importaciones de objetos
            Dim mTR As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mANU As CLS_COLLECTION_CONCEPTOS


            Dim uma As Double
            mCON = mCONCEPTOS
            mPER = mPERIODO
            mTR = mTRABAJADOR
            mANU = mANUALES

            'seccion de factor


            uma = IIf(mCON("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim salIntRentas As Double
            Dim SalInt2 As Double
            Dim salIntvales As Double
            Dim SalValesDes As Double
            Dim salIntCesantia As Double
            Dim umaVales As Double
            umaVales = IIf(mCON("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim domVig As Integer
            Dim diasmesCat As Integer
            Dim dias1 As Integer, dias2 As Integer, dias3 As Integer, dias4 As Integer, dias5 As Integer

            ' Number of days in the month where the period starts. It matters only in the Cat7
            ' test, which needs exactly 31.
            diasmesCat = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim dias1Actual1 As Integer
            ' Accumulated days from the annual monthly totals, less the three absence totals.
            ' Example: DAUS 30, DINCAP 2, DIASM 0, DIAST 1 gives 27.
            dias1Actual1 = Math.Round(mANU("DAUS").AcumuladoMensual)
            dias1Actual1 = dias1Actual1 - (mANU("DINCAP").AcumuladoMensual + mANU("DIASM").AcumuladoMensual + mANU("DIAST").AcumuladoMensual)

            Dim diaTRABajoActual1 As Integer
            diaTRABajoActual1 = dias1Actual1
            ' Seven days are taken off the accumulated count. A count below 7 becomes 0, so 27
            ' becomes 20 and 5 becomes 0.
            If diaTRABajoActual1 >= 7 Then
                dias1Actual1 = dias1Actual1 - 7
            Else
                dias1Actual1 = 0
            End If

            Dim dias1Actual As Integer
            ' Same count, built from the current period's totals instead of the annual
            ' accumulation.
            dias1Actual = Math.Round(mCON("DAUS").Total)
            dias1Actual = dias1Actual - (mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total)

            Dim domActual As Integer
            ' Combined accumulated and current days, floored at zero. Only dias4 and dias5
            ' subtract it.
            domActual = dias1Actual1 + dias1Actual
            domActual = IIf(domActual < 0, 0, domActual)

            ' Base day count from DVIG plus DPEND. It is the starting point for all five day
            ' counts.
            domVig = Math.Round(mCON("DVIG").Total + mCON("DPEND").Total)

            Dim Cat7 As Integer
            Cat7 = 0
            ' One extra day is added only when every condition holds, including operacion "N".
            ' VB's And does not short-circuit, so every operand is evaluated even after one is
            ' False.
            If diasmesCat = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor.Trim = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                Cat7 = 1
            End If

            mCONC = mCONCEPTOS("52")
            domVig = domVig + Cat7


            ' dias1 to dias3 share one formula: domVig less this period's absence totals. Example:
            ' domVig 15 + Cat7 1 = 16, DINCAP 2, others 0 gives 14.
            dias1 = Math.Round(domVig - (mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total))
            dias2 = Math.Round(domVig - (mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total))

            dias3 = Math.Round(domVig - (mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total))

            'se agrega a la resta el 27 de octubre para proceso siguen vales de despensa para pasar el concepto a gravado 
            dias4 = Math.Round(domVig - domActual - (mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total))
            ' dias4 and dias5 also subtract domActual. Example: 16 − 20 − 2 = −6, which the clamps
            ' below turn into 0.
            dias5 = Math.Round(domVig - domActual - (mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total))

            ' Clamping keeps every day count non-negative, so no part can turn negative because of
            ' days.
            dias1 = IIf(dias1 < 0, 0, dias1)
            dias2 = IIf(dias2 < 0, 0, dias2)

            dias3 = IIf(dias3 < 0, 0, dias3)
            dias4 = IIf(dias4 < 0, 0, dias4)
            dias5 = IIf(dias5 < 0, 0, dias5)

            ' A captured entry takes the first non-zero of Cap1, Cap2, Cap3, or zero if none is
            ' set. Only the Cap1 path also adds the amount to DNOM's Total. The early exit leaves
            ' 52A untouched.
            If mCONC.Capturado Then
                If mCONC.Cap1 <> ZERO Then
                    mCONC.Total = mCONC.Cap1
                    mCONCEPTOS("DNOM").Total += mCONC.Cap1
                ElseIf mCONC.Cap2 <> ZERO Then
                    mCONC.Total = mCONC.Cap2
                ElseIf mCONC.Cap3 <> ZERO Then
                    mCONC.Total = mCONC.Cap3
                Else
                    mCONC.Total = ZERO
                End If
                Exit Function
            End If


            Dim SDI As Double
            ' A daily salary below SalarioMinimoDf × 1.0452 zeroes 52 and exits; with a minimum of
            ' 100 the threshold is 104.52. 52A is not written on this path, so it keeps its
            ' earlier value.
            If mTR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                mCON("52").Total = ZERO
                Exit Function

            End If

            Dim apSIT As Double
            Dim apSITpago As Double
            Dim apvac As Double

            apSITpago = (mCON("DVAC").Total * mCON("21").Total + mCON("30").Total) / 365
            apSIT = (mCON("10").Total + mCON("19").Total + mCON("18").Total + mCON("17").Total + mCON("45").Total) / domVig
            ' The integrated daily salary is the base for the first three parts and the uncapped
            ' base for the last two.
            apvac = mTRABAJADOR.SueldoIntegrado

            Dim rs As DataRow()
            Dim rs1 As DataRow
            Dim est_cpt As Double = 0
            Dim est_cvt As Double = 0
            Dim est_crpt As Double = 0
            Dim est_pdt As Double = 0
            Dim var_ivt As Integer = 0
            Dim var_ivst As Integer = 0
            Dim est_ivt As Double = 0

            ' Rows dated no later than now are sorted newest first, and only rs(0) is read. With
            ' no matching row, every rate stays 0 and 52 ends up 0.
            rs = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If rs.Length > 0 Then
                rs1 = rs(0)
                ' A DBNull column reads as 0. The two cap multiples are taken from columns cvst
                ' and ivst into Integer variables, so any fractional value is rounded.
                est_cpt = IIf(Not IsDBNull(rs1("cpt")), rs1("cpt"), 0)
                est_pdt = IIf(Not IsDBNull(rs1("pdt")), rs1("pdt"), 0)
                est_crpt = IIf(Not IsDBNull(rs1("crpt")), rs1("crpt"), 0)
                est_ivt = IIf(Not IsDBNull(rs1("ivt")), rs1("ivt"), 0)
                est_cvt = IIf(Not IsDBNull(rs1("cvt")), rs1("cvt"), 0)
                var_ivt = IIf(Not IsDBNull(rs1("cvst")), rs1("cvst"), 0)
                var_ivst = IIf(Not IsDBNull(rs1("ivst")), rs1("ivst"), 0)
            End If

            ' The first part applies only to the salary above three units. Example: apvac 500, uma
            ' 100, cpt 1.1, dias1 14 gives 200 × 0.011 × 14 = 30.8, floored at 0.
            salIntRentas = (apvac - (uma * 3)) * (est_cpt / 100) * dias1
            If salIntRentas < 0 Then
                salIntRentas = 0
            End If
            ' The second and third parts use the full integrated salary. Example: 500 × 0.25% × 14
            ' = 17.5.
            SalInt2 = apvac * (est_pdt / 100) * dias2
            salIntvales = apvac * (est_crpt / 100) * dias3

            ' The base is capped at var_ivst units of uma. With var_ivst 25 and uma 100 the cap is
            ' 2500. A salary of 500 stays below it, so 500 × ivt% × dias4 is used.
            If mTR.SueldoIntegrado >= var_ivst * uma Then
                SalValesDes = uma * var_ivst * (est_ivt / 100) * dias4
            Else
                SalValesDes = mTR.SueldoIntegrado * (est_ivt / 100) * dias4
            End If

            ' Same cap rule as the part above, using var_ivt, the cvt rate and dias5.
            If mTR.SueldoIntegrado >= var_ivt * uma Then
                salIntCesantia = uma * var_ivt * (est_cvt / 100) * dias5
            Else
                salIntCesantia = mTR.SueldoIntegrado * (est_cvt / 100) * dias5
            End If

            If salIntRentas < 0 Then
                salIntRentas = 0
            End If

            ' 52 is the full sum of the five parts. 52A receives only the last two, so it is
            ' always a subset of 52 on this path.
            mCON("52").Total = salIntRentas + SalInt2 + salIntvales + SalValesDes + salIntCesantia
            mCON("52A").Total = SalValesDes + salIntCesantia

            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 overwrites whatever d_52 left in 52A. Exento and Gravado are reset to zero
    ''' whether or not the entry is captured.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = ZERO
                .Item("52A").Gravado = ZERO
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total changes only when captured, taking Cap1 even if that is zero. Otherwise the existing
    ''' Total is kept. Exento and Gravado are always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = ZERO
                .Item("52D").Gravado = ZERO
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is written to both 53 and 45, so later readers of 45 see the captured
    ''' amount. Without capture, 53 mirrors 45's current Total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTR As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO

            mCON = mCONCEPTOS
            mTR = mTRABAJADOR
            mPER = mPERIODO
            If mCON("53").Capturado Then
                mCON("53").Total = mCON("53").Cap1
                mCON("45").Total = mCON("53").Cap1
            Else
                mCON("53").Total = mCON("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 52D: Cap1 only when captured, and Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = ZERO
                .Item("53A").Gravado = ZERO
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Changes Total only when captured. Unlike 53A, it does not touch Exento or Gravado.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTR As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO

            mCON = mCONCEPTOS
            mTR = mTRABAJADOR
            mPER = mPERIODO
            If mCON("53B").Capturado Then
                mCON("53B").Total = mCON("53B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Changes Total only when captured, to Cap1. Without capture the existing value stays.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTR As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO

            mCON = mCONCEPTOS
            mTR = mTRABAJADOR
            mPER = mPERIODO
            If mCON("53C").Capturado Then
                mCON("53C").Total = mCON("53C").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without capture the amount is 0.1% of 53's Total, for example 1200 gives 1.2. d_53 must run
    ''' first.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTR As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO

            mCON = mCONCEPTOS
            mTR = mTRABAJADOR
            mPER = mPERIODO
            If mCON("53D").Capturado Then
                mCON("53D").Total = mCON("53D").Cap1
            Else
                mCON("53D").Total = mCON("53").Total * 0.001
            End If
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is copied to both 54 and 54A only when it is non-zero. A captured zero
    ''' leaves both totals as they were.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTR As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO

            mCON = mCONCEPTOS
            mTR = mTRABAJADOR
            mPER = mPERIODO


            If mCON("54").Capturado Then
                If mCON("54").Cap1 <> ZERO Then
                    mCON("54").Total = mCON("54").Cap1
                    mCON("54A").Total = mCON("54").Cap1
                End If
            Else
                ' Without capture, 54 and 54A both mirror 42's Total. TipoNomina 6 then forces
                ' both to zero.
                mCON("54").Total = mCON("42").Total
                mCON("54A").Total = mCON("42").Total
                If mPER.TipoNomina = 6 Then
                    mCON("54").Total = ZERO
                    mCON("54A").Total = ZERO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total changes only when captured. Otherwise 54D keeps its value.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTR As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO

            mCON = mCONCEPTOS
            mTR = mTRABAJADOR
            mPER = mPERIODO
            If mCON("54D").Capturado Then
                mCON("54D").Total = mCON("54D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 ends the method. Otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, fed with concept totals that must already be
    ''' current, including 52.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTR As CLS_TRABAJADORc
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mTotalHist As Double

            Dim novaca As Double
            mTR = mTRABAJADOR
            mCON = mCONCEPTOS
            mPER = mPERIODO
            If mCON("55").Capturado Then
                mCON("55").Total = mCON("55").Cap1
                Exit Function
            End If
            mTotalHist = mCON("51").Total + mCON("51B").Total + mCON("51C").Total 'para que se tome en cuenta cuando exista vacaciones 016
            ' LoadKardexBasico is called on the worker before the calculation call.
            mTR.LoadKardexBasico()
            mCON("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTR.ClaveCompania, mTR.Clave, mPER.TipoNomina, mPER.Clave, mCON("PERC").Total, mTotalHist, mCON("51A").Total, mCON("52").Total, 0, 0, 0, 0, 0, 0, mCON("NOGR").Total)
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the concept 56 deduction. The credit type selects a percent, fixed-amount or factor
    ''' formula, each prorated by a paid-day count.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'declaracion de variables locales
            Dim mCON As CLS_CONCEPTO
            Dim mTR As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            Dim mANU As CLS_COLLECTION_CONCEPTOS
            Dim MontoDiasPagadosInfo As Double
            Dim mpercepcionNGA As Double
            Dim PorcentajeDescuento As Double = 0
            'declaraciones para datatable
            Dim dr As DataRow()
            Dim Horas As Double
            Dim DiasBimestre As Double
            Dim DiasNominaMes As Double
            Dim SalariovsUMA As Double
            Dim SalarioIntegrado As Double

            'carga de variables globales
            mPER = mPERIODO
            mANU = mANUALES
            mTR = mTRABAJADOR


            ' Monthly day base for the prorating: 30 for CategoriaFactor "C", otherwise the real
            ' length of the start month, for example 28 in a non-leap February.
            DiasNominaMes = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month))


            Dim actualMAS1 As Integer
            actualMAS1 = 0
            ' Same extra-day conditions as Cat7 in d_52, without the operacion check. Only the
            ' non-proportional day count uses it.
            If DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor.Trim = "C" And gPARAMS02.PagoConfianza Then
                actualMAS1 = 1
            End If

            mCON = mCONCEPTOS("56")

            ' Captured precedence is Cap1, then Cap2, then Cap3, else zero. Unlike d_52, nothing
            ' is added to DNOM.
            If mCON.Capturado Then
                If mCON.Cap1 <> ZERO Then
                    mCON.Total = mCON.Cap1
                Else
                    If mCON.Cap2 <> ZERO Then
                        mCON.Total = mCON.Cap2
                    Else
                        If mCON.Cap3 <> ZERO Then
                            mCON.Total = mCON.Cap3
                        Else
                            mCON.Total = ZERO
                        End If
                    End If
                End If

            Else
                'variables para los calculos
                If mTRABAJADOR.Tipo_mov_Infonavit = 1 Then
                    mCON.Total = ZERO
                Else
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        'obtiene los dias de incapacidad y faltas que se le aplicaran
                        'si se estan realizando los calculos de un trabajador seleccionado o 
                        'un periodo de calculo mas pequeño que el bimestre en curso.
                        If mTRABAJADOR.InfonavitProporcional Then
                            MontoDiasPagadosInfo = mTRABAJADOR.DiasCalculoInfonavit

                            Dim dr2 As DataRow()
                            Dim filtro2 As String
                            ' Dates are formatted dd/MM/yyyy inside the filter text. Each matching
                            ' row counts as one day whatever it contains.
                            filtro2 = "(cve146='" & mTR.Clave.Trim & "') and (fha194>='" & Format(mTR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            dr2 = gdtFALTAS.Select(filtro2)
                            Dim contador2 As Integer
                            contador2 = dr2.Length

                            filtro2 = "(CLAVE_TRABAJADOR='" & mTR.Clave.Trim & "') and (FECHA>='" & Format(mTR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            dr2 = gdtINCAPACIDADES.Select(filtro2)
                            contador2 = contador2 + dr2.Length
                            ' Example: 60 days less 3 absence rows and 2 incapacity rows gives 55.
                            ' Results at or below zero become 0.
                            MontoDiasPagadosInfo = MontoDiasPagadosInfo - contador2
                            If MontoDiasPagadosInfo <= 0 Then
                                MontoDiasPagadosInfo = 0
                            End If

                        Else
                            ' Non-proportional days are the sum of five period day totals plus
                            ' actualMAS1. Example: DNOM 15 and the rest 0, plus 1, gives 16.
                            MontoDiasPagadosInfo = (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total)
                            MontoDiasPagadosInfo = MontoDiasPagadosInfo + actualMAS1
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' Only grants on or before the fixed cutoff date look up their percent
                            ' in the discount table. Later grants use ValorCredito directly as the
                            ' percent.
                            If mTR.FechaOtorgamiento <= "30/1/1998" Then
                                '*-------------------------------------------------------------*
                                '* Descuento a traves de Porcentaje de Salario Integrado
                                '*-------------------------------------------------------------*

                                If mCONCEPTOS("56").AplicaUma = "SI" Then
                                    SalariovsUMA = gPARAMS02.UMA_Diario
                                Else
                                    SalariovsUMA = gPARAMS02.SalarioMinimoDf
                                End If

                                'carga el salario integrado a variable local
                                SalarioIntegrado = mTR.SueldoIntegrado
                                'calcula las veces que es mayor al salario minimo general
                                Horas = SalarioIntegrado / SalariovsUMA

                                'busca el porcentaje de descuento del infonavit que le corresponde 
                                'de acuero a sus veces su salario.
                                dr = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Horas & " AND Rango_superior >= " & Horas)
                                If dr.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 selects the matching column.
                                    ' Any other value is used as the percent itself.
                                    If mTR.ValorCredito = 20 Then
                                        PorcentajeDescuento = dr(0)("20%")
                                    Else
                                        If mTR.ValorCredito = 25 Then
                                            PorcentajeDescuento = dr(0)("25%")
                                        Else
                                            If mTR.ValorCredito = 30 Then
                                                PorcentajeDescuento = dr(0)("30%")
                                            Else
                                                PorcentajeDescuento = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                PorcentajeDescuento = mTRABAJADOR.ValorCredito
                            End If
                            ' Example: 20 × (500 × 16) / 100 = 1600.
                            mCON.Total = PorcentajeDescuento * (mTRABAJADOR.SueldoIntegrado * MontoDiasPagadosInfo) / 100
                            mpercepcionNGA = mTRABAJADOR.SueldoIntegrado * DiasNominaMes * (PorcentajeDescuento / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' A fixed monthly amount prorated by day. Example: 900 / 30 × 16 =
                            ' 480.
                            mCON.Total = mTRABAJADOR.ValorCredito / (DiasNominaMes) * (MontoDiasPagadosInfo)
                            mpercepcionNGA = mTRABAJADOR.ValorCredito
                            mpercepcionNGA = (mpercepcionNGA / 30) * (DiasNominaMes)
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            ' The monthly factor amount is doubled over the period's Dias_Bim and
                            ' then scaled by the paid days. Example: factor 100, ValorCredito 10,
                            ' Dias_Bim 61, 16 days gives 2000 / 61 × 16 ≈ 524.59.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim FactorSub
                                FactorSub = gPARAMS02.FactorSubcidio
                                mCON.Total = (((FactorSub * mTRABAJADOR.ValorCredito) * 2) / mPER.Dias_Bim) * (MontoDiasPagadosInfo)
                                mpercepcionNGA = (FactorSub * mTRABAJADOR.ValorCredito)
                                mpercepcionNGA = (mpercepcionNGA / 30) * (DiasNominaMes)
                            Else
                                ' Without a positive FactorSubcidio, the same formula uses UMA or
                                ' the minimum wage as the factor.
                                If mCONCEPTOS("56").AplicaUma = "SI" Then
                                    SalariovsUMA = gPARAMS02.UMA_Diario
                                Else
                                    SalariovsUMA = gPARAMS02.SalarioMinimoDf
                                End If
                                mCON.Total = ((SalariovsUMA * mTRABAJADOR.ValorCredito) * 2) / mPER.Dias_Bim * (MontoDiasPagadosInfo)
                                mpercepcionNGA = (SalariovsUMA * mTRABAJADOR.ValorCredito)
                                mpercepcionNGA = (mpercepcionNGA / 30) * (DiasNominaMes)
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
    ''' Total changes only when captured, to Cap1. Otherwise 56B keeps its value.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTR As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO

            mCON = mCONCEPTOS
            mTR = mTRABAJADOR
            mPER = mPERIODO
            If mCON("56B").Capturado Then
                mCON("56B").Total = mCON("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capturado is not checked here. The first non-zero of Cap1 to Cap3 becomes Total, and if all
    ''' three are zero Total is unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS
            If mCON("56A").Cap1 <> ZERO Then
                mCON("56A").Total = mCON("56A").Cap1
            ElseIf mCON("56A").Cap2 <> ZERO Then
                mCON("56A").Total = mCON("56A").Cap2
            ElseIf mCON("56A").Cap3 <> ZERO Then
                mCON("56A").Total = mCON("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

End Class
