' Computes payroll deduction concepts for one worker and one period. Each method reads the worker,
' the period and a collection of concepts keyed by code, then writes its result into that
' concept's Total; the function value itself is never set. In almost every method a captured
' concept takes its manual Cap1 value instead of the formula. Some methods read other concepts'
' totals, so they must run in order: 52 before 55, 42 before 54 and 56 before 66. Rates and limits
' come from the shared gPARAMS02 parameters and shared DataTables, and any exception is shown in a
' message box and then swallowed.
Imports System.Math
Imports System.Globalization
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONCEPTO
Imports LORVAVEX.ESPIRIT.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_PM_NF
    Implements I_FORMULARIO

#Region " Conceptos Deducciones "

#Region " CONCEPTO 52 "
    ''' <summary>
    ''' Computes the worker's IMSS quota (concept 52) from the integrated salary, the rate row in
    ''' force at the period's end and several day counts. A worker paid below the wage threshold has
    ''' the amount moved to CUOO, and 52 and 52A are set to 0.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim Concepto As CLS_CONCEPTO
            Dim Valor As Double
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trb As CLS_TRABAJADORc = mTRABAJADOR
            'Dim Manuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim ValorUMA As Double
            ' The base daily amount is the UMA when concept 52 is flagged AplicaUma = "SI".
            ' Otherwise it is the minimum wage. Both arguments of IIf are evaluated either way.
            ValorUMA = IIf(Conceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim UmaBimestre As Double
            UmaBimestre = IIf(Conceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The number of days in the month where the period starts, for example 31 for any
            ' period starting in January. It is used only for the extra-day rule below.
            Dim DiasMes As Integer = Date.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            'Antes habia una condicion que decia si la empresa tipo de nomina era catorcenal y el dia viernes se aplicaba 2 dias = 14 dias 
            'ahora sera de 14 dias

            Dim _DiasAusentismo As Integer
            ' Monthly absence days net of incapacity and the DIASM/DIAST days. These come from the
            ' accumulated manual concepts, not from the current period's totals.
            _DiasAusentismo = Manuales("DAUS").AcumuladoMensual
            _DiasAusentismo = _DiasAusentismo - (Manuales("DINCAP").AcumuladoMensual + Manuales("DIASM").AcumuladoMensual + Manuales("DIAST").AcumuladoMensual)
            Dim DiasCatorcena As Integer = 0
            ' DiasCatorcena stays at 0, so the Else branch runs and the monthly absence figure is
            ' reset to 0. That leaves DiasAusentismo equal to the period's net absences.
            If DiasCatorcena >= 7 Then _DiasAusentismo -= 7 Else _DiasAusentismo = 0

            ' Net absence days for the period: DAUS minus DINCAP, DIASM and DIAST. For example,
            ' DAUS 3 and DINCAP 2 give 1. This figure is later taken off the fixed-quota day
            ' counts.
            Dim DiasBimestre As Integer = Conceptos("DAUS").Total
            DiasBimestre = DiasBimestre - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            Dim DiasAusentismo As Integer = _DiasAusentismo + DiasBimestre
            DiasAusentismo = IIf(DiasAusentismo < 0, 0, DiasAusentismo)

            ' Days that count toward IMSS: current, pending, vacation, separation and the related
            ' vacation concepts.
            Dim DiasImss As Integer = Conceptos("DVIG").Total + Conceptos("DPEND").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total + Conceptos("DVAA").Total + Conceptos("SEPVA").Total

            Dim DiasReales As Integer = 0
            ' Adds one day only when all of these hold: the month has 31 days, the period category
            ' starts with Q or M, the period closes the month, the worker's CategoriaFactor is
            ' "C", and PagoConfianza is set. VB's And evaluates every operand.
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then DiasReales = 1

            Concepto = mCONCEPTOS("52")
            DiasImss = DiasImss + DiasReales

            ' The day counts for the percentage quotas are the IMSS days plus the extra day, minus
            ' incapacity, DIASM and DIAST, floored at 0. For example, DVIG 15 and DINCAP 2 give
            ' 13. DiasBimestre0, 1 and 2 are built the same way.
            Dim DiasBimestre0 As Integer = Conceptos("DVIG").Total + Conceptos("DPEND").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total + Conceptos("DVAA").Total + Conceptos("SEPVA").Total + DiasReales
            DiasBimestre0 = DiasBimestre0 - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            DiasBimestre0 = IIf(DiasBimestre0 < 0, 0, DiasBimestre0)

            Dim DiasBimestre1 As Integer = Conceptos("DVIG").Total + Conceptos("DPEND").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total + Conceptos("DVAA").Total + Conceptos("SEPVA").Total + DiasReales
            DiasBimestre1 = DiasBimestre1 - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            DiasBimestre1 = IIf(DiasBimestre1 < 0, 0, DiasBimestre1)

            Dim DiasBimestre2 As Integer = Conceptos("DVIG").Total + Conceptos("DPEND").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total + Conceptos("DVAA").Total + Conceptos("SEPVA").Total + DiasReales
            DiasBimestre2 = DiasBimestre2 - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            DiasBimestre2 = IIf(DiasBimestre2 < 0, 0, DiasBimestre2)

            Dim dDiasBimestre3 As Integer = Conceptos("DVIG").Total + Conceptos("DPEND").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total + Conceptos("DVAA").Total + Conceptos("SEPVA").Total + DiasReales
            ' The fixed-quota day counts also subtract the net absence days. For example, DVIG 15,
            ' DAUS 3 and DINCAP 2 give DiasBimestre 1 and a result of 15 - 1 - 2 = 12, floored at
            ' 0. DiasBimestre4 repeats this.
            Dim DiasBimestre3 As Integer = dDiasBimestre3 - DiasBimestre - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            DiasBimestre3 = IIf(DiasBimestre3 < 0, 0, DiasBimestre3)

            Dim dDiasBimestre4 As Integer = Conceptos("DVIG").Total + Conceptos("DPEND").Total + Conceptos("DVAC").Total + Conceptos("SEPD").Total + Conceptos("DVAA").Total + Conceptos("SEPVA").Total + DiasReales
            Dim DiasBimestre4 As Integer = dDiasBimestre4 - DiasBimestre - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            DiasBimestre4 = IIf(DiasBimestre4 < 0, 0, DiasBimestre4)

            ' A captured concept 52 takes Cap1 as its total and skips the whole rate calculation,
            ' including the wage-threshold transfer to CUOO.
            If Concepto.Capturado Then
                Conceptos("52").Total = Concepto.Cap1

            Else
                Dim AguinaldoDiario As Double
                Dim PVITotal As Double

                AguinaldoDiario = (((Conceptos("DVAC").Total + Conceptos("DVAA").Total + Conceptos("SEPVA").Total) * Conceptos("21").Total) + Conceptos("30").Total) / 365

                PVITotal = Conceptos("10").Total + Conceptos("19").Total + Conceptos("18").Total + Conceptos("17").Total + Conceptos("45").Total
                ' Daily average of concepts 10, 17, 18, 19 and 45 over the IMSS days. Because
                ' these are Doubles, 0 days gives Infinity or NaN rather than an exception.
                PVITotal = PVITotal / DiasImss

                Dim SUELDO_INTEGRADO As Double = Trb.SueldoIntegrado

                'BUSQUEDA DE LA CUOTA QUE CONTIENE ESA FECHA
                Dim RowsIMSS() As DataRow
                Dim RowImss As DataRow

                Dim CAPITAL_CONST As Double
                Dim PRIMAS_DE_RTRABAJO As Double
                Dim CREDITO_INFONAVIT As Double
                Dim INV_VIDA_PORCENT As Double
                Dim INV_VIDA_CUOTAFIJA As Double
                Dim CAPITAL_CONST_CUOTAFIJA As Integer
                Dim INV_VIDA_CUOTAFIJA_SBC As Integer

                ' The rate row is the newest one dated on or before the period's final date.
                ' That date is written as an invariant date literal for the filter. If no row
                ' matches, every rate stays 0 and the computed total is 0.
                RowsIMSS = dbPORCIMSS.Select("FECHA<=#" & Periodo.FechaFinal.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                ' A null rate column reads as 0. cvst and ivst go into Integer variables and are
                ' used as salary multiples, not as percentages.
                If RowsIMSS.Length > 0 Then
                    RowImss = RowsIMSS(0)
                    CAPITAL_CONST = IIf(IsDBNull(RowImss("cpt")) = False, RowImss("cpt"), 0)
                    PRIMAS_DE_RTRABAJO = IIf(IsDBNull(RowImss("pdt")) = False, RowImss("pdt"), 0)
                    CREDITO_INFONAVIT = IIf(IsDBNull(RowImss("crpt")) = False, RowImss("crpt"), 0)
                    INV_VIDA_PORCENT = IIf(IsDBNull(RowImss("ivt")) = False, RowImss("ivt"), 0)
                    INV_VIDA_CUOTAFIJA = IIf(IsDBNull(RowImss("cvt")) = False, RowImss("cvt"), 0)
                    CAPITAL_CONST_CUOTAFIJA = IIf(IsDBNull(RowImss("cvst")) = False, RowImss("cvst"), 0)
                    INV_VIDA_CUOTAFIJA_SBC = IIf(IsDBNull(RowImss("ivst")) = False, RowImss("ivst"), 0)
                End If

                ' Only the part of the integrated salary above three times the base amount is
                ' charged. For example, salary 500, base 100, rate 0.4 and 13 days give (500 -
                ' 300) × 0.004 × 13 = 10.4. A salary below three base amounts gives a negative
                ' value, which is clamped to 0.
                Dim ENFERMEDAD_PORCENT As Double = (SUELDO_INTEGRADO - (ValorUMA * 3)) * (CAPITAL_CONST / 100) * DiasBimestre0
                If ENFERMEDAD_PORCENT < 0 Then ENFERMEDAD_PORCENT = 0
                ' The work-risk and INFONAVIT-credit portions apply their percentage to the whole
                ' integrated salary over DiasBimestre1 and DiasBimestre2.
                Dim PRIMAS_DE_TRABAJO_PORCENT As Double = SUELDO_INTEGRADO * (PRIMAS_DE_RTRABAJO / 100) * DiasBimestre1
                Dim CREDITO_VIT_PORCENT As Double = SUELDO_INTEGRADO * (CREDITO_INFONAVIT / 100) * DiasBimestre2
                Dim ENFERMEDAD_CUOTAFIJA As Double

                ' The base is capped at INV_VIDA_CUOTAFIJA_SBC base amounts. For example, a
                ' multiple of 25 with a base of 100 caps it at 2500, so a salary of 3000 is
                ' charged on 2500 while a salary of 2000 is charged on 2000. The days are the
                ' absence-reduced DiasBimestre3.
                If mTRABAJADOR.SueldoIntegrado >= (INV_VIDA_CUOTAFIJA_SBC * ValorUMA) Then
                    ENFERMEDAD_CUOTAFIJA = ValorUMA * (INV_VIDA_CUOTAFIJA_SBC) * (INV_VIDA_PORCENT / 100) * DiasBimestre3
                Else
                    ENFERMEDAD_CUOTAFIJA = mTRABAJADOR.SueldoIntegrado * (INV_VIDA_PORCENT / 100) * DiasBimestre3
                End If

                Dim INV_VIDA_CUOTAFIJA_TRAB As Double

                ' Same cap logic as above, but the multiple comes from cvst and the percentage
                ' from cvt, over DiasBimestre4.
                If mTRABAJADOR.SueldoIntegrado >= (CAPITAL_CONST_CUOTAFIJA * ValorUMA) Then
                    INV_VIDA_CUOTAFIJA_TRAB = ValorUMA * (CAPITAL_CONST_CUOTAFIJA) * (INV_VIDA_CUOTAFIJA / 100) * DiasBimestre4
                Else
                    INV_VIDA_CUOTAFIJA_TRAB = mTRABAJADOR.SueldoIntegrado * (INV_VIDA_CUOTAFIJA / 100) * DiasBimestre4
                End If

                If ENFERMEDAD_PORCENT < 0 Then ENFERMEDAD_PORCENT = 0

                ' The quota is the sum of the five components, with each rate coming from the same
                ' dated row.
                Conceptos("52").Total = ENFERMEDAD_PORCENT + PRIMAS_DE_TRABAJO_PORCENT + CREDITO_VIT_PORCENT + ENFERMEDAD_CUOTAFIJA + INV_VIDA_CUOTAFIJA_TRAB

                ' When the daily wage is under the minimum wage times 1.0452, the worker is
                ' charged nothing on 52 or 52A. The same sum is recorded in CUOO instead.
                If Trb.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    Conceptos("52").Total = 0 : Conceptos("52A").Total = 0
                    Conceptos("CUOO").Total = ENFERMEDAD_PORCENT + PRIMAS_DE_TRABAJO_PORCENT + CREDITO_VIT_PORCENT + ENFERMEDAD_CUOTAFIJA + INV_VIDA_CUOTAFIJA_TRAB
                End If

            End If

        Catch ex As Exception
            ' On any error the message is shown and the method returns. Concept 52 keeps whatever
            ' total it had at that point.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " CONCEPTO 53A "
    ''' <summary>
    ''' Concept 53A is only ever a captured amount.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        '53A CUOTA ANUAL DEL SINDICATO EXTRA ORD
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Exento and Gravado are zeroed whether or not the concept is captured. When it is not
            ' captured, Total is left as it was.
            If Conceptos("53A").Capturado Then Conceptos("53A").Total = Conceptos("53A").Cap1
            Conceptos("53A").Exento = 0 : Conceptos("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " CONCEPTO 54 "
    ''' <summary>
    ''' The savings-fund deduction (54) and its mirror 54A take either the captured Cap1 or concept
    ''' 42's current total. Concept 42 must therefore already be computed for this period.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO

            If Conceptos("54").Capturado Then
                Conceptos("54").Total = Conceptos("54").Cap1
                Conceptos("54A").Total = Conceptos("54").Cap1

            Else

                If Conceptos("54").Capturado Then
                    Conceptos("54").Total = Conceptos("54").Cap1
                    Conceptos("54A").Total = Conceptos("54").Cap1
                Else
                    ' Both 54 and 54A copy concept 42's total. Their balances come from mSALDOS
                    ' only where an entry exists for that code; otherwise the existing Saldo
                    ' stays.
                    Conceptos("54").Total = Conceptos("42").Total
                    Conceptos("54A").Total = Conceptos("42").Total

                    If mSALDOS("54") IsNot Nothing Then Conceptos("54").Saldo = mSALDOS("54").Saldo
                    If mSALDOS("54A") IsNot Nothing Then Conceptos("54A").Saldo = mSALDOS("54A").Saldo
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " CONCEPTO 55 "
    ''' <summary>
    ''' Computes the alimony deduction (55) through CLS_CONCEPTO.CalculaPensionAlimenticia, feeding
    ''' it totals already present in the collection.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Trb As CLS_TRABAJADORc
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO

        Dim Pensiion As Double

        Try
            Trb = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            If Conceptos("55").Capturado Then
                Conceptos("55").Total = Conceptos("55").Cap1
            Else

                Dim Deducciones As Double
                ' The ordinary deductions passed on are the sum of 51, 51B and 51C. Concept 51A
                ' goes in as a separate argument.
                Deducciones = Conceptos("51").Total + Conceptos("51B").Total + Conceptos("51C").Total

                ' The worker's basic kardex is loaded before the calculation call.
                Trb.LoadKardexBasico()

                ' The arguments are gross perceptions (PERC), the deduction sum, 51A, the IMSS
                ' quota 52, six literal zeros and NOGR. A value of 52 computed earlier in the run
                ' is therefore part of the base.
                Conceptos("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(Trb.ClaveCompania, Trb.Clave, Periodo.TipoNomina, Periodo.Clave, Conceptos("PERC").Total, Deducciones, Conceptos("51A").Total, Conceptos("52").Total, 0, 0, 0, 0, 0, 0, Conceptos("NOGR").Total)

            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " CONCEPTO 56 "
    ''' <summary>
    ''' Computes the INFONAVIT credit discount (56) for credit types 1 to 4. The day count is chosen
    ''' first, then the type decides between a percentage of salary, a fixed monthly amount or a
    ''' number of base amounts.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim ValorUMAinfonavitDescuento As Double
        Dim Concepto As CLS_CONCEPTO
        Dim Valor As Double
        Dim Periodo As CLS_PERIODO = mPERIODO
        'Dim Manuales As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim Trb As CLS_TRABAJADORc = mTRABAJADOR

        Dim InfSBC As Double

        Dim PeriodoDias As Double
        Dim DiasCalculo As Double

        Try
            ' Days in the month where the period starts. The same 31-day extra-day rule as in
            ' concept 52 is applied next.
            PeriodoDias = Date.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month)

            Dim DiasReales As Integer = 0
            If PeriodoDias = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then DiasReales = 1

            Concepto = mCONCEPTOS("56")

            If Concepto.Capturado Then
                Concepto.Total = Concepto.Cap1
            Else
                ' A worker whose Tipo_mov_infonavit is 1 is charged 0. For other workers with a
                ' TipoCredito outside 1 to 4, Total is left unchanged.
                If (mTRABAJADOR.Tipo_mov_infonavit = 1) Then
                    Concepto.Total = 0
                Else

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' In the proportional case the starting days come from the worker.
                            ' Each absence row (types F, O, P, R, S) and each incapacity row
                            ' (types I, M, T) between the credit start and the period end removes
                            ' one day, and the result is floored at 0.
                            DiasCalculo = mTRABAJADOR.DiasCalculoInfonavit
                            'DIAS DE AUSENTISMO
                            Dim Condition As String

                            Condition = "(cve146='" & Trb.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Trb.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            Dim _Rows() As DataRow = gdtFALTAS.Select(Condition)
                            Dim __Rows As Integer = _Rows.Length

                            Condition = "(CLAVE_TRABAJADOR='" & Trb.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(Trb.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            _Rows = gdtINCAPACIDADES.Select(Condition)

                            __Rows += _Rows.Length
                            DiasCalculo = DiasCalculo - __Rows

                            If DiasCalculo <= 0 Then DiasCalculo = 0
                        Else
                            ' In the non-proportional case the days are the period's paid-day
                            ' concepts plus the 31-day extra day.
                            DiasCalculo = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DVAA").Total + mCONCEPTOS("SEPVA").Total
                            DiasCalculo = DiasCalculo + DiasReales
                        End If

                        ' Types 1 and 4 use a percentage. For credits granted up to 30/1/1998, the
                        ' percentage is read from the discount table.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then  'VIVIENDA VIEJO %
                            Dim ValorDescuentoInfonavit As Double = 0
                            If Date.Compare(Trb.FechaOtorgamiento, CDate("30/1/1998")) <= 0 Then
                                ValorUMAinfonavitDescuento = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                Dim VecesUMA As Double
                                ' The integrated salary is expressed in multiples of the base
                                ' amount. It selects the table row with Rango_inferior < multiple
                                ' <= Rango_superior.
                                VecesUMA = (Trb.SueldoIntegrado / ValorUMAinfonavitDescuento)
                                Dim RowsINFO() As DataRow
                                RowsINFO = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & VecesUMA & " AND Rango_superior >= " & VecesUMA)

                                If RowsINFO.Length > 0 Then
                                    ' A credit value of 20, 25 or 30 selects the matching table
                                    ' column. Any other value is used directly as the percentage.
                                    ' If no table row matches, the percentage stays 0.
                                    If (Trb.ValorCredito = 20) Then
                                        ValorDescuentoInfonavit = RowsINFO(0)("20%")
                                    ElseIf (Trb.ValorCredito = 25) Then
                                        ValorDescuentoInfonavit = RowsINFO(0)("25%")
                                    ElseIf (Trb.ValorCredito = 30) Then
                                        ValorDescuentoInfonavit = RowsINFO(0)("30%")
                                    Else
                                        ValorDescuentoInfonavit = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                'VIVIENDA NUEVO %
                                ValorDescuentoInfonavit = mTRABAJADOR.ValorCredito
                            End If

                            ' The charge is percentage × integrated salary × days / 100. For
                            ' example, 20, 400 and 15 give 1200.
                            Concepto.Total = ValorDescuentoInfonavit * (mTRABAJADOR.SueldoIntegrado * DiasCalculo) / 100
                            InfSBC = mTRABAJADOR.SueldoIntegrado * PeriodoDias * (ValorDescuentoInfonavit / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then 'VIVIENDA NUEVO FIJO
                            ' Type 2 prorates a monthly fixed amount over 30 days. For example,
                            ' 3000 / 30 × 15 = 1500.
                            Concepto.Total = mTRABAJADOR.ValorCredito / 30 * DiasCalculo
                            InfSBC = mTRABAJADOR.ValorCredito
                            InfSBC = (InfSBC / 30) * PeriodoDias
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then 'VIVIENDA VIEJO VSMGV
                            Dim ValorUMA As Double
                            ValorUMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Type 3 is twice (base amount × credit value) spread over the
                            ' bimester's days. For example, base 100, value 15, Dias_Bim 61 and 15
                            ' days give 3000 / 61 × 15 ≈ 737.70.
                            Concepto.Total = ((ValorUMA * mTRABAJADOR.ValorCredito) * 2) / mPERIODO.Dias_Bim * DiasCalculo
                            InfSBC = ValorUMA * mTRABAJADOR.ValorCredito
                            InfSBC = (InfSBC / 30) * PeriodoDias
                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " CONCEPTO 56A "
    ''' <summary>
    ''' Concept 56A is only a captured amount. When it is not captured, Total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Conceptos("56A").Capturado Then Conceptos("56A").Total = Conceptos("56A").Cap1
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " CONCEPTO 58 "
    ''' <summary>
    ''' The union dues (58) are the captured Cap1, a fixed amount, or a percentage of the days
    ''' worked.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trb As CLS_TRABAJADORc = mTRABAJADOR
            'Dim Manuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Valor As Double

            If Conceptos("58").Capturado Then
                Conceptos("58").Total = Conceptos("58").Cap1
            Else
                ' When both parameters are positive, the percentage branch runs second and
                ' replaces the fixed amount. When neither is positive, Total is left unchanged.
                If gPARAMS02.CuotaSindicalMonto > 0 Then
                    Conceptos("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
                If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                    Dim Dias As Double = Conceptos("DVIG").Total + Conceptos("SEPD").Total - Conceptos("DAUS").Total
                    ' The percentage is applied as a fraction, not divided by 100. For example, 14
                    ' days × 300 × 0.02 = 84. Absences reduce the days and can make them negative.
                    Conceptos("58").Total = Dias * Trb.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " CONCEPTO 59 "
    ''' <summary>
    ''' The canteen deduction (59) is cleared first, so a concept that is not captured always ends
    ''' at 0.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Concepto As CLS_CONCEPTO
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim Trb As CLS_TRABAJADORc

        Dim DiasMes As Double
        Dim DiasSemana As Double
        Dim PrecioFijo As Double

        Try
            Conceptos = mCONCEPTOS
            Trb = mTRABAJADOR
            Periodo = mPERIODO
            Conceptos("59").Total = 0
            If Conceptos("59").Capturado Then
                ' A nonzero Cap1 is an amount. Otherwise Cap2 is a count multiplied by the
                ' Alimentos price, and 0 when both are 0.
                If Conceptos("59").Cap1 <> 0 Then
                    Conceptos("59").Total = Conceptos("59").Cap1
                Else
                    If Not Conceptos("59").Cap2 = 0 Then
                        Conceptos("59").Total = Conceptos("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        Conceptos("59").Total = 0
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " CONCEPTO 60A "
    ''' <summary>
    ''' Life insurance (60A) is the captured amount or a fixed parameter chosen by the worker's
    ''' category. "S" takes the union amount; every other category takes the confidence amount.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trb As CLS_TRABAJADORc = mTRABAJADOR
            Conceptos("60A").Total = 0

            If Conceptos("60A").Capturado Then
                Conceptos("60A").Total = Conceptos("60A").Cap1
            Else
                If Trb.CategoriaFactor = "S" Then
                    Conceptos("60A").Total = gPARAMS02.SeguroVidaSindicato
                Else
                    Conceptos("60A").Total = gPARAMS02.SeguroVidaConfianza
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " CONCEPTO 61 "
    ''' <summary>
    ''' Salary advance (61) only changes when captured. A nonzero Cap1 is a number of days: for
    ''' example, 3 × a daily wage of 400 = 1200. Otherwise Cap2 is taken as the amount.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Trb As CLS_TRABAJADORc = mTRABAJADOR
            Conceptos = mCONCEPTOS

            If Conceptos("61").Capturado Then
                If Conceptos("61").Cap1 <> 0 Then
                    Conceptos("61").Total = Trb.SueldoDiario * Conceptos("61").Cap1
                Else
                    If Not Conceptos("61").Cap2 = 0 Then
                        Conceptos("61").Total = Conceptos("61").Cap2
                    Else
                        Conceptos("61").Total = 0
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " CONCEPTO 63 "
    ''' <summary>
    ''' Concept 63 is only a captured amount.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            If Conceptos("63").Capturado Then Conceptos("63").Total = Conceptos("63").Cap1
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " CONCEPTO 65 "
    ''' <summary>
    ''' Concept 65 only changes when captured. Dividing Cap1 by the daily wage and multiplying back
    ''' returns Cap1 up to floating rounding. A daily wage of 0 makes the result NaN.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim Trabajador As CLS_TRABAJADORc

            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            Trabajador = mTRABAJADOR


            If Conceptos("65").Capturado Then
                Dim Value As Double = (Conceptos("65").Cap1 / mTRABAJADOR.SueldoDiario)
                Conceptos("65").Total = Value * mTRABAJADOR.SueldoDiario
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " CONCEPTO 66 "
    ''' <summary>
    ''' The housing insurance (66) applies only when concept 56 has a nonzero total, so 56 must run
    ''' first. The yearly policy amount is spread over the bimester's periods.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'Dim Manuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Dias As Double

            If Not Conceptos("56").Total = 0 Then
                If Conceptos("66").Capturado Then
                    Conceptos("66").Total = Conceptos("66").Cap1
                Else
                    ' Before the policy amount is reached, each period charges the policy divided
                    ' by PeriodosBimestre. For example, 300 / 4 = 75. The bimester's last period
                    ' charges the remainder: 300 - 225 = 75. Once the accumulated amount reaches
                    ' the policy, the charge is 0.
                    If Manuales("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If Periodo.IsBimestreFin Then
                            Conceptos("66").Total = gPARAMS02.PolizaSeguroInfonavit - Manuales("66").AcumuladoBimestral
                        Else
                            Conceptos("66").Total = (gPARAMS02.PolizaSeguroInfonavit / Periodo.PeriodosBimestre)
                        End If
                    Else
                        Conceptos("66").Total = 0
                    End If
                End If
            Else
                Conceptos("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " CONCEPTO 68 "
    ''' <summary>
    ''' Concept 68 is only a captured amount. When it is not captured, Total is left as it was.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim Trb As CLS_TRABAJADORc
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            Trb = mTRABAJADOR
            If Conceptos("68").Capturado Then Conceptos("68").Total = Conceptos("68").Cap1
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
#End Region


#End Region

End Class
