' Each public function computes one payroll deduction concept in the shared concept collection,
' writing its Total in place (and often zeroing Exento and Gravado) rather than returning a value.
' Most follow one pattern: a hand-captured concept takes its Cap1, and otherwise a formula derives
' it from other concepts' Totals. That means the caller must run source concepts first: 01A before
' 51G and 51J, 51J before 51F, 45 before 53, 53 before 53D, 42 before 54, and PERC, 51, 51A, 51B,
' 51C and 52 before 55. d_52_Imss counts contribution days from day concepts, reads the newest
' rate row from dbPORCIMSS and adds five premiums into 52, with the two capped ones also stored in
' 52A. Every function catches its own exceptions and shows them in a message box prefixed with its
' name, so a failure keeps whatever was written before it and does not reach the caller.
Imports LORVAVEX.ESPIRIT.TIPOS
Imports LORVAVEX.ESPIRIT.CALCULO.TIPOS

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO


    ''' <summary>
    ''' When 51E is captured, Cap1 replaces Total; otherwise Total keeps whatever the collection
    ''' already holds. Exento and Gravado are reset to 0 on both paths.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0

                'Exento = Ajuste al subsidio en el empleo entregado
                'Gravado= Ajuste al subsidio en el empleo por ingresarle de más 


            End With
        Catch ex As System.Exception
            ' The error is only displayed and then swallowed, so the calculation run continues
            ' with the next concept.
            System.Windows.Forms.MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51G ignores Capturado entirely, so any captured value is overwritten by the formula on each
    ''' run, and its Exento and Gravado are left untouched.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES

                            Dim TotalNomina As Double

                            TotalNomina = mCONCEPTOS.Item("01A").Total

                            Dim i4, i5 As Double
                            Dim d0 As DataTable
                            Dim ImporteDesde, ImporteExc, Ispt1, Ispt2, Ispt3 As Double
                            Dim Tabla As CLS_TABLAS_IMPUESTOS
                            Dim Tabla2 As CLS_TABLAS_IMPUESTOS
                            Dim Tabla3 As CLS_TABLAS_IMPUESTOS
                            Dim periodo As CLS_PERIODO
                            Dim SalarioMinimo As Double

                            ' The withholding is a flat 10% of the 01A Total; for example, 01A =
                            ' 5000 gives 51G = 500.
                            Ispt1 = TotalNomina * 0.1
                            mCONCEPTOS.Item("51G").Total = Ispt1

                        End With
                    End With
                End With
            End With


        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 51E, written as a single-line If: a captured Cap1 wins, otherwise Total is
    ''' kept, and Exento and Gravado become 0.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then .Item("51H").Total = .Item("51H").Cap1
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 51E: a captured Cap1 replaces Total, otherwise Total is unchanged, and both
    ''' split fields are zeroed.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0

                'Exento = Ajuste al subsidio en el empleo entregado
                'Gravado= Ajuste al subsidio en el empleo por ingresarle de más

            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " + ex.Message)
        End Try
    End Function

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' The uncaptured value is 16% of 01A stored as a negative number; for example,
                    ' 01A = 5000 gives 51J = -800.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
        End Try
    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' The uncaptured value is two thirds of 51J with the sign flipped, so it reads
                    ' 51J as already computed in this pass. With 51J = -800 this gives -800 / 3 *
                    ' 2 * -1 = 533.33, a positive amount.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Day counts are Integer, so concept Totals assigned to them are rounded to whole numbers by
    ''' the implicit conversion.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vAcum, vIncp, vIsm, vIst As Integer,
                vAcumNom, vIncpNom, vIsmNom, vIstNom As Integer,
                vAcumCal, vIsmCal, vIstCal, vIncpCal As Integer,
                vDias, vDiasCal As Integer,
                vDiaMes, vDiaFiniq As Integer,
                vIcp1, vIcp3 As Integer
            Dim vRamo As CLS_CONCEPTO
            Dim vPERIODO As CLS_PERIODO
            Dim Prima1, Prima2, Prima3, Prima4, SBC As Double
            Dim Prima5, vPrima, SC As Double
            Dim d0 As DataRow()
            Dim Ramo As DataRow
            Dim vTrab As CLS_TRABAJADORc
            Dim AccTrab As Integer
            Dim pDiaAgui, DiasFac As Double
            ' Para topar Invalidez y vida, Cesantia y Vejez
            Dim SalMinTp As Integer
            Dim SalMinTp2 As Integer


            With mCONCEPTOS
                vPERIODO = mPERIODO
                vTrab = mTRABAJADOR
                With mANUALES


                    ' Both take the daily UMA. DiasFac is the unit that the cap factors and the
                    ' three-unit threshold in the premiums are multiplied by.
                    pDiaAgui = gPARAMS02.UMA_Diario
                    DiasFac = gPARAMS02.UMA_Diario

                    ' The number of days in the month of the period's start date; a period
                    ' starting in a 31-day month is one of the conditions for the extra day below.
                    vDiaMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    'vAcumCal= Ausentismos
                    '*****************************************************************************************************
                    vAcumCal = .Item("DAUS").AcumuladoMensual
                    ' Inside With mANUALES, .Item reads the annual collection, so these are
                    ' monthly accumulations: absences minus incapacity, DIASM and DIAST days.
                    vAcumCal = vAcumCal - (.Item("DINCAP").AcumuladoMensual + .Item("DIASM").AcumuladoMensual + .Item("DIAST").AcumuladoMensual)
                    If (vDiaFiniq >= 7) Then vAcumCal = vAcumCal - 7 Else vAcumCal = 0
                End With


                ' After the inner End With, .Item refers to the current period's concepts again.
                ' For example, DAUS 3 with DINCAP 1 and no DIASM or DIAST gives vAcum = 2.
                vAcum = .Item("DAUS").Total
                vAcum = vAcum - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                vAcumNom = vAcumCal + vAcum
                ' The combined monthly and period absence count is floored at 0.
                vAcumNom = IIf(vAcumNom < 0, 0, vAcumNom)


                ' Contribution days start from the current days plus the pending days.
                vDias = .Item("DVIG").Total + .Item("DPEND").Total
                vDiasCal = 0
                ' One extra day is added only when all five hold: the month has 31 days, the
                ' period category starts with Q or M, the period closes the month, the worker's
                ' factor category is C, and the PagoConfianza parameter is set.
                If (vDiaMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And vTrab.CategoriaFactor = "C" And gPARAMS02.PagoConfianza) Then
                    vDiasCal = 1
                End If


                vRamo = mCONCEPTOS.Item("52")

                vDias = vDias + vDiasCal


                ' These three counts are identical: days minus incapacity-type days. They drive
                ' the three uncapped premiums; for example, vDias 15 with DINCAP 2 gives 13.
                vIncp = vDias - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                vIsm = vDias - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                vIst = vDias - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                ' vAcum already had the incapacity-type days taken out of DAUS, so this nets to
                ' vDias minus DAUS. For example, vDias 15 and DAUS 3 including 1 DINCAP gives 15 -
                ' 2 - 1 = 12. These counts feed the two capped premiums.
                vIcp1 = vDias - vAcum - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                vIcp3 = vDias - vAcum - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                ' Negative day counts are floored at 0, so no premium turns negative from its day
                ' factor.
                vIncp = IIf(vIncp < 0, 0, vIncp)
                vIsm = IIf(vIsm < 0, 0, vIsm)
                vIst = IIf(vIst < 0, 0, vIst)
                vIcp1 = IIf(vIcp1 < 0, 0, vIcp1)
                vIcp3 = IIf(vIcp3 < 0, 0, vIcp3)

                ' A captured 52 uses the first non-zero of Cap1, Cap2 and Cap3, or 0 if all
                ' are zero. On this path 52A is not written.
                If vRamo.Capturado Then
                    If vRamo.Cap1 <> 0 Then
                        vRamo.Total = vRamo.Cap1
                    ElseIf vRamo.Cap2 <> 0 Then
                        vRamo.Total = vRamo.Cap2
                    ElseIf vRamo.Cap3 <> 0 Then
                        vRamo.Total = vRamo.Cap3
                    Else
                        vRamo.Total = 0
                    End If
                Else
                    ' Below 1.0452 times the minimum wage, the deduction is 0 and 52A is not
                    ' written. For example, a minimum wage of 100 puts the threshold at 104.52.
                    If vTrab.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                        .Item("52").Total = 0

                    Else

                        vPrima = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365


                        SBC = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / vDias
                        ' The integrated daily wage is the base for every premium below.
                        SC = mTRABAJADOR.SueldoIntegrado
                        ' Only rows dated up to the current moment are kept, newest first, and
                        ' just the first of them is used.
                        d0 = dbPORCIMSS.Select("FECHA<='" + Now + "'", "FECHA DESC")
                        ' With no row, every rate and both cap factors stay 0. Each premium then
                        ' computes to 0, so 52 and 52A both come out 0.
                        If d0.Length > 0 Then
                            Ramo = d0(0)
                            ' Rate columns hold percentages (divided by 100 below), and DBNull
                            ' becomes 0. The two cap columns are whole multiples of the daily UMA,
                            ' because they are assigned to Integer.
                            Prima4 = IIf(Not IsDBNull(Ramo("cpt")), Ramo("cpt"), 0)
                            Prima3 = IIf(Not IsDBNull(Ramo("pdt")), Ramo("pdt"), 0)
                            Prima2 = IIf(Not IsDBNull(Ramo("crpt")), Ramo("crpt"), 0)
                            Prima1 = IIf(Not IsDBNull(Ramo("ivt")), Ramo("ivt"), 0)
                            Prima5 = IIf(Not IsDBNull(Ramo("cvt")), Ramo("cvt"), 0)
                            SalMinTp = IIf(Not IsDBNull(Ramo("cvst")), Ramo("cvst"), 0)
                            SalMinTp2 = IIf(Not IsDBNull(Ramo("ivst")), Ramo("ivst"), 0)
                        End If

                        ' This premium applies only to the part of SC above three UMA. For
                        ' example, SC 400, UMA 100, rate 0.4 and 13 days gives (400 - 300) * 0.004
                        ' * 13 = 5.2; below three UMA it is clamped to 0.
                        Prima4 = (SC - DiasFac * 3) * (Prima4 / 100) * vIncp
                        If Prima4 < 0 Then Prima4 = 0

                        ' These two premiums apply their rate to the full SC for each adjusted
                        ' day, with no cap.
                        Prima3 = SC * (Prima3 / 100) * vIsm
                        Prima2 = SC * (Prima2 / 100) * vIst
                        ' The base is capped at SalMinTp2 UMA. For example, a factor of 25 with
                        ' UMA 100 caps the base at 2500, so SC 3000 is charged on 2500 while SC
                        ' 2000 is charged on 2000.
                        If mTRABAJADOR.SueldoIntegrado >= (SalMinTp2 * DiasFac) Then
                            Prima1 = DiasFac * SalMinTp2 * (Prima1 / 100) * vIcp1
                        Else
                            Prima1 = mTRABAJADOR.SueldoIntegrado * (Prima1 / 100) * vIcp1
                        End If
                        ' The same cap rule applies with the SalMinTp factor and the vIcp3 day
                        ' count.
                        If mTRABAJADOR.SueldoIntegrado >= (SalMinTp * DiasFac) Then
                            Prima5 = DiasFac * SalMinTp * (Prima5 / 100) * vIcp3
                        Else
                            Prima5 = mTRABAJADOR.SueldoIntegrado * (Prima5 / 100) * vIcp3
                        End If
                        If Prima4 < 0 Then Prima4 = 0
                        ' 52 carries all five premiums, while 52A keeps only the two capped ones.
                        ' Running d_52A afterwards replaces 52A only when 52A is captured.
                        .Item("52").Total = Prima4 + Prima3 + Prima2 + Prima1 + Prima5
                        .Item("52A").Total = Prima1 + Prima5

                    End If
                End If
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_52_IMSS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uncaptured 52A keeps the value written by d_52_Imss, and a captured Cap1 replaces it; Exento
    ''' and Gravado are always zeroed.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 52D is only ever set from Cap1 when captured; its split fields are zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This function takes only three parameters, unlike the six-parameter ones, so callers must
    ''' pass arguments to match.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' After either branch 45 and 53 hold the same amount: a captured Cap1 is
                        ' pushed into 45 as well, and otherwise 53 mirrors 45.
                        If mCONCEPTOS.Item("53").Capturado Then
                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("53").Cap1
                            mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("53").Cap1


                        Else
                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("45").Total
                        End If

                    End With
                End With
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 53A follows the capture-only rule and zeroes Exento and Gravado.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets 53B; otherwise Total stays as it was, and the split fields are
    ''' never touched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("53B").Capturado Then
                            mCONCEPTOS.Item("53B").Total = mCONCEPTOS.Item("53B").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule as 53B, with Exento and Gravado left as they are.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("53C").Capturado Then
                            mCONCEPTOS.Item("53C").Total = mCONCEPTOS.Item("53C").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " + ex.Message)
        End Try
    End Function

    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("53D").Capturado Then
                            mCONCEPTOS.Item("53D").Total = mCONCEPTOS.Item("53D").Cap1
                        Else
                            ' Trim makes the company key and factor type comparisons ignore
                            ' padding. Outside this case an uncaptured 53D keeps its previous
                            ' Total.
                            If (mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And _
                            (mTRABAJADOR.TipoFactor.Trim = "SPA" Or _
                            mTRABAJADOR.TipoFactor.Trim = "SNA" Or _
                            mTRABAJADOR.TipoFactor.Trim = "SMB")) Then
                                ' The value is one thousandth of 53, so 53 must already be
                                ' computed; for example, 53 = 2000 gives 53D = 2.
                                mCONCEPTOS.Item("53D").Total = mCONCEPTOS.Item("53").Total * 0.001
                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_53D_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Here mSALDOS comes before mANUALES, an order that differs from the six-parameter functions.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").Capturado Then
                        ' A captured 54 with Cap1 = 0 leaves both 54 and 54A unchanged instead of
                        ' zeroing them.
                        If mCONCEPTOS.Item("54").Cap1 <> 0 Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If
                    Else
                        ' Uncaptured, both 54 and 54A mirror 42, and payroll type 6 then forces
                        ' both back to 0.
                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total
                        If .TipoNomina = 6 Then
                            mCONCEPTOS.Item("54").Total = 0
                            mCONCEPTOS.Item("54A").Total = 0
                        End If
                    End If

                End With
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 54D is set only from a captured Cap1.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("54D").Capturado Then
                            mCONCEPTOS.Item("54D").Total = mCONCEPTOS.Item("54D").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vBase As Double

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' The base adds 51, 51B and 51C, which must already hold their Totals
                            ' for this period.
                            vBase = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total
                            ' The basic kardex is loaded on the worker just before the shared
                            ' pension calculation is called with the worker and period keys.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Along with the base, the call passes the PERC total, 51A and 52,
                            ' plus five zero arguments, and its result becomes the 55 Total.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS.Item("PERC").Total, vBase, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0)
                        End If

                    End With
                End With
            End With
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try
    End Function

End Class
