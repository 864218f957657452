' Computes payroll deduction concepts for one worker and one period. Each Public Function writes
' the Total of a keyed concept in the CLS_COLLECTION_CONCEPTOS it receives, and that collection is
' shared with the caller. Most methods first use a captured value (Capturado with Cap1, Cap2 or
' Cap3) and otherwise derive the amount from other concept totals, worker fields, gPARAMS02 and
' global DataTables such as dbPORCIMSS, gdtFALTAS, gdtINCAPACIDADES, gdtDESCUENTOsINFONAVIT and
' gdtDATOsEXTRAS. Several methods read totals that must already be computed: d_53 reads 45, d_54
' reads 42, d_55 reads PERC, 51, 51A and 52, and d_58 reads 01. Every method catches its own
' exceptions and shows them in a MessageBox instead of propagating them.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports Minetra.AppSaat.DAL.v40
Imports Minetra.AppSaat.UI
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports MINETRA_GLOBALES.MOD_FORMULARIOS

Imports MINETRA_GLOBALES.NSMinetra_pub
Imports MINETRA_GLOBALES.NSMinetra_Formularios_pub
Imports MINETRA_GLOBALES.NSMinetra_Formularios_Comunes
Imports MINETRA_GLOBALES.NSMinetra_usuarios_pub

