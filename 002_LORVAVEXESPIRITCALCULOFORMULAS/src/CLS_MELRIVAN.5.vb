' Computes payroll deduction concepts for one worker and period. Each function reads and writes
' entries of the shared concept collection, keyed by concept code. Most follow one pattern: when a
' concept is flagged as captured, its Total comes from the captured amounts Cap1, Cap2 or Cap3.
' Otherwise it is derived from other concepts' totals, worker fields, the global parameters in
' gPARAMS02, the dated rate table dbPORCIMSS or balance records. No function assigns its return
' value, so every call returns Nothing and results travel only through Total and Saldo. Several
' formulas read totals written elsewhere (55 reads 51, 51A, 52 and PERC; 54 reads 42), so calling
' order matters.
Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' When concept 51D is captured, its Total becomes Cap1 if Cap3 is zero and the fixed amount
    ''' 0.01 otherwise. For example, Cap1 250 with Cap3 0 gives 250, and any nonzero Cap3 gives 0.01
    ''' whatever Cap1 holds. An uncaptured 51D keeps its previous Total.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim rConcepto As CLS_CONCEPTO

            rConcepto = mCONCEPTOS.Item("51D")
            If rConcepto.Capturado Then
                If rConcepto.Cap3 = 0.0# Then
                    rConcepto.Total = rConcepto.Cap1
                Else
                    rConcepto.Total = 0.01
                End If
            End If

        Catch ex As Exception
            ' Any exception is shown prefixed with the function name and is not rethrown, so the
            ' caller sees the same Nothing result as on success and any totals already written
            ' stay in place.
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking the captured flag, so Cap1
    ''' 0, Cap2 120 and Cap3 80 give 120. When all three are zero the Total is not touched, so a
    ''' value set earlier survives.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            rConcepto = mCONCEPTOS
            If rConcepto("51B").Cap1 <> 0.0 Then
                rConcepto("51B").Total = rConcepto("51B").Cap1
            ElseIf rConcepto("51B").Cap2 <> 0.0 Then
                rConcepto("51B").Total = rConcepto("51B").Cap2
            ElseIf rConcepto("51B").Cap3 <> 0.0 Then
                rConcepto("51B").Total = rConcepto("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured 51C uses Cap1, or zero when Cap1 is zero. Otherwise the balance records for 51C
    ''' drive the amount: each matching record deducts its installment while the balance covers it,
    ''' or the remaining balance when it does not.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim mSALDO As Double
        Dim rSaldos As CLS_SALDOS
        Dim rConcepto As CLS_CONCEPTO
        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0.0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0.0#
                End If
            Else
                ' With no balance collection an uncaptured 51C keeps its existing Total and Saldo.
                If Not mSALDOS Is Nothing Then
                    For Each rSaldos In mSALDOS
                        If rSaldos.ClaveConcepto = "51C" Then
                            ' Saldo 1000 and Descuento 300 give mSALDO 700, so 300 is added and
                            ' the new balance is 700. Saldo 200 and Descuento 300 give -100, so
                            ' 200 is added and the balance becomes 0. Equal values add the full
                            ' Saldo and leave 0.
                            mSALDO = rSaldos.Saldo - rSaldos.Descuento
                            rConcepto = mCONCEPTOS("51C")
                            ' Adds onto the existing Total, so several 51C records accumulate,
                            ' while Saldo on the next line is overwritten and ends with the last
                            ' record's remainder.
                            rConcepto.Total += IIf(mSALDO > 0, rSaldos.Descuento, rSaldos.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mSALDO > 0, mSALDO, 0)

                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured 52 takes the first nonzero captured amount, or zero, and skips the formula.
    ''' Otherwise it sums five parts built from SueldoIntegrado, UMA_DIARIO and percentages taken
    ''' from the newest dbPORCIMSS row dated on or before the period start.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim IMSS_CUOTA_FIJA As Double
        Dim ACTUALIZADORA As Integer
        Dim DIAS_OTORGADOS As Integer
        Dim DIAS_AUSENCIA As Integer
        Dim DIAS_INCAPACIDAD As Integer
        Dim PRESTACIONES As Double
        Dim GASTOS_MEDICOS As Double
        Dim CESANTIA As Double
        Dim rConcepto As CLS_CONCEPTO
        Dim mPERIODO1 As CLS_PERIODO
        Dim INVALIDEZ As Double
        Dim SRR As Double
        Dim RCT As Double
        Dim INFONAVIT_IMSS As Double
        Dim RCV As Double
        Dim RRC As Double
        Dim PMDF As Double

        Dim rPORCIMSS As DataRow()
        Dim rROW As DataRow
        Dim SDI_TOPE, SDI_FIJO, COSTO_DIARIO As Double
        Dim UMA_DIARIO As Double
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim CVFP As Integer
        Dim IVFP As Integer

        Try
            rCONCEPTOS = mCONCEPTOS
            mPERIODO1 = mPERIODO
            mTRABAJADOR1 = mTRABAJADOR
            UMA_DIARIO = gPARAMS02.UMA_Diario
            SDI_TOPE = gPARAMS02.UMA_Diario
            ' The DVIG total is stored in an Integer, so it is rounded to whole days before it
            ' enters DIAS_OTORGADOS.
            ACTUALIZADORA = rCONCEPTOS("DVIG").Total

            rConcepto = mCONCEPTOS("52")
            If rConcepto.Capturado Then
                If rConcepto.Cap1 <> 0.0 Then
                    rConcepto.Total = rConcepto.Cap1
                ElseIf rConcepto.Cap2 <> 0.0 Then
                    rConcepto.Total = rConcepto.Cap2
                ElseIf rConcepto.Cap3 <> 0.0 Then
                    rConcepto.Total = rConcepto.Cap3
                Else
                    rConcepto.Total = 0.0#
                End If
                Exit Function
            End If

            ' Reset before the formula, so the early exit below, or an exception later in the
            ' calculation, leaves 0 rather than the previous run's amount.
            rCONCEPTOS("52").Total = 0.0#

            ' Workers whose daily wage is at or below the minimum daily wage get no deduction.
            If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                rCONCEPTOS("52").Total = 0.0
                Exit Function
            End If

            PMDF = (rCONCEPTOS("DVAC").Total * rCONCEPTOS("21").Total + rCONCEPTOS("30").Total) / 365
            COSTO_DIARIO = (rCONCEPTOS("10").Total + rCONCEPTOS("19").Total + rCONCEPTOS("18").Total + rCONCEPTOS("17").Total + rCONCEPTOS("45").Total) / mTRABAJADOR.DiasTrabajados
            SDI_FIJO = mTRABAJADOR.SueldoIntegrado

            ' Rows are sorted newest first, so row 0 is the latest rate set not after the period
            ' start. With no rows, every rate stays zero and the contribution computes to zero.
            rPORCIMSS = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If rPORCIMSS.Length > 0 Then
                rROW = rPORCIMSS(0)

                ' A DBNull column counts as a rate of 0.
                INFONAVIT_IMSS = IIf(Not IsDBNull(rROW("cpt")), rROW("cpt"), 0)
                SRR = IIf(Not IsDBNull(rROW("pdt")), rROW("pdt"), 0)
                RRC = IIf(Not IsDBNull(rROW("crpt")), rROW("crpt"), 0)
                RCV = IIf(Not IsDBNull(rROW("ivt")), rROW("ivt"), 0)
                RCT = IIf(Not IsDBNull(rROW("cvt")), rROW("cvt"), 0)

                ' CVFP and IVFP are Integer multiples of UMA_DIARIO that act as wage caps below;
                ' column values are rounded to whole numbers when stored.
                CVFP = IIf(Not IsDBNull(rROW("cvst")), rROW("cvst"), 0)
                IVFP = IIf(Not IsDBNull(rROW("ivst")), rROW("ivst"), 0)
            End If

            ' Paid days for the period are the DVIG, DPEND, DVAC and DPXP totals combined and
            ' converted to Integer.
            DIAS_OTORGADOS = CInt(ACTUALIZADORA + rCONCEPTOS("DPEND").Total + rCONCEPTOS("DVAC").Total + rCONCEPTOS("DPXP").Total)
            DIAS_AUSENCIA = CInt(rCONCEPTOS("DAUS").Total)
            DIAS_INCAPACIDAD = CInt(rCONCEPTOS("DINCAP").Total)
            ' Only the part of SDI_FIJO above three UMA pays this rate, over paid plus absence
            ' days. With SDI_FIJO 400, UMA_DIARIO 100, a rate of 1.1 and 7 days: (400 - 300) *
            ' 0.011 * 7 = 7.70. An SDI_FIJO of 250 gives a negative product, which is clamped to
            ' 0.
            IMSS_CUOTA_FIJA = (SDI_FIJO - (UMA_DIARIO * 3.0#)) * (INFONAVIT_IMSS / 100.0#) * (DIAS_OTORGADOS + DIAS_AUSENCIA)
            If IMSS_CUOTA_FIJA < 0.0# Then IMSS_CUOTA_FIJA = 0.0#
            ' These two parts apply their rates to the whole SDI_FIJO over paid plus absence days,
            ' with no cap.
            PRESTACIONES = SDI_FIJO * (SRR / 100.0#) * (DIAS_OTORGADOS + DIAS_AUSENCIA)
            GASTOS_MEDICOS = SDI_FIJO * (RRC / 100.0#) * (DIAS_OTORGADOS + DIAS_AUSENCIA)

            ' The base is capped at IVFP times UMA_DIARIO and uses only paid days. With IVFP 25
            ' and UMA 100 the cap is 2500, so SueldoIntegrado 3000 is charged on 2500 and 400 on
            ' 400. With no rate row IVFP is 0, the capped branch runs and the part is 0.
            If (mTRABAJADOR.SueldoIntegrado) >= (IVFP * UMA_DIARIO) Then
                INVALIDEZ = UMA_DIARIO * IVFP * (RCV / 100.0#) * DIAS_OTORGADOS
            Else
                INVALIDEZ = mTRABAJADOR.SueldoIntegrado * (RCV / 100.0#) * DIAS_OTORGADOS
            End If
            ' Uses the same cap logic for CESANTIA, with the multiple from cvst and the rate from
            ' cvt.
            If (mTRABAJADOR.SueldoIntegrado) >= (CVFP * UMA_DIARIO) Then
                CESANTIA = UMA_DIARIO * CVFP * (RCT / 100.0#) * DIAS_OTORGADOS
            Else
                CESANTIA = mTRABAJADOR.SueldoIntegrado * (RCT / 100.0#) * DIAS_OTORGADOS
            End If
            If IMSS_CUOTA_FIJA < 0.0# Then IMSS_CUOTA_FIJA = 0.0#
            ' The five parts form the deduction. 52A is cleared whenever this formula runs; a
            ' captured 52 exits earlier and leaves 52A as it was.
            rCONCEPTOS("52").Total = IMSS_CUOTA_FIJA + PRESTACIONES + GASTOS_MEDICOS + INVALIDEZ + CESANTIA
            rCONCEPTOS("52A").Total = 0.0#

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured 53 with a nonzero Cap1 changes anything: that amount becomes the Total of
    ''' both 53 and concept 45. Every other case leaves both totals as they were.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            rCONCEPTOS = mCONCEPTOS

            If rCONCEPTOS("53").Capturado Then
                If rCONCEPTOS("53").Cap1 <> 0.0 Then
                    rCONCEPTOS("53").Total = rCONCEPTOS("53").Cap1
                    rCONCEPTOS("45").Total = rCONCEPTOS("53").Cap1
                End If
            Else
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 54 and 54A always move together. A captured 54 with a nonzero Cap1 sets both totals
    ''' to Cap1 and leaves their Saldo untouched.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            rCONCEPTOS = mCONCEPTOS
            If rCONCEPTOS("54").Capturado Then
                If rCONCEPTOS("54").Cap1 <> 0.0 Then
                    rCONCEPTOS("54").Total = rCONCEPTOS("54").Cap1
                    rCONCEPTOS("54A").Total = rCONCEPTOS("54").Cap1
                End If
            Else
                ' When 54 is not captured, both totals mirror concept 42's Total, so 42 must be
                ' computed before this call.
                rCONCEPTOS("54").Total = rCONCEPTOS("42").Total
                rCONCEPTOS("54A").Total = rCONCEPTOS("42").Total
                ' Saldo is the annual running total including this period, so AcumuladoAnual 1200
                ' plus a Total of 100 gives 1300. With no annual entry for 54, Saldo is just this
                ' period's Total.
                If Not mANUALES("54") Is Nothing Then
                    rCONCEPTOS("54").Saldo = mANUALES("54").AcumuladoAnual + rCONCEPTOS("54").Total
                    rCONCEPTOS("54A").Saldo = mANUALES("54A").AcumuladoAnual + rCONCEPTOS("54A").Total
                Else
                    rCONCEPTOS("54").Saldo = rCONCEPTOS("54").Total
                    rCONCEPTOS("54A").Saldo = rCONCEPTOS("54A").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured 55 uses Cap1 as it stands, even when it is zero. Otherwise the worker's basic
    ''' kardex is loaded and the pension is computed from the company, worker, payroll type and
    ''' period keys.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO1 As CLS_PERIODO
        Dim mTRABAJADOR1 As CLS_TRABAJADORc

        Try
            mTRABAJADOR1 = mTRABAJADOR
            mCONCEPTOS1 = mCONCEPTOS
            mPERIODO1 = mPERIODO

            If mCONCEPTOS1("55").Capturado Then
                mCONCEPTOS1("55").Total = mCONCEPTOS1("55").Cap1
            Else
                mTRABAJADOR1.LoadKardexBasico()
                ' The totals of PERC, 51, 51A and 52 are read at call time, so they must already
                ' hold this period's values. The last five arguments are fixed at zero.
                mCONCEPTOS1("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR1.ClaveCompania, mTRABAJADOR1.Clave, mPERIODO1.TipoNomina, mPERIODO1.Clave, _
                mCONCEPTOS1("PERC").Total, mCONCEPTOS1("51").Total, mCONCEPTOS1("51A").Total, mCONCEPTOS1("52").Total, 0, 0, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 56 takes the first nonzero captured amount, or zero. Otherwise TipoCredito
    ''' chooses the formula, and any type other than 1 to 4 leaves the Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim DIAS_DEL_MES, ACTUALIZADORA As Double
        Dim rConcepto As CLS_CONCEPTO
        Dim UMA_DIARIO As Double
        Dim mPERIODO1 As CLS_PERIODO

        Try
            mPERIODO1 = mPERIODO

            ' Takes the number of days in the month of the period start, for example 31 for a
            ' January start, to prorate monthly amounts.
            DIAS_DEL_MES = Date.DaysInMonth(mPERIODO1.FechaInicial.Year, mPERIODO1.FechaInicial.Month)

            rConcepto = mCONCEPTOS("56")
            If rConcepto.Capturado Then
                If rConcepto.Cap1 <> 0.0 Then
                    rConcepto.Total = rConcepto.Cap1
                ElseIf rConcepto.Cap2 <> 0.0 Then
                    rConcepto.Total = rConcepto.Cap2
                ElseIf rConcepto.Cap3 <> 0.0 Then
                    rConcepto.Total = rConcepto.Cap3
                Else
                    rConcepto.Total = 0.0#
                End If
            Else
                ACTUALIZADORA = mCONCEPTOS("DVIG").Total
                If (mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 4) Then 'VSM
                    ' Charges a percentage of SDI over DVIG plus DVAC days: ValorCredito 20,
                    ' SueldoIntegrado 300 and 7 days give 20 * 300 * 7 / 100 = 420.
                    rConcepto.Total = (mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total))) / 100.0#
                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                    ' Prorates a monthly fixed amount by day over DVIG days: 3100 / 31 * 7 = 700.
                    rConcepto.Total = mTRABAJADOR.ValorCredito / DIAS_DEL_MES * ACTUALIZADORA
                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                    ' Aplica_Uma equal to "SI" picks the UMA as the base; any other value picks
                    ' the minimum wage.
                    UMA_DIARIO = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The multiplier is a fixed 7 days rather than DVIG: base 100, ValorCredito 31
                    ' and a 31-day month give 100 * 31 / 31 * 7 = 700.
                    rConcepto.Total = (UMA_DIARIO * mTRABAJADOR.ValorCredito) / DIAS_DEL_MES * 7
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first nonzero of Cap1, Cap2 and Cap3 regardless of the captured flag. With all
    ''' three zero the Total stays as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            rCONCEPTOS = mCONCEPTOS
            If rCONCEPTOS("56A").Cap1 <> 0.0 Then
                rCONCEPTOS("56A").Total = rCONCEPTOS("56A").Cap1
            ElseIf rCONCEPTOS("56A").Cap2 <> 0.0 Then
                rCONCEPTOS("56A").Total = rCONCEPTOS("56A").Cap2
            ElseIf rCONCEPTOS("56A").Cap3 <> 0.0 Then
                rCONCEPTOS("56A").Total = rCONCEPTOS("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function

    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            rCONCEPTOS = mCONCEPTOS

            ' The captured flag forces Cap1 even when it is zero, so a captured 57 with Cap1 0 and
            ' Cap2 50 totals 0. Only uncaptured rows fall through to Cap2 and Cap3.
            If rCONCEPTOS("57").Cap1 <> 0.0 Or rCONCEPTOS("57").Capturado Then
                rCONCEPTOS("57").Total = rCONCEPTOS("57").Cap1
            ElseIf rCONCEPTOS("57").Cap2 <> 0.0 Then
                rCONCEPTOS("57").Total = rCONCEPTOS("57").Cap2
            ElseIf rCONCEPTOS("57").Cap3 <> 0.0 Then
                rCONCEPTOS("57").Total = rCONCEPTOS("57").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 58 uses Cap1, or zero when Cap1 is zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            rCONCEPTOS = mCONCEPTOS
            If rCONCEPTOS("58").Capturado Then
                If rCONCEPTOS("58").Cap1 <> 0.0 Then
                    rCONCEPTOS("58").Total = rCONCEPTOS("58").Cap1
                Else
                    rCONCEPTOS("58").Total = 0.0
                End If
            Else
                ' For an uncaptured 58, only worker types SA and SB, after trimming, get the fixed
                ' CuotaSindicalMonto each period; other types keep their Total.
                If (mTRABAJADOR.TipoTrabajador.Trim = "SA") Or (mTRABAJADOR.TipoTrabajador.Trim = "SB") Then
                    rCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try

    End Function

    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rANUALES As CLS_COLLECTION_CONCEPTOS
        Try
            rCONCEPTOS = mCONCEPTOS
            rANUALES = mANUALES
            If rCONCEPTOS("58A").Capturado Then 'Concepto Capturado
                If rCONCEPTOS("58A").Cap1 <> 0.0 Then
                    rCONCEPTOS("58A").Total = rCONCEPTOS("58A").Cap1
                Else
                    rCONCEPTOS("58A").Total = 0.0
                End If
            Else 'Concepto No Capturado

                ' All three conditions must hold. The last movement must be "A" in any letter
                ' case, and AndAlso keeps a Nothing movement from being read. The worker type must
                ' be SA or SB. The movement date must fall within the period, both ends included,
                ' or DPEND days must be pending. Then the fixed InscripcionSindical amount is
                ' charged.
                If ((Not mTRABAJADOR.UltimoMovimiento Is Nothing) AndAlso (mTRABAJADOR.UltimoMovimiento.ToUpper = "A")) And _
                       ((mTRABAJADOR.TipoTrabajador.Trim = "SA") Or (mTRABAJADOR.TipoTrabajador.Trim = "SB")) And _
                       (((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial) And (mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal)) Or rCONCEPTOS("DPEND").Total > 0) Then
                    rCONCEPTOS("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim DESC_BONO_SEMANA As Integer
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SMDF As Double
        Dim PERIODO As CLS_PERIODO
        Dim JCM As Double
        Dim mTRABAJADOR1 As CLS_TRABAJADORc

        Try
            rCONCEPTOS = mCONCEPTOS
            mTRABAJADOR1 = mTRABAJADOR
            PERIODO = mPERIODO
            SMDF = gPARAMS02.SalarioMinimoDf

            ' The wage threshold is 2.4 times the minimum wage, so SMDF 200 gives 480.
            JCM = SMDF * 2.0# * 1.2

            If rCONCEPTOS("59").Capturado Then
                If rCONCEPTOS("59").Cap1 <> 0.0 Then
                    rCONCEPTOS("59").Total = rCONCEPTOS("59").Cap1
                Else
                    rCONCEPTOS("59").Total = 0.0#
                End If
            Else
                ' Above the threshold and with DescuentoComedor on, the charge is 20% of the
                ' minimum wage per DVIG plus DPEND day: 200 * 0.2 * 7 = 280. In any other case an
                ' uncaptured 59 keeps its Total.
                If (mTRABAJADOR.SueldoDiario > JCM) AndAlso (gPARAMS02.DescuentoComedor) Then
                    ' DESC_BONO_SEMANA is an Integer, so the day sum is rounded before the
                    ' multiplication.
                    DESC_BONO_SEMANA = rCONCEPTOS("DVIG").Total + rCONCEPTOS("DPEND").Total
                    rCONCEPTOS("59").Total = SMDF * 0.2# * DESC_BONO_SEMANA
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first nonzero captured amount in the order Cap1, Cap2, Cap3, ignoring the captured
    ''' flag. When all are zero the earlier Total stays in place.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            rCONCEPTOS = mCONCEPTOS
            If rCONCEPTOS("60A").Cap1 <> 0.0 Then
                rCONCEPTOS("60A").Total = rCONCEPTOS("60A").Cap1
            ElseIf rCONCEPTOS("60A").Cap2 <> 0.0 Then
                rCONCEPTOS("60A").Total = rCONCEPTOS("60A").Cap2
            ElseIf rCONCEPTOS("60A").Cap3 <> 0.0 Then
                rCONCEPTOS("60A").Total = rCONCEPTOS("60A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same precedence as 60A, so Cap1 0, Cap2 0 and Cap3 75 give 75. When all are zero
    ''' the Total is left unchanged.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            rCONCEPTOS = mCONCEPTOS
            If rCONCEPTOS("60B").Cap1 <> 0.0 Then
                rCONCEPTOS("60B").Total = rCONCEPTOS("60B").Cap1
            ElseIf rCONCEPTOS("60B").Cap2 <> 0.0 Then
                rCONCEPTOS("60B").Total = rCONCEPTOS("60B").Cap2
            ElseIf rCONCEPTOS("60B").Cap3 <> 0.0 Then
                rCONCEPTOS("60B").Total = rCONCEPTOS("60B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The advance comes from captured amounts only: the first nonzero of Cap1, Cap2 and Cap3 wins,
    ''' and all zeros leave the Total untouched.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR1 As CLS_TRABAJADORc

        Try
            mTRABAJADOR1 = mTRABAJADOR
            rCONCEPTOS = mCONCEPTOS
            If rCONCEPTOS("61").Cap1 <> 0.0 Then
                rCONCEPTOS("61").Total = rCONCEPTOS("61").Cap1
            ElseIf rCONCEPTOS("61").Cap2 <> 0.0 Then
                rCONCEPTOS("61").Total = rCONCEPTOS("61").Cap2
            ElseIf rCONCEPTOS("61").Cap3 <> 0.0 Then
                rCONCEPTOS("61").Total = rCONCEPTOS("61").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only Cap1 matters and the captured flag is ignored. A nonzero Cap1 becomes the Total,
    ''' otherwise the Total is reset to 0 on each run. The balance collection is not consulted.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Dim DESC_PRESTAMO_FONDO_PRESTAMO As Double
        Dim rSALDOS As CLS_SALDOS
        Try

            If mCONCEPTOS("62").Cap1 <> 0.0 Then
                mCONCEPTOS("62").Total = mCONCEPTOS("62").Cap1
            Else
                mCONCEPTOS("62").Total = 0.0#
            End If
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 64A takes Cap1, or zero when Cap1 is zero. An uncaptured 64A keeps whatever Total
    ''' it already had.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            rCONCEPTOS = mCONCEPTOS
            If rCONCEPTOS("64A").Capturado Then
                If rCONCEPTOS("64A").Cap1 <> 0.0 Then
                    rCONCEPTOS("64A").Total = rCONCEPTOS("64A").Cap1
                Else
                    rCONCEPTOS("64A").Total = 0.0#
                End If
            Else
            End If

        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function
End Class
