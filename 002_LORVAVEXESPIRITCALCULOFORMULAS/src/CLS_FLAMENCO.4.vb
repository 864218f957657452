' Computes payroll deduction concepts for one worker and one period. Each function reads and
' writes the Total of entries in a concept collection keyed by concept code, and none of them
' returns a value. Manually captured amounts (Capturado, Cap1 to Cap3) generally override the
' calculation. Several functions read totals set by others: 56B reads 56, 55 reads 51, 51A and 52,
' 53 copies 45 and 54 copies 42, so those sources must be computed first. Any exception is shown
' in a message box, and totals already written before the failure stay as they are.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.COM
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_SQL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.MINETRA.GLOBALES

Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO


#Region "NUEVO_REGLAMENTO_86 "

    ''' <summary>
    ''' Builds 51B as the sum of four proportional tax amounts, one each for concepts 30, 21, 03 and
    ''' 04A when that concept's Reglamento is 86. For each one, tax is computed on a 30-day base
    ''' salary and again on that base plus the concept's 30-day share of a year. The increase per
    ''' unit of that share is then applied to the full amount. Example: daily salary 500 gives a
    ''' base of 15000; concept 30 at 7300 with EX30 at 0 gives a share of 600. If the tax rises by
    ''' 120, the rate is 0.2 and part one is 1460.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTO As Double, mPOBRAS1 As Double
        Dim mDPER, mSDP, mTPER As Double
        Dim mDT As Integer
        ' Year length used to turn an annual amount into a 30-day (or 30.4-day) share.
        Const mDIAS As Double = 365
        Dim mCAPMAY1 As Double
        Dim mCOLLECT As CLS_COLLECTION_CONCEPTOS
        Dim mPRES1, mPRES2, mPRES, mPRES3 As Double

        ' Each variable gets its own instance. lIMPMETODO keeps the base-salary tax for every
        ' subtraction, while lIMPMETODO1 and lIMPMETODO2 hold the tax on base plus extra.
        ' lIMPMETODO2 is recalculated before each read.
        Dim lIMPMETODO, lIMPMETODO1, lIMPMETODO2 As New CLS_IMPUESTOS
        Dim mPRESPER As Double = 0
        Dim mPRESPER_3 As Double = 0
        Dim mPRESPER_4 As Double = 0
        Try
            mCOLLECT = mCONCEPTOS
            mDT = 30
            mSDP = (mTRABAJADOR.SueldoDiario * mDT)

            ' Base tax on the 30-day salary, computed once and reused as the subtrahend for all
            ' four parts.
            lIMPMETODO.CalculoReglamento113_(mSDP)

            If mCOLLECT("30").Reglamento = 86 Then
                ' A captured 51B, or failing that a captured 51D, supplies part one directly from
                ' its Cap1 and skips the proportional calculation.
                If mCOLLECT("51B").Capturado Then
                    mPRES1 = mCOLLECT("51B").Cap1

                Else
                    If mCOLLECT("51D").Capturado Then
                        mPRES1 = mCOLLECT("51D").Cap1
                    Else
                        ' Only the non-exempt portion (the concept total minus its EX30
                        ' counterpart) is taxed.
                        mPOBRAS1 = mCOLLECT("30").Total - mCOLLECT("EX30").Total
                        mTPER = (mPOBRAS1 / mDIAS) * mDT
                        mTO = mSDP + mTPER
                        lIMPMETODO1.CalculoReglamento113_(mTO)

                        mDPER = lIMPMETODO1.ISPT - lIMPMETODO.ISPT

                        ' A zero share would divide by zero, so part one becomes 0 instead.
                        If mTPER <> 0 Then
                            mPRESPER = mDPER / mTPER
                            mPRES1 = mPOBRAS1 * mPRESPER
                        Else
                            mPRES1 = 0
                        End If
                    End If
                End If
            Else
                mPRES1 = 0
            End If


            If mCOLLECT("21").Reglamento = 86 Then
                ' The proportional calculation runs only when 51B has no Cap1. Otherwise 5B's
                ' Total takes its own Cap1 and part two stays at its initial 0.
                If mCOLLECT("51B").Cap1 = 0 Then
                    mPOBRAS1 = mCOLLECT("21").Total - mCOLLECT("EX21").Total
                    mTPER = (mPOBRAS1 / mDIAS) * mDT
                    mTO = mSDP + mTPER

                    lIMPMETODO2.CalculoReglamento113_(mTO)

                    mDPER = lIMPMETODO2.ISPT - lIMPMETODO.ISPT
                    If mTPER <> 0 Then
                        mPRESPER_3 = mDPER / mTPER
                        mPRES2 = mPOBRAS1 * mPRESPER_3
                    Else
                        mPRES2 = 0
                    End If
                Else
                    mCOLLECT("5B").Total = mCOLLECT("5B").Cap1
                End If
            Else
                mPRES2 = 0
            End If

            If mCOLLECT("03").Reglamento = 86 Then
                If mCOLLECT("51B").Cap1 = 0 Then
                    ' Unlike 30 and 21, concept 03 uses its whole total, with no exempt amount
                    ' subtracted.
                    mCAPMAY1 = mCOLLECT("03").Total
                    mTPER = (mCAPMAY1 / mDIAS) * mDT
                    mTO = mSDP + mTPER
                    lIMPMETODO2.CalculoReglamento113_(mTO)

                    mDPER = lIMPMETODO2.ISPT - lIMPMETODO.ISPT
                    If mTPER <> 0 Then
                        mPRESPER_4 = mDPER / mTPER
                        mPRES = mCAPMAY1 * mPRESPER_4
                    Else
                        mPRES = 0
                    End If
                Else
                    mCOLLECT("5B").Total = mCOLLECT("5B").Cap1
                End If
            Else
                mPRES = 0
            End If

            If mCOLLECT("04A").Reglamento = 86 Then

                mCAPMAY1 = mCOLLECT("04A").Total
                ' This part uses 30.4 days instead of 30. An annual 3650 gives a share of
                ' 3650/365*30.4 = 304.
                mTPER = (mCAPMAY1 / mDIAS) * 30.4
                mTO = mSDP + mTPER
                lIMPMETODO2.CalculoReglamento113_(mTO)

                mDPER = lIMPMETODO2.ISPT - lIMPMETODO.ISPT
                If mTPER <> 0 Then
                    mPRES3 = mCAPMAY1 * (mDPER / mTPER)
                Else
                    mPRES3 = 0
                End If
            Else
                mPRES3 = 0
            End If

            ' Overwrites 51B's Total with the sum of the four parts. A captured 51B/51D value
            ' enters only through part one.
            mCOLLECT("51B").Total = mPRES1 + mPRES2 + mPRES + mPRES3

            ' Only in a period where IsEspecial is true and IsEspecial2 is false, the totals of
            ' 51A, 51, IMP1 and CRED are zeroed after 51B is set.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                mCOLLECT("51A").Total = 0
                mCOLLECT("51").Total = 0
                mCOLLECT("IMP1").Total = 0
                mCOLLECT("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    '51XX       = GRATIFICACION REGLAMENTO=79
    Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADOR,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim mDPER As Double, mSDP As Double, mTPER As Double
        Dim mCOLLECT As CLS_COLLECTION_CONCEPTOS
        Dim lIMPMETODO As New CLS_IMPUESTOS
        Dim mISPT As Double = 0
        Dim DIAS As Integer

        Try
            mCOLLECT = mCONCEPTOS

            ' A nonzero Cap1 on 51C becomes its total and ends the function before any
            ' calculation.
            If mCOLLECT("51C").Cap1 <> 0 Then mCOLLECT("51C").Total = mCOLLECT("51C").Cap1 : Exit Function

            ' The base salary covers the actual number of days in the month where the period
            ' starts, e.g. 28, 30 or 31.
            DIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mSDP = mTRABAJADOR.SueldoDiario * DIAS
            lIMPMETODO.CalculoReglamento113_(mSDP)
            ' Effective tax rate on the monthly base. Example: daily salary 400 over 31 days gives
            ' 12400; a tax of 1240 gives a rate of 0.10.
            mISPT = lIMPMETODO.ISPT / mSDP

            mTPER = mCOLLECT("PGR3").Total
            ' The rate is applied to PGR3's total: at 0.10, a PGR3 of 5000 gives 500.
            mDPER = mTPER * mISPT

            ' 51C is reset first, so a zero or negative result leaves it at 0.
            mCOLLECT("51C").Total = 0
            If mDPER > 0 Then mCOLLECT("51C").Total = mDPER

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION,
                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '51D        = AJUSTE ANUAL AL ISPT
        '---------------------------------------------------------------------------
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTO = mCONCEPTOS("51D")

            With mCONCEPTO
                ' Only a captured 51D is touched. With Cap3 at zero it takes Cap1; any nonzero
                ' Cap3 sets a nominal 0.01 instead. When not captured, its total is left
                ' unchanged.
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

    Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLLECT As CLS_COLLECTION_CONCEPTOS
        Try
            mCOLLECT = mCONCEPTOS

            ' Takes the first nonzero of Cap1, Cap2, Cap3 in that order. If all are zero, 51B's
            ' existing total is kept.
            If mCOLLECT("51B").Cap1 <> 0 Then
                mCOLLECT("51B").Total = mCOLLECT("51B").Cap1
            ElseIf mCOLLECT("51B").Cap2 <> 0 Then
                mCOLLECT("51B").Total = mCOLLECT("51B").Cap2
            ElseIf mCOLLECT("51B").Cap3 <> 0 Then
                mCOLLECT("51B").Total = mCOLLECT("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    Function d_51E_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCREDITO As Double
        Dim mSALDO As CLS_SALDOS
        Try
            ' When captured, 51E takes Cap1, or 0 if Cap1 is zero, and the balances are ignored.
            If mCONCEPTOS("51E").Capturado Then
                If mCONCEPTOS("51E").Cap1 <> 0 Then
                    mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap1
                Else
                    mCONCEPTOS("51E").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    ' Each balance entry for 51E adds to whatever Total already holds. With
                    ' several entries, Total accumulates, but Saldo keeps only the last entry's
                    ' remainder.
                    For Each mSALDO In mSALDOS
                        If mSALDO.ClaveConcepto = "51E" Then
                            ' The remaining balance after this period's installment decides how
                            ' much is charged.
                            mCREDITO = mSALDO.Saldo - mSALDO.Descuento
                            With mCONCEPTOS("51E")
                                ' Charges the full installment while the balance exceeds it,
                                ' otherwise only what is left. Balance 1000 with installment 300
                                ' charges 300 and leaves 700. Balance 200 charges 200 and leaves
                                ' 0, and an equal balance and installment also leave 0.
                                .Total = .Total + IIf(mCREDITO > 0, mSALDO.Descuento, mSALDO.Saldo)
                                mCONCEPTOS("51E").Saldo = IIf(mCREDITO > 0, mCREDITO, 0)
                            End With

                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    Function d_52_IMSS_(mTRABAJADOR As CLS_TRABAJADORc,
                        mPERIODO As CLS_PERIODO,
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '52         = CUOTA OBRERO IMSS BASE
        '----------------------------------------------------------------
        Dim mCOLLECT As CLS_COLLECTION_CONCEPTOS
        Dim mTO As Double = 0, mACTADENAC As Double
        Dim mACTADENAC_1 As Double = 0
        Dim mSALMIN As Double, mSALMINIMO As Double
        Dim mAUSENCIAS As Integer, mAUSENCIASSUB As Integer

        Dim mDIAINCAP As Integer, mDIAAGUIN As Integer
        Dim mPERIODO_ As CLS_PERIODO
        Dim mINCSINCAUSA As Double

        Dim mRISTRA As Double
        Dim mSDI As Double
        Dim mWP As Double
        Dim mSUBV As Double
        Dim mUT As Double
        Dim mCPT As Double
        Dim mPDT As Double
        Dim mIVT As Double

        Dim mCVST As Integer
        Dim mIVST As Integer

        Dim tCreditimss As DataRow()
        Dim tTablaCreditimss As DataRow

        Dim mANIOQUINQ As Double


        Try
            mCOLLECT = mCONCEPTOS
            mPERIODO_ = mPERIODO

            ' Both variables hold the daily UMA; it is the unit for the 3-times threshold and for
            ' the caps.
            mSALMIN = gPARAMS02.UMA_Diario
            mSALMINIMO = gPARAMS02.UMA_Diario

            With mTRABAJADOR
                ' Days to contribute on: if 50 is captured, worked days minus DIAS and DPXP;
                ' otherwise the DVIG total.
                If mCOLLECT("50").Capturado Then
                    mDIAAGUIN = .DiasTrabajados - (mCOLLECT("DIAS").Total + mCOLLECT("DPXP").Total)
                Else
                    mDIAAGUIN = mCOLLECT("DVIG").Total
                End If


                ' A captured 52 takes its first nonzero Cap1, Cap2 or Cap3. If all are zero, its
                ' total is left unchanged.
                If mCOLLECT("52").Capturado Then
                    If mCOLLECT("52").Cap1 <> 0 Then
                        mCOLLECT("52").Total = mCOLLECT("52").Cap1
                    ElseIf mCOLLECT("52").Cap2 <> 0 Then
                        mCOLLECT("52").Total = mCOLLECT("52").Cap2
                    ElseIf mCOLLECT("52").Cap3 <> 0 Then
                        mCOLLECT("52").Total = mCOLLECT("52").Cap3
                    End If

                ' A daily salary at or below the configured minimum wage produces no worker
                ' contribution.
                ElseIf .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCOLLECT("52").Total = 0
                Else

                    mACTADENAC = ((mCOLLECT("DIAS").Total * mCOLLECT("21").Total + mCOLLECT("30").Total) / 365)

                    mANIOQUINQ = (mCOLLECT("10").Total + mCOLLECT("19").Total + mCOLLECT("18").Total + mCOLLECT("17").Total + mCOLLECT("45").Total) / .DiasTrabajados
                    mSDI = .SueldoIntegrado

                    ' Rows are sorted by FECHA descending, so row 0 is the most recent rate set
                    ' dated up to now. With no row, every rate stays 0 and the computed total is
                    ' 0.
                    tCreditimss = dbPORCIMSS.Select("FECHA<='" & CStr(Now) & "'", "FECHA DESC")
                    If tCreditimss.Length > 0 Then
                        tTablaCreditimss = tCreditimss(0)

                        ' Null columns become 0. cvst and ivst are whole multiples of UMA used as
                        ' wage caps; the others are percentages.
                        mWP = IIf(Not IsDBNull(tTablaCreditimss.Item("cpt")), tTablaCreditimss.Item("cpt"), 0) 'Cuota Patronal fija
                        mPDT = IIf(Not IsDBNull(tTablaCreditimss.Item("pdt")), tTablaCreditimss.Item("pdt"), 0)
                        mSUBV = IIf(Not IsDBNull(tTablaCreditimss.Item("crpt")), tTablaCreditimss.Item("crpt"), 0)
                        mIVT = IIf(Not IsDBNull(tTablaCreditimss.Item("ivt")), tTablaCreditimss.Item("ivt"), 0)
                        mCPT = IIf(Not IsDBNull(tTablaCreditimss.Item("cvt")), tTablaCreditimss.Item("cvt"), 0)
                        mCVST = IIf(Not IsDBNull(tTablaCreditimss.Item("cvst")), tTablaCreditimss.Item("cvst"), 0)
                        mIVST = IIf(Not IsDBNull(tTablaCreditimss.Item("ivst")), tTablaCreditimss.Item("ivst"), 0)
                    End If

                    ' When 50 is captured, DIAS and DPXP cancel out, so the count becomes worked
                    ' days plus DPEND. Otherwise it is DVIG plus DPEND, DIAS and DPXP.
                    mAUSENCIAS = mDIAAGUIN + mCOLLECT("DPEND").Total + mCOLLECT("DIAS").Total + mCOLLECT("DPXP").Total
                    ' DAUS days are added to the day count for the first three parts only, not for
                    ' the two capped parts.
                    mDIAINCAP = mCOLLECT("DAUS").Total
                    mAUSENCIASSUB = mCOLLECT("DINCAP").Total


                    ' Only the part of the integrated salary above 3 UMA is charged. Example: SDI
                    ' 500 and UMA 100 leave 200; at 0.4% that is 0.8 per day, or 12 over 15 days.
                    ' A result below 3 UMA is clamped to 0.
                    mTO = (((mSDI - (mSALMIN * 3)) * (mWP / 100)) * (mAUSENCIAS + mDIAINCAP))
                    If mTO < 0 Then mTO = 0
                    ' These two parts charge a percentage of the full integrated salary per day.
                    mUT = mSDI * (mPDT / 100) * (mAUSENCIAS + mDIAINCAP)
                    mACTADENAC_1 = mSDI * (mSUBV / 100) * (mAUSENCIAS + mDIAINCAP)

                    'Cuota Invalidez y vida
                    If mTRABAJADOR.SueldoIntegrado >= (mIVST * mSALMIN) Then
                        ' The daily base is the lesser of the integrated salary and mIVST times
                        ' UMA. Example: SDI 3000, UMA 100 and a multiple of 25 use 2500.
                        mRISTRA = ((mSALMIN * mIVST) * (mIVT / 100) * mAUSENCIAS)
                    Else
                        mRISTRA = (mTRABAJADOR.SueldoIntegrado) * (mIVT / 100) * mAUSENCIAS
                    End If

                    'Cuota enfermedad y maternidad
                    If mTRABAJADOR.SueldoIntegrado >= (mCVST * mSALMIN) Then
                        ' Same cap rule as above, using the cvst multiple and the cvt percentage.
                        mINCSINCAUSA = ((mSALMIN * mCVST) * (mCPT / 100) * mAUSENCIAS)
                    Else
                        mINCSINCAUSA = (mTRABAJADOR.SueldoIntegrado * (mCPT / 100) * mAUSENCIAS)
                    End If

                    If mTO < 0 Then mTO = 0

                    ' 52 receives the sum of the five parts, and 52A is cleared.
                    mCOLLECT("52").Total = mTO + mUT + mACTADENAC_1 + mRISTRA + mINCSINCAUSA
                    mCOLLECT("52A").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc,
                              mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '53         = VALES DESPENSA
        '---------------------------------------------------------------------------
        Dim mCOLLECT As CLS_COLLECTION_CONCEPTOS

        Try
            mCOLLECT = mCONCEPTOS
            With mCOLLECT
                ' A captured 53 with nonzero Cap1 sets both 53 and 45 to that amount. A captured
                ' 53 with zero Cap1 leaves both unchanged. When not captured, 53 copies 45's
                ' already computed total.
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        '54         = AHORRO POR PRESTAMO
        '---------------------------------------------------------------------------
        Dim mCOLLECT As CLS_COLLECTION_CONCEPTOS


        Try
            mCOLLECT = mCONCEPTOS
            ' Same pattern as the vouchers: a captured nonzero Cap1 feeds both 54 and 54A;
            ' otherwise both copy concept 42, which must already be computed.
            If mCOLLECT("54").Capturado Then
                If mCOLLECT("54").Cap1 <> 0 Then
                    mCOLLECT("54").Total = mCOLLECT("54").Cap1
                    mCOLLECT("54A").Total = mCOLLECT("54").Cap1
                End If
            Else
                mCOLLECT("54").Total = mCOLLECT("42").Total
                mCOLLECT("54A").Total = mCOLLECT("42").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '55         = PENSION ALIMENTICIA
        '---------------------------------------------------------------------------
        Dim mCOLLECT As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc


        Try
            mTRABAJADOR_ = mTRABAJADOR
            mCOLLECT = mCONCEPTOS
            mPERIODO_ = mPERIODO
            ' A captured 55 takes Cap1 as is, even when it is zero.
            If mCOLLECT("55").Capturado Then
                mCOLLECT("55").Total = mCOLLECT("55").Cap1
            Else
                ' The worker's basic record is loaded before the calculation. Total perceptions,
                ' both tax concepts (51, 51A) and the IMSS contribution (52) are passed in, so
                ' those totals must already be final.
                mTRABAJADOR_.LoadKardexBasico()
                mCOLLECT("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR_.ClaveCompania,
                                                                              mTRABAJADOR_.Clave,
                                                                              mPERIODO_.TipoNomina,
                                                                              mPERIODO_.Clave,
                                                                              mCOLLECT("PERC").Total,
                                                                              mCOLLECT("51").Total,
                                                                              mCOLLECT("51A").Total,
                                                                              mCOLLECT("52").Total,
                                                                              0, 0, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    Function d_56_CREDITO_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '56         = CREDITO INFONAVIT
        '---------------------------------------------------------------------------
        Dim mCOLLECT As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mDIASBIMESTRE As Integer, mDIAGUINA As Double

        Dim mINFONAVCAP As Integer = 0
        Dim mINFONAVAGU As Integer = 0
        Dim mBJSALARIO As Boolean = False
        Dim mTABLA_1 As DataRow()
        Dim mVALUMA As Double

        Dim mFILTRO As String
        Dim mINC As DataRow()
        Dim mFAL As DataRow()

        Dim mDIASBIMESTRE_1 As Integer


        Try
            mTRABAJADOR_ = mTRABAJADOR
            mCOLLECT = mCONCEPTOS
            mPERIODO_ = mPERIODO
            mDIASBIMESTRE = mPERIODO_.Dias
            ' The period's day count is immediately replaced by 15. That value is used only by the
            ' fixed-amount credit type, making its normal charge half the monthly value.
            mDIASBIMESTRE = 15
            ' When all counts are added back below, this cancels DIAS and DPXP, so the charged
            ' days become worked days plus DPEND minus absences.
            mDIAGUINA = (mTRABAJADOR_.DiasTrabajados - (mCOLLECT("DIAS").Total + mCOLLECT("DPXP").Total))

            If mCOLLECT("56").Capturado Then
                If mCOLLECT("56").Cap1 <> 0 Then
                    mCOLLECT("56").Total = mCOLLECT("56").Cap1
                Else
                    mCOLLECT("56").Total = 0
                End If
            Else
                ' Absences of types F, S, P and X between the cut-off dates are counted. The dates
                ' are compared as dd/MM/yyyy text.
                mFILTRO = "(cve146='" & mTRABAJADOR_.Clave &
                "') and (fha194>='" & Format(mPERIODO_.FechaCorteInicial, "dd/MM/yyyy") &
                "' and fha194<='" & Format(mPERIODO_.FechaCorteFinal, "dd/MM/yyyy") &
                "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"

                mFAL = gdtFALTAS.Select(mFILTRO)
                mINFONAVAGU = mFAL.Length

                mFILTRO = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR_.Clave &
                "') and (fecha>='" & Format(mPERIODO_.FechaCorteInicial, "dd/MM/yyyy") &
                "' and fecha<='" & Format(mPERIODO_.FechaCorteFinal, "dd/MM/yyyy") & "')"

                ' Only the number of disability records in the cut-off range is used.
                mINC = gdtINCAPACIDADES.Select(mFILTRO)

                mINFONAVCAP = mINC.Length

                ' A hire or rehire ('A' or 'R') dated inside the period marks a partial period for
                ' the fixed-amount type.
                If (mTRABAJADOR_.UltimoMovimiento = "A" Or mTRABAJADOR_.UltimoMovimiento = "R") And (mTRABAJADOR_.FechaUltimoMov >= mPERIODO_.FechaInicial And mTRABAJADOR_.FechaUltimoMov <= mPERIODO_.FechaFinal) Then
                    mBJSALARIO = True

                End If

                If mTRABAJADOR_.TipoCredito = 1 Or mTRABAJADOR_.TipoCredito = 4 Then
                    ' Percentage credits granted on or before 30/1/1998 look up the percentage by
                    ' integrated salary in multiples of the minimum wage. The table row is the one
                    ' whose lower bound is below that ratio and whose upper bound is at or above
                    ' it.
                    If mTRABAJADOR_.FechaOtorgamiento <= CDate("30/1/1998") Then
                        Dim tSALARIOMINIMO As Double = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                        Dim tSDI_SM As Double = mTRABAJADOR_.SueldoIntegrado / tSALARIOMINIMO
                        Dim tPORCENTAJEINFONAVIT As Double = 0

                        mTABLA_1 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & tSDI_SM & " AND Rango_superior >= " & tSDI_SM)
                        If mTABLA_1.Length > 0 Then
                            ' Credit values of 20, 25 or 30 select the matching table column; any
                            ' other value is used directly as the percentage. If no row matches,
                            ' the percentage stays 0 and so does the charge.
                            If mTRABAJADOR_.ValorCredito = 20 Then
                                tPORCENTAJEINFONAVIT = mTABLA_1(0).Item("20%")
                            ElseIf mTRABAJADOR_.ValorCredito = 25 Then
                                tPORCENTAJEINFONAVIT = mTABLA_1(0).Item("25%")
                            ElseIf mTRABAJADOR_.ValorCredito = 30 Then
                                tPORCENTAJEINFONAVIT = mTABLA_1(0).Item("30%")
                            Else
                                tPORCENTAJEINFONAVIT = mTRABAJADOR_.ValorCredito
                            End If
                        End If

                        ' Percentage of integrated salary times charged days. Example: a table
                        ' value of 10, SDI 400 and 14 days give 560.
                        mCOLLECT("56").Total = tPORCENTAJEINFONAVIT * (mTRABAJADOR_.SueldoIntegrado * (mDIAGUINA + mCOLLECT("DPEND").Total + mCOLLECT("DIAS").Total + mCOLLECT("DPXP").Total - mINFONAVAGU)) / 100

                    Else
                        ' Newer credits use ValorCredito itself as the percentage: 5% of 400 over
                        ' 14 days gives 280.
                        mCOLLECT("56").Total = mTRABAJADOR_.ValorCredito * (mTRABAJADOR_.SueldoIntegrado * (mDIAGUINA + mCOLLECT("DPEND").Total + mCOLLECT("DIAS").Total + mCOLLECT("DPXP").Total - mINFONAVAGU)) / 100
                    End If

                ElseIf mTRABAJADOR_.TipoCredito = 2 Then
                    ' With no absences, no disabilities and no hire in the period, the charge is
                    ' the monthly value divided by 30/15: 3000 gives 1500. Otherwise it is the
                    ' daily rate times charged days: 100 × 14 = 1400.
                    If mINFONAVAGU = 0 And mINFONAVCAP = 0 And Not mBJSALARIO Then
                        mCOLLECT("56").Total = (mTRABAJADOR_.ValorCredito / (30 / mDIASBIMESTRE))
                    Else
                        mCOLLECT("56").Total = (mTRABAJADOR_.ValorCredito / 30) * (mDIAGUINA + mCOLLECT("DPEND").Total + mCOLLECT("DIAS").Total + mCOLLECT("DPXP").Total - mINFONAVAGU)
                    End If
                ElseIf mTRABAJADOR_.TipoCredito = 3 Then
                    ' The UMA or the minimum wage is chosen by the worker's Aplica_Uma flag.
                    mVALUMA = IIf(mTRABAJADOR_.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mDIASBIMESTRE_1 = DiasBimestre_(mPERIODO_.FechaInicial)
                    ' Value times credit times 2, divided by the days in the bimester, per charged
                    ' day. Example: 100 × 30 × 2 / 61 ≈ 98.36 per day, or 1475.41 over 15 days.
                    ' Credit types other than 1 to 4 leave 56's total unchanged.
                    mCOLLECT("56").Total = ((mVALUMA) * mTRABAJADOR_.ValorCredito * 2 / (mDIASBIMESTRE_1)) * (mDIAGUINA + mCOLLECT("DPEND").Total + mCOLLECT("DIAS").Total + mCOLLECT("DPXP").Total - mINFONAVAGU)

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-----------------------------------------------------------
        '56A        = AJUSTE DE INFONAVIT
        '-----------------------------------------------------------
        Dim mCOLLECT As CLS_COLLECTION_CONCEPTOS

        Try
            mCOLLECT = mCONCEPTOS
            ' Takes the first nonzero of Cap1, Cap2, Cap3; if all are zero, 56A's total is kept.
            If mCOLLECT("56A").Cap1 <> 0 Then
                mCOLLECT("56A").Total = mCOLLECT("56A").Cap1
            ElseIf mCOLLECT("56A").Cap2 <> 0 Then
                mCOLLECT("56A").Total = mCOLLECT("56A").Cap2
            ElseIf mCOLLECT("56A").Cap3 <> 0 Then
                mCOLLECT("56A").Total = mCOLLECT("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    Function d_56B_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS)
        '56B        = SEGURO DE VIVIENDA
        '---------------------------------------------------------------------------
        Dim mCOLLECT As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCOLLECT = mCONCEPTOS
            mANUALES_ = mANUALES
            ' Insurance applies only when an INFONAVIT charge (56) exists, so 56 must be computed
            ' first. Otherwise 56B is 0.
            If (mCOLLECT("56").Total <> 0) Then
                If mCOLLECT("56B").Capturado = True Then
                    If mCOLLECT("56B").Cap1 <> 0 Then
                        mCOLLECT("56B").Total = mCOLLECT("56B").Cap1
                    ElseIf mCOLLECT("56B").Cap2 <> 0 Then
                        mCOLLECT("56B").Total = mCOLLECT("56B").Cap2
                    ElseIf mCOLLECT("56B").Cap3 <> 0 Then
                        mCOLLECT("56B").Total = mCOLLECT("56B").Cap3
                    Else
                        ' Reached only when all three captures are zero, so the total becomes 0.
                        mCOLLECT("56B").Total = mCOLLECT("56B").Cap1
                    End If
                Else
                    ' Without a capture, the configured policy amount is charged only in a period
                    ' that starts a bimester.
                    If mPERIODO_.IsBimestreInicio = True And mCOLLECT("56").Total <> 0 Then
                        mCOLLECT("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                    Else
                        mCOLLECT("56B").Total = 0
                    End If
                End If
            Else
                mCOLLECT("56B").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Function d_57_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc,
                        mPERIODO As CLS_PERIODO,
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '57        = FONACOT INFONAC
        '---------------------------------------------------------------------------
        Dim mCOLLECT As CLS_COLLECTION_CONCEPTOS

        Try
            mCOLLECT = mCONCEPTOS
            ' Cap1 wins whenever it is nonzero or 57 is captured, so a captured 57 with zero Cap1
            ' yields 0 even if Cap2 is set. If nothing applies, the existing total is kept.
            If (mCOLLECT("57").Cap1 <> 0) Or mCOLLECT("57").Capturado Then
                mCOLLECT("57").Total = mCOLLECT("57").Cap1
            ElseIf mCOLLECT("57").Cap2 <> 0 Then
                mCOLLECT("57").Total = mCOLLECT("57").Cap2
            ElseIf mCOLLECT("57").Cap3 <> 0 Then
                mCOLLECT("57").Total = mCOLLECT("57").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '58        = CUOTA_SINDICAL
        '---------------------------------------------------------------------------
        Dim mCOLLECT As CLS_COLLECTION_CONCEPTOS

        Try
            mCOLLECT = mCONCEPTOS
            If mCOLLECT("58").Capturado Then
                If mCOLLECT("58").Cap1 <> 0 Then
                    mCOLLECT("58").Total = mCOLLECT("58").Cap1
                Else
                    mCOLLECT("58").Total = 0
                End If
            Else
                ' Without a capture, only worker types SA and SB get the configured union fee. For
                ' other types, 58's total is left unchanged.
                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    mCOLLECT("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