Imports System.Data.SqlClient
Imports MINETRA_GLOBALES.NSMinetra_bss_pub
Imports MINETRA_GLOBALES.NSMinetra_VBS_pub

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_RESIDENCIAL
        Implements I_FORMULARIO

        ''' <summary>
        ''' Computes concept 52 from the period's day counts, the worker's SueldoIntegrado and the
        ''' newest applicable rate row in dbPORCIMSS. A captured value takes priority. A worker
        ''' below the salary threshold gets 0. Otherwise five parts are summed: an excess part on
        ''' salary above three minimum wages, two parts on the full salary, and two parts whose
        ''' salary base is capped at a multiple of the minimum wage taken from the rate row. Concept
        ''' 52A is reset to 0 only on the computed path.
        ''' </summary>
        Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                Dim cDAUS As Integer
                Dim cITEMAD As Integer

                Dim SDi As Double

                Dim DAUS As Integer
                Dim DIMSS As Integer
                Dim DIMSS_PEN_ As Integer
                Dim DIMSS_IDS As Integer
                Dim DIMSS_RFO As Integer
                Dim DIAS_CESANTIA As Integer

                Dim DIAS_PAGO As Integer, DIAS_INCAP As Integer, DIAS_AUS As Integer

                Dim IMSS As Double, IMSS_PDT As Double, IMSS_CRPT As Double, IMSS_IVT As Double, IMSS_CVT As Double

                Dim kCPT As Double, kPDT As Double, kCRPT As Double, kIVT As Double, kCVT As Double
                Dim kCVST As Integer
                Dim kIVST As Integer

                Dim FactorPrimas As Double
                Dim PromedioVariables As Double

                Dim fila As DataRow()
                Dim reg As DataRow

                Dim mCONCEPTO As CLS_CONCEPTO

                Dim Nd As Integer
                Dim DiasMes As Integer
                Dim DV As Integer
                Dim DVP As Integer

                Dim S_Minimo_Geografico As Double
                Dim Sx_CESANTIA As Double

                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
                Dim mPERIODO_ As CLS_PERIODO
                Dim mTRABAJADOR_ As CLS_TRABAJADORc
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS

                mCONCEPTOS_ = mCONCEPTOS
                mPERIODO_ = mPERIODO
                mTRABAJADOR_ = mTRABAJADOR
                mANUALES_ = mANUALES

                'complemento sueldo minimo 
                S_Minimo_Geografico = gPARAMS02.SalarioMinimoDf
                Sx_CESANTIA = CDbl(GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_))
                ' DiasMes is the number of days in the month that contains the period's start
                ' date. It is used only to detect 31-day months for the extra DV day.
                DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' cDAUS starts from the month-to-date accumulated DAUS in the annual collection,
                ' minus the accumulated DINCAP, DIASM and DIAST days.
                cDAUS = mANUALES_("DAUS").AcumuladoMensual

                cDAUS = cDAUS - (mANUALES_("DINCAP").AcumuladoMensual + mANUALES_("DIASM").AcumuladoMensual +
                                 mANUALES_("DIAST").AcumuladoMensual)

                If cITEMAD >= 7 Then
                    cDAUS = cDAUS - 7
                Else
                    cDAUS = 0
                End If

                ' DAUS holds this period's DAUS days net of this period's DINCAP, DIASM and DIAST
                ' days. Later day counts reuse this net figure rather than the raw total.
                DAUS = mCONCEPTOS_("DAUS").Total

                DAUS = DAUS - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
                ' Nd is the accumulated net absence days plus this period's net absence days,
                ' floored at zero by the next step.
                Nd = cDAUS + DAUS
                Nd = IIf(Nd < 0, 0, Nd)


                ' DIAS VIGENTES
                DVP = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("DPEND").Total +
                          mCONCEPTOS_("DIASC").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPXP").Total
                ' DV is one extra paid day. It applies only in a 31-day month, on a quincenal
                ' month-end period, for a worker whose TipoTrabajador begins with "C", and only
                ' when gPARAMS02.PagoConfianza is set.
                DV = 0

                If DiasMes = 31 And
                    mPERIODO.TipoNomina = TiposNomina.Quincenal And
                    mPERIODO.IsMesFin And
                    Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And
                    gPARAMS02.PagoConfianza Then

                    DV = 1

                End If

                ' mCONCEPTO points at the same concept object as mCONCEPTOS_("52"), so setting
                ' either one changes the same Total.
                mCONCEPTO = mCONCEPTOS("52")

                ' DIMSS, DIMSS_PEN_ and DIMSS_IDS all equal DVP plus the net DAUS minus incapacity
                ' days. For example, DVP 15, raw DAUS 3 and incapacity 1 give net DAUS 2 and 15 +
                ' 2 - 1 = 16.
                DIMSS = DVP + DAUS -
                          (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)

                DIMSS_PEN_ = DVP + DAUS -
                         (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)


                DIMSS_IDS = DVP + DAUS -
                          (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)


                ' DIMSS_RFO and DIAS_CESANTIA leave out DAUS and take only the incapacity days
                ' from DVP. With DVP 15 and incapacity 1, each equals 14.
                DIMSS_RFO = DVP -
                          (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)

                DIAS_CESANTIA = DVP -
                          (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)

                ' A captured 52 uses the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are
                ' zero. Only a Cap1 value is also added to the DNOM total.
                If mCONCEPTO.Capturado Then

                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                        mCONCEPTOS("DNOM").Total += mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If

                Else

                    ' Workers whose SueldoIntegrado is below the Df minimum wage times 1.0452 get
                    ' 52 set to 0. In that case 52A is left as it was.
                    If mTRABAJADOR_.SueldoIntegrado < S_Minimo_Geografico * 1.0452 Then

                        mCONCEPTOS_("52").Total = 0

                    Else

                        FactorPrimas = (mCONCEPTOS_("DVAC").Total * mCONCEPTOS_("21").Total + mCONCEPTOS_("30").Total) / 365
                        PromedioVariables = (mCONCEPTOS_("10").Total + mCONCEPTOS_("19").Total + mCONCEPTOS_("18").Total +
                                             mCONCEPTOS_("17").Total + mCONCEPTOS_("45").Total) / DVP

                        SDi = mTRABAJADOR_.SueldoIntegrado

                        ' The rate row is the newest one dated on or before the period's start.
                        ' If no row qualifies, every k stays 0 and the computed total is 0.
                        fila = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                        If fila.Length > 0 Then
                            reg = fila(0)
                            ' Each rate falls back to 0 when its column is DBNull. kCVST and kIVST
                            ' are Integer, so their values are converted to whole numbers when
                            ' assigned.
                            kCPT = IIf(Not IsDBNull(reg("cpt")), reg("cpt"), 0)
                            kPDT = IIf(Not IsDBNull(reg("pdt")), reg("pdt"), 0)
                            kCRPT = IIf(Not IsDBNull(reg("crpt")), reg("crpt"), 0)
                            kIVT = IIf(Not IsDBNull(reg("ivt")), reg("ivt"), 0)
                            kCVT = IIf(Not IsDBNull(reg("cvt")), reg("cvt"), 0)
                            kCVST = IIf(Not IsDBNull(reg("cvst")), reg("cvst"), 0)
                            kIVST = IIf(Not IsDBNull(reg("ivst")), reg("ivst"), 0)
                        End If

                        ' DIAS_PAGO adds the same day concepts as DVP plus the extra DV day.
                        DIAS_PAGO = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("DPEND").Total +
                                    mCONCEPTOS_("DIASC").Total + mCONCEPTOS_("SEPD").Total + DV + mCONCEPTOS_("DPXP").Total

                        DIAS_INCAP = mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total

                        ' On a period whose Categoria is "QUINCENAL", 15 or more incapacity days
                        ' remove the extra DV day again.
                        If mPERIODO_.Categoria = "QUINCENAL" And DIAS_INCAP >= 15 Then
                            DIAS_PAGO = DIAS_PAGO - DV
                        End If

                        DIAS_AUS = mCONCEPTOS_("DAUS").Total - DIAS_INCAP

                        ' The three day counts are floored at zero before they are compared.
                        DIAS_PAGO = IIf(DIAS_PAGO <= 0, 0, DIAS_PAGO)
                        DIAS_INCAP = IIf(DIAS_INCAP <= 0, 0, DIAS_INCAP)
                        DIAS_AUS = IIf(DIAS_AUS <= 0, 0, DIAS_AUS)

                        If Nd > 7 Then
                        End If

                        ' When the paid days are fewer than incapacity plus absence days, the
                        ' incapacity days are cleared.
                        If DIAS_PAGO < DIAS_INCAP + DIAS_AUS Then
                            DIAS_INCAP = 0
                        End If

                        ' Only the salary above three minimum wages is charged here, and a
                        ' negative result is clamped. For example, SDi 800, minimum 200, kCPT 1.1
                        ' and DIMSS 15 give (800 - 600) × 0.011 × 15 = 33. With SDi 500 the result
                        ' is negative and becomes 0.
                        IMSS = (SDi - S_Minimo_Geografico * 3) * (kCPT / 100) * DIMSS

                        If IMSS < 0 Then
                            IMSS = 0
                        End If

                        IMSS_PDT = SDi * (kPDT / 100) * DIMSS_PEN_

                        IMSS_CRPT = SDi * (kCRPT / 100) * DIMSS_IDS

                        ' The salary base is capped at kIVST minimum wages. With kIVST 25 and a
                        ' minimum of 200, the cap is 5000, so SDi 800 is used as is and SDi 6000
                        ' is charged as 5000.
                        If mTRABAJADOR_.SueldoIntegrado >= kIVST * S_Minimo_Geografico Then
                            IMSS_IVT = S_Minimo_Geografico * kIVST * (kIVT / 100) * DIMSS_RFO
                        Else
                            IMSS_IVT = mTRABAJADOR_.SueldoIntegrado * (kIVT / 100) * DIMSS_RFO
                        End If

                        ' The same cap rule applies with kCVST, multiplied by DIAS_CESANTIA
                        ' instead of DIMSS_RFO.
                        If mTRABAJADOR_.SueldoIntegrado >= kCVST * S_Minimo_Geografico Then
                            IMSS_CVT = S_Minimo_Geografico * kCVST * (kCVT / 100) * DIAS_CESANTIA
                        Else
                            IMSS_CVT = mTRABAJADOR_.SueldoIntegrado * (kCVT / 100) * DIAS_CESANTIA
                        End If

                        If IMSS < 0 Then
                            IMSS = 0
                        End If

                        ' Concept 52 is the sum of the five parts.
                        mCONCEPTOS_("52").Total = IMSS + IMSS_PDT + IMSS_CRPT + IMSS_IVT + IMSS_CVT
                        mCONCEPTOS_("52A").Total = 0

                    End If

                End If

            Catch ex As Exception
                MessageBox.Show("d_52_IMSS_ : " & ex.Message)
            Finally

            End Try

        End Function
        ''' <summary>
        ''' When 53 is captured, Cap1 is written to both 53 and 45, which overwrites the 45 total.
        ''' Otherwise 53 copies the current 45 total, so 45 must be computed before this runs.
        ''' </summary>
        Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS

                    If .Item("53").Capturado = True Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
            Finally

            End Try
        End Function

        ''' <summary>
        ''' When 54 is captured with a nonzero Cap1, both 54 and 54A take Cap1. A captured Cap1 of 0
        ''' leaves both totals unchanged. When 54 is not captured, both copy the total of concept
        ''' 42, which must already be set.
        ''' </summary>
        Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS


                    If .Item("54").Capturado = True Then

                        If .Item("54").Cap1 = 0 Then
                        Else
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
            Finally

            End Try
        End Function

        ''' <summary>
        ''' A captured 55 takes Cap1. Otherwise LoadKardexBasico is called on the worker first, and
        ''' then CLS_CONCEPTO.CalculaPensionAlimenticia receives the company, worker, payroll type,
        ''' period key and the PERC, 51, 51A and 52 totals. The remaining five arguments are passed
        ''' as 0, so those four concepts must be calculated before this one.
        ''' </summary>
        Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                Dim mTRABAJADOR_ As CLS_TRABAJADORc
                Dim mPERIODO_ As CLS_PERIODO

                mTRABAJADOR_ = mTRABAJADOR

                With mCONCEPTOS

                    mPERIODO_ = mPERIODO

                    If .Item("55").Capturado = True Then
                        .Item("55").Total = .Item("55").Cap1
                    Else
                        mTRABAJADOR_.LoadKardexBasico()

                        .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR_.ClaveCompania,
                        mTRABAJADOR_.Clave, mPERIODO_.TipoNomina, mPERIODO_.Clave, .Item("PERC").Total,
                        .Item("51").Total, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0)


                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
            Finally

            End Try

        End Function

        ''' <summary>
        ''' Computes concept 56 from the worker's credit type. A captured value takes priority. A
        ''' Tipo_mov_infonavit of 1 gives 0. Credit types 1 through 4 are computed from a day count
        ''' DIMSS. Any other credit type leaves the Total unchanged. The #3 lines compute
        ''' INFONAVIT_BSE over DiasTopeInfonavit days using the same rate logic, but the value stays
        ''' in a local.
        ''' </summary>
        Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                Dim DIMSS As Double
                Dim DIASad As Double
                Dim S_Minimo_Geografico As Double
                Dim SD As Double


                Dim INFONAVIT_BSE As Double
                Dim K As Double = 0
                Dim nFALTAS As Integer
                Dim cFS As String

                Dim filaAUS As DataRow()
                Dim fila As DataRow()

                Dim mPERIODO_ As CLS_PERIODO
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc


                mPERIODO_ = mPERIODO
                mANUALES_ = mANUALES
                mTRABAJADOR_ = mTRABAJADOR

                DIASad = Date.DaysInMonth(mPERIODO_.FechaInicial.Year, mPERIODO_.FechaInicial.Month)
                Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("56")

                If mCONCEPTO.Capturado = True Then

                    ' Uses the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero.
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If

                Else

                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 _
                            Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' In proportional mode, the days start from DiasCalculoInfonavit. Each
                            ' matching row in gdtFALTAS (tipo F, O, P, R or S) and in
                            ' gdtINCAPACIDADES (tipo I, M or T), dated from the credit start to
                            ' the period end, then subtracts one day. The result is floored at
                            ' zero.
                            If mTRABAJADOR.InfonavitProporcional Then

                                DIMSS = mTRABAJADOR.DiasCalculoInfonavit

                                ' Single quotes in the worker key are doubled so the key stays a
                                ' valid DataTable filter literal.
                                cFS = "(cve146='" & mTRABAJADOR_.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                filaAUS = gdtFALTAS.Select(cFS)
                                nFALTAS = filaAUS.Length

                                cFS = "(CLAVE_TRABAJADOR='" & mTRABAJADOR_.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                filaAUS = gdtINCAPACIDADES.Select(cFS)
                                nFALTAS = nFALTAS + filaAUS.Length

                                DIMSS = DIMSS - nFALTAS

                                If DIMSS <= 0 Then DIMSS = 0

                            Else
                                ' Outside proportional mode, the days are DVIG + DVAC + DIASC +
                                ' DPEND + SEPD minus DAUS. This count has no zero floor.
                                DIMSS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                DIMSS = DIMSS - mCONCEPTOS("DAUS").Total

                            End If


                            ' DIASad is replaced by the worker's DiasTopeInfonavit, which is used
                            ' only for the INFONAVIT_BSE figures.
                            DIASad = mTRABAJADOR.DiasTopeInfonavit

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then


                                ' Credits granted on or before a fixed cutoff date look up a
                                ' percentage in gdtDESCUENTOsINFONAVIT. Later credits use
                                ' ValorCredito directly as the percentage.
                                If mTRABAJADOR_.FechaOtorgamiento <= CDate("30/1/1998") Then

                                    S_Minimo_Geografico = CDbl(GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_))

                                    ' SD expresses the integrated salary as a multiple of the
                                    ' worker's minimum wage. The matching row has Rango_inferior <
                                    ' SD <= Rango_superior.
                                    SD = mTRABAJADOR_.SueldoIntegrado / S_Minimo_Geografico

                                    fila = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SD & " AND Rango_superior >= " & SD)


                                    ' A ValorCredito of 20, 25 or 30 selects that percentage
                                    ' column of the matched row, and any other value is used as
                                    ' the percentage itself. If no row matches, K stays 0 and the
                                    ' Total becomes 0. For example, K 20, SueldoIntegrado 500 and
                                    ' DIMSS 15 give 20 × 7500 / 100 = 1500.
                                    If fila.Length > 0 Then

                                        If mTRABAJADOR_.ValorCredito = 20 Then

                                            K = fila(0).Item("20%")

                                        ElseIf mTRABAJADOR_.ValorCredito = 25 Then

                                            K = fila(0).Item("25%")
                                        ElseIf mTRABAJADOR_.ValorCredito = 30 Then

                                            K = fila(0).Item("30%")
                                        Else
                                            K = mTRABAJADOR.ValorCredito

                                        End If

                                    End If
                                Else

                                    K = mTRABAJADOR.ValorCredito

                                End If

                                ' #1

                                mCONCEPTO.Total = K * (mTRABAJADOR.SueldoIntegrado * DIMSS) / 100

                                ' #3
                                INFONAVIT_BSE = mTRABAJADOR.SueldoIntegrado * DIASad * (K / 100)

                            ElseIf mTRABAJADOR.TipoCredito = 2 Then


                                ' #1

                                mCONCEPTO.Total = (mTRABAJADOR.ValorCredito / 30) * DIMSS

                                ' #3
                                INFONAVIT_BSE = mTRABAJADOR.ValorCredito
                                ' Type 2 treats ValorCredito as a 30-day amount prorated per day.
                                ' For example, 3000 / 30 × 15 days = 1500.
                                INFONAVIT_BSE = (INFONAVIT_BSE / 30) * DIASad

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then

                                ' Type 3 treats ValorCredito as a number of Df minimum wages per
                                ' 30 days. For example, a minimum of 200 and a value of 10 give
                                ' 200 × 10 / 30 × 15 = 1000.
                                S_Minimo_Geografico = gPARAMS02.SalarioMinimoDf

                                ' #1

                                mCONCEPTO.Total = (S_Minimo_Geografico * mTRABAJADOR.ValorCredito / 30) * DIMSS

                                ' #3
                                INFONAVIT_BSE = S_Minimo_Geografico * mTRABAJADOR.ValorCredito
                                INFONAVIT_BSE = (INFONAVIT_BSE / 30) * DIASad


                            End If

                        End If

                    Else

                        mCONCEPTO.Total = 0
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
            Finally

            End Try

        End Function


        ''' <summary>
        ''' Uses the first nonzero of Cap1, Cap2 and Cap3 whether or not the concept is marked
        ''' captured. If all three are zero, the existing 56A total is left unchanged.
        ''' </summary>
        Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS

                    If .Item("56A").Cap1 <> 0 Then
                        .Item("56A").Total = .Item("56A").Cap1
                    ElseIf .Item("56A").Cap2 <> 0 Then
                        .Item("56A").Total = .Item("56A").Cap2
                    ElseIf .Item("56A").Cap3 <> 0 Then
                        .Item("56A").Total = .Item("56A").Cap3
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
            Finally

            End Try
        End Function

        ''' <summary>
        ''' Uses the same first-nonzero capture rule as 56A, applied to 56C. The total is left
        ''' unchanged when all three captures are zero.
        ''' </summary>
        Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS

                    If .Item("56C").Cap1 <> 0 Then
                        .Item("56C").Total = .Item("56C").Cap1
                    ElseIf .Item("56C").Cap2 <> 0 Then
                        .Item("56C").Total = .Item("56C").Cap2
                    ElseIf .Item("56C").Cap3 <> 0 Then
                        .Item("56C").Total = .Item("56C").Cap3
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
            Finally
            End Try
        End Function
        ''' <summary>
        ''' A captured 58 takes Cap1, or 0. Otherwise the fixed CuotaSindicalMonto is charged only
        ''' on a month-end period, when CategoriaFactor is "S" and concept 01 is above zero. In any
        ''' other case the total is left as it was.
        ''' </summary>
        Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mPERIODO_ As CLS_PERIODO

                mPERIODO_ = mPERIODO

                With mCONCEPTOS
                    If .Item("58").Capturado = True Then

                        If .Item("58").Cap1 = 0 Then
                            .Item("58").Total = 0
                        Else
                            .Item("58").Total = .Item("58").Cap1
                        End If

                    Else

                        If mPERIODO_.IsMesFin Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("01").Total > 0 Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                        End If
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
            Finally
            End Try
        End Function
        ''' <summary>
        ''' A captured 58A takes Cap1, or 0. Otherwise the InscripcionSindical amount is charged to
        ''' a worker with CategoriaFactor "S" whose annual accumulated PERC is still 0, so the
        ''' charge depends on the annual collection being loaded before this runs.
        ''' </summary>
        Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("58A").Capturado = True Then
                        If .Item("58A").Cap1 = 0 Then
                            .Item("58A").Total = 0
                        Else
                            .Item("58A").Total = .Item("58A").Cap1
                        End If

                    Else

                        If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                            .Item("58A").Total = gPARAMS02.InscripcionSindical
                        End If

                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
            Finally
            End Try
        End Function
        ''' <summary>
        ''' Resetting 58B to 0 first means a non-captured period always ends at 0, and a captured
        ''' one ends at Cap1.
        ''' </summary>
        Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mPERIODO_ As CLS_PERIODO

                mPERIODO_ = mPERIODO

                With mCONCEPTOS
                    .Item("58B").Total = 0

                    If .Item("58B").Capturado = True Then

                        If .Item("58B").Cap1 <> 0 Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            .Item("58B").Total = 0
                        End If

                    Else

                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
            Finally
            End Try
        End Function
        ''' <summary>
        ''' Charges the canteen deduction 59. A captured value takes Cap1, or 0. Otherwise the
        ''' worker's uso_comedor flag is read from gdtDATOsEXTRAS, and a missing row or DBNull
        ''' counts as an empty flag.
        ''' </summary>
        Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                Dim USO_COMEDOR As String
                Dim TopeAlim As Double
                Dim cDV As Double

                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc
                Dim mPERIODO_ As CLS_PERIODO

                mCONCEPTOS_ = mCONCEPTOS
                mTRABAJADOR_ = mTRABAJADOR
                mPERIODO_ = mPERIODO

                Dim Salmin As Double
                Dim fila As DataRow()

                Salmin = gPARAMS02.SalarioMinimoDf
                TopeAlim = Salmin * 2 * 1.2


                With mCONCEPTOS_
                    If .Item("59").Capturado = True Then

                        If .Item("59").Cap1 <> 0 Then
                            .Item("59").Total = .Item("59").Cap1
                        Else
                            .Item("59").Total = 0
                        End If

                    Else

                        USO_COMEDOR = ""

                        fila = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR_.Clave.Trim.Replace("'", "''") & "'")

                        If fila.Length > 0 Then USO_COMEDOR = IIf(Not IsDBNull(fila(0).Item("uso_comedor")), fila(0).Item("uso_comedor"), "")

                        ' The charge applies only when DescuentoComedor is on, PERC is positive
                        ' and the flag does not start with "N". An empty flag passes this test.
                        ' When the condition fails, 59 keeps its previous total.
                        If gPARAMS02.DescuentoComedor = True And .Item("PERC").Total > 0 _
                                And Mid(USO_COMEDOR.Trim.ToUpper, 1, 1) <> "N" Then

                            ' The chargeable days are DVIG + DPEND + SEPD minus DAUS, floored at
                            ' zero. One day is then removed on weekly payrolls and two on
                            ' quincenal ones. For example, 15 - 1 = 14 and 14 - 2 = 12 gives 12 ×
                            ' Alimentos. A zero or negative result gives 0.
                            cDV = .Item("DVIG").Total + .Item("DPEND").Total + .Item("SEPD").Total

                            cDV = cDV - .Item("DAUS").Total

                            cDV = IIf(cDV < 0, 0, cDV)

                            If mPERIODO_.TipoNomina = TiposNomina.Semanal Then
                                cDV = cDV - 1
                            End If

                            If mPERIODO_.TipoNomina = TiposNomina.Quincenal Then

                                cDV = cDV - 2

                            End If

                            .Item("59").Total = IIf(cDV > 0, gPARAMS02.Alimentos * cDV, 0)

                        End If

                    End If


                End With

            Catch ex As Exception
                MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
            Finally
            End Try
        End Function

        ''' <summary>
        ''' 60A is reset to 0 and only a nonzero captured Cap1 replaces it.
        ''' </summary>
        Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("60A").Total = 0
                    If .Item("60A").Capturado = True Then

                        If .Item("60A").Cap1 <> 0 Then
                            .Item("60A").Total = .Item("60A").Cap1
                        Else
                            .Item("60A").Total = 0
                        End If

                    Else
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
            Finally
            End Try
        End Function

        ''' <summary>
        ''' 61 always equals SueldoDiario × Cap1 + Cap2, with no check of Capturado. For example, a
        ''' daily wage of 300, Cap1 2 and Cap2 100 give 700.
        ''' </summary>
        Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

                With mTRABAJADOR
                    mCONCEPTOS_ = mCONCEPTOS
                    mCONCEPTOS_("61").Total = .SueldoDiario * mCONCEPTOS_("61").Cap1 + mCONCEPTOS_("61").Cap2
                End With

            Catch ex As Exception
                MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
            Finally
            End Try
        End Function

    End Class
End Namespace
