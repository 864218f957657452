' Computes one worker's pay concepts for a period by writing into a shared concept collection
' keyed by code, where each formula sets a concept's Total and splits it into Exento and Gravado.
' Amounts come from captured inputs Cap1 to Cap3, the worker's SueldoDiario, the minimum wage from
' GetSalarioMinimo_ and global parameters in gPARAMS02. Most formulas also add into running
' accumulators such as PGR1, EXEN, EX10 and EX19. Some formulas read values that others wrote,
' such as DVAC, DVIG, DAUS or the Exento of 10, 17 and 18, so results depend on the order in which
' the caller runs them. The functions return nothing; each catches its own exception, shows it in
' a message box and leaves in place any values already written.
#Region "Importaciones"
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
#End Region

Partial Public Class CLS_LORROREN : Implements I_FORMULARIO

#Region "Conceptos Tipicos"

    ''' <summary>
    ''' Runs only when 10C is captured. Total is Cap1 times two sevenths of SueldoDiario, so Cap1 3
    ''' with SueldoDiario 700 gives 3 × 100 × 2 = 600. When 10C is not captured nothing is written,
    ''' not even to EX10 or EXEN. Because the function is Overridable, a derived class can replace
    ''' this rule.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPER As CLS_PERIODO
            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS
            Dim mSeptimo As Double
            Dim mSumaEx10 As Double
            Dim mSueldoMinimo As Double
            Dim mSueldoMinimo5 As Double

            Dim Cls01 As CLS_TRABAJADORc

            mPER = mPERIODO
            mCONCEPTOS01 = mCONCEPTOS
            Cls01 = mTRABAJADOR

            With mCONCEPTOS01
                If .Item("10C").Capturado = True Then
                    .Item("10C").Total = .Item("10C").Cap1 * (Cls01.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' Minimum wage for the worker and period; five times it is the exemption
                    ' ceiling used below, so 200 gives 1000.
                    mSueldoMinimo = CDbl(GetSalarioMinimo_(Cls01, mPER))
                    mSueldoMinimo5 = mSueldoMinimo * 5
                    If .Item("10C").Total <> 0 Then
                        ' A worker earning no more than the minimum gets the whole amount exempt,
                        ' and the later check against 10, 17 and 18 is skipped for them.
                        If Cls01.SueldoDiario <= mSueldoMinimo Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Otherwise half is exempt up to the ceiling. With a ceiling of 1000,
                            ' a Total of 600 splits 300 exempt and 300 taxable, while 3000 gives
                            ' 1000 exempt and 2000 taxable.
                            If .Item("10C").Total / 2 <= mSueldoMinimo5 Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = mSueldoMinimo5
                                .Item("10C").Gravado = .Item("10C").Total - mSueldoMinimo5
                            End If
                            ' Reads the Exento already stored on 10, 17 and 18, so it reflects
                            ' those concepts only if their formulas ran before this one. When
                            ' their sum passes the ceiling, all of 10C becomes taxable.
                            mSumaEx10 = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If mSumaEx10 > mSueldoMinimo5 Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If
                        ' Both accumulators grow on each call, so running this formula twice for
                        ' the same worker adds the exemption twice.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes Cap1 as the amount when captured, otherwise keeps whatever Total 12 already holds;
    ''' either way the amount is added to PGR1 and all of it is taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cls01 As CLS_TRABAJADORc
            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            Cls01 = mTRABAJADOR
            mCONCEPTOS01 = mCONCEPTOS

            With mCONCEPTOS01
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Decides the amount of 13. A nonzero captured Cap1 is used as is. A capture with Cap1 0 and
    ''' Cap3 1, or no capture at all, sets mCNF0 and computes the amount from the extra worker data.
    ''' A capture with Cap1 0 and any other Cap3 gives 0. Whatever amount results ends in Gravado,
    ''' with Exento 0.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDVAC As Double = 0
            Dim mDAUS As Double = 0
            Dim mCNF0 As Boolean = False
            Dim mDVIG As Double

            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            'Valores Por Parametros
            Dim mExento As Double
            Dim mDiasMes As Integer
            Dim mAguinaldo As Double
            Dim mFondo As Boolean
            Dim mSumaAguinaldo As Double
            Dim mDiasAgui As Double

            Dim mP08 As Double
            Dim mExentoAnualSM As Double
            Const mFactor As Double = 0.13
            Dim mPor As Double


            Dim Cls01 As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO

            mPER = mPERIODO
            Cls01 = mTRABAJADOR
            mCONCEPTOS01 = mCONCEPTOS
            mSumaAguinaldo = gPARAMS02.SalarioMinimoDf
            mDiasMes = mPER.Dias

            With mCONCEPTOS01
                mExento = 0
                ' Clears Total first, so a path that computes nothing leaves 13 at zero rather
                ' than at a previous value.
                .Item("13").Total = mExento

                If mCONCEPTOS("13").Capturado = True Then
                    If mCONCEPTOS("13").Cap1 <> 0 Then
                        mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                        mExento = mCONCEPTOS("13").Total
                    Else
                        If mCONCEPTOS("13").Cap3 = 1 Then
                            mCNF0 = True
                        Else
                            mExento = 0
                            mCONCEPTOS("13").Total = mExento
                        End If
                    End If
                Else
                    mCNF0 = True
                End If


                'Modificación Realizada el 09/Mayo/2014
                If mCNF0 Then


                    Dim CONSULTA_CNF As String
                    Dim mEjecutiva As Boolean

                    Dim mSalMin As Double
                    Dim mFactorP As Double

                    Dim VALOR_CNF As DataRow()

                    '------------------------------------------------------------------
                    CONSULTA_CNF = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'"

                    ' Looks the worker up by trimmed key in gdtDATOsEXTRAS. Only the first
                    ' matching row is used, and a DBNull COMP_EJECUTIVA counts as False.
                    VALOR_CNF = gdtDATOsEXTRAS.Select(CONSULTA_CNF)

                    mEjecutiva = False
                    '------------------------------------------------------------------

                    If VALOR_CNF.Length > 0 Then
                        mEjecutiva = IIf(IsDBNull(VALOR_CNF(0)("COMP_EJECUTIVA")) = False, VALOR_CNF(0)("COMP_EJECUTIVA"), False)
                    End If

                    ' Without the COMP_EJECUTIVA flag nothing is computed, so mExento stays 0 and
                    ' 13 ends at 0.
                    If mEjecutiva Then
                        ' The list and the key are wrapped in commas, so only a whole listed key
                        ' matches; an empty key never matches.
                        If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            ' Leaving here returns before the final Exento and Gravado writes, so
                            ' on this path those two fields of 13 are not updated while Total
                            ' stays at the 0 set above.
                            Exit Function
                        End If
                        ' Same whole-key match as the department check, this time against the
                        ' position list.
                        If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            Exit Function
                        End If

                        ' The first character of the trimmed worker type chooses the rate: "S"
                        ' uses FondoAhorroSp, and anything else, including an empty type, uses
                        ' FondoAhorroCp.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            mSalMin = gPARAMS02.FondoAhorroSp
                        Else
                            mSalMin = gPARAMS02.FondoAhorroCp
                        End If

                        mDVIG = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total

                        ' Counted days are DVIG plus DVAC, DIASC and DPEND, minus DAUS, plus
                        ' DIASO, never below 0. DVIG 15, DPEND 1, DAUS 2 and the rest 0 give 14.
                        mDVAC = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total
                        mDAUS = mCONCEPTOS("DAUS").Total
                        mDVIG = mCONCEPTOS("DVIG").Total + mDVAC - mDAUS

                        mDVIG += mCONCEPTOS("DIASO").Total
                        If mDVIG <= 0 Then mDVIG = 0

                        ' The ceiling reduces to mSumaAguinaldo × 1.3 per day: 100 with 15 days
                        ' gives 100 × 10 × 30 × 0.13 / 30 × 15 = 1950.
                        mFactorP = mSumaAguinaldo * 10 * 30 * mFactor / 30 * mDVIG
                        ' The computed amount is SueldoDiario times the chosen rate per day, cut
                        ' down to the ceiling. At a rate of 0.1 and 15 days, 500 gives 750, which
                        ' stays, while 1500 gives 2250, which is cut to 1950.
                        mExento = mTRABAJADOR.SueldoDiario * mSalMin * mDVIG

                        If mExento > mFactorP Then mExento = mFactorP

                        ' Stores the result in Cap2 as well as in Total.
                        mCONCEPTOS("13").Cap2 = mExento
                        mCONCEPTOS("13").Total = mExento
                    End If
                End If

                ' Gravado takes mExento, which is the captured Cap1, the computed amount or 0.
                .Item("13").Exento = 0
                .Item("13").Gravado = mExento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 12, for concept 13A: Cap1 when captured, otherwise the existing Total; all
    ''' of it is added to PGR1 and is taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cls01 As CLS_TRABAJADORc
            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            Cls01 = mTRABAJADOR
            mCONCEPTOS01 = mCONCEPTOS

            With mCONCEPTOS01
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0

                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike 12, this keys on a nonzero Cap1 rather than on the Capturado flag, so a captured 0
    ''' keeps the existing Total.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cls01 As CLS_TRABAJADORc
            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            Cls01 = mTRABAJADOR
            mCONCEPTOS01 = mCONCEPTOS

            With mCONCEPTOS01
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If

                .Item("PGR1").Total += .Item("14").Total

                .Item("14").Exento = 0

                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at double SueldoDiario, then adds Cap2 as a flat amount. Cap1 2, SueldoDiario
    ''' 300 and Cap2 50 give 1200 + 50 = 1250, all added to PGR1 and taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS01 = mCONCEPTOS

            With mCONCEPTOS01
                ' Every branch yields Cap1 × SueldoDiario × 2, which is 0 when Cap1 is 0, whether
                ' or not 15 is captured.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is a day count priced at SueldoDiario, and when Cap1 is 0, Cap2 is taken
    ''' as the amount. When not captured, the existing Total stays. The whole amount is exempt and,
    ''' unlike most concepts here, it is not added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cls01 As CLS_TRABAJADORc
            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS
            Cls01 = mTRABAJADOR
            mCONCEPTOS01 = mCONCEPTOS

            With mCONCEPTOS01
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * Cls01.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Total starts from Cap1. Cap2 is then added regardless, so when not captured,
    ''' Cap2 is added onto whatever Total already held. The sum goes to PGR1 and is all taxable.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cls01 As CLS_TRABAJADORc
            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            Cls01 = mTRABAJADOR
            mCONCEPTOS01 = mCONCEPTOS

            With mCONCEPTOS01
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 16A, applied to concept 16B.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cls01 As CLS_TRABAJADORc
            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            Cls01 = mTRABAJADOR
            mCONCEPTOS01 = mCONCEPTOS

            With mCONCEPTOS01
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 16A, applied to 17B, except that nothing is added to PGR1.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cls01 As CLS_TRABAJADORc
            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS

            Cls01 = mTRABAJADOR
            mCONCEPTOS01 = mCONCEPTOS

            With mCONCEPTOS01
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2

                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 days at double SueldoDiario plus Cap2, recomputed on each call whether
    ''' captured or not, and all of it goes to PGR1. Half is exempt, capped at five minimum wages
    ''' when Cap1 is under 2 and at ten otherwise. With a minimum of 100, Cap1 1 and SueldoDiario
    ''' 400 give 800 with 400 exempt; Cap1 3 gives 2400, whose half of 1200 is capped at 1000,
    ''' leaving 1400 taxable.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mSalMin As Double
            Dim mConceptos01 As CLS_COLLECTION_CONCEPTOS
            Dim mExtra As Double
            Dim mExen As Double
            Dim Cls01 As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO

            Cls01 = mTRABAJADOR
            mConceptos01 = mCONCEPTOS
            mPER = mPERIODO

            mSalMin = GetSalarioMinimo_(Cls01, mPER)

            With mConceptos01
                .Item("17").Total = (.Item("17").Cap1 * (Cls01.SueldoDiario) * 2) + .Item("17").Cap2

                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0

                If .Item("17").Cap1 < 2 Then
                    If (.Item("17").Total) / 2 > (mSalMin * 5) Then
                        .Item("17").Exento = mSalMin * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If (.Item("17").Total) / 2 > (mSalMin * 10) Then
                        .Item("17").Exento = mSalMin * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If
                ' EX17 is overwritten, not accumulated, and EXEN is not touched here;
                ' p_10C_HORAS_EXTRAS_FIJAS_ reads this Exento.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same double pay and the same five-or-ten minimum wage cap as
    ''' p_17_FESTIVOTRABAJADO_ to concept 18, writing its exemption to EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mSalMin As Double
            Dim mConceptos01 As CLS_COLLECTION_CONCEPTOS
            Dim mExtra As Double
            Dim mExen As Double
            Dim Cls01 As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO

            Cls01 = mTRABAJADOR
            mConceptos01 = mCONCEPTOS
            mPER = mPERIODO


            mSalMin = GetSalarioMinimo_(Cls01, mPER)

            With mConceptos01
                .Item("18").Total = (.Item("18").Cap1 * Cls01.SueldoDiario * 2) + .Item("18").Cap2

                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0

                If .Item("18").Cap1 < 2 Then
                    If (.Item("18").Total) / 2 > (mSalMin * 5) Then
                        .Item("18").Exento = mSalMin * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If (.Item("18").Total) / 2 > (mSalMin * 10) Then
                        .Item("18").Exento = mSalMin * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works only when DVIG minus DAUS is nonzero and 19 has some nonzero Cap value or is captured.
    ''' The rate comes from Cap3 if it is nonzero, otherwise from PrimaDominical with Cap2 as the
    ''' day count, otherwise from PrimaDominical with Cap1 after the exclusion checks. The exemption
    ''' is one minimum wage per day, and only the excess over it goes to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mAguinaldo As Double
            Dim mPrimaDominical As Double
            Dim mConceptos01 As CLS_COLLECTION_CONCEPTOS
            Dim mExtra As Double
            Dim mExen As Double
            Dim Cls01 As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO

            Cls01 = mTRABAJADOR
            mPER = mPERIODO

            mConceptos01 = mCONCEPTOS
            mAguinaldo = mConceptos01.Item("DVIG").Total - mConceptos01.Item("DAUS").Total

            If mAguinaldo <> 0 Then
                If mConceptos01.Item("19").Cap1 <> 0 Or mConceptos01.Item("19").Cap2 <> 0 Or mConceptos01.Item("19").Cap3 <> 0 Or mConceptos01.Item("19").Capturado Then

                    If mConceptos01.Item("19").Cap3 <> 0 Then
                        ' Here Cap3 is the rate and Cap2 the day count. Cap2 2, SueldoDiario 600
                        ' and Cap3 0.25 give 300; with a minimum of 100 the cap is 200, so EX19
                        ' and Exento are 200, PGR1 grows by 100 and Gravado is 100. At
                        ' SueldoDiario 400 the total of 200 equals the cap, so all of it is
                        ' exempt.
                        mConceptos01.Item("19").Total = mConceptos01.Item("19").Cap2 * Cls01.SueldoDiario * mConceptos01.Item("19").Cap3
                        mPrimaDominical = GetSalarioMinimo_(Cls01, mPER)
                        If mConceptos01.Item("19").Total > mPrimaDominical * mConceptos01.Item("19").Cap2 Then
                            mConceptos01.Item("EX19").Total = mPrimaDominical * mConceptos01.Item("19").Cap2
                            mConceptos01.Item("PGR1").Total += mConceptos01.Item("19").Total - mPrimaDominical * mConceptos01.Item("19").Cap2
                            mConceptos01.Item("19").Exento = mPrimaDominical * mConceptos01.Item("19").Cap2
                            mConceptos01.Item("19").Gravado = mConceptos01.Item("19").Total - mConceptos01.Item("19").Exento
                        Else
                            mConceptos01.Item("EX19").Total = mConceptos01.Item("19").Total
                            mConceptos01.Item("19").Exento = mConceptos01.Item("19").Total
                            mConceptos01.Item("19").Gravado = mConceptos01.Item("19").Total - mConceptos01.Item("19").Exento
                        End If
                    Else
                        If mConceptos01.Item("19").Cap2 <> 0 Then
                            ' Same split, using the global PrimaDominical rate and Cap2 days.
                            mConceptos01.Item("19").Total = mConceptos01.Item("19").Cap2 * Cls01.SueldoDiario * gPARAMS02.PrimaDominical

                            mPrimaDominical = GetSalarioMinimo_(Cls01, mPER)
                            If mConceptos01.Item("19").Total > mPrimaDominical * mConceptos01.Item("19").Cap2 Then
                                mConceptos01.Item("EX19").Total = mPrimaDominical * mConceptos01.Item("19").Cap2
                                mConceptos01.Item("PGR1").Total += mConceptos01.Item("19").Total - mPrimaDominical * mConceptos01.Item("19").Cap2
                                mConceptos01.Item("19").Exento = mPrimaDominical * mConceptos01.Item("19").Cap2
                                mConceptos01.Item("19").Gravado = mConceptos01.Item("19").Total - mConceptos01.Item("19").Exento
                            Else
                                mConceptos01.Item("EX19").Total = mConceptos01.Item("19").Total
                                mConceptos01.Item("19").Exento = mConceptos01.Item("19").Total
                                mConceptos01.Item("19").Gravado = mConceptos01.Item("19").Total - mConceptos01.Item("19").Exento
                            End If
                        Else
                            ' The exclusions apply only in this Cap1 path; the Cap3 and Cap2 paths
                            ' pay regardless of type, department, position or rest day.
                            If mConceptos01.Item("19").Cap1 <> 0 Then
                                ' The worker key is wrapped in commas, but the parameter string is
                                ' searched as stored, so an entry matches only if it has a comma
                                ' on each side inside the parameter. InStr's nonzero position
                                ' counts as True.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & Cls01.TipoTrabajador.Trim & ",") Then
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & Cls01.ClaveDepartamento.Trim & ",") Then
                                    Exit Function
                                End If

                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & Cls01.ClavePuesto.Trim & ",") Then
                                    Exit Function
                                End If
                                ' A worker whose rest day is DOMINGO in either slot gets nothing;
                                ' like the other exits, this also skips the EXEN update at the
                                ' end.
                                If Cls01.Descanso1.Trim = "DOMINGO" Or Cls01.Descanso2.Trim = "DOMINGO" Then
                                    Exit Function
                                End If

                                mConceptos01.Item("19").Total = mConceptos01.Item("19").Cap1 * Cls01.SueldoDiario * gPARAMS02.PrimaDominical

                                mPrimaDominical = GetSalarioMinimo_(Cls01, mPER)
                                If mConceptos01.Item("19").Total > mPrimaDominical * mConceptos01.Item("19").Cap1 Then
                                    mConceptos01.Item("EX19").Total = mPrimaDominical * mConceptos01.Item("19").Cap1
                                    mConceptos01.Item("PGR1").Total += mConceptos01.Item("19").Total - mPrimaDominical * mConceptos01.Item("19").Cap1
                                    mConceptos01.Item("19").Exento = mPrimaDominical * mConceptos01.Item("19").Cap1
                                    mConceptos01.Item("19").Gravado = mConceptos01.Item("19").Total - mConceptos01.Item("19").Exento
                                Else
                                    mConceptos01.Item("EX19").Total = mConceptos01.Item("19").Total
                                    mConceptos01.Item("19").Exento = mConceptos01.Item("19").Total
                                    mConceptos01.Item("19").Gravado = mConceptos01.Item("19").Total - mConceptos01.Item("19").Exento
                                End If
                            End If
                        End If

                    End If
                    ' A captured EX19 replaces the computed exemption with its Cap1. The same step
                    ' is repeated after the block so that it also applies when the guards above
                    ' skip the calculation.
                    If mConceptos01.Item("EX19").Capturado Then
                        mConceptos01.Item("EX19").Total = mConceptos01.Item("EX19").Cap1
                    End If
                End If
            End If


            If mConceptos01.Item("EX19").Capturado Then
                mConceptos01.Item("EX19").Total = mConceptos01.Item("EX19").Cap1
            End If
            ' EX19 is not cleared at the start, so when no branch wrote it, its existing Total, or
            ' its captured Cap1, is what gets added to EXEN.
            mConceptos01.Item("EXEN").Total += mConceptos01.Item("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 vacation days are priced at SueldoDiario and also copied to DVAC.Cap1,
    ''' and when Cap1 is 0, Cap2 is the amount. When not captured, the day count comes from
    ''' DVAC.Total and is recorded back into Cap1 of 20; if DVAC.Total is 0 or less, the existing
    ''' Total stays. All of it goes to PGR1 and is taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos01 As CLS_COLLECTION_CONCEPTOS
            Dim mExtra As Double
            Dim mExen As Double
            Dim Cls01 As CLS_TRABAJADORc

            Cls01 = mTRABAJADOR
            mConceptos01 = mCONCEPTOS

            With mConceptos01

                If .Item("20").Capturado Then
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * Cls01.SueldoDiario

                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    Else
                        .Item("20").Total = .Item("20").Cap2
                    End If
                Else
                    If .Item("DVAC").Total > 0 Then
                        .Item("20").Total = Cls01.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                End If

                .Item("PGR1").Total += .Item("20").Total

                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues proportional vacation pay for the days of this period, using the worker's type and
    ''' seniority row, and records the same proportion on 21.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos03 As CLS_COLLECTION_CONCEPTOS
            Dim mPer As CLS_PERIODO
            Dim mDiasMq As Integer
            Dim mDiasPv As Integer
            Dim mA As Integer
            Dim Cls01 As CLS_TRABAJADORc
            Dim mDiasFebrero As Integer
            Dim mPagoMQ As Integer

            Dim mAnioAct As Double
            Dim mPorcAnioAct As Double
            Dim mDiasProp As Double

            Cls01 = mTRABAJADOR
            mConceptos03 = mCONCEPTOS
            mPer = mPERIODO

            ' Day count of the month in which the period starts, whatever month that is.
            mDiasFebrero = Date.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))

            mPagoMQ = 0

            ' One extra day is paid only when that month has 31 days, the period category starts
            ' with Q, IsMesFin is set, the worker type starts with C and PagoConfianza is on.
            If mDiasFebrero = 31 And Mid(mPer.Categoria, 1, 1) = "Q" And mPer.IsMesFin And Mid(Cls01.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mPagoMQ = 1
            End If
            ' Completed years of service plus one, so a hire in December and a period ending the
            ' next January gives 0 + 1 = 1.
            mA = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dtVacaProp As DataRow()
            ' Looks up the row for the worker type and seniority year, comparing the year as text.
            ' With no row the proportion stays 0, and 20A ends at 0.
            dtVacaProp = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mA & "'")

            Dim diasVacaciones As Integer = 0
            Dim prima As Double = 0
            Dim diasProporcion As Double = 0


            If dtVacaProp.Length > 0 Then

                diasVacaciones = dtVacaProp(0)("dias_vacaciones")
                prima = dtVacaProp(0)("porcentaje_prima")
                ' dias_vacaciones divided by 365 gives the per-day proportion.
                diasProporcion = diasVacaciones / 365

            End If

            ' 21 receives the same per-day proportion in Cap1 and is marked captured.
            mConceptos03.Item("21").Cap1 = diasProporcion
            mConceptos03.Item("21").Capturado = True
            mConceptos03.Item("20A").Cap1 = diasProporcion
            ' Days are DNOM plus DPEND plus the extra day. With 12 vacation days, DNOM 15, DPEND
            ' 0, the extra day and SueldoDiario 365, the result is 12/365 × 16 × 365 = 192. All of
            ' it is taxable, and none of it is added to PGR1.
            mConceptos03.Item("20A").Total = diasProporcion * (mConceptos03.Item("DNOM").Total + mConceptos03.Item("DPEND").Total + mPagoMQ) * Cls01.SueldoDiario
            mConceptos03.Item("20A").Exento = 0
            mConceptos03.Item("20A").Gravado = mConceptos03.Item("20A").Total
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

#End Region

End Class
