' Payroll routines for the deduction concepts coded 51 to 53, each a method of the partial class
' CLS_TORLERA that reads and writes items of the concept collection passed in, keyed by concept
' code. Results go into the items' Total, and sometimes Saldo, Exento or Gravado, instead of being
' returned. The methods share state only through those items, so call order matters: 51F reads
' 51J's total, 51G and 51J read 01A, d_52_Imss fills 52A, 53 reads or writes 45, and 51C and 51E
' are each written by two methods. A captured amount (Capturado, Cap1 to Cap3) takes precedence
' over any computation. Each method catches its own exceptions and shows a message box with its
' name, so a failure does not reach the caller and keeps whatever was written before it.
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESPIRIT
Imports ESPIRIT.MOD_CALCULO
Imports ESPIRIT.MOD_GENERALES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO
    'Funcion para el Concepto 51C	AJUSTE DE CREDITO (AL SALARIO)
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        ' Sets the credit-adjustment concept 51C either from a captured amount or by drawing down
        ' the worker's pending balances. d_51C_ISR_INDEM_ writes the same item, so whichever of
        ' the two runs later decides its Total.
        Try
            If mCONCEPTOS("51C").Capturado Then
                ' When captured, Total becomes Cap1. A zero Cap1 gives 0, so the result equals
                ' Cap1 in both branches.
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else : mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balance collection the item keeps its prior Total. Total is added to,
                ' not reset, so a value already present before the call accumulates with the
                ' balances below.
                If Not mSALDOS Is Nothing Then
                    For Each mSALDO As CLS_SALDOS In mSALDOS
                        ' Every balance row with code 51C contributes. With several rows Total
                        ' sums their amounts, while the item's Saldo keeps only the last row's
                        ' remainder.
                        If mSALDO.ClaveConcepto = "51C" Then
                            ' This is the balance left after this period's discount, and it
                            ' decides whether the full discount fits.
                            Dim SaldosAct As Double = (mSALDO.Saldo - mSALDO.Descuento)
                            ' Example: Saldo 1000 and Descuento 300 give SaldosAct 700, so Total
                            ' grows by 300 and Saldo becomes 700. Saldo 200 and Descuento 300 give
                            ' -100, so only the 200 still owed is taken and Saldo becomes 0. At
                            ' exactly 0 the Saldo branch runs, which equals the discount anyway.
                            mCONCEPTOS("51C").Total += IIf(SaldosAct > 0, mSALDO.Descuento, mSALDO.Saldo)
                            ' The stored Saldo never goes negative, and a fully paid balance is
                            ' stored as 0.
                            mCONCEPTOS("51C").Saldo = IIf(SaldosAct > 0, SaldosAct, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 51E	Complemento de subsidio para el empleo
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' Sets the subsidy complement 51E from the first nonzero of Cap1, Cap2 and Cap3, in that
        ' order, without checking the Capturado flag. When all three are zero, Total is left as it
        ' was. d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ also writes item 51E, so call order decides the
        ' final value.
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
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 51B	ISR - RLISR ART 145-142
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' A captured Cap1 becomes the total; otherwise Total keeps the value it had. In both cases
        ' Exento and Gravado are set to 0, so the item reports no exempt or taxable part. Several
        ' methods below repeat this pattern for their own code.
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then .Item("51B").Total = .Item("51B").Cap1
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 51C	ISR - INDEMNIZACION	
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' Same captured-only pattern on item 51C, which d_51C_AJUSTE_CREDITO_ also sets. Without a
        ' capture this leaves the balance-based total intact but still clears 51C's Exento and
        ' Gravado.
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then .Item("51C").Total = .Item("51C").Cap1
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 51D	ISR - AJUSTE ANUAL
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' Captured-only pattern for 51D. Total takes Cap1 when Capturado is set and otherwise
        ' stays, and Exento and Gravado are reset to 0 on each call.
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then .Item("51D").Total = .Item("51D").Cap1
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 51E	Ajuste de mes anterior en subsidio al empleo
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' Captured-only pattern on item 51E, shared with d_51E_ComplementoSubsidioEmpleo. Unlike
        ' that method, it reads only Cap1 and only when Capturado is set, and it also zeroes
        ' Exento and Gravado.
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then .Item("51E").Total = .Item("51E").Cap1
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 51G	ISR - HONORARIOS
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' Computes the fee withholding 51G as a flat 10% of concept 01A's Total, so 01A must be
        ' final before this runs. No capture check is made, so any value already in 51G.Total is
        ' overwritten.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES
                            Dim DT As Data.DataTable

                            Dim Sueldo As Double
                            Dim Importe2 As Double
                            Dim Importe3 As Double
                            Dim SBC As Double
                            Dim IMSSEmpleado As Double
                            Dim IMSSPatron As Double
                            Dim DiasAusentismoPeriodo As Double
                            Dim ISN As Double
                            Dim DiasAguinaldo As Double
                            Dim INFONAVIT As Double
                            Dim Aguinaldo As Double
                            Dim TablaImp As CLS_TABLAS_IMPUESTOS
                            Dim TablaLim As CLS_TABLAS_IMPUESTOS
                            Dim TablaSub As CLS_TABLAS_IMPUESTOS

                            ' Example: an 01A Total of 5000 gives ISR 500, stored as 51G's Total.
                            ' A zero 01A gives 0, and a negative 01A gives a negative withholding,
                            ' such as -50 for -500.
                            Dim Importe As Double = (mCONCEPTOS.Item("01A").Total)
                            Dim ISR As Double = (Importe * 0.1)

                            mCONCEPTOS.Item("51G").Total = ISR

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 51H	ISR - RET. HON. ASIMILABLES A SALARIOS
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' Captured-only pattern for 51H: Cap1 when Capturado is set, otherwise the existing Total,
        ' with Exento and Gravado cleared.
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then .Item("51H").Total = .Item("51H").Cap1
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 51I	Ajuste mensual en subsidio al empleo
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' Captured-only pattern for 51I, identical in shape to the one for 51H.
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then .Item("51I").Total = .Item("51I").Cap1
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 51J	IVA - CAUSADO HONORARIO
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' Produces 51J as a negative amount. A capture wins; otherwise Total is minus 16% of 01A's
        ' Total, so 01A 5000 gives -800. d_51F_IVA_RETENIDO_ reads this total, so this method must
        ' run before it.
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then .Item("51J").Total = .Item("51J").Cap1 Else _
                .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 51F	IVA - RETENIDO
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' Derives 51F from 51J. Unless captured, Total is 51J's Total divided by 3, times 2, with
        ' the sign flipped. With 51J at -800: -800 / 3 = -266.67, times 2 = -533.33, negated to
        ' 533.33. Whatever 51J holds at the time of the call is what gets used.
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then .Item("51F").Total = .Item("51F").Cap1 Else _
                .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 52	IMSS
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Computes the IMSS worker contribution 52 from the integrated daily wage, day counts
        ' taken from other concepts, and the newest rate row in dbPORCIMSS. It also writes 52A, so
        ' a captured 52A survives only if d_52A_IMSS_CESENTIA_VEJEZ_ runs afterwards. Day counts
        ' are Integer, so Double totals assigned to them are rounded by VB's implicit conversion,
        ' with halves going to even.
        Try

            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES
                            Dim Texto As String
                            Dim reg1 As Data.DataRow()
                            Dim reg As Data.DataRow

                            Dim Sueldo As Double
                            Dim Importe2 As Double
                            Dim Importe3 As Double
                            Dim SBC As Double
                            Dim IMSSEmpleado As Double
                            Dim IMSSPatron As Double
                            Dim DiasAusentismoPeriodo As Integer
                            Dim ISN As Integer
                            Dim DiasPeriodo As Integer

                            ' The base daily unit is the UMA when concept 52 has AplicaUma "SI",
                            ' and the DF minimum wage otherwise. It scales the three-unit
                            ' threshold in Importe1 and the caps in Importe6 and Importe7.
                            Dim ValorUMA As Double = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim ValorUMA2 As Double = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' This is the number of days in the calendar month of the period
                            ' start, such as 31 for a period starting in March. Only the value 31
                            ' matters, in the ExisteConfianza test.
                            Dim Dias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim DiasAusentisAcum As Integer = mANUALES.Item("DAUS").AcumuladoMensual
                            DiasAusentisAcum -= (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)
                            If DiasPeriodo >= 7 Then
                                DiasAusentisAcum -= 7
                            Else
                                DiasAusentisAcum = 0
                            End If


                            ' These are this period's absence days, net of the DINCAP, DIASM and
                            ' DIAST day concepts. They reduce only the day counts Importe14 and
                            ' Importe15.
                            Dim DiasAusentis As Integer = (mCONCEPTOS.Item("DAUS").Total)
                            DiasAusentis -= (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                            Dim TotalDiasAusentis As Integer = DiasAusentisAcum + DiasAusentis
                            TotalDiasAusentis = IIf(TotalDiasAusentis < 0, 0, TotalDiasAusentis)

                            ' The days the worker is counted for in the period: DVIG + DPEND +
                            ' SEPD + DVAC.
                            Dim DiasTrabajados As Integer = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DVAC").Total)

                            ' ExisteConfianza adds one day to every day count when all five
                            ' conditions hold: a 31-day month, a category starting with Q, a
                            ' month-end period, a worker type starting with C, and PagoConfianza
                            ' enabled. Example: 15 counted days become 16.
                            Dim ExisteConfianza As Integer = 0
                            If Dias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                                ExisteConfianza = 1
                            End If

                            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS.Item("52")

                            ' Importe, Importe9 and Importe11 are the same day count: counted days
                            ' minus the DINCAP, DIASM and DIAST days, plus the extra day. Example:
                            ' 15 counted days and 2 DINCAP days give 13, or 14 with
                            ' ExisteConfianza.
                            Dim Importe As Integer = (DiasTrabajados - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total) + ExisteConfianza)

                            Dim Importe9 As Integer = (DiasTrabajados - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total) + ExisteConfianza)

                            Dim Importe11 As Integer = (DiasTrabajados - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total) + ExisteConfianza)

                            ' Importe14 and Importe15 also subtract net absences. Continuing the
                            ' example with DAUS 3, DiasAusentis is 3 - 2 = 1, so both come to 15 -
                            ' 1 - 2 = 12 (13 with ExisteConfianza).
                            Dim Importe14 As Integer = (DiasTrabajados - DiasAusentis - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total) + ExisteConfianza)
                            Dim Importe15 As Integer = (DiasTrabajados - DiasAusentis - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total) + ExisteConfianza)

                            ' Negative day counts are clamped to 0, so the day factor alone cannot
                            ' make a contribution part negative.
                            Importe = IIf(Importe < 0, 0, Importe)
                            Importe9 = IIf(Importe9 < 0, 0, Importe9)
                            Importe11 = IIf(Importe11 < 0, 0, Importe11)
                            Importe14 = IIf(Importe14 < 0, 0, Importe14)
                            Importe15 = IIf(Importe15 < 0, 0, Importe15)

                            ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, or 0
                            ' if all are zero. Only a Cap1 capture is also added to DNOM's Total,
                            ' and this branch leaves 52A untouched.
                            If Concepto.Capturado Then
                                If Concepto.Cap1 <> 0 Then
                                    Concepto.Total = Concepto.Cap1
                                    mCONCEPTOS.Item("DNOM").Total += Concepto.Cap1
                                ElseIf Concepto.Cap2 <> 0 Then
                                    Concepto.Total = Concepto.Cap2
                                ElseIf Concepto.Cap3 <> 0 Then
                                    Concepto.Total = Concepto.Cap3
                                Else
                                    Concepto.Total = 0
                                End If
                            Else

                                ' When the integrated wage is below 1.0452 times the DF minimum
                                ' wage, the contribution is 0 and 52A keeps its prior value.
                                If mTRABAJADOR.SueldoIntegrado < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                                    mCONCEPTOS.Item("52").Total = 0
                                Else

                                    Dim ImportePVP As Double = ((((mCONCEPTOS.Item("DVAC").Total) * (mCONCEPTOS.Item("21").Total) + (mCONCEPTOS.Item("30").Total)) / 365))
                                    Dim ImporteIRSS As Double = (((mCONCEPTOS.Item("10").Total) + (mCONCEPTOS.Item("19").Total) + (mCONCEPTOS.Item("18").Total) + (mCONCEPTOS.Item("17").Total) + (mCONCEPTOS.Item("45").Total)) / (DiasTrabajados))

                                    ' The integrated daily wage is the base for every part
                                    ' computed below.
                                    Sueldo = mTRABAJADOR.SueldoIntegrado
                                    ' Take the newest rate row whose FECHA is not after the period's start;
                                    ' with no row, every rate and cap stays 0 and the computed
                                    ' amounts come out 0.
                                    reg1 = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                                    ' DBNull columns read as 0. The rates are percentages: cpt
                                    ' applies to the wage above three units, pdt and crpt to the
                                    ' full wage, and ivt and cvt to wages capped by the multiples
                                    ' ivst and cvst. Those two multiples land in Integer variables
                                    ' and are rounded.
                                    If reg1.Length > 0 Then
                                        reg = reg1(0)
                                        Importe2 = IIf(Not IsDBNull(reg("cpt")), reg("cpt"), 0)
                                        Importe3 = IIf(Not IsDBNull(reg("pdt")), reg("pdt"), 0)
                                        SBC = IIf(Not IsDBNull(reg("crpt")), reg("crpt"), 0)
                                        IMSSEmpleado = IIf(Not IsDBNull(reg("ivt")), reg("ivt"), 0)
                                        IMSSPatron = IIf(Not IsDBNull(reg("cvt")), reg("cvt"), 0)
                                        DiasAusentismoPeriodo = IIf(Not IsDBNull(reg("cvst")), reg("cvst"), 0)
                                        ISN = IIf(Not IsDBNull(reg("ivst")), reg("ivst"), 0)
                                    End If
                                    Dim Sueldo1 As Integer = (mCONCEPTOS.Item("DNOM").Total)
                                    Dim Sueldo3 As Integer = (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                                    If mPERIODO.Categoria = "QUINCENAL" And Sueldo3 >= 15 Then
                                        Sueldo1 -= ExisteConfianza
                                    End If
                                    Dim Sueldo2 As Integer = (mCONCEPTOS.Item("DAUS").Total - Sueldo3)
                                    Sueldo1 = IIf(Sueldo1 <= 0, 0, Sueldo1)
                                    Sueldo3 = IIf(Sueldo3 <= 0, 0, Sueldo3)
                                    Sueldo2 = IIf(Sueldo2 <= 0, 0, Sueldo2)
                                    If TotalDiasAusentis > 7 Then
                                    End If
                                    If Sueldo1 < Sueldo3 + Sueldo2 Then
                                        Sueldo3 = 0
                                    End If
                                    ' This part covers the wage above three base units. Example:
                                    ' wage 500, unit 100, cpt 0.4 and 13 days give (500 - 300) ×
                                    ' 0.004 × 13 = 10.4. A wage below 300 would give a negative
                                    ' result, which is floored to 0.
                                    Dim Importe1 As Double = ((Sueldo - ValorUMA * 3) * (Importe2 / 100) * Importe)
                                    If Importe1 < 0 Then Importe1 = 0
                                    ' Importe4 and Importe5 apply pdt and crpt to the whole wage,
                                    ' using the same day count as Importe1.
                                    Dim Importe4 As Double = ((Sueldo) * (Importe3 / 100) * Importe9)
                                    Dim Importe5 As Double = ((Sueldo) * (SBC / 100) * Importe11)
                                    Dim Importe6 As Double
                                    ' Importe6 caps the wage at ISN base units. With ISN 25 and a
                                    ' unit of 100 the cap is 2500, so a wage of 3000 is taken as
                                    ' 2500 while 2000 is used as is. The result is then multiplied
                                    ' by ivt percent and Importe14 days.
                                    If mTRABAJADOR.SueldoIntegrado >= ISN * ValorUMA Then
                                        Importe6 = (ValorUMA * ISN * (IMSSEmpleado / 100) * Importe14)
                                    Else
                                        Importe6 = (mTRABAJADOR.SueldoIntegrado * (IMSSEmpleado / 100) * Importe14)
                                    End If
                                    Dim Importe7 As Double
                                    ' Importe7 uses the same cap rule, with cvst as the multiple,
                                    ' cvt as the rate and Importe15 days.
                                    If mTRABAJADOR.SueldoIntegrado >= DiasAusentismoPeriodo * ValorUMA Then
                                        Importe7 = (ValorUMA * DiasAusentismoPeriodo * (IMSSPatron / 100) * Importe15)
                                    Else
                                        Importe7 = (mTRABAJADOR.SueldoIntegrado * (IMSSPatron / 100) * Importe15)
                                    End If
                                    If Importe1 < 0 Then Importe1 = 0
                                    ' 52 is the sum of all five parts. 52A repeats only the two
                                    ' capped parts, so it is a portion already included in 52
                                    ' rather than an amount added to it.
                                    mCONCEPTOS.Item("52").Total = Importe1 + Importe4 + Importe5 + Importe6 + Importe7
                                    mCONCEPTOS.Item("52A").Total = Importe6 + Importe7
                                End If
                            End If
                        End With

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 52A	IMSS CESENTIA/VEJEZ (RETIRO)
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' Captured-only pattern for 52A. A capture replaces the value d_52_Imss stored there;
        ' otherwise that value stays. Exento and Gravado are cleared either way.
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then .Item("52A").Total = .Item("52A").Cap1
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 52D	DEVOLUCION IMSS
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' Captured-only pattern for 52D, with Exento and Gravado cleared on each call.
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then .Item("52D").Total = .Item("52D").Cap1
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 53	VALES DESPENSA	
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Keeps 53 and 45 equal. A capture writes Cap1 into both; otherwise 53 copies 45's Total.
        ' This means a captured 53 also changes 45 for any method that reads 45 later.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("53").Capturado Then
                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("53").Cap1
                            mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("53").Cap1
                        Else
                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("45").Total
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 53A	CUOTA SIND EXT.
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' Captured-only pattern for 53A, clearing Exento and Gravado.
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 53B	CUOTA SINDICAL; DEFUNCION
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Sets 53B to Cap1 only when captured. Unlike most methods here, it leaves Exento and
        ' Gravado untouched, so their earlier values remain.
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("53B").Capturado Then mCONCEPTOS.Item("53B").Total = mCONCEPTOS.Item("53B").Cap1

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " + ex.Message)
        End Try
    End Function
    'Funcion para el Concepto 53C	SEGURO; DEFUNCION
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Same as for 53B, applied to item 53C: Cap1 only when captured, with Exento and Gravado
        ' left as they were.
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("53C").Capturado Then mCONCEPTOS.Item("53C").Total = mCONCEPTOS.Item("53C").Cap1

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " + ex.Message)
        End Try
    End Function

End Class
