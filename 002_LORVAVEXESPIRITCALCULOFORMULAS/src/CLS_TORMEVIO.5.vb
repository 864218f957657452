' Computes a group of payroll perception concepts for one worker and period by reading and writing
' items of a shared concept collection, keyed by codes such as "25", "30" or "40". Each method
' sets an item's Total in one of two ways: from the captured values Cap1 to Cap3, or from a
' formula over day-count items (DVIG, DAUS, DNOM, DPEND and others), worker data and the global
' parameters in gPARAMS02. It then splits that Total into Exento and Gravado. Several methods add
' into the running totals PGR1 or PGR2 with +=, so each should run once per calculation, and the
' day-count items must already hold their values. Any exception is shown in a message box and
' swallowed, leaving the items as far as they got.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Fully taxed incentive whose amount is entered by hand and added in full to PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The first non-zero of Cap1, Cap2 and Cap3 wins. If all three are zero, Total is
                ' not reset and keeps whatever it held before this call, which then still feeds
                ' PGR1.
                If .Item("25").Cap1 <> 0 Then : .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then : .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then : .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With

        Catch Ex As Exception
            ' The function returns no value, so callers only see the effect on the collection;
            ' after this message the run continues with the item as it was when the error
            ' occurred.
            System.Windows.Forms.MessageBox.Show("p_25_INCENTIVO_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prorates a captured monthly rent allowance by the days that count in the period and adds the
    ''' result to PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mPERIODO01 As CLS_PERIODO = mPERIODO
                Dim mTRABAJADOR01 As CLS_TRABAJADORc = mTRABAJADOR
                Dim DiasIncAyudaRenta As Double
                ' Mes is the number of days in the month of the period's start date, for example
                ' 28 for a non-leap February, and is only the divisor of the last branch below.
                Dim Mes As Integer = DateTime.DaysInMonth(Year(mPERIODO01.FechaInicial), Month(mPERIODO01.FechaInicial))

                ' Counted days are DVIG + DVAC + SEPD + DPEND minus DIASF, DIASP and DIASS. For
                ' example, 15 + 0 + 0 + 0 - (1 + 0 + 0) gives 14.
                DiasIncAyudaRenta = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasIncAyudaRenta = DiasIncAyudaRenta - (.Item("DIASF").Total + .Item("DIASP").Total + +.Item("DIASS").Total)

                ' Without a capture, Total is not recalculated and keeps its previous value.
                If .Item("27").Capturado Then
                    ' The divisor is chosen in order: 30 for company "008", 15 for factor category
                    ' "C", otherwise the days in the month. Cap1 = 3000 with 14 days gives 1400,
                    ' 2800 and, in February, 1500 respectively.
                    If mTRABAJADOR01.ClaveCompania.Trim() = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30) * DiasIncAyudaRenta
                    Else
                        If mTRABAJADOR01.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = (.Item("27").Cap1 / 15) * DiasIncAyudaRenta
                        Else
                            .Item("27").Total = (.Item("27").Cap1 / Mes) * DiasIncAyudaRenta
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27_AYUDA_RENTA_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fuel allowance: the captured Cap1 becomes the Total and is fully taxed and added to PGR1;
    ''' with no capture the previous Total is kept.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Transport allowance paid per missing absence day out of a fixed 13, unless an amount is
    ''' captured.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mPERIODO01 As CLS_PERIODO = mPERIODO
                ' Absence days from DAUS are capped at 13, so DiasFaltan can never go below zero.
                Dim DiasIncAyudaTrans As Double = IIf(.Item("DAUS").Total > 13, 13, .Item("DAUS").Total)
                ' Storing into an Integer rounds a fractional day count to the nearest whole
                ' number, with halves going to even.
                Dim DiasFaltan As Integer = 13 - DiasIncAyudaTrans

                ' The reset makes the non-captured "CEN" case end at 0 instead of a stale amount.
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim <> "CEN" Then
                        ' Each missing day pays 18. With DAUS = 4, DiasFaltan = 9 and the Total is
                        ' 162; with DAUS = 13 or more it is 0.
                        .Item("27D").Total = 18 * DiasFaltan
                    End If
                End If

                ' The whole Total is taxed; this method does not add it to PGR1.
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & Ex.Message)
        End Try
    End Function
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mPERIODO01 As CLS_PERIODO = mPERIODO

                ' Resetting first means that with no capture the Total is 0 and PGR1 receives
                ' nothing from this item.
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If

                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Funeral aid follows the same pattern: the captured Cap1, or 0, is fully taxed and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mPERIODO01 As CLS_PERIODO = mPERIODO

                .Item("28").Total = 0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If

                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Bonus from the captured Cap1, reset to 0 when not captured, fully taxed and accumulated in
    ''' PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mPERIODO01 As CLS_PERIODO = mPERIODO
                .Item("29").Total = 0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29_BONO_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Productivity bonus with the same capture, reset and PGR1 rule as item "29".
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mPERIODO01 As CLS_PERIODO = mPERIODO
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If

                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works on the same item "29" as p_29_BONO_, but takes the first non-zero of Cap1 to Cap3 and
    ''' does not reset Total when all are zero.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then : .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then : .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Year-end bonus whose exemption is limited to 30 daily base units for the whole year, using
    ''' the annual collection to subtract what was already exempted.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    ' When captured, Cap1 is read as a number of days paid at SueldoDiario and
                    ' Cap2 as a direct amount. When not captured, Cap1 is still used as days.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
            End With
            With mCONCEPTOS
                ' The yearly exemption cap is 30 times the daily UMA when the item is flagged
                ' Exento_UMA, otherwise 30 times the minimum wage.
                Dim mExento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' Comparing the string forms makes a cap that is already used up give exactly 0.
                ' Plain subtraction of nearly equal doubles could leave a tiny residue.
                If CStr(mExento) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                    mExento = 0
                Else
                    mExento -= mANUALES("EX30").AcumuladoAnual
                End If
                ' If more than the cap was already exempted earlier in the year, nothing more is
                ' exempt.
                mExento = IIf(mExento <= 0, 0, mExento)

                ' Example with a cap of 3000 and 1200 already accumulated, leaving 1800: a Total
                ' of 2500 gives EX30 = 1800 and Gravado = 700, and PGR2 grows by 700. A Total of
                ' 1000 is fully exempt and adds 0 to PGR2.
                If .Item("30").Total > mExento Then
                    mCONCEPTOS("EX30").Total() = mExento
                    mCONCEPTOS("PGR2").Total += .Item("30").Total - mCONCEPTOS("EX30").Total
                    mCONCEPTOS("30").Exento = mExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    mCONCEPTOS("EX30").Total() = mCONCEPTOS("30").Total
                    mCONCEPTOS("PGR2").Total += .Item("30").Total - mCONCEPTOS("EX30").Total
                    mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                End If
            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_30_AGUINALDO_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Variant of the year-end bonus computed inside the regular payroll: the days come from a
    ''' seniority table, and the exemption cap is 30 daily base units without looking at annual
    ''' accumulation.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO01 As CLS_PERIODO = mPERIODO
                Dim drFacts() As DataRow
                Dim mAntiguedad As Integer
                Dim mDiasFactor As Integer
                Dim mFactor As Double

                Dim mExentoAguinaldo As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mLimiteExentoAguinaldo = mExentoAguinaldo * 30
                ' mMES only decides whether an extra day is paid in a 31-day month.
                Dim mMES As Integer = DateTime.DaysInMonth(Year(mPERIODO01.FechaInicial), Month(mPERIODO01.FechaInicial))

                ' A captured Cap1 is the bonus amount itself, unlike p_30_AGUINALDO_ where it is a
                ' number of days.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    ' The cap applies to each call on its own. A Total of 2500 against a cap of
                    ' 3000 is fully exempt; 3500 gives Exento 3000 and Gravado 500.
                    If (mLimiteExentoAguinaldo > .Item("30").Total) Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0.0
                    Else
                        .Item("30").Exento = mLimiteExentoAguinaldo
                        .Item("30").Gravado = .Item("30").Total - mLimiteExentoAguinaldo
                    End If
                    ' EX30 mirrors the exempt part so that other calculations reading EX30 see
                    ' this value.
                    .Item("EX30").Total = .Item("30").Exento

                Else
                    Dim MasDia As Integer = 0
                    ' One more day is paid only when all five hold: the month has 31 days, the
                    ' period category starts with "Q", it is the month-closing period, the worker
                    ' type starts with "C", and PagoConfianza is on. VB And evaluates every
                    ' operand, so TipoTrabajador is trimmed even when an earlier test already
                    ' failed.
                    If (mMES = 31 And Mid(mPERIODO01.Categoria, 1, 1) = "Q" And mPERIODO01.IsMesFin And Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then MasDia = 1

                    ' Seniority counts completed years at the period end plus one. Someone hired
                    ' in December with the period ending the next January has 0 completed years,
                    ' so mAntiguedad is 1.
                    mAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' The lookup matches the worker type and the seniority year in the in-memory
                    ' table. Single quotes in the type are doubled so the Select filter expression
                    ' stays valid.
                    drFacts = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
                    ' Only the first matching row is used. With no match, mFactor stays 0 and the
                    ' bonus comes out as 0.
                    If drFacts.Length > 0 Then
                        mDiasFactor = drFacts(0)!dias_aguinaldo
                        mFactor = mDiasFactor / 365
                    End If


                    ' The computed factor overwrites Cap1, so the item shows the daily proportion
                    ' that was used.
                    .Item("30").Cap1 = mFactor
                    ' With 15 bonus days the factor is 15/365. DNOM 15, DPEND 0 and MasDia 1 give
                    ' 16 days, and at SueldoDiario 365 the Total is 15 × 16 = 240.
                    .Item("30").Total = mFactor * (.Item("DNOM").Total + .Item("DPEND").Total + MasDia) * mTRA.SueldoDiario

                    If (mLimiteExentoAguinaldo > .Item("30").Total) Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0.0
                    Else
                        .Item("30").Exento = mLimiteExentoAguinaldo
                        .Item("30").Gravado = .Item("30").Total - mLimiteExentoAguinaldo

                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If

            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_30_AGUINALDONOM_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Profit-sharing payment: the amount comes from the captures, and only the part above 15 daily
    ''' base units is taxed and added to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRABAJADOR02 As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODO02 As CLS_PERIODO = mPERIODO
        Dim mCONCEPTOS02 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim ExentoPtu As Double
        Dim mExentoPtu2, mExentoPtu3 As Double

        Try
            With mCONCEPTOS02
                ' The first non-zero of Cap1 to Cap3 is used, or 0 if all are zero. Without a
                ' capture, the previous Total is kept.
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ExentoPtu = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' With a daily base of 100 the cap is 1500. A Total of 2000 gives EX31 = 1500 and
                ' Gravado = 500, and PGR2 grows by 500; a Total of 1200 is fully exempt.
                If .Item("31").Total > ExentoPtu Then
                    .Item("EX31").Total = ExentoPtu
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = ExentoPtu
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31_PTU_PAGO_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Special bonus: the captured Cap1 is fully taxed and added to PGR1; with no capture the
    ''' previous Total is kept and still accumulated.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retirement bonus taken from Cap1 or Cap2; it is fully taxed and goes into PGR2 rather than
    ''' PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If
                End If

                ' The whole Total is added to PGR2, because Exento is fixed at 0 for this item.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Punctuality premium for the listed worker types, either as a rate over the daily base and
    ''' days worked or as a fixed amount. It is capped at the daily base times the payroll days.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mTRABAJADOR01 As CLS_TRABAJADORc = mTRABAJADOR
            ' The daily base is the UMA when the item's AplicaUma is "SI", otherwise the minimum
            ' wage.
            Dim mLimitePP As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mLimitePP02 As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDNOM As Double = mCONCEPTOS("DNOM").Total
            ' Despite its name, mExento is only an upper limit on the computed Total; the item's
            ' Exento is set to 0 below.
            Dim mExento As Double = mLimitePP * mDNOM

            With mCONCEPTOS.Item("40")

                ' Captured amounts skip the formula and are not limited by mExento.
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
                    ' InStr tests whether the trimmed worker type occurs within the list text, and
                    ' any position greater than zero counts as true.
                    If InStr("CER,CJL,CAQ", mTRABAJADOR01.TipoTrabajador.Trim) Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Example: base 100, PremioPuntualidadCp 0.1, DVIG 15 and DAUS 1 give
                            ' 100 × 0.1 × 14 = 140. If neither parameter is positive, or the type
                            ' is not listed, Total keeps its previous value.
                            .Total = mLimitePP * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    End If

                    ' With DNOM 15 and base 100 the limit is 1500, so a formula result of 1600 is
                    ' cut to 1500.
                    If (.Total >= mExento) Then
                        .Total = mExento
                    End If
                End If
                ' The premium is fully taxed, and this method does not add it to PGR1.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_40_PremioPuntualidad : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Second punctuality premium, paid only to workers whose TipoFactor is "SAO", as a share of
    ''' their own daily salary.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim mTRABAJADOR01 As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    If mTRABAJADOR01.TipoFactor.Trim = "SAO" Then
                        ' Example: SueldoDiario 200, PremioPuntualidadSp 0.1, DVIG 15, DPEND 0 and
                        ' DAUS 2 give 200 × 0.1 × 13 = 260. There is no upper limit, and other
                        ' factor types keep the previous Total.
                        .Item("40B").Total = mTRABAJADOR01.SueldoDiario * gPARAMS02.PremioPuntualidadSp * (.Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total)
                    End If
                End If
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance premium that follows the same captures, worker-type test and limit as
    ''' p_40_PremioPuntualidad, using the attendance parameters instead.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mPaso As Double
        Try
            Dim mTRABAJADOR01 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mLimitePA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mLimitePA02 As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDNOM As Double = mCONCEPTOS("DNOM").Total
            ' The limit is the daily base times DNOM, for example 100 × 15 = 1500, and it only
            ' bounds the non-captured Total.
            Dim mExento As Double = mLimitePA * mDNOM

            With mCONCEPTOS.Item("41")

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
                    If InStr("CER,CJL,CAQ", mTRABAJADOR01.TipoTrabajador.Trim) Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            ' Example: base 100, PremioAsistenciaCp 0.1, DVIG 15 and DAUS 3 give
                            ' 120; otherwise the fixed PremioAsistenciaCc is used when it is
                            ' positive.
                            .Total = mLimitePA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    End If

                    ' A result at or above the limit is set to exactly the limit.
                    If (.Total >= mExento) Then
                        .Total = mExento
                    End If
                End If
                ' The attendance premium is fully taxed and not accumulated into PGR1 here.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch Ex As Exception
            System.Windows.Forms.MessageBox.Show("p_41_PremioAsistencia : " & Ex.Message)
        End Try
    End Function

End Class
