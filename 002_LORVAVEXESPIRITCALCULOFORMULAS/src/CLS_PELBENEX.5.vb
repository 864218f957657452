' Each method computes one payroll concept inside a shared concept collection keyed by code. It
' fills that concept's Total, Exento and Gravado from captured values (Cap1 to Cap3), the worker's
' SueldoDiario, or counters that earlier methods left in the same collection. Most methods also
' add their taxable amount to the running PGR1 total. Call order matters: p_20 and p_20A write the
' day counter DVAC and their own Cap1 and Total, which p_20A, p_20C and the concept 21 premium
' variants later read. Concept 21 splits its Total into an exempt part, capped at 15 times a daily
' parameter and reduced by what the year has already exempted, and a taxable part, recording the
' exempt part in EX21.
Imports System.Diagnostics.Debug
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CONCEPTOS

Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO

#Region "DEFINICION DE VARIABLES THISREPORTE"

#End Region

#Region "PROPIEDADES _PUBLIC_"

#End Region

#Region " DICCIONARIO CONCEPTOS_FRMLENCG "
    ''--------------------------------------------------------------------()
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Results are left in the shared collection rather than returned, and later methods read
        ' them. p_20A reads DVAC, p_20C reads this concept's Cap1, and the proportional premium
        ' reads its Cap1 and Total, so this method must run before all of them.
        Try
            Dim v_trab As CLS_TRABAJADORc, v_concep As CLS_COLLECTION_CONCEPTOS, v_periodo As CLS_PERIODO
            v_trab = mTRABAJADOR : v_concep = mCONCEPTOS : v_periodo = mPERIODO
            Dim v_Dias_Vaca As Double = 0, v_Dias_Prima As Double = 0

            Dim MyDiasVacaciones As Double
            MyDiasVacaciones = 0
            ' Captured case: Cap1 is a day count and Cap2 a direct amount. Example: Cap1 = 3 with
            ' SueldoDiario 400 gives Total 1200, and DVAC gets Cap1 and Total of 3. Cap1 = 0 with
            ' Cap2 = 950 gives Total 950 and clears DVAC, so no days flow on to later methods.
            If v_concep.Item("20").Capturado = True Then
                If v_concep.Item("20").Cap1 = 0 Then
                    v_concep.Item("20").Total = v_concep.Item("20").Cap2
                    v_concep.Item("DVAC").Cap1 = 0
                    v_concep.Item("DVAC").Total = 0
                ElseIf v_concep.Item("20").Cap1 <> 0 Then
                    v_concep.Item("20").Total = v_concep.Item("20").Cap1 * v_trab.SueldoDiario
                    v_concep.Item("DVAC").Cap1 = v_concep.Item("20").Cap1
                    v_concep.Item("DVAC").Total = v_concep.Item("20").Cap1
                ElseIf v_concep.Item("20").Cap2 <> 0 Then
                    v_concep.Item("20").Total = v_concep.Item("20").Cap2
                End If
            Else
                ' Not captured: the pay comes from days already held in DVAC.Total. For example, 5
                ' days at 400 gives 2000, and Cap1 records those 5 days. Both category branches
                ' write the same values, and Cap2 is set from v_Dias_Vaca, which is zero at this
                ' point.
                If v_concep.Item("DVAC").Total > 0 Then
                    MyDiasVacaciones = v_concep.Item("DVAC").Total
                    ' Mid takes the first character of the period category. A category starting
                    ' with S takes this branch; anything else, including an empty category, takes
                    ' the Else.
                    If Mid(v_periodo.Categoria, 1, 1) = "S" Then
                        v_concep.Item("20").Total = v_trab.SueldoDiario * MyDiasVacaciones
                        v_concep.Item("20").Cap1 = MyDiasVacaciones
                        v_concep.Item("20").Cap2 = v_Dias_Vaca
                    Else
                        v_Dias_Vaca = 0
                        v_concep.Item("20").Total = v_trab.SueldoDiario * MyDiasVacaciones
                        v_concep.Item("20").Cap1 = MyDiasVacaciones
                        v_concep.Item("20").Cap2 = v_Dias_Vaca
                    End If
                Else
                    ' With no captured value and no days in DVAC, all three fields are zeroed, so
                    ' nothing from an earlier value of the concept is added to PGR1 below.
                    v_concep.Item("20").Total = 0
                    v_concep.Item("20").Cap1 = 0
                    v_concep.Item("20").Cap2 = 0
                End If
            End If
            ' PGR1 is a running sum shared by the concept methods, and each call adds to it, so
            ' calling this twice in one run counts the amount twice. Exento fixed at 0 makes
            ' Gravado equal the full Total.
            v_concep.Item("PGR1").Total += v_concep.Item("20").Total
            v_concep.Item("20").Exento = 0
            v_concep.Item("20").Gravado = v_concep.Item("20").Total - v_concep.Item("20").Exento
        Catch ex As Exception
            ' Exceptions are shown in a message box prefixed with the method name and are not
            ' rethrown. Fields written before the failure keep their new values, and the caller
            ' continues.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''--------------------------------------------------------------------()
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Concept 20A follows the same pattern as concept 20, but in the captured case it adds its
        ' days to DVAC instead of replacing them, so DVAC.Total can then hold the days of both
        ' concepts.
        Try
            Dim v_trab As CLS_TRABAJADORc, v_concep As CLS_COLLECTION_CONCEPTOS
            v_concep = mCONCEPTOS
            If v_concep.Item("20A").Capturado = True Then
                ' Captured with Cap1 = 0 means no amount at all. DVAC is cleared, which also
                ' discards any days p_20 placed there.
                If v_concep.Item("20A").Cap1 = 0 Then
                    v_concep.Item("20A").Total = 0
                    v_concep.Item("DVAC").Cap1 = 0
                    v_concep.Item("DVAC").Total = 0
                ElseIf v_concep.Item("20A").Cap1 <> 0 Then
                    ' Example: Cap1 = 4 days at SueldoDiario 400 gives 1600, and DVAC.Total grows
                    ' by 4.
                    v_concep.Item("20A").Total = v_concep.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    v_concep.Item("DVAC").Total += v_concep.Item("20A").Cap1
                Else
                    v_concep.Item("20A").Total = 0
                    v_concep.Item("DVAC").Total += v_concep.Item("20A").Cap1
                End If
            Else
                ' Not captured: every day currently in DVAC.Total is paid at the daily wage and
                ' mirrored in Cap1, so if p_20 put 3 days there, this concept also pays those 3
                ' days.
                v_concep.Item("20A").Total = mTRABAJADOR.SueldoDiario * v_concep.Item("DVAC").Total
                v_concep.Item("20A").Cap1 = v_concep.Item("DVAC").Total
            End If

            ' As with concept 20, the whole Total goes to PGR1 and is fully taxable.
            v_concep.Item("PGR1").Total += v_concep.Item("20A").Total
            v_concep.Item("20A").Exento = 0
            v_concep.Item("20A").Gravado = v_concep.Item("20A").Total - v_concep.Item("20A").Exento

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    ''--------------------------------------------------------------------()
    Public Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Concept 20B is only ever a captured amount in Cap1. Total is zeroed first, so an
        ' uncaptured concept contributes 0 to PGR1 instead of a previous value.
        Try
            Dim v_concep As CLS_COLLECTION_CONCEPTOS, v_trab As CLS_TRABAJADORc
            v_concep = mCONCEPTOS : v_trab = mTRABAJADOR

            v_concep.Item("20B").Total = 0

            If v_concep.Item("20B").Capturado = True Then
                v_concep.Item("20B").Total = v_concep.Item("20B").Cap1
            End If
            v_concep.Item("PGR1").Total += v_concep.Item("20B").Total

            v_concep.Item("20B").Exento = 0
            v_concep.Item("20B").Gravado = v_concep.Item("20B").Total - v_concep.Item("20B").Exento
        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try
    End Function
    ''--------------------------------------------------------------------()
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim v_concep As CLS_COLLECTION_CONCEPTOS, v_trab As CLS_TRABAJADORc, v_periodo As CLS_PERIODO
            v_concep = mCONCEPTOS : v_trab = mTRABAJADOR : v_periodo = mPERIODO

            ' Concept 20C is computed only for categories whose first character is S. For other
            ' categories nothing is touched, not even PGR1.
            If Mid(v_periodo.Categoria, 1, 1) = "S" Then
                Dim v_Dia As Double, v_concep2 As CLS_CONCEPTO

                If v_concep.Item("20C").Capturado = True Then
                    v_concep.Item("20C").Total = v_concep.Item("20C").Cap1

                Else
                    ' Not captured: the day count comes from concept 20's Cap1, so p_20 must
                    ' already have run. Example: 2 days at 400 gives 800, and SEPD.Total grows by
                    ' 2.
                    v_Dia = v_concep.Item("20").Cap1
                    v_concep.Item("20C").Cap1 = v_Dia
                    v_concep.Item("20C").Total = v_Dia * v_trab.SueldoDiario
                    v_concep2 = v_concep.Item("SEPD")
                    v_concep2.Total += v_Dia
                End If

                ' The Total is fully taxable and is added to PGR1 only inside the S-category
                ' branch.
                v_concep.Item("PGR1").Total += v_concep.Item("20C").Total

                v_concep.Item("20C").Exento = 0
                v_concep.Item("20C").Gravado = v_concep.Item("20C").Total - v_concep.Item("20C").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function
    ''--------------------------------------------------------------------()
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Concept 21 has two paths. A captured value is split here into exempt and taxable parts.
        ' Otherwise one of three variants, chosen by gPARAMS02.TipoPrimaVacacional, does the work.
        ' In every path the exempt share is capped and recorded in EX21.
        Try
            Dim v_concep As CLS_COLLECTION_CONCEPTOS, v_trab As CLS_TRABAJADORc, v_periodo As CLS_PERIODO
            Dim v_concepA As CLS_COLLECTION_CONCEPTOS
            v_concep = mCONCEPTOS : v_trab = mTRABAJADOR : v_periodo = mPERIODO : v_concepA = mCONCEPTOSANUALES

            If v_concep.Item("21").Capturado = True Then
                If v_concep.Item("21").Cap1 = 0 Then
                    ' Captured with Cap1 = 0 means Cap3 holds the amount itself.
                    v_concep.Item("21").Total = v_concep.Item("21").Cap3
                ElseIf v_concep.Item("21").Cap1 <> 0 Then
                    ' Cap1 is a day count paid at SueldoDiario times the worker's f_pvaca
                    ' percentage. Example: 10 days × 400 × 25/100 = 1000.
                    v_concep.Item("21").Total = v_concep.Item("21").Cap1 * v_trab.SueldoDiario * (v_trab.f_pvaca / 100)
                ElseIf v_concep.Item("21").Cap2 <> 0 Then
                    v_concep.Item("21").Total = v_concep.Item("21").Cap1 * v_trab.SueldoDiario * (v_concep.Item("21").Cap2 / 100)
                Else
                    v_concep.Item("21").Total = v_concep.Item("21").Cap3
                End If

                Dim v_Importe As Double, vLimExenAnual As CLS_CONCEPTO, v_limite As Double
                Dim v_ExcedenteExento As Double
                ' The exemption cap is 15 times UMA_Diario when the concept's Exento_UMA flag is
                ' set, and 15 times SalarioMinimoDf otherwise. A daily value of 100 gives a cap of
                ' 1500.
                v_Importe = IIf(v_concep.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' EX21 is reset first, so a zero premium leaves no exempt amount from an earlier
                ' calculation.
                v_concep.Item("EX21").Total = 0
                If v_concep.Item("21").Total > 0 Then
                    ' With an annual collection the cap is shared across the year: the remainder
                    ' is the cap minus the exemption already accumulated in the annual EX21. In a
                    ' period that opens the year, the full cap is available instead.
                    If Not v_concepA Is Nothing Then
                        vLimExenAnual = v_concepA.Item("EX21")
                        If v_periodo.IsAnioInicio Then
                            v_ExcedenteExento = v_Importe
                        Else
                            ' When the cap and the accumulated amount have the same text form, the
                            ' remainder is set straight to 0 instead of being computed by
                            ' subtraction.
                            If v_Importe.ToString = vLimExenAnual.AcumuladoAnual.ToString Then
                                v_ExcedenteExento = 0
                            Else
                                v_ExcedenteExento = v_Importe - vLimExenAnual.AcumuladoAnual
                            End If
                        End If

                        ' Clamping keeps a used-up cap from producing a negative exemption, which
                        ' would make Gravado larger than Total.
                        If v_ExcedenteExento < 0 Then v_ExcedenteExento = 0

                        ' Example with cap 1500 and 1000 already exempted this year, giving a
                        ' remainder of 500. A Total of 300 is fully exempt: Exento 300, Gravado 0,
                        ' and nothing goes to PGR1. A Total of 2000 gives Exento 500 and Gravado
                        ' 1500, and only the 1500 is added to PGR1.
                        If v_ExcedenteExento > v_concep.Item("21").Total Then
                            v_concep.Item("EX21").Total = v_concep.Item("21").Total
                            v_concep.Item("21").Exento = v_concep.Item("21").Total
                            v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                        Else
                            If v_ExcedenteExento > 0 Then
                                v_concep.Item("EX21").Total = v_ExcedenteExento
                                v_concep.Item("PGR1").Total += (v_concep.Item("21").Total - v_ExcedenteExento)

                                v_concep.Item("21").Exento = v_ExcedenteExento
                                v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                            Else
                                ' No remainder is left, so the whole Total is taxable and goes to
                                ' PGR1.
                                v_concep.Item("EX21").Total = 0
                                v_concep.Item("PGR1").Total += v_concep.Item("21").Total
                                v_concep.Item("21").Exento = 0
                                v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                            End If
                        End If
                    Else
                        '''LIMITE DE EXCENCION LOCALIZADO
                        If v_concep.Item("21").Total > v_Importe And v_concep.Item("21").Total > 0 Then
                            ' Without an annual collection only the per-payment cap applies. With
                            ' cap 1500, a Total of 2000 gives Exento 1500 and adds 500 to PGR1. A
                            ' Total at or below the cap is fully exempt.
                            v_concep.Item("EX21").Total = v_Importe
                            v_concep.Item("PGR1").Total += (v_concep.Item("21").Total - v_Importe)

                            v_concep.Item("21").Total = v_concep.Item("21").Total
                            v_concep.Item("21").Exento = v_Importe
                            v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                        Else
                            v_concep.Item("EX21").Total = v_concep.Item("21").Total
                            v_concep.Item("21").Exento = v_concep.Item("21").Total
                            v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                        End If
                    End If
                End If
            Else
                ' Not captured: 'P' derives the premium from this run's vacation days or amounts.
                ' 'A' uses the seniority table when the hire anniversary falls in the window. 'C'
                ' only splits the Total already present. Any other value leaves concept 21 as it
                ' is.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(v_trab, v_periodo, v_concep, v_concepA)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(v_trab, v_periodo, v_concep, v_concepA)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(v_trab, v_periodo, v_concep, v_concepA)
                End If
            End If
            If v_concep.Item("21").Total <> 0 Then
                ' DPVA receives the day count from Cap1 whenever a premium was produced. With a
                ' zero Total, DPVA keeps its previous value.
                v_concep.Item("DPVA").Total = v_concep.Item("21").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''--------------------------------------------------------------------()
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Always recalculates concept 21 from concepts 20 and 20A, overwriting Cap1 to Cap3
        ' whatever was captured, so both vacation methods must have run first. This variant adds
        ' nothing to PGR1 or EXEN.
        Try
            Dim v_concep As CLS_COLLECTION_CONCEPTOS, v_trab As CLS_TRABAJADORc, v_periodo As CLS_PERIODO
            Dim v_concepA As CLS_COLLECTION_CONCEPTOS
            v_concep = mCONCEPTOS : v_trab = mTRABAJADOR : v_periodo = mPERIODO : v_concepA = mCONCEPTOSANUALES
            Dim v_Importe As Double, vLimExenAnual As CLS_CONCEPTO, v_limite As Double
            Dim v_ExcedenteExento As Double, v_Dias_Vaca As Double

            v_Importe = IIf(v_concep.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' The day count is the sum of the Cap1 values of concepts 20 and 20A.
            v_Dias_Vaca = v_concep.Item("20").Cap1 + v_concep.Item("20A").Cap1

            If v_Dias_Vaca <> 0 Then
                ' Example: 6 + 0 days × SueldoDiario 400 × f_pvaca 25/100 = 600. Cap2 keeps the
                ' percentage and Cap3 is cleared.
                v_concep.Item("21").Total = v_Dias_Vaca * v_trab.SueldoDiario * (v_trab.f_pvaca / 100)
                v_concep.Item("21").Cap1 = v_Dias_Vaca
                v_concep.Item("21").Cap2 = v_trab.f_pvaca
                v_concep.Item("21").Cap3 = 0
            Else
                ' With no day counts, the premium is the percentage applied to the two vacation
                ' amounts, and Cap3 keeps that base. Example: (1200 + 800) × 25/100 = 500.
                v_concep.Item("21").Total = (v_concep.Item("20").Total + v_concep.Item("20A").Total) * (v_trab.f_pvaca / 100)
                v_concep.Item("21").Cap1 = 0
                v_concep.Item("21").Cap2 = v_trab.f_pvaca
                v_concep.Item("21").Cap3 = (v_concep.Item("20").Total + v_concep.Item("20A").Total)
            End If

            ' Same annual-cap split as in p_21_PRIMA_VACACIONAL_, except that cap and accumulated
            ' amount are not compared as text. The remainder is always the subtraction, clamped at
            ' 0.
            If Not v_concepA Is Nothing Then
                vLimExenAnual = v_concepA.Item("EX21")
                If v_periodo.IsAnioInicio Then
                    v_ExcedenteExento = v_Importe
                Else
                    v_ExcedenteExento = v_Importe - vLimExenAnual.AcumuladoAnual
                End If

                If v_ExcedenteExento < 0 Then v_ExcedenteExento = 0

                If v_ExcedenteExento > v_concep.Item("21").Total Then
                    v_concep.Item("EX21").Total = v_concep.Item("21").Total
                    v_concep.Item("21").Exento = v_concep.Item("21").Total
                    v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                Else
                    If v_ExcedenteExento > 0 Then
                        v_concep.Item("EX21").Total = v_ExcedenteExento
                        v_concep.Item("21").Exento = v_ExcedenteExento
                        v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                    Else
                        v_concep.Item("EX21").Total = 0
                        v_concep.Item("21").Exento = 0
                        v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                    End If
                End If
            Else
                ' Without an annual collection, the per-payment cap alone decides the exempt
                ' share.
                If v_concep.Item("21").Total > v_Importe And v_concep.Item("21").Total > 0 Then
                    v_concep.Item("EX21").Total = v_Importe
                    v_concep.Item("21").Exento = v_Importe
                    v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                Else
                    v_concep.Item("EX21").Total = v_concep.Item("21").Total
                    v_concep.Item("21").Exento = v_concep.Item("21").Total
                    v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''--------------------------------------------------------------------()
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Pays a premium only when the worker's hire anniversary falls inside the current window.
        ' It looks up vacation days and premium percentage for the years of service in
        ' dbTIPOSINTEGRACION. Outside that window, concept 21's Total is not recalculated.
        Try
            Dim v_concep As CLS_COLLECTION_CONCEPTOS, v_trab As CLS_TRABAJADORc, v_periodo As CLS_PERIODO
            Dim v_concepA As CLS_COLLECTION_CONCEPTOS
            v_concep = mCONCEPTOS : v_trab = mTRABAJADOR : v_periodo = mPERIODO : v_concepA = mCONCEPTOSANUALES
            Dim vLimExenAnual As CLS_CONCEPTO, v_filas() As DataRow, v_antiguedad As Date, v_antigue2 As Double
            Dim v_dias_vacac As Integer = 0, v_porc_prima As Integer = 0, v_dato_hasta As String

            Dim v_Importe As Double
            Dim v_ExcedenteExento As Double
            v_Importe = IIf(v_concep.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' The seniority date is FechaIngreso, unless it equals the default date that
            ' CDate("00:00:00") yields; in that case FechaAlta is used.
            v_antiguedad = IIf(v_trab.FechaIngreso = CDate("00:00:00"), v_trab.FechaAlta, v_trab.FechaIngreso)

            ' A hire date of 29 February becomes 28 February when the period is not in a leap
            ' year, so the anniversary text built next is a real date for CDate.
            If v_periodo.IsBisiesto = False And v_antiguedad.Day.ToString = "29" And v_antiguedad.Month.ToString = "2" Then v_antiguedad = v_antiguedad.AddDays(-1)

            ' The anniversary in the exercise year is built as day/month/year text, for example
            ' 15/3/2024, and later converted with CDate.
            v_dato_hasta = v_antiguedad.Day.ToString & "/" & v_antiguedad.Month.ToString & "/" & v_periodo.Ejercicio.ToString.Trim
            Dim v_periodot As Date, v_periodoh As Date, v_primaanual As Boolean = False

            ' 'PA': the window is the period itself and every period qualifies. 'IM'/'FM': the
            ' window is the whole accumulation month, but only that month's first or last period
            ' qualifies. Any other setting leaves v_primaanual False, so no premium is computed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                v_periodot = v_periodo.FechaInicial
                v_periodoh = v_periodo.FechaFinal
                v_primaanual = True
            End If

            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                ' The month bounds are built as text and converted implicitly to Date: day 1 and
                ' day Dias_Mes of MesAcumula in the exercise year.
                v_periodot = "1/" & v_periodo.MesAcumula & "/" & v_periodo.Ejercicio
                v_periodoh = v_periodo.Dias_Mes & "/" & v_periodo.MesAcumula & "/" & v_periodo.Ejercicio

                If v_periodo.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then v_primaanual = True
                If v_periodo.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then v_primaanual = True
            End If

            ' A period is eligible when the worker was hired before the window starts and the
            ' anniversary lies within it. Example: hired 15/3/2015 with a PA period of 10/3/2024
            ' to 16/3/2024, so the anniversary 15/3/2024 falls inside.
            If v_primaanual = True And (v_antiguedad < v_periodot) And (v_periodot <= CDate(v_dato_hasta)) And (v_periodoh >= CDate(v_dato_hasta)) Then
                ' Years of service run from hire to two months before the period start, divided by
                ' 365, truncated and increased by 1. In the example above, 15/3/2015 to 10/1/2024
                ' is 3223 days, or 8.83 years, truncated to 8, so the lookup uses 9.
                v_antigue2 = DateDiff(DateInterval.Day, v_antiguedad, v_periodo.FechaInicial.AddMonths(-2)) / 365
                v_antigue2 = Decimal.Truncate(v_antigue2)
                v_antigue2 = v_antigue2 + 1

                ' Rows are filtered by worker type, with apostrophes doubled so the filter text
                ' stays valid, and by seniority compared as text. Only the first matching row is
                ' used. With no match, days and percentage stay 0 and the Total becomes 0.
                v_filas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & v_antigue2 & "'")
                If v_filas.Length > 0 Then
                    v_dias_vacac = CType(v_filas(0).Item("dias_vacaciones"), Integer)
                    v_porc_prima = CType(v_filas(0).Item("porcentaje_prima"), Integer)
                End If

                ' Example: 12 days × 400 × 25/100 = 1200. Cap1 records the days so
                ' p_21_PRIMA_VACACIONAL_ can copy them to DPVA.
                v_concep.Item("21").Total = v_dias_vacac * v_trab.SueldoDiario * (v_porc_prima / 100)
                v_concep.Item("21").Cap1 = v_dias_vacac

                If Not v_concepA Is Nothing Then
                    vLimExenAnual = v_concepA.Item("EX21")
                    If v_periodo.IsAnioInicio Then
                        v_ExcedenteExento = v_Importe
                    Else
                        ' A trimmed text comparison, as in the captured path, sets the remainder
                        ' to 0 when both values print the same.
                        If v_Importe.ToString.Trim = vLimExenAnual.AcumuladoAnual.ToString.Trim Then
                            v_ExcedenteExento = 0
                        Else
                            v_ExcedenteExento = v_Importe - vLimExenAnual.AcumuladoAnual
                        End If
                    End If

                    If v_ExcedenteExento < 0 Then v_ExcedenteExento = 0

                    If v_ExcedenteExento > v_concep.Item("21").Total Then
                        v_concep.Item("EX21").Total = v_concep.Item("21").Total
                        v_concep.Item("21").Exento = v_concep.Item("21").Total
                        v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                    Else
                        If v_ExcedenteExento > 0 Then
                            v_concep.Item("EX21").Total = v_ExcedenteExento
                            v_concep.Item("21").Exento = v_ExcedenteExento
                            v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                        ElseIf v_ExcedenteExento = 0 Then
                            v_concep.Item("EX21").Total = 0
                            v_concep.Item("21").Exento = 0
                            v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                        End If
                    End If
                Else
                    '''LIMITE DE EXCENCION LOCALIZADO
                    If v_concep.Item("21").Total > v_Importe And v_concep.Item("21").Total > 0 Then
                        ' Of this variant's branches, only this one adds the taxable excess to
                        ' PGR1.
                        v_concep.Item("EX21").Total = v_Importe
                        v_concep.Item("PGR1").Total += (v_concep.Item("21").Total - v_Importe)

                        v_concep.Item("21").Exento = v_Importe
                        v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                    Else
                        v_concep.Item("EX21").Total = v_concep.Item("21").Total
                        v_concep.Item("21").Exento = v_concep.Item("21").Total
                        v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                    End If
                End If
            End If
            ' EXEN gathers exempt amounts. This variant and the captured-total variant add EX21 to
            ' it; the proportional variant does not.
            v_concep.Item("EXEN").Total += v_concep.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''--------------------------------------------------------------------()
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Does not compute the premium. It takes the Total already in concept 21, divides it into
        ' exempt and taxable parts, and adds the exempt part to EXEN. Nothing is added to PGR1.
        Try
            Dim v_concep As CLS_COLLECTION_CONCEPTOS, v_trab As CLS_TRABAJADORc, v_periodo As CLS_PERIODO
            Dim v_concepA As CLS_COLLECTION_CONCEPTOS
            v_concep = mCONCEPTOS : v_trab = mTRABAJADOR : v_periodo = mPERIODO : v_concepA = mCONCEPTOSANUALES
            Dim vLimExenAnual As CLS_CONCEPTO

            Dim v_Importe As Double
            v_Importe = IIf(v_concep.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            Dim v_ExcedenteExento As Double
            If Not v_concepA Is Nothing Then
                vLimExenAnual = v_concepA.Item("EX21")
                If v_periodo.IsAnioInicio Then
                    v_ExcedenteExento = v_Importe
                Else
                    ' There is no text comparison here: the remainder is the plain subtraction,
                    ' clamped at 0 on the next line.
                    v_ExcedenteExento = v_Importe - vLimExenAnual.AcumuladoAnual
                End If
                If v_ExcedenteExento < 0 Then v_ExcedenteExento = 0
                If v_ExcedenteExento > v_concep.Item("21").Total Then
                    v_concep.Item("EX21").Total = v_concep.Item("21").Total
                    v_concep.Item("21").Exento = v_concep.Item("21").Total
                    v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                Else
                    ' When the remainder does not exceed the Total, exactly the remainder is
                    ' exempt, which is 0 once the yearly cap is used up.
                    v_concep.Item("EX21").Total = v_ExcedenteExento
                    v_concep.Item("21").Exento = v_ExcedenteExento
                    v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                End If
            Else
                '''LIMITE DE EXCENCION LOCALIZADO
                If v_concep.Item("21").Total > v_Importe And v_concep.Item("21").Total > 0 Then
                    ' Per-payment cap only, as in the other variants.
                    v_concep.Item("EX21").Total = v_Importe
                    v_concep.Item("21").Exento = v_Importe
                    v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                Else
                    v_concep.Item("EX21").Total = v_concep.Item("21").Total
                    v_concep.Item("21").Exento = v_concep.Item("21").Total
                    v_concep.Item("21").Gravado = v_concep.Item("21").Total - v_concep.Item("21").Exento
                End If
            End If

            v_concep.Item("EXEN").Total += v_concep.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''--------------------------------------------------------------------()
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim v_concep As CLS_COLLECTION_CONCEPTOS : v_concep = mCONCEPTOS

            ' The Total is the first nonzero of Cap1, Cap2 and Cap3; for example, Cap1 0 and Cap2
            ' 750 gives 750. When all three are zero, Total is not assigned and keeps its current
            ' value, which is still added to PGR1.
            If v_concep.Item("22").Cap1 <> 0 Then
                v_concep.Item("22").Total = v_concep.Item("22").Cap1
            ElseIf v_concep.Item("22").Cap2 <> 0 Then
                v_concep.Item("22").Total = v_concep.Item("22").Cap2
            ElseIf v_concep.Item("22").Cap3 <> 0 Then
                v_concep.Item("22").Total = v_concep.Item("22").Cap3
            End If

            v_concep.Item("PGR1").Total += v_concep.Item("22").Total

            v_concep.Item("22").Exento = 0
            v_concep.Item("22").Gravado = v_concep.Item("22").Total - v_concep.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''--------------------------------------------------------------------()
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim v_concep As CLS_COLLECTION_CONCEPTOS : v_concep = mCONCEPTOS

            ' Cap1 is a fixed amount. Otherwise Cap2 is prorated over 30 days and multiplied by
            ' the day count in DNOM.Total, for example 3000 / 30 × 15 = 1500. With both zero,
            ' Total keeps its current value.
            If v_concep.Item("23").Cap1 <> 0 Then
                v_concep.Item("23").Total = v_concep.Item("23").Cap1
            ElseIf v_concep.Item("23").Cap2 <> 0 Then
                v_concep.Item("23").Total = (v_concep.Item("23").Cap2 / 30) * v_concep.Item("DNOM").Total
            End If

            v_concep.Item("PGR1").Total += v_concep.Item("23").Total

            v_concep.Item("23").Exento = 0
            v_concep.Item("23").Gravado = v_concep.Item("23").Total - v_concep.Item("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function
    ''--------------------------------------------------------------------()
    Public Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim v_concep As CLS_COLLECTION_CONCEPTOS : v_concep = mCONCEPTOS

            ' Only a captured Cap1 sets the Total. When uncaptured, the existing Total is still
            ' added to PGR1. The amount is fully taxable.
            If v_concep.Item("23A").Capturado = True Then
                v_concep.Item("23A").Total = v_concep.Item("23A").Cap1
            End If

            v_concep.Item("PGR1").Total += v_concep.Item("23A").Total

            v_concep.Item("23A").Exento = 0
            v_concep.Item("23A").Gravado = v_concep.Item("23A").Total - v_concep.Item("23A").Exento
        Catch ex As Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " & ex.Message)
        End Try
    End Function
    ''--------------------------------------------------------------------()
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim v_concep As CLS_COLLECTION_CONCEPTOS : v_concep = mCONCEPTOS

            ' Uses the same first-nonzero choice as p_22, but the amount is not added to PGR1, and
            ' Exento and Gravado are both 0, so it stays out of the taxable sum the other methods
            ' build.
            If v_concep.Item("24").Cap1 <> 0 Then
                v_concep.Item("24").Total = v_concep.Item("24").Cap1
            ElseIf v_concep.Item("24").Cap2 <> 0 Then
                v_concep.Item("24").Total = v_concep.Item("24").Cap2
            ElseIf v_concep.Item("24").Cap3 <> 0 Then
                v_concep.Item("24").Total = v_concep.Item("24").Cap3
            End If

            v_concep.Item("24").Exento = 0
            v_concep.Item("24").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
