' Computes payroll deduction concepts for one worker and one period. Each Function receives the
' worker, the period and the period's concept collection, and some also receive the annual
' accumulations, balances and overtime. Results are written into the Total, and sometimes Saldo,
' Exento or Gravado, of the matching concept entry instead of being returned. Nearly every method
' first honours a value captured by hand when the concept is flagged Capturado; otherwise it
' derives the amount from day counters such as DVIG, DAUS or DVAC, from other concepts' totals and
' from parameters in gPARAMS02. Some methods read totals that others produce: the pension reads
' concept 52 from the IMSS method, the housing insurance reads concept 56 from the credit method,
' and the savings fund copies concept 42, so those must already be computed in the same pass. Any
' exception is caught and shown in a message box with the method's name, leaving the concepts as
' far as they had been updated.
Option Strict Off
Option Explicit On

Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_CONEXION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_BITACORA
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_DISENO : Implements I_FORMULARIO

#Region "Conceptos"


    ''' <summary>
    ''' Computes concept 52 as the sum of five IMSS components, each applying a percentage from the
    ''' rate table to the integrated daily wage (capped where a limit applies) times a count of
    ''' contributable days. The invalidity and retirement-age part is also stored on its own in
    ''' concept 52A.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim X As Integer
        Dim DiasContrato As Integer
        Dim Dias As Integer
        Dim DiasTiempoExtra As Integer
        Dim conceptosOperativos As CLS_COLLECTION_CONCEPTOS
        Dim manualesOperativos As CLS_COLLECTION_CONCEPTOS
        Dim Trabajador As CLS_TRABAJADORc
        Dim PerAct As CLS_PERIODO
        Dim PrimaVacacional As Double
        Dim PromedioPercepciones As Double
        Dim SueldoIntegrado As Double
        Dim UMA_DIARIO As Double
        Dim SMD As Double

        Dim DiasDelMes As Integer
        Dim DiasQ As Integer
        Dim DiasM As Integer
        Dim DiasTotales As Integer
        Dim DiasTotalesXAjustados As Integer
        Dim DiasTotalesXAjustadosMm As Integer
        Dim DiasTotalesXAjustadosAnual As Integer

        Dim ConceptoImss As CLS_CONCEPTO

        Dim FiltroFonacot As String

        'Porcentajes IMSS
        Dim PorcExcedente As Double
        Dim PorcDinero As Double
        Dim PorcEspecie As Double
        Dim PorcInvalidez As Double
        Dim PorcCesantia As Double
        Dim TopeCesantia As Integer
        Dim TopeInvalidez As Integer

        'Excedente
        Dim Excedente As Double
        'Prestaciones Dinero
        Dim PrestacionesDinero As Double
        'Prestaciones Especie
        Dim PrestacionesEspecie As Double
        'Invalidez y Vida
        Dim IVMedia As Double
        'Cesantia Media Vejez
        Dim CesantiaMediaVejez As Double
        Dim rowIMSS() As DataRow
        Dim Linea As DataRow
        Dim Err As Exception

        Dim DiasCapturadosXAjustados As Integer

        Dim lDiasAguinaldoImss As Integer
        Dim SumaDias As Integer

        Try
            conceptosOperativos = mCONCEPTOS
            '--------------
            PerAct = mPERIODO
            Trabajador = mTRABAJADOR
            manualesOperativos = mANUALES

            ' Both UMA_DIARIO and SMD take the daily UMA value from gPARAMS02; the formulas below
            ' use UMA_DIARIO for the three-UMA threshold and for the contribution caps.
            UMA_DIARIO = gPARAMS02.UMA_Diario
            SMD = gPARAMS02.UMA_Diario



            ' Number of days in the calendar month of the period start; only a 31-day month can
            ' add the extra day below.
            DiasDelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            'Dias para calculo Manual
            DiasM = CInt(manualesOperativos("DAUS").AcumuladoMensual)
            DiasM = CInt(DiasM - (manualesOperativos("DINCAP").AcumuladoMensual + manualesOperativos("DIASM").AcumuladoMensual + manualesOperativos("DIAST").AcumuladoMensual))
            If Dias >= 7 Then
                DiasM = DiasM - 7
            Else
                DiasM = 0
            End If

            'SUMA LOS DIAS DEL CONCEPTO DE AUSENTISMOS
            DiasQ = CInt(conceptosOperativos("DAUS").Total)
            ' DiasQ is the period's absence count DAUS less the DINCAP, DIASM and DIAST counters;
            ' assigning the Double result to an Integer rounds it under Option Strict Off.
            DiasQ = DiasQ - (conceptosOperativos("DINCAP").Total + conceptosOperativos("DIASM").Total + _
            conceptosOperativos("DIAST").Total)

            SumaDias = DiasM + DiasQ
            SumaDias = IIf(SumaDias < 0, 0, SumaDias)

            ' Base day count of the period: paid days DVIG plus pending, vacation and SEPD days.
            DiasTotales = CInt(conceptosOperativos("DVIG").Total + conceptosOperativos("DPEND").Total + _
            conceptosOperativos("DVAC").Total + conceptosOperativos("SEPD").Total)

            lDiasAguinaldoImss = 0

            ' One extra day is added only when all five conditions hold: a 31-day month, a
            ' category starting with Q or M, a month-end period, a worker whose CategoriaFactor is
            ' C, and the PagoConfianza parameter on. VB's And evaluates every operand, so each
            ' property is read even when an earlier one is false. The same test sets PagoConfianza
            ' in d_56_CreditoInfonavit.
            If DiasDelMes = 31 And _
                (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And _
                mPERIODO.IsMesFin And Trabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then

                lDiasAguinaldoImss = 1

            End If


            ConceptoImss = mCONCEPTOS("52")

            DiasTotales = DiasTotales + lDiasAguinaldoImss

            ' The three adjusted counts are the same value, total days less DINCAP, DIASM and
            ' DIAST, each one feeding one of the excess, cash-benefit and in-kind components.
            DiasTotalesXAjustados = CInt(DiasTotales - (conceptosOperativos("DINCAP").Total + conceptosOperativos("DIASM").Total + conceptosOperativos("DIAST").Total))
            DiasTotalesXAjustadosMm = CInt(DiasTotales - (conceptosOperativos("DINCAP").Total + conceptosOperativos("DIASM").Total + conceptosOperativos("DIAST").Total))
            DiasTotalesXAjustadosAnual = CInt(DiasTotales - (conceptosOperativos("DINCAP").Total + conceptosOperativos("DIASM").Total + conceptosOperativos("DIAST").Total))
            '-------------
            DiasCapturadosXAjustados = CInt(DiasTotales - DiasQ - (conceptosOperativos("DINCAP").Total + conceptosOperativos("DIASM").Total + _
                                                conceptosOperativos("DIAST").Total))

            ' Dias and DiasCapturadosXAjustados hold the same value: DiasQ already had the three
            ' counters subtracted, so subtracting them again cancels out and leaves DiasTotales
            ' minus DAUS. Example: DVIG 15, DAUS 2 and DINCAP 1 give DiasQ 1, adjusted days 14 and
            ' Dias 15 - 1 - 1 = 13.
            Dias = CInt(DiasTotales - DiasQ - (conceptosOperativos("DINCAP").Total + conceptosOperativos("DIASM").Total + _
                                                conceptosOperativos("DIAST").Total))

            '-------------
            DiasTotalesXAjustados = IIf(DiasTotalesXAjustados < 0, 0, DiasTotalesXAjustados)
            ' Every day count is clamped at zero, so a period with more deducted days than paid
            ' days contributes nothing instead of a negative amount.
            DiasTotalesXAjustadosMm = IIf(DiasTotalesXAjustadosMm < 0, 0, DiasTotalesXAjustadosMm)
            DiasTotalesXAjustadosAnual = IIf(DiasTotalesXAjustadosAnual < 0, 0, DiasTotalesXAjustadosAnual)
            '-------------
            DiasCapturadosXAjustados = IIf(DiasCapturadosXAjustados < 0, 0, DiasCapturadosXAjustados)
            Dias = IIf(Dias < 0, 0, Dias)
            ' A captured amount replaces the whole computation, and concept 52A is left as it was.
            If ConceptoImss.Capturado = True Then
                ConceptoImss.Total = ConceptoImss.Cap1
            Else

                ' A daily wage below the DF minimum wage times the factor shown gives a zero IMSS
                ' amount; 52A is not touched on this path either.
                If Trabajador.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    conceptosOperativos("52").Total = 0
                Else

                    PrimaVacacional = (conceptosOperativos("DVAC").Total * conceptosOperativos("21").Total + conceptosOperativos("30").Total) / 365
                    PromedioPercepciones = (conceptosOperativos("10").Total + conceptosOperativos("19").Total + conceptosOperativos("18").Total + _
                        conceptosOperativos("17").Total + conceptosOperativos("45").Total) / DiasTotales
                    SueldoIntegrado = Trabajador.SueldoIntegrado

                    '**************************************************************
                    '							IMSS
                    '--------------------------------------------------------------------
                    rowIMSS = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    ' The filter keeps rate rows dated on or before the period start, written as
                    ' an invariant MM/dd/yyyy date literal, and sorts them newest first, so row 0
                    ' is the rate set in effect. With no matching row every percentage and cap
                    ' stays zero, and all five components come out as zero.
                    If rowIMSS.Length > 0 Then
                        Linea = rowIMSS(0)
                        ' Null columns fall back to zero. The caps are Integer multiples of the
                        ' UMA, and the rates are percents that are divided by 100 below.
                        PorcExcedente = IIf(Not IsDBNull(Linea("cpt")), Linea("cpt"), 0)
                        PorcDinero = IIf(Not IsDBNull(Linea("pdt")), Linea("pdt"), 0)
                        PorcEspecie = IIf(Not IsDBNull(Linea("crpt")), Linea("crpt"), 0)
                        PorcInvalidez = IIf(Not IsDBNull(Linea("ivt")), Linea("ivt"), 0)
                        PorcCesantia = IIf(Not IsDBNull(Linea("cvt")), Linea("cvt"), 0)
                        TopeCesantia = IIf(Not IsDBNull(Linea("cvst")), Linea("cvst"), 0)
                        TopeInvalidez = IIf(Not IsDBNull(Linea("ivst")), Linea("ivst"), 0)
                    End If

                    '-------------------Excedente de 3 UMA--------------------------------------
                    Excedente = (SueldoIntegrado - UMA_DIARIO * 3) * (PorcExcedente / 100) * DiasTotalesXAjustados
                    ' Only the part of the integrated wage above three daily UMA pays the excess
                    ' rate; a wage at or below it gives a negative product, reset to zero here.
                    ' Example: SDI 400, UMA 100, rate 1.1 and 14 days give 100 * 0.011 * 14 =
                    ' 15.4.
                    If Excedente < 0 Then
                        Excedente = 0
                    End If

                    '------------------ Prestaciones en Dinero---------------------
                    PrestacionesDinero = SueldoIntegrado * (PorcDinero / 100) * DiasTotalesXAjustadosMm

                    '------------------ Prestaciones en Especie---------------------
                    PrestacionesEspecie = SueldoIntegrado * (PorcEspecie / 100) * DiasTotalesXAjustadosAnual

                    '-----------------Invalidez y Vida-----------------
                    If Trabajador.SueldoIntegrado >= TopeInvalidez * UMA_DIARIO Then
                        ' The base is capped at TopeInvalidez UMA: with a cap of 25 and UMA 100,
                        ' an SDI of 3000 contributes on 2500 per day, while an SDI of 2000 uses
                        ' the wage itself.
                        IVMedia = UMA_DIARIO * TopeInvalidez * (PorcInvalidez / 100) * DiasCapturadosXAjustados
                    Else
                        IVMedia = Trabajador.SueldoIntegrado * (PorcInvalidez / 100) * DiasCapturadosXAjustados
                    End If

                    '------------- Cesantia Media y Vejez ----------------------
                    If Trabajador.SueldoIntegrado >= TopeCesantia * UMA_DIARIO Then
                        ' Same capping rule with the TopeCesantia multiple, applied to Dias.
                        CesantiaMediaVejez = UMA_DIARIO * TopeCesantia * (PorcCesantia / 100) * Dias
                    Else
                        CesantiaMediaVejez = Trabajador.SueldoIntegrado * (PorcCesantia / 100) * Dias
                    End If

                    If Excedente < 0 Then
                        Excedente = 0
                    End If

                    ' 52A repeats the sum of the last two components on its own; both assignments
                    ' happen only on this computed path.
                    conceptosOperativos("52").Total = Excedente + PrestacionesDinero + PrestacionesEspecie + IVMedia + CesantiaMediaVejez
                    conceptosOperativos("52A").Total = IVMedia + CesantiaMediaVejez
                End If
            End If

        Catch Err
            ' Errors are shown in a message box and not rethrown, so the function returns normally
            ' with whatever totals were set before the failure.
            MessageBox.Show("d_52_IMSS_ : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 53A only takes a captured value; Exento and Gravado are reset to zero on every call,
    ''' captured or not, and an uncaptured Total is left unchanged.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim operativos As CLS_COLLECTION_CONCEPTOS
        Try
            operativos = mCONCEPTOS
            If operativos("53A").Capturado Then operativos("53A").Total = operativos("53A").Cap1
            operativos("53A").Exento = 0
            operativos("53A").Gravado = 0
        Catch Err As Exception

            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concepts 54 and 54A always receive the same amount, either the captured Cap1 or the current
    ''' Total of concept 42, which must therefore already be computed for this period.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim operativos As CLS_COLLECTION_CONCEPTOS
        Dim PerAct As CLS_PERIODO

        Try
            operativos = mCONCEPTOS

            PerAct = mPERIODO
            If operativos("54").Capturado Then
                operativos("54").Total = operativos("54").Cap1

                operativos("54A").Total = operativos("54").Cap1

            Else

                operativos("54").Total = operativos("42").Total
                operativos("54A").Total = operativos("42").Total

                ' Balances are copied only on the computed path and only when the balances
                ' collection returns an entry for the key; the captured path leaves Saldo
                ' untouched.
                If Not mSALDOS("54") Is Nothing Then
                    operativos("54").Saldo = mSALDOS("54").Saldo
                End If

                If Not mSALDOS("54A") Is Nothing Then
                    operativos("54A").Saldo = mSALDOS("54A").Saldo
                End If
            End If

        Catch Err As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & Err.Message)

        End Try
    End Function

    ''' <summary>
    ''' The base is the sum of concepts 51, 51B and 51C. It is passed with the totals of PERC, 51A
    ''' and 52 and five zero arguments to CLS_CONCEPTO.CalculaPensionAlimenticia, whose result
    ''' becomes concept 55.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim operativos As CLS_COLLECTION_CONCEPTOS
        Dim BASEPENSION As Double
        Dim PerAct As CLS_PERIODO
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Trabajador = mTRABAJADOR
            operativos = mCONCEPTOS
            PerAct = mPERIODO

            If operativos("55").Capturado Then
                operativos("55").Total = operativos("55").Cap1
            Else
                BASEPENSION = operativos("51").Total + operativos("51B").Total + operativos("51C").Total

                ' The worker's basic kardex is loaded right before the shared calculation is
                ' called; concept 52 must already hold this period's IMSS amount, since its Total
                ' is passed in.
                Trabajador.LoadKardexBasico()
                operativos("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(
                Trabajador.ClaveCompania,
                Trabajador.Clave, PerAct.TipoNomina, PerAct.Clave,
                            operativos("PERC").Total, BASEPENSION, operativos("51A").Total,
                            operativos("52").Total, 0, 0, 0, 0, 0)

            End If

        Catch Err As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & Err.Message)

        End Try

    End Function

    ''' <summary>
    ''' Credit deduction for concept 56: a day count Var is built first and then multiplied by a
    ''' daily rate whose source depends on the worker's credit type.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        'Calculo de infonavit
        Dim DiasTotales As Double
        Dim DiasMes As Double
        Dim concepto As CLS_CONCEPTO
        Dim Var As Double
        Dim DiasCredito As Integer
        Dim PeriodoAplicacion As CLS_PERIODO
        Dim ValorCredito As Double = 0
        Dim rows03() As DataRow
        Dim rowsDescuento() As DataRow
        Dim rows As Integer
        Dim SalatioMinimoMensual As Double
        Dim PagoConfianza As Integer
        'FONACOT
        Dim FiltroFonacot As String
        Dim ImporteCredito As Double
        Dim Trabajador As CLS_TRABAJADORc
        Dim SalarioMinimoReferencia As Double
        Dim SM As Double
        Dim P As Double

        Try
            PeriodoAplicacion = mPERIODO
            Dim conceptosoperativos As CLS_COLLECTION_CONCEPTOS
            conceptosoperativos = mANUALES
            Trabajador = mTRABAJADOR


            'Calculo de los días del MES
            DiasMes = DateTime.DaysInMonth(PeriodoAplicacion.FechaInicial.Year, PeriodoAplicacion.FechaInicial.Month)

            PagoConfianza = 0
            ' One extra day under the same five conditions used for the IMSS extra day; it is
            ' added to Var only in the non-proportional case.
            If DiasMes = 31 And
            (Mid(PeriodoAplicacion.Categoria, 1, 1) = "Q" Or Mid(PeriodoAplicacion.Categoria, 1, 1) = "M") And
            PeriodoAplicacion.IsMesFin And Trabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then

                PagoConfianza = 1

            End If


            'Dias de Credito Infonavit 
            If Mid(PeriodoAplicacion.Categoria, 1, 1) = "S" Then
                'Sindicalizada Semanal
                DiasCredito = 7
            ElseIf Mid(PeriodoAplicacion.Categoria, 1, 1) = "Q" Or Mid(PeriodoAplicacion.Categoria, 1, 1) = "M" Then
                'Confianza Quincenal o Mensual
                DiasCredito = PeriodoAplicacion.Dias
            End If

            ' DiasCredito, set just above, is 7 for categories starting with S and the period's
            ' own Dias for Q or M; any other category leaves it at zero.
            concepto = mCONCEPTOS("56")
            If concepto.Capturado = True Then
                concepto.Total = concepto.Cap1
            Else

                ' A paused credit forces a zero total; any other movement type goes on to the
                ' credit-type check, and credit types outside the four listed leave Total
                ' unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit <> FN_TIPO_MOVIMIENTO_INFONAVIT.MOVIMIENTO_PAUSA_CREDITO_INFONAVIT Then

                    If mTRABAJADOR.TipoCredito = FN_TIPO_CREDITO.CREDITO_POR_VSM Or
                       mTRABAJADOR.TipoCredito = FN_TIPO_CREDITO.CREDITO_POR_VSM_RETIRO Or
                       mTRABAJADOR.TipoCredito = FN_TIPO_CREDITO.CREDITO_POR_IMP_FIJO Or
                       mTRABAJADOR.TipoCredito = FN_TIPO_CREDITO.CREDITO_POR_FONACOT Then


                        ' Proportional credits start from the worker's DiasCalculoInfonavit. One
                        ' day is subtracted for each absence row of type F, O, P, R or S and each
                        ' incapacity row of type I, M or T dated from the credit start to the
                        ' period end, with a floor of zero. Example: 30 days, 2 absences and 1
                        ' incapacity give Var 27.
                        If mTRABAJADOR.InfonavitProporcional Then
                            Var = mTRABAJADOR.DiasCalculoInfonavit
                            'tabla de faltas
                            FiltroFonacot = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(Trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(PeriodoAplicacion.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            rows03 = gdtFALTAS.Select(FiltroFonacot)
                            rows = rows03.Length

                            ' tabla de incapacidades
                            FiltroFonacot = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & "') and (FECHA>='" & Format(Trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(PeriodoAplicacion.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            rows03 = gdtINCAPACIDADES.Select(FiltroFonacot)
                            rows += rows03.Length

                            Var = Var - rows

                            If Var <= 0 Then
                                Var = 0
                            End If

                        Else
                            'Dias de donde se calcula el monto del infonavit 
                            Var = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            ' Otherwise the days are the period's DNOM, DVAC, DIASC, DPEND and
                            ' SEPD counters plus the extra day computed above.
                            Var = Var + PagoConfianza
                        End If

                        ' For VSM credits granted on or before the cutoff in the comparison, P is
                        ' the integrated wage as a multiple of the minimum wage from
                        ' GetSalarioMinimo_. The row with Rango_inferior < P <= Rango_superior is
                        ' chosen, and a ValorCredito of 20, 25 or 30 selects the column of that
                        ' name; other values are used as given. Later grants use ValorCredito
                        ' directly.
                        If mTRABAJADOR.TipoCredito = FN_TIPO_CREDITO.CREDITO_POR_VSM Or mTRABAJADOR.TipoCredito = FN_TIPO_CREDITO.CREDITO_POR_VSM_RETIRO Then
                            ''Calculo de porcentajes VSM
                            If Trabajador.FechaOtorgamiento <= "30/1/1998" Then
                                'Calculo de Porcentajes MENSUAL sobre VSM
                                SM = GetSalarioMinimo_(Trabajador, PeriodoAplicacion)
                                P = Trabajador.SueldoIntegrado / SM
                                'Infonavit
                                rowsDescuento = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & P & " AND Rango_superior >= " & P)
                                ' If no row matches P, ValorCredito keeps its initial zero and the
                                ' deduction becomes zero.
                                If rowsDescuento.Length > 0 Then
                                    If Trabajador.ValorCredito = 20 Then
                                        ValorCredito = rowsDescuento(0).Item("20%")
                                    ElseIf Trabajador.ValorCredito = 25 Then
                                        ValorCredito = rowsDescuento(0).Item("25%")
                                    ElseIf Trabajador.ValorCredito = 30 Then
                                        ValorCredito = rowsDescuento(0).Item("30%")
                                    Else
                                        ValorCredito = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ValorCredito = mTRABAJADOR.ValorCredito
                            End If

                            ' ValorCredito is a percent of the wage for the counted days. Example:
                            ' 20, SDI 300 and 15 days give 20 * 4500 / 100 = 900.
                            concepto.Total = ValorCredito * (mTRABAJADOR.SueldoIntegrado * Var) / 100
                            'Variable de guardado infonavit MENSUAL
                            ImporteCredito = mTRABAJADOR.SueldoIntegrado * DiasMes * (ValorCredito / 100)

                        ElseIf mTRABAJADOR.TipoCredito = FN_TIPO_CREDITO.CREDITO_POR_IMP_FIJO Then

                            ' A fixed monthly amount is split across the month's period sequences,
                            ' then across DiasCredito days, and paid for Var days. Example: 3000 /
                            ' 2 / 15 * 15 = 1500 for a full fortnight; with Var 12 it is 1200.
                            concepto.Total = mTRABAJADOR.ValorCredito / PeriodoAplicacion.SecuenciasMes / DiasCredito * Var

                            'CREDITO MENSUAL 
                            ImporteCredito = mTRABAJADOR.ValorCredito
                            ' The monthly figure is rescaled from a 30-day base to the actual
                            ' month length, e.g. 3000 over 31 days gives 3100.
                            ImporteCredito = (ImporteCredito / 30) * DiasMes

                        ElseIf mTRABAJADOR.TipoCredito = FN_TIPO_CREDITO.CREDITO_POR_FONACOT Then
                            'FONACOT por salario de referencia
                            SalarioMinimoReferencia = IIf(Trabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' FONACOT credits are a number of reference wages, spread the same way
                            ' as the fixed amount. The reference wage is the UMA when Aplica_Uma
                            ' is SI and the DF minimum wage otherwise; IIf evaluates both values
                            ' before choosing.
                            concepto.Total = SalarioMinimoReferencia * mTRABAJADOR.ValorCredito / PeriodoAplicacion.SecuenciasMes / DiasCredito * Var
                            'CREDITO MENSUAL 
                            ImporteCredito = SalarioMinimoReferencia * mTRABAJADOR.ValorCredito
                            ImporteCredito = (ImporteCredito / 30) * DiasMes

                        End If

                    End If


                Else
                    concepto.Total = 0
                End If
            End If

        Catch Err As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & Err.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only a captured value is applied; otherwise concept 56A keeps whatever Total it already has.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim operativos As CLS_COLLECTION_CONCEPTOS

        Try
            operativos = mCONCEPTOS
            If operativos("56A").Capturado Then operativos("56A").Total = operativos("56A").Cap1

        Catch Err As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & Err.Message)

        End Try

    End Function

    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim operativos As CLS_COLLECTION_CONCEPTOS
        Dim PerAct As CLS_PERIODO
        Dim Trabajador As CLS_TRABAJADORc

        Dim anual As CLS_COLLECTION_CONCEPTOS

        Try

            operativos = mCONCEPTOS
            PerAct = mPERIODO
            Trabajador = mTRABAJADOR
            anual = mANUALES


            ' Union dues are charged on paid days plus SEPD minus absence days, times the daily
            ' wage and CuotaSindicalPorcentaje, which is applied as a fraction with no division by
            ' 100. Example: 15 + 0 - 1 days at 200 with 0.02 give 14 * 200 * 0.02 = 56.
            If operativos("58").Capturado Then
                operativos("58").Total = operativos("58").Cap1
            Else
                operativos("58").Total = (operativos("DVIG").Total + operativos("SEPD").Total - operativos("DAUS").Total) _
                    * Trabajador.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
            End If

        Catch Err As Exception

            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & Err.Message)

        End Try

    End Function
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim operativos As CLS_COLLECTION_CONCEPTOS
        Dim PerAct As CLS_PERIODO
        Dim Trabajador As CLS_TRABAJADORc

        Try

            operativos = mCONCEPTOS
            Trabajador = mTRABAJADOR
            PerAct = mPERIODO

            ' The total is zeroed first, so an uncaptured period always ends with no meal charge.
            ' A nonzero captured Cap1 is taken as an amount; only when Cap1 is zero is Cap2 read
            ' as a count of meals priced at gPARAMS02.Alimentos, e.g. 10 meals at 25 give 250.
            operativos("59").Total = 0
            If operativos("59").Capturado Then
                If operativos("59").Cap1 <> 0 Then
                    operativos("59").Total = operativos("59").Cap1
                Else
                    If operativos("59").Cap2 <> 0 Then
                        operativos("59").Total = operativos("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        operativos("59").Total = 0
                    End If
                End If
            End If

        Catch Err As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & Err.Message)

        End Try

    End Function
    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim operativos As CLS_COLLECTION_CONCEPTOS
        Dim Trabajador As CLS_TRABAJADORc

        Try

            operativos = mCONCEPTOS
            Trabajador = mTRABAJADOR
            ' Reset before the branch: a captured Cap1 wins; otherwise the premium comes from
            ' gPARAMS02 by CategoriaFactor, SeguroVidaSindicato for S and SeguroVidaConfianza for
            ' every other value.
            operativos("60A").Total = 0

            If operativos("60A").Capturado Then
                operativos("60A").Total = operativos("60A").Cap1
            Else
                'Seguro de vida segun categoria
                If Trabajador.CategoriaFactor = "S" Then
                    'APLICA SOLO PARA SINDICALIZADOS 
                    operativos("60A").Total = gPARAMS02.SeguroVidaSindicato
                Else
                    'PARA CONFIANZA
                    operativos("60A").Total = gPARAMS02.SeguroVidaConfianza
                End If
            End If

        Catch Err As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & Err.Message)

        End Try

    End Function
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim operativos As CLS_COLLECTION_CONCEPTOS

        Dim NeTrabajador As CLS_TRABAJADORc

        Try


            NeTrabajador = mTRABAJADOR
            operativos = mCONCEPTOS

            ' Unlike the meal concept, Total is not reset, so an uncaptured period keeps its
            ' previous value. A nonzero Cap1 is a number of days paid at SueldoDiario (3 days at
            ' 200 give 600); otherwise Cap2 is taken as a direct amount.
            If operativos("61").Capturado Then
                If operativos("61").Cap1 <> 0 Then
                    operativos("61").Total = NeTrabajador.SueldoDiario * operativos("61").Cap1
                Else
                    If operativos("61").Cap2 <> 0 Then
                        operativos("61").Total = operativos("61").Cap2
                    Else
                        operativos("61").Total = 0
                    End If

                End If
            End If

        Catch Err As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & Err.Message)

        End Try

    End Function
    ''' <summary>
    ''' Concept 63 is never computed here: a captured Cap1 becomes the total, otherwise Total stays
    ''' as it is.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim operativos As CLS_COLLECTION_CONCEPTOS

        Try

            operativos = mCONCEPTOS

            If operativos("63").Capturado Then operativos("63").Total = operativos("63").Cap1

        Catch Err As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & Err.Message)

        End Try

    End Function
    ''' <summary>
    ''' Same captured-only rule for concept 65.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim operativos As CLS_COLLECTION_CONCEPTOS

        Try

            operativos = mCONCEPTOS
            If operativos("65").Capturado Then operativos("65").Total = operativos("65").Cap1

        Catch Err As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & Err.Message)

        End Try

    End Function
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim operativos As CLS_COLLECTION_CONCEPTOS
        Dim PerAct As CLS_PERIODO
        Dim Trabajador As CLS_TRABAJADORc

        Dim anual As CLS_COLLECTION_CONCEPTOS

        Try

            Trabajador = mTRABAJADOR
            PerAct = mPERIODO
            operativos = mCONCEPTOS

            anual = mANUALES
            ' Concept 66 is charged only when the credit deduction in concept 56 is nonzero, so
            ' d_56_CreditoInfonavit must run first; otherwise it is zeroed, even if a value was
            ' captured.
            If operativos("56").Total <> 0 Then
                If operativos("66").Capturado Then
                    operativos("66").Total = operativos("66").Cap1
                Else
                    ' The policy amount is spread over the bimester's periods until the bimonthly
                    ' accumulation reaches it, and the last period of the bimester charges
                    ' whatever remains. Example: a policy of 15 over 4 periods charges 3.75 each;
                    ' at the bimester end with 11.25 accumulated it charges 3.75, and once 15 is
                    ' accumulated the charge is zero.
                    If anual("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If PerAct.IsBimestreFin Then
                            operativos("66").Total = gPARAMS02.PolizaSeguroInfonavit - (anual("66").AcumuladoBimestral)
                        Else
                            operativos("66").Total = gPARAMS02.PolizaSeguroInfonavit / PerAct.PeriodosBimestre
                        End If
                    Else
                        operativos("66").Total = 0
                    End If
                End If
            Else
                operativos("66").Total = 0
            End If

        Catch Err As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & Err.Message)

        End Try

    End Function
    ''' <summary>
    ''' Concept 68 likewise only takes its captured amount and is otherwise left unchanged.
    ''' </summary>
    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim concepto As CLS_COLLECTION_CONCEPTOS

        Try

            concepto = mCONCEPTOS

            If concepto("68").Capturado Then
                concepto("68").Total = concepto("68").Cap1
            End If

        Catch Err As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & Err.Message)

        End Try

    End Function

#End Region

End Class
