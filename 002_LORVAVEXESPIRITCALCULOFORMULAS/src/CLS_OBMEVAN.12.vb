' Computes deduction concepts 51B through 53B for one worker and period by reading and writing
' Total, Cap1–Cap3, Saldo, Exento and Gravado on the shared concept collection passed in as
' mCONCEPTOS. No function sets its own return value; every result is left on the collection. Most
' functions either copy a captured amount or derive a Total from other concepts' Totals. Order
' matters where one concept reads another: d_51F reads 51J's Total, d_53 reads 45's Total, and
' d_52 writes 52A. Each function catches any exception, shows it in a message box and returns,
' keeping whatever it had already written.
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO.BASE_DE_DATOS.ACCESO
Imports LORVAVEX.ESPIRIT.CALCULO.LOGICA.FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.LOGICA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.GRL_CLASES


Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO



    ''' <summary>
    ''' Sets 51B's Total to the first non-zero value among Cap1, Cap2 and Cap3, checked in that
    ''' order. If all three are zero, Total keeps whatever it held before, so a stale value is not
    ''' cleared. The Capturado flag is not consulted here.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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


        Catch ex As System.Exception
            ' Errors are shown and swallowed, so the caller keeps going with the concept in
            ' whatever state it reached.
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 51C either from the captured amount or by drawing installments from the worker's
    ''' pending balances. The captured path replaces Total. The balance path adds to Total and
    ''' rewrites the concept's Saldo.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Dim vSaldo As CLS_SALDOS
        Dim vsaldo51 As Double

        Try
            ' When captured, only Cap1 counts. A zero Cap1 forces Total to 0, and Cap2 and Cap3
            ' are ignored, unlike d_51B_AJUSTE_ISPT_.
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' When not captured and mSALDOS is Nothing, or holds no 51C record, Total and
                ' Saldo are left untouched.
                If mSALDOS IsNot Nothing Then
                    For Each vSaldo In mSALDOS

                        If vSaldo.ClaveConcepto = "51C" Then

                            ' vsaldo51 is the balance left after taking one full installment.
                            ' Example: Saldo 500, Descuento 200 gives 300. Saldo 150, Descuento
                            ' 200 gives -50.
                            vsaldo51 = vSaldo.Saldo - vSaldo.Descuento
                            ' A positive remainder charges the full installment. Otherwise only
                            ' the remaining balance is charged, so the charge never exceeds the
                            ' balance. With the numbers above, Total grows by 200 or by 150. An
                            ' exact zero remainder takes Saldo, which then equals Descuento.
                            ' Several matching records add up in Total.
                            mCONCEPTOS.Item("51C").Total += IIf(vsaldo51 > 0, vSaldo.Descuento, vSaldo.Saldo)
                            ' Saldo is overwritten on each matching record rather than summed, so
                            ' with several 51C records only the last one's remainder survives.
                            mCONCEPTOS.Item("51C").Saldo = IIf(vsaldo51 > 0, vsaldo51, 0)

                        End If

                    Next
                End If

            End If

        Catch ex As System.Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-non-zero rule as d_51B_AJUSTE_ISPT_ to concept 51E. All-zero captures
    ''' leave Total unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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


        Catch ex As System.Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shares concept 51B with d_51B_AJUSTE_ISPT_, and whichever runs later decides Total. Here a
    ''' captured concept always takes Cap1, even when Cap1 is 0. An uncaptured one keeps its Total.
    ''' Exento and Gravado are always reset to 0.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("51B").Capturado Then .Item("51B").Total = .Item("51B").Cap1

                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0

            End With


        Catch ex As System.Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-or-keep rule for 51C. Because d_51C_AJUSTE_CREDITO_ also writes 51C's Total,
    ''' the call order between the two decides the final amount. Exento and Gravado are always
    ''' zeroed.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("51C").Capturado Then .Item("51C").Total = .Item("51C").Cap1

                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0

            End With


        Catch ex As System.Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-or-keep rule for 51D, with Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("51D").Capturado Then .Item("51D").Total = .Item("51D").Cap1

                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0

            End With


        Catch ex As System.Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule for 51E, which d_51E_ComplementoSubsidioEmpleo also writes. The later call wins.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("51E").Capturado Then .Item("51E").Total = .Item("51E").Cap1

                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0

            End With


        Catch ex As System.Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51G's Total to a flat 10% of concept 01A's Total, so 01A must already be computed. The
    ''' Capturado flag is not consulted.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES
                            '******************ISR DE *****************
                            Dim IngresoDiarioPromedio As Double
                            Dim ImpuestoMarginal As Double
                            Dim CuotaFijaTabla As Double
                            Dim DiferenciaPromedio As Double

                            Dim DiasVacaciones As Double
                            Dim DiasAguinaldo As Double
                            Dim DiasPeriodoVacacional As Double
                            Dim DiasPeriodoVacacionalAguinaldo As Double

                            Dim ImpuestoTotal As Double
                            Dim SalarioEstimado As Double
                            Dim ManiobrasDiario As Double
                            Dim LiquidacionDiario As Double
                            Dim MonitoreoDiario As Double
                            Dim AcarreoDiario As Double
                            Dim DescargaDiario As Double
                            Dim Prestamos As Double
                            Dim Prestamos2 As Double
                            Dim Prestamos3 As Double
                            Dim Prestamos4 As Double
                            Dim Prestamos5 As Double
                            Dim Prestamos6 As Double
                            Dim ISRCausado As Double

                            '******************ISR DE ********************
                            Dim TotalDiasIncap As Double
                            Dim TotalPremioAsistencia As Double
                            Dim BaseGrav As Double
                            Dim PagoMensual As Double
                            Dim TotalIngresos As Double
                            Dim SubsidioAcreditable As Double
                            Dim VarISRCausado As Double

                            Dim ImpuestoAjusteQuincena As Double
                            Dim ImpuestoAjusteMensual As Double
                            Dim ImpuestoRetener As Double


                            Dim vTablasImp As DataTable
                            Dim vLimiteInferior As CLS_TABLAS_IMPUESTOS
                            Dim vCuotaFija As CLS_TABLAS_IMPUESTOS
                            Dim vPorcSobreExcLimInf As CLS_TABLAS_IMPUESTOS

                            'SDIARIO	DVIG	DAGUIND	AGUI	COMPL	DVAC	pmflv	PDVAC	pdvad	aguin	Sueldo	ded10	Cajero	aluminio	herramienta	infonavit	403

                            'SMENSUAL	DNOM	ap		30.4	DVAC	DVAA	SEPVA	DVIG	DIASCOT					DINCAP	DIASM	DIAST	DAUS	VACA	AGU	Prest	Pens	Pres.	Snomin


                            TotalIngresos = mCONCEPTOS.Item("01A").Total
                            ' Example: 01A Total of 5000 gives 500, stored as a positive amount.
                            ImpuestoTotal = TotalIngresos * 0.1
                            mCONCEPTOS.Item("51G").Total = ImpuestoTotal

                        End With
                    End With
                End With
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-or-keep rule for 51H, with Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("51H").Capturado Then .Item("51H").Total = .Item("51H").Cap1

                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0

            End With


        Catch ex As System.Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-or-keep rule for 51I, with Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("51I").Capturado Then .Item("51I").Total = .Item("51I").Cap1

                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0

            End With


        Catch ex As System.Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51J takes Cap1. Otherwise it is 16% of 01A's Total, stored as a negative amount.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Example: 01A Total of 10000 gives 51J Total of -1600.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If


                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0

            End With


        Catch ex As System.Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51F takes Cap1. Otherwise it is derived from 51J's Total, so
    ''' d_51J_IVA_CAUSADO_HONORARIOS_ must run first or a stale 51J value is used.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Takes two thirds of 51J and flips the sign. Example: 51J of -1600 gives
                    ' -1600 / 3 * 2 * -1 = 1066.67, a positive amount.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With


        Catch ex As System.Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 52 as the sum of five daily-rate contributions over day counts. The counts
    ''' are derived from the period's day concepts, and the rates come from the latest row of
    ''' MOD_TABLAS.dbPORCIMSS effective at the period start. The part built from the two capped
    ''' branches is also written to 52A. A captured amount, or a daily salary below the threshold,
    ''' ends the function early. In those cases 52A is not touched.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim vCONcepto As CLS_CONCEPTO
        Dim vTabla As String
        Dim vtrabajador As CLS_TRABAJADORc
        Dim vPERIOdo As CLS_PERIODO
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vManuales As CLS_COLLECTION_CONCEPTOS

        Dim vTablaTasas As DataRow()
        Dim vTablaT As DataRow
        Dim Tasa As Double
        Dim Cuota As Double
        Dim maxmx As Double
        Dim prima As Double
        Dim cmhe As Double
        Dim prma As Double
        Dim cpt As Double
        Dim pdt As Double
        Dim crpt As Double
        Dim ivt As Double
        Dim cvt As Double
        Dim cvst As Integer
        Dim ivst As Integer
        Dim pvab As Double
        Dim ss As Double
        Dim base As Double
        Dim Aux_mavpdf As Double
        Dim mavpdf As Double
        Dim mpateco As Double
        Dim mpcateco As Double
        Dim DiasVigentes As Integer
        Dim DiasPendientes As Double
        Dim DiasPendMes As Double
        Dim DiasIncap1 As Double
        Dim DiasIncap As Double
        Dim DiasAusentismos As Double
        Dim BaseCot As Double
        Dim BaseCotMAx As Double
        Dim BCSAR As Double
        Dim BCMG As Double
        Dim BCIvEmp As Double
        Dim BCIvTra As Double
        Dim PImpMG As Double
        Dim PImpIVE As Double
        Dim PImpIVT As Double
        Dim i As Integer

        Dim Aux_mavpdf1 As Double
        Dim Aux_mavpdf2 As Double
        Dim Dif_BaseGAsalEve As Double
        Dim Aux_BaseGAsalEve As Double
        Dim DiasVacAdic As Double
        '******************
        Dim umaQUI As Integer
        Dim DiasSuspension As Integer
        Dim DiasFalta As Integer
        Dim MaxDiasCotImss As Integer
        Dim Ingresosquincena As Integer
        Dim NTDIAS As Integer
        Dim DIASEFE As Integer
        Dim DiasAleatorio As Integer
        Dim DiasMesDay As Integer
        Dim DAguinaldo As Integer
        Dim DescDiasAjuste As Integer
        Dim DiasSinPago As Integer
        Dim DiasParaImss As Integer
        Dim DiasMes As Integer
        Dim TotalDiasLicencia As Integer
        Dim TotalPremioAsistencia As Double
        Dim unmes As Integer
        Dim quincenero As Integer
        Dim UMAUSADO As Double
        Dim UMAUSADO2 As Double
        Try
            vCONCEPTOS = mCONCEPTOS
            vPERIOdo = mPERIODO
            vtrabajador = mTRABAJADOR
            vManuales = mANUALES


            ' UMAUSADO is the daily reference unit for every cap below. It is gPARAMS02.UMA_Diario
            ' when concept 52 has AplicaUma = "SI", and otherwise gPARAMS02.SalarioMinimoDf.
            UMAUSADO = IIf(vCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            UMAUSADO2 = IIf(vCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Despite its name, Ingresosquincena holds the number of days in the month of the
            ' period's start date, for example 31 for any date in January. It is only compared
            ' against 31 below.
            Ingresosquincena = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            DIASEFE = vManuales.Item("DAUS").AcumuladoMensual
            DIASEFE = DIASEFE - (vManuales.Item("DINCAP").AcumuladoMensual + vManuales.Item("DIASM").AcumuladoMensual + vManuales.Item("DIAST").AcumuladoMensual)
            DIASEFE = If(DAguinaldo < 7, 0, DIASEFE - 7)
            DiasMesDay = vCONCEPTOS.Item("DAUS").Total
            DiasMesDay = DiasMesDay - (vCONCEPTOS.Item("DINCAP").Total + vCONCEPTOS.Item("DIASM").Total + vCONCEPTOS.Item("DIAST").Total)
            DiasAleatorio = DIASEFE + DiasMesDay
            DiasAleatorio = IIf(DiasAleatorio < 0, 0, DiasAleatorio)
            ' DiasVigentes is the DVIG plus DPEND day totals for the period. It is the starting
            ' point for all five DiasImss counts.
            DiasVigentes = vCONCEPTOS.Item("DVIG").Total + vCONCEPTOS.Item("DPEND").Total

            unmes = 0
            ' unmes adds one extra contribution day only when all five conditions hold. The month
            ' has 31 days, the category starts with "Q", the period closes the month, the trimmed
            ' worker type starts with "C", and gPARAMS02.PagoConfianza is True. If any one fails,
            ' unmes stays 0.
            If Ingresosquincena = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And _
                Mid(vtrabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                unmes = 1
            End If

            vCONcepto = mCONCEPTOS.Item("52")

            ' Contribution days are DiasVigentes minus the DINCAP, DIASM and DIAST totals, plus
            ' unmes. Because the target is Integer, a fractional result is rounded. DiasImss,
            ' DiasImss1 and DiasImss2 always start equal and drive the Cuota, prma and prima
            ' terms.
            Dim DiasImss As Integer = DiasVigentes - (vCONCEPTOS.Item("DINCAP").Total + vCONCEPTOS.Item("DIASM").Total + vCONCEPTOS.Item("DIAST").Total) + unmes
            Dim DiasImss1 As Integer = DiasVigentes - (vCONCEPTOS.Item("DINCAP").Total + vCONCEPTOS.Item("DIASM").Total + vCONCEPTOS.Item("DIAST").Total) + unmes
            Dim DiasImss2 As Integer = DiasVigentes - (vCONCEPTOS.Item("DINCAP").Total + vCONCEPTOS.Item("DIASM").Total + vCONCEPTOS.Item("DIAST").Total) + unmes
            ' DiasImss3 and DiasImss4 also subtract DiasMesDay, which is DAUS minus the same three
            ' totals. They drive the two capped terms. Example: DVIG 15, DPEND 0, DINCAP 2 and
            ' DAUS 3 give DiasMesDay 1, DiasImss 13 and DiasImss3 12.
            Dim DiasImss3 As Integer = DiasVigentes - DiasMesDay - (vCONCEPTOS.Item("DINCAP").Total + vCONCEPTOS.Item("DIASM").Total + vCONCEPTOS.Item("DIAST").Total) + unmes
            Dim DiasImss4 As Integer = DiasVigentes - DiasMesDay - (vCONCEPTOS.Item("DINCAP").Total + vCONCEPTOS.Item("DIASM").Total + vCONCEPTOS.Item("DIAST").Total) + unmes
            ' Negative day counts are clamped to 0, so no contribution term can turn negative
            ' through its day count.
            DiasImss = IIf(DiasImss < 0, 0, DiasImss)
            DiasImss1 = IIf(DiasImss1 < 0, 0, DiasImss1)
            DiasImss2 = IIf(DiasImss2 < 0, 0, DiasImss2)
            DiasImss3 = IIf(DiasImss3 < 0, 0, DiasImss3)
            DiasImss4 = IIf(DiasImss4 < 0, 0, DiasImss4)


            ' A captured 52 takes the first non-zero of Cap1, Cap2 and Cap3, or 0 if all are zero,
            ' and then exits. Only the Cap1 path also adds Cap1 to DNOM's Total.
            If vCONcepto.Capturado Then
                If vCONcepto.Cap1 <> 0 Then
                    vCONcepto.Total = vCONcepto.Cap1
                    mCONCEPTOS.Item("DNOM").Total += vCONcepto.Cap1
                    Exit Function
                ElseIf vCONcepto.Cap2 <> 0 Then
                    vCONcepto.Total = vCONcepto.Cap2
                    Exit Function
                ElseIf vCONcepto.Cap3 <> 0 Then
                    vCONcepto.Total = vCONcepto.Cap3
                    Exit Function
                Else
                    vCONcepto.Total = 0
                    Exit Function
                End If
            End If


            'NUEVO----CALCULO PROPORCIONAL
            If vtrabajador.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                mCONCEPTOS.Item("52").Total = 0
                Exit Function
            End If

            base = (vCONCEPTOS.Item("DVAC").Total + vCONCEPTOS.Item("DVAA").Total + vCONCEPTOS.Item("SEPVA").Total)
            Aux_mavpdf = (((base * vCONCEPTOS.Item("21").Total) + (vCONCEPTOS.Item("30").Total)) / 365)
            pvab = ((vCONCEPTOS.Item("10").Total + vCONCEPTOS.Item("19").Total + vCONCEPTOS.Item("18").Total + vCONCEPTOS.Item("17").Total + vCONCEPTOS.Item("45").Total) / DiasVigentes)
            ' ss is the worker's SueldoIntegrado. It is the daily base for Cuota, prma and prima,
            ' while the capped terms read SueldoIntegrado directly.
            ss = vtrabajador.SueldoIntegrado
            ' Picks the latest rate row whose FECHA is not after the period start. If no row
            ' matches, every rate stays 0 and all computed contributions come out 0. Null
            ' columns are read as 0. Rates are stored as percentages, hence the division by 100
            ' below.
            vTablaTasas = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & vPERIOdo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

            If vTablaTasas.Length > 0 Then
                vTablaT = vTablaTasas(0)
                ' Each IIf evaluates both branches, which is harmless here because reading a
                ' DBNull column does not throw. cvst and ivst are Integer, so a fractional stored
                ' multiple is rounded.
                cpt = IIf(Not IsDBNull(vTablaT("cpt")), vTablaT("cpt"), 0)
                pdt = IIf(Not IsDBNull(vTablaT("pdt")), vTablaT("pdt"), 0)
                crpt = IIf(Not IsDBNull(vTablaT("crpt")), vTablaT("crpt"), 0)
                ivt = IIf(Not IsDBNull(vTablaT("ivt")), vTablaT("ivt"), 0)
                cvt = IIf(Not IsDBNull(vTablaT("cvt")), vTablaT("cvt"), 0)
                cvst = IIf(Not IsDBNull(vTablaT("cvst")), vTablaT("cvst"), 0)
                ivst = IIf(Not IsDBNull(vTablaT("ivst")), vTablaT("ivst"), 0)
            End If

            Dim TotalDiasFalta As Integer = vCONCEPTOS.Item("DNOM").Total
            DiasSuspension = vCONCEPTOS.Item("DINCAP").Total + vCONCEPTOS.Item("DIASM").Total + vCONCEPTOS.Item("DIAST").Total
            quincenero = 0

            If vPERIOdo.Categoria = "QUINCENAL" And DiasSuspension >= 15 Then
                TotalDiasFalta = TotalDiasFalta - unmes
            End If

            Dim Faltas As Integer = vCONCEPTOS.Item("DAUS").Total - DiasSuspension
            TotalDiasFalta = IIf(TotalDiasFalta <= 0, 0, TotalDiasFalta)
            DiasSuspension = IIf(DiasSuspension <= 0, 0, DiasSuspension)
            Faltas = IIf(Faltas <= 0, 0, Faltas)

            If TotalDiasFalta < (DiasSuspension + Faltas) Then
                DiasSuspension = 0
            End If


            ' Cuota charges only the part of ss above three times UMAUSADO, at cpt percent per
            ' day. Example: ss 500, UMAUSADO 100, cpt 1.1 and 15 days give (500 - 300) * 0.011 *
            ' 15 = 33. With ss of 250 the result is negative and is floored to 0.
            Cuota = ((ss - (UMAUSADO * 3)) * (cpt / 100) * DiasImss)
            If (Cuota < 0) Then Cuota = 0
            ' prma and prima apply pdt and crpt percent to the full ss, with no cap. Example: ss
            ' 500, pdt 1, 15 days gives 75.
            prma = ss * (pdt / 100) * DiasImss1
            prima = ss * (crpt / 100) * DiasImss2

            ' The daily base is capped at ivst times UMAUSADO. Example: ivst 25 and UMAUSADO 100
            ' give a cap of 2500, so an integrated salary of 3000 is charged as 2500 * ivt% *
            ' DiasImss3. A salary below the cap is charged as is.
            If vtrabajador.SueldoIntegrado >= (ivst * UMAUSADO) Then
                cmhe = UMAUSADO * ivst * (ivt / 100) * DiasImss3
            Else
                cmhe = (vtrabajador.SueldoIntegrado * (ivt / 100) * DiasImss3)
            End If
            ' Same cap logic with cvst, cvt and DiasImss4. A salary equal to the cap takes the
            ' first branch, which gives the same amount.
            If vtrabajador.SueldoIntegrado >= (cvst * UMAUSADO) Then
                maxmx = UMAUSADO * cvst * (cvt / 100) * DiasImss4
            Else
                maxmx = (vtrabajador.SueldoIntegrado * (cvt / 100) * DiasImss4)
            End If

            '*****************
            If (Cuota < 0) Then Cuota = 0
            ' 52 gets all five terms. 52A gets only the two capped terms, so
            ' d_52A_IMSS_CESENTIA_VEJEZ_ must run after this function for a captured 52A to
            ' survive.
            vCONCEPTOS.Item("52").Total = Cuota + prma + prima + cmhe + maxmx
            vCONCEPTOS.Item("52A").Total = cmhe + maxmx


        Catch ex As System.Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 52A replaces the Total that d_52 wrote, taking Cap1. Exento and Gravado are
    ''' always zeroed.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("52A").Capturado Then .Item("52A").Total = .Item("52A").Cap1

                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0

            End With


        Catch ex As System.Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-or-keep rule for 52D, with Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("52D").Capturado Then .Item("52D").Total = .Item("52D").Cap1

                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0

            End With


        Catch ex As System.Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps concepts 53 and 45 equal. A captured Cap1 is written to both, overriding 45. Otherwise
    ''' 53 copies 45's Total, so 45 must be computed first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("53").Capturado Then
                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("53").Cap1
                            ' Overwriting 45 here means any later calculation that reads 45 sees
                            ' the captured amount.
                            mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("53").Cap1
                            Exit Function
                        Else
                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("45").Total
                            Exit Function
                        End If
                    End With
                End With
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-or-keep rule for 53A, with Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1

                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0

            End With


        Catch ex As System.Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes 53B only when captured, taking Cap1. Otherwise Total is left untouched. Unlike its
    ''' siblings, it does not reset Exento or Gravado.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR

                        If mCONCEPTOS.Item("53B").Capturado Then mCONCEPTOS.Item("53B").Total = mCONCEPTOS.Item("53B").Cap1


                    End With
                End With
            End With


        Catch ex As System.Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function


End Class
