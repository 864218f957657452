' Computes payroll deduction concepts for one worker and period. Each method either takes a
' captured amount (Capturado, Cap1 to Cap3) or derives one, then writes Total back into the shared
' concept collection. Several methods read totals that other methods write, so the order of calls
' changes the results: d_52_Imss reads 45, which d_53_VALES_DESPENSA_ sets, and
' d_55_PENSION_ALIMENTICIA_ reads 51, 51A and 52. The tax methods get ISPT from
' CLS_IMPUESTOS.CalculoReglamento113_. Each method catches its own exceptions and shows them in a
' message box, so any totals written before the error stay in place.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_BAHIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets 51B to the extra ISPT caused by the taxable parts of concepts 30 and 21. Each part gets
    ''' a monthly share (amount / 365 × 30), which is added to a 30-day base salary. The rise in
    ''' ISPT over the base gives a rate per peso of share, and that rate is applied to the whole
    ''' taxable amount. Example: daily salary 100 gives a base of 3000; a taxable 3650 gives a share
    ''' of 300; if ISPT(3300) − ISPT(3000) = 30, the rate is 0.1 and the result is 365.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lIsr_PGRV As Double, lIsr_PG1 As Double
        Dim lIsr_PGRV3 As Double, lIsr_PG23 As Double
        Dim lDiaIsr51 As Double, lDiaIsr56 As Double
        Dim ldbResultado As Double, lProporcional As Double

        Dim lReglamentoISR113 As New CLS_IMPUESTOS
        Dim lReglamentoISR113_1 As New CLS_IMPUESTOS
        Dim lReglamentoISR113_2 As New CLS_IMPUESTOS
        Try


            With mCONCEPTOS
                ' This formula always uses a fixed 30-day month, unlike d_51xx_REGLAMENTO_79_,
                ' which uses the calendar days of the month.
                Dim lDiasPeriodo As Integer = 30
                Dim lIngresosPeriodo As Double = mTRABAJADOR.SueldoDiario * lDiasPeriodo

                ' The base tax on salary alone is shared by both the concept 30 and concept 21
                ' calculations as their subtraction point.
                lReglamentoISR113.CalculoReglamento113_(lIngresosPeriodo)

                ' The concept 30 part is computed only when that concept is marked with Reglamento
                ' 86; otherwise it contributes 0.
                If .Item("30").Reglamento = 86 Then
                    ' A captured 51B takes priority. After that, a captured 51D counts only when
                    ' its Cap3 is 1. A 51D captured with any other Cap3 leaves this part at its
                    ' initial 0.
                    If .Item("51B").Capturado Then
                        lIsr_PG1 = .Item("51B").Cap1
                    ElseIf .Item("51D").Capturado Then
                        If .Item("51D").Cap3 = 1 Then
                            lIsr_PG1 = .Item("51D").Cap1
                        End If
                    Else


                        ' Only the taxable part is used, which is the total minus its exempt
                        ' counterpart EX30.
                        lIsr_PGRV = .Item("30").Total - .Item("EX30").Total
                        lDiaIsr51 = (lIsr_PGRV / 365) * lDiasPeriodo

                        Dim lIngresosPeriodo_1 As Double = lIngresosPeriodo + lDiaIsr51

                        lReglamentoISR113_1.CalculoReglamento113_(lIngresosPeriodo_1)
                        lIsr_PG1 = lReglamentoISR113_1.ISPT - lReglamentoISR113.ISPT

                        ' A zero monthly share means there is no taxable amount, and it would also
                        ' make the division fail, so the part is set to 0.
                        If lDiaIsr51 <> 0 Then
                            lProporcional = lIsr_PG1 / lDiaIsr51
                            lIsr_PG1 = lIsr_PGRV * lProporcional
                        Else
                            lIsr_PG1 = 0
                        End If
                    End If
                Else
                    lIsr_PG1 = 0
                End If

                ' The concept 21 part uses the same proportional procedure against the same base
                ' tax, and its result is added to the concept 30 part.
                If .Item("21").Reglamento = 86 Then
                    lIsr_PGRV3 = .Item("21").Total - .Item("EX21").Total
                    lDiaIsr56 = (lIsr_PGRV3 / 365) * lDiasPeriodo

                    Dim lIngresosPeriodo_3 As Double = lIngresosPeriodo + lDiaIsr56

                    lReglamentoISR113_2.CalculoReglamento113_(lIngresosPeriodo_3)
                    lIsr_PG23 = lReglamentoISR113_2.ISPT - lReglamentoISR113.ISPT

                    If lDiaIsr56 <> 0 Then
                        lProporcional = lIsr_PG23 / lDiaIsr56
                        ldbResultado = lIsr_PGRV3 * lProporcional
                    Else
                        ldbResultado = 0
                    End If
                Else
                    ldbResultado = 0
                End If

                ' Overwrites any earlier 51B total with the sum of both parts.
                .Item("51B").Total = lIsr_PG1 + ldbResultado

                ' In periods flagged IsEspecial but not IsEspecial2, the regular tax concepts 51A,
                ' 51, IMP1 and CRED are cleared.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51C. A captured 51C uses its first nonzero Cap value and returns at once. Otherwise the
    ''' worker's average tax rate for the month is applied to the PGR3 total. Example: daily salary
    ''' 200 in a 31-day month gives 6200; an ISPT of 620 gives a rate of 0.1; with PGR3 at 1000 the
    ''' result is 100.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim lIsr1 As New CLS_IMPUESTOS
        Dim lDiaIsr As Double
        Dim lIngresosPeriodo As Double, lPgr51 As Double
        Dim lDiasPeriodo As Integer
        Dim lConcepto51c As CLS_CONCEPTO
        Dim lValor As Double


        Try
            lDiaIsr = 0
            lConcepto51c = mCONCEPTOS.Item("51C")
            ' When captured and all three Cap values are 0, the total is forced to 0.
            If lConcepto51c.Capturado Then
                If lConcepto51c.Cap1 <> 0 Then
                    lConcepto51c.Total = lConcepto51c.Cap1
                ElseIf lConcepto51c.Cap2 <> 0 Then
                    lConcepto51c.Total = lConcepto51c.Cap2
                ElseIf lConcepto51c.Cap3 <> 0 Then
                    lConcepto51c.Total = lConcepto51c.Cap3
                Else
                    lConcepto51c.Total = 0

                End If


                Exit Function
            End If

            ' Takes the calendar day count of the period's starting month, so February gives 28 or
            ' 29 and the base salary changes with it.
            lDiasPeriodo = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
            lIngresosPeriodo = mTRABAJADOR.SueldoDiario * lDiasPeriodo

            lIsr1.CalculoReglamento113_(lIngresosPeriodo)

            ' Average tax rate on the month's salary. A zero daily salary leaves the rate at 0.
            If lIngresosPeriodo <> 0 Then lDiaIsr = lIsr1.ISPT / lIngresosPeriodo
            ' The rate is applied to the PGR3 total as it stands when this runs, so PGR3 must
            ' already have been computed.
            lPgr51 = mCONCEPTOS.Item("PGR3").Total
            lValor = lPgr51 * lDiaIsr

            lConcepto51c.Total = lValor

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51D only when it is captured. A Cap3 of 0 takes Cap1, and any other Cap3 sets a token
    ''' total of 0.01. An uncaptured 51D keeps its current total.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap3 = 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0.01
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. If all three are
    ''' 0, the existing 51B total is left unchanged.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51C either from its captured Cap1 (0 when Cap1 is 0) or from outstanding balance
    ''' records for 51C.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim ldbSaldo As Double
        Try
            Dim lEntidad_Saldo As CLS_SALDOS
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else

                ' With no balance collection, an uncaptured 51C keeps whatever total it already
                ' had.
                If Not mSALDOS Is Nothing Then
                    For Each lEntidad_Saldo In mSALDOS
                        If lEntidad_Saldo.ClaveConcepto = "51C" Then
                            ' The deduction is the scheduled discount while the balance covers it,
                            ' and otherwise the remaining balance. Example: balance 500 and
                            ' discount 200 add 200 and leave 300; balance 150 and discount 200 add
                            ' 150 and leave 0.
                            ldbSaldo = lEntidad_Saldo.Saldo - lEntidad_Saldo.Descuento
                            With mCONCEPTOS.Item("51C")
                                ' The amount adds to the existing total, so several matching
                                ' balance records accumulate. Saldo, however, keeps only the last
                                ' record's remainder.
                                .Total += IIf(ldbSaldo > 0, lEntidad_Saldo.Descuento, lEntidad_Saldo.Saldo)
                            End With
                            mCONCEPTOS.Item("51C").Saldo = IIf(ldbSaldo > 0, ldbSaldo, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero-Cap rule as 51B, with no Capturado check. If all three Cap values are 0,
    ''' the 51E total is untouched.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the worker's social security deduction, concept 52. A captured 52 uses its first
    ''' nonzero Cap value. Otherwise, for non-weekly periods, it adds five parts: a general part
    ''' over 3 UMA, two rate-based parts, and two parts capped in UMA multiples. The rates come from
    ''' the newest dbPORCIMSS row dated on or before the period start.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lDIAS_COTIZADOS_MES As Integer, lDIAS_COTIZADOS As Integer
        Dim lDIAS_AUSENTISMO_MES As Integer, lDIAS_AUSENTISMO As Integer
        Dim lDIAS_AUSENTISMO_SIEM As Integer
        Dim lFILTRO_D As String
        Dim lc017 As Double
        Dim lc003_PORC As Double
        Dim lc010_PORC As Double
        Dim lc017_PORC As Double
        Dim lPorciva As Double
        Dim lCuota_Fija As Integer
        Dim lSUELDO_TOPADO As Double
        Dim lDataRowPorcImss As DataRow
        Dim lDataRowsPorcImss() As DataRow
        Dim lValor_UMA As Double
        Dim lValor_UMA_PORIVA As Double
        Dim lDiasDelMes As Integer
        Dim lDiasPorIva As Integer
        Try
            Dim lMes As Integer

            ' Both UMA values read the same daily UMA parameter.
            lValor_UMA = gPARAMS02.UMA_Diario
            lValor_UMA_PORIVA = gPARAMS02.UMA_Diario
            lDiasDelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            With mANUALES
                lDIAS_COTIZADOS = .Item("DAUS").AcumuladoMensual
                lDIAS_COTIZADOS -= (.Item("DINCAP").AcumuladoMensual + .Item("DIASM").AcumuladoMensual + .Item("DIAST").AcumuladoMensual)
            End With
            If lMes >= 7 Then
                lDIAS_COTIZADOS -= 7
            Else
                lDIAS_COTIZADOS = 0
            End If

            With mCONCEPTOS
                ' Counted days in the month are DAUS minus the incapacity-type days DINCAP, DIASM
                ' and DIAST.
                lDIAS_COTIZADOS_MES = .Item("DAUS").Total
                lDIAS_COTIZADOS_MES -= (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim lDiasIMSS As Integer = lDIAS_COTIZADOS + lDIAS_COTIZADOS_MES
                lDiasIMSS = IIf(lDiasIMSS < 0, 0, lDiasIMSS)
                ' Paid days: DVIG, DVAC, DPEND, DIASC, SEPD and DPXP. This sum is the day count
                ' for the general and rate-based parts.
                lDIAS_AUSENTISMO_SIEM = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DPXP").Total
                Dim lBonoFaltas As Integer = 0
                ' Adds one bonus day only when all these hold: the month has 31 days, the payroll
                ' is SemanaInglesa, the period closes the month, the worker type starts with "C",
                ' and the PagoConfianza parameter is on.
                If lDiasDelMes = 31 And mPERIODO.TipoNomina = eTipoNomina.SemanaInglesa And mPERIODO.IsMesFin _
                And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    lBonoFaltas = 1
                End If

                Dim lConcepto52 As CLS_CONCEPTO = mCONCEPTOS.Item("52")
                Dim lDiasImssGeneral As Integer = lDIAS_AUSENTISMO_SIEM + lDIAS_COTIZADOS_MES
                Dim lDiasImssPrima1 As Integer = lDIAS_AUSENTISMO_SIEM + lDIAS_COTIZADOS_MES
                Dim lDiasImssPrima2 As Integer = lDIAS_AUSENTISMO_SIEM + lDIAS_COTIZADOS_MES
                ' Both absence counts equal paid days minus incapacity-type days. They are the day
                ' counts for the two UMA-capped parts.
                lDIAS_AUSENTISMO_MES = lDIAS_AUSENTISMO_SIEM - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                lDIAS_AUSENTISMO = lDIAS_AUSENTISMO_SIEM - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                ' A captured Cap1 is also added to DNOM, which the Cap2 and Cap3 cases do not do.
                If lConcepto52.Capturado Then
                    With lConcepto52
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
                    End With
                Else

                    .Item("52").Total = 0

                    ' Weekly periods skip the whole formula, so concept 52 stays at 0.
                    If mPERIODO.Categoria.Trim <> "SEMANAL" Then    'Solo Hh. Ignora toda la formula si es semanal
                        ' Integrated salaries below the minimum wage times 1.0452 produce 0. The
                        ' jump to the end label skips the 52A reset below.
                        If mTRABAJADOR.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                            .Item("52").Total = 0
                            GoTo lOTROS_SEGUROS
                        End If
                        Dim lPrimaVac As Double = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                        Dim lProporcionalPrima_Bono As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / lDIAS_AUSENTISMO_SIEM
                        lSUELDO_TOPADO = mTRABAJADOR.SueldoIntegrado
                        ' Takes the newest rate row dated up to the period's start date. With no
                        ' row, every rate stays 0 and the total is 0.
                        lDataRowsPorcImss = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaInicial & "'", "FECHA DESC")
                        ' Columns that hold DBNull fall back to 0. cvst and ivst are stored as
                        ' integer day multiples.
                        If lDataRowsPorcImss.Length > 0 Then
                            lDataRowPorcImss = lDataRowsPorcImss(0)
                            lc003_PORC = IIf(Not IsDBNull(lDataRowPorcImss.Item("cpt")), lDataRowPorcImss.Item("cpt"), 0)
                            lc010_PORC = IIf(Not IsDBNull(lDataRowPorcImss.Item("pdt")), lDataRowPorcImss.Item("pdt"), 0)
                            lc017_PORC = IIf(Not IsDBNull(lDataRowPorcImss.Item("crpt")), lDataRowPorcImss.Item("crpt"), 0)
                            lPorciva = IIf(Not IsDBNull(lDataRowPorcImss.Item("ivt")), lDataRowPorcImss.Item("ivt"), 0)
                            lc017 = IIf(Not IsDBNull(lDataRowPorcImss.Item("cvt")), lDataRowPorcImss.Item("cvt"), 0)
                            lCuota_Fija = IIf(Not IsDBNull(lDataRowPorcImss.Item("cvst")), lDataRowPorcImss.Item("cvst"), 0)
                            lDiasPorIva = IIf(Not IsDBNull(lDataRowPorcImss.Item("ivst")), lDataRowPorcImss.Item("ivst"), 0)

                        End If

                        Dim lDIAS_AUSENTISMO_COBRADOS As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + lBonoFaltas + .Item("DPXP").Total
                        Dim lDiasIncapaMes As Integer = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total
                        If mPERIODO.Categoria = "QUINCENAL" And lDiasIncapaMes >= 15 Then
                            lDIAS_AUSENTISMO_COBRADOS -= lBonoFaltas
                        End If
                        Dim lDiasNormales As Integer = .Item("DAUS").Total - lDiasIncapaMes
                        lDIAS_AUSENTISMO_COBRADOS = IIf(lDIAS_AUSENTISMO_COBRADOS <= 0, 0, lDIAS_AUSENTISMO_COBRADOS)
                        lDiasIncapaMes = IIf(lDiasIncapaMes <= 0, 0, lDiasIncapaMes)
                        lDiasNormales = IIf(lDiasNormales <= 0, 0, lDiasNormales)
                        If lDIAS_AUSENTISMO_COBRADOS < (lDiasIncapaMes + lDiasNormales) Then
                            lDiasIncapaMes = 0
                        End If
                        ' Only the part of the integrated salary above 3 UMA is charged. Example:
                        ' salary 500 and UMA 100 leave 200; at 1.1% that is 2.2 per day, or 66
                        ' over 30 days. Negative excess is floored at 0.
                        Dim lImssGeneral As Double = (lSUELDO_TOPADO - (lValor_UMA * 3)) * (lc003_PORC / 100) * lDiasImssGeneral
                        If lImssGeneral < 0 Then lImssGeneral = 0
                        ' Both rate-based parts apply their percentage to the full integrated
                        ' salary for every paid day.
                        Dim lImssPrima1 As Double = (lSUELDO_TOPADO * (lc010_PORC / 100) * lDiasImssPrima1)
                        Dim lImssPrima2 As Double = (lSUELDO_TOPADO * (lc017_PORC / 100) * lDiasImssPrima2)
                        Dim lImssInfonavit As Double
                        ' The salary base is capped at ivst UMAs. Example: with ivst 25 and UMA
                        ' 100, a salary of 3000 is charged on 2500, while a salary of 2000 is
                        ' charged on 2000.
                        If mTRABAJADOR.SueldoIntegrado >= lDiasPorIva * lValor_UMA Then
                            lImssInfonavit = lValor_UMA * lDiasPorIva * (lPorciva / 100) * lDIAS_AUSENTISMO_MES
                        Else
                            lImssInfonavit = mTRABAJADOR.SueldoIntegrado * (lPorciva / 100) * lDIAS_AUSENTISMO_MES
                        End If
                        Dim lCuotaFija As Double
                        ' Same cap as the previous part, using the cvst multiple and the cvt
                        ' percentage, over the net absence days.
                        If mTRABAJADOR.SueldoIntegrado >= lCuota_Fija * lValor_UMA Then
                            lCuotaFija = lValor_UMA * lCuota_Fija * (lc017 / 100) * lDIAS_AUSENTISMO
                        Else
                            lCuotaFija = mTRABAJADOR.SueldoIntegrado * (lc017 / 100) * lDIAS_AUSENTISMO
                        End If
                        If lImssGeneral < 0 Then lImssGeneral = 0
                        ' The total is the sum of all five parts, and 52A is cleared each time the
                        ' formula runs.
                        .Item("52").Total = lImssGeneral + lImssPrima1 + lImssPrima2 + lImssInfonavit + lCuotaFija
                        .Item("52A").Total = 0
                    End If
                End If

            End With
' Target of the minimum-salary jump. Landing here ends the method with 52 at 0.
lOTROS_SEGUROS:
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured and derived cases run in opposite directions: a captured 53 feeds 45,
                ' and an uncaptured 53 copies 45.
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1 'MANDO PARA EFECTOS GRAV
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 54 with Cap1 at 0 leaves both 54 and 54A unchanged. An uncaptured 54 copies
    ''' concept 42 into both.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    mTRABAJADOR.LoadKardexBasico()
                    ' The pension is derived from the PERC, 51, 51A and 52 totals, so those must
                    ' be final before this runs. LoadKardexBasico is called first on the worker.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0)

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the mortgage credit deduction, concept 56. A captured 56 uses its first nonzero Cap
    ''' value. Otherwise the credit type (TipoCredito) selects one of three ways to get a base: a
    ''' percentage of integrated salary for types 1 and 4, a fixed monthly amount for type 2, or a
    ''' wage multiple for type 3. The base is then prorated over the worked days.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ldbDiasTrabajados As Double
        Dim lDiasDelMes As Double
        Dim lDiasTope As Double

        Dim lPorcentajeARebajar As Double = 0
        Dim lDataRowDeduccionesInfo() As DataRow
        Dim lDataRowDeduccionesInfoNueva() As DataRow

        Dim lDivisor As Double
        Dim lSalarioMinimo As Double
        Dim lPrimerCuadro As String
        Try
            Dim lmPeriodo As CLS_PERIODO = mPERIODO
            Dim ldbDiasFactor As Double
            Dim lmANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lmTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            lDiasDelMes = DateTime.DaysInMonth(lmPeriodo.FechaInicial.Year, lmPeriodo.FechaInicial.Month)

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

                    ' Movement type 1 forces a zero total. Workers without AplicaInfonavit keep
                    ' their current 56 total.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        If mTRABAJADOR.AplicaInfonavit Then
                            If mTRABAJADOR.InfonavitProporcional Then
                                ' Proportional mode starts from DiasCalculoInfonavit and subtracts
                                ' one day per absence row (types F, O, P, R, S) and per incapacity
                                ' row (types I, M, T). Only rows dated from the credit start to
                                ' the period end count, and the result is floored at 0.
                                ldbDiasTrabajados = mTRABAJADOR.DiasCalculoInfonavit
                                lPrimerCuadro = "(cve146='" & lmTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lmTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(lmPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                lDataRowDeduccionesInfo = MOD_TABLAS.gdtFALTAS.Select(lPrimerCuadro)
                                Dim lFaltasInfonavit As Integer = lDataRowDeduccionesInfo.Length
                                lPrimerCuadro = "(CLAVE_TRABAJADOR='" & lmTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lmTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(lmPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                lDataRowDeduccionesInfo = MOD_TABLAS.gdtINCAPACIDADES.Select(lPrimerCuadro)
                                lFaltasInfonavit += lDataRowDeduccionesInfo.Length
                                ldbDiasTrabajados = ldbDiasTrabajados - lFaltasInfonavit
                                If ldbDiasTrabajados <= 0 Then
                                    ldbDiasTrabajados = 0
                                End If
                            Else
                                ' Non-proportional mode counts paid days from the period's day
                                ' concepts.
                                ldbDiasTrabajados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                            End If
                            lDiasTope = mTRABAJADOR.DiasTopeInfonavit
                            ' Credits granted on or before the fixed cutoff date look up their
                            ' percentage by salary multiple. Later credits use ValorCredito
                            ' directly as the percentage.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                If lmTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                    lSalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(lmTRABAJADOR, lmPeriodo)
                                    ' Example: integrated salary 400 and minimum wage 100 give 4,
                                    ' which selects the row whose lower bound is below 4 and whose
                                    ' upper bound is at least 4. With no matching row, the
                                    ' percentage stays 0 and so does the total.
                                    lDivisor = mTRABAJADOR.SueldoIntegrado / lSalarioMinimo
                                    lDataRowDeduccionesInfoNueva = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & lDivisor & " AND Rango_superior >= " & lDivisor)
                                    If lDataRowDeduccionesInfoNueva.Length > 0 Then
                                        If lmTRABAJADOR.ValorCredito = 20 Then
                                            lPorcentajeARebajar = lDataRowDeduccionesInfoNueva(0).Item("20%")
                                        ElseIf lmTRABAJADOR.ValorCredito = 25 Then
                                            lPorcentajeARebajar = lDataRowDeduccionesInfoNueva(0).Item("25%")
                                        ElseIf lmTRABAJADOR.ValorCredito = 30 Then
                                            lPorcentajeARebajar = lDataRowDeduccionesInfoNueva(0).Item("30%")
                                        Else
                                            lPorcentajeARebajar = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    lPorcentajeARebajar = mTRABAJADOR.ValorCredito
                                End If

                                ' Example: 20% of 400 × 30 days gives 2400.
                                .Total = lPorcentajeARebajar * (mTRABAJADOR.SueldoIntegrado * ldbDiasTrabajados) / 100

                                ldbDiasFactor = mTRABAJADOR.SueldoIntegrado * lDiasTope * (lPorcentajeARebajar / 100)
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then 'O bien es un importe fijo
                                ' The fixed amount is treated as monthly over 30 days. Example:
                                ' 3000 over 15 worked days gives 1500.
                                .Total = mTRABAJADOR.ValorCredito / 30 * ldbDiasTrabajados

                                ldbDiasFactor = mTRABAJADOR.ValorCredito
                                ldbDiasFactor = ldbDiasFactor / 30 * lDiasTope

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then     'O Vsm
                                ' The multiple is applied to the daily UMA when Aplica_Uma is
                                ' "SI", and to the daily minimum wage otherwise.
                                Dim lValor As Double = IIf(lmTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                .Total = lValor * mTRABAJADOR.ValorCredito / 30 * ldbDiasTrabajados

                                ldbDiasFactor = lValor * mTRABAJADOR.ValorCredito
                                ldbDiasFactor = ldbDiasFactor / 30 * lDiasTope
                                ' At month end, when the accumulated and current DVIG plus SEPD
                                ' days reach 30, any shortfall is added. The shortfall is the full
                                ' DiasTope amount minus what was already deducted this month, and
                                ' it is also stored in Cap3. Example: a full amount of 3000, an
                                ' accumulated 1400 and a current 1500 add 100.
                                If lmPeriodo.IsMesFin Then
                                    If lmANUALES.Item("DVIG").AcumuladoMensual + lmANUALES.Item("SEPD").AcumuladoMensual + mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total >= 30 Then
                                        If .Total > 0 Then
                                            Dim lDiferencia As Double = ldbDiasFactor - (lmANUALES.Item("56").AcumuladoMensual + .Total)
                                            If lDiferencia > 0 Then
                                                .Cap3 = lDiferencia
                                                .Total += lDiferencia

                                            End If
                                        End If
                                    End If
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
End Class
