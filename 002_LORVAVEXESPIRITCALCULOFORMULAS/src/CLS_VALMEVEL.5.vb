' Calculates payroll deduction concepts, with one method per concept code. Each method reads the
' worker, the period and the concept collection, and writes its result onto entries of mCONCEPTOS:
' Total, plus Cap1 or Cap3 in a few cases. Nothing is returned. Manually captured values (Cap1,
' then Cap2, then Cap3) usually take precedence. Otherwise amounts come from worker fields,
' gPARAMS02 parameters and the shared DataTables gdtFALTAS, gdtINCAPACIDADES,
' gdtDESCUENTOsINFONAVIT and gdtDATOsEXTRAS. Order matters: d_66 reads concept 56's Total, d_58
' reads "01", d_59 reads "PERC", and d_AJUS must run after TOTA, CHEQ and DEDU are set; exceptions
' are shown in a MessageBox and not rethrown.
Imports System.Windows.Forms

Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 56 from a captured amount or from the worker's credit settings, for credit
    ''' types 1 to 4, using a day count for the period. For any other credit type with a
    ''' non-captured concept, Total is left as it was.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mPERIODO
                Dim dias, dias_reales, dias_tope, salario_minimo, credito_X_mes As Double

                Dim _ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim _VALOR_FACTOR_ As Double = 0

                With mTRABAJADOR


                    dias = System.DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                    Dim mCONCEPTO As CLS_CONCEPTO
                    mCONCEPTO = mCONCEPTOS.Item("56")
                    ' Captured values win: the first nonzero of Cap1, Cap2, Cap3 becomes Total,
                    ' and all three being zero gives 0.
                    If mCONCEPTO.Capturado = True Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If

                    Else
                        ' A Tipo_mov_infonavit of 1 forces the deduction to 0 for the period.
                        If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                ' Non-proportional mode counts the period's days from the day
                                ' concepts (DVIG + DVAC + DIASC + DPEND + SEPD) minus DAUS.
                                If mTRABAJADOR.InfonavitProporcional = False Then
                                    dias_reales = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                    dias_reales -= mCONCEPTOS("DAUS").Total
                                Else
                                    ' Proportional mode starts from DiasCalculoInfonavit and
                                    ' subtracts one day per matching absence row and per matching
                                    ' incapacity row, between FechaIniciaCredito and the period's
                                    ' FechaFinal.
                                    dias_reales = mTRABAJADOR.DiasCalculoInfonavit
                                    Dim dtFALTAS As DataRow()

                                    Dim sql As String


                                    ' DataTable.Select filter with dates formatted dd/MM/yyyy;
                                    ' only absence types F, O, P, R and S are counted.
                                    sql = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & _
                                                   "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                                    dtFALTAS = gdtFALTAS.Select(sql)
                                    Dim total_faltas As Integer = dtFALTAS.Length

                                    Dim dtINCAPACIDADES As DataRow()
                                    ' Incapacity rows of types I, M and T in the same date range
                                    ' add to the same day count.
                                    sql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & _
                                          "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                    dtINCAPACIDADES = gdtINCAPACIDADES.Select(sql)
                                    total_faltas += dtINCAPACIDADES.Length
                                    dias_reales -= total_faltas
                                    ' Clamps to zero so that heavy absences never produce a
                                    ' negative deduction.
                                    If dias_reales <= 0 Then dias_reales = 0
                                End If

                                ' dias_tope is the day count for the full monthly amount that
                                ' credito_X_mes is based on.
                                dias_tope = mTRABAJADOR.DiasTopeInfonavit
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                    ' Inside With mTRABAJADOR, FechaOtorgamiento is the worker's;
                                    ' only credits granted on or before this date use the
                                    ' salary-multiple table.
                                    If .FechaOtorgamiento <= CDate("30/1/1998") Then


                                        ' The table is keyed by how many minimum wages the
                                        ' integrated salary represents: SueldoIntegrado 300 with
                                        ' salario_minimo 100 gives veces_sm 3.
                                        salario_minimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                        Dim veces_sm As Double
                                        veces_sm = mTRABAJADOR.SueldoIntegrado / salario_minimo

                                        Dim rowARRAY_ As DataRow()
                                        ' Matches the row where Rango_inferior < veces_sm <=
                                        ' Rango_superior, so the lower bound is exclusive and the
                                        ' upper bound is inclusive.
                                        rowARRAY_ = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & veces_sm & " AND Rango_superior >= " & veces_sm)
                                        ' If no row matches, _VALOR_FACTOR_ stays 0 and the
                                        ' computed Total becomes 0.
                                        If rowARRAY_.Length > 0 Then
                                            ' ValorCredito of 20, 25 or 30 selects the column with
                                            ' that percentage label; any other value is used
                                            ' directly as the percentage.
                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                _VALOR_FACTOR_ = CDbl(rowARRAY_(0).Item("20%"))
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                _VALOR_FACTOR_ = CDbl(rowARRAY_(0).Item("25%"))
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                _VALOR_FACTOR_ = CDbl(rowARRAY_(0).Item("30%"))
                                            Else
                                                _VALOR_FACTOR_ = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        _VALOR_FACTOR_ = mTRABAJADOR.ValorCredito
                                    End If

                                    ' The factor is a percentage of integrated salary times days:
                                    ' factor 20, SueldoIntegrado 300 and 15 days give 20 × 300 ×
                                    ' 15 / 100 = 900.
                                    mCONCEPTO.Total = (_VALOR_FACTOR_ * (mTRABAJADOR.SueldoIntegrado * dias_reales)) / 100
                                    credito_X_mes = (mTRABAJADOR.SueldoIntegrado * dias_tope) * (_VALOR_FACTOR_ / 100)

                                ElseIf mTRABAJADOR.TipoCredito = 2 Then

                                    ' Type 2 treats ValorCredito as a monthly amount spread over
                                    ' 30 days: 3000 / 30 × 15 days = 1500.
                                    mCONCEPTO.Total = (mTRABAJADOR.ValorCredito / 30) * (dias_reales)
                                    credito_X_mes = mTRABAJADOR.ValorCredito
                                    credito_X_mes = (credito_X_mes / 30) * dias_tope
                                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                    ' Type 3 treats ValorCredito as a number of minimum wages per
                                    ' month: SalarioMinimoDf 100 and ValorCredito 25 give 2500
                                    ' monthly, and 15 days give 1250.
                                    salario_minimo = gPARAMS02.SalarioMinimoDf

                                    mCONCEPTO.Total = salario_minimo * mTRABAJADOR.ValorCredito / 30 * (dias_reales)
                                    credito_X_mes = salario_minimo * mTRABAJADOR.ValorCredito
                                    credito_X_mes = (credito_X_mes / 30) * dias_tope

                                    ' At month end, once the month's DVIG + SEPD days (accumulated
                                    ' plus current) reach 30, the deduction is topped up so the
                                    ' month totals credito_X_mes.
                                    If mPERIODO.IsMesFin = True Then
                                        If (_ANUALES("DVIG").AcumuladoMensual + _ANUALES("SEPD").AcumuladoMensual + mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total) >= 30 Then
                                            If mCONCEPTO.Total > 0 Then
                                                ' Example: credito_X_mes 2500, accumulated 1250 and
                                                ' current 1166.67 leave 83.33, which is stored in
                                                ' Cap3 and added to Total. A negative difference
                                                ' never reduces the deduction.
                                                Dim diferencia = credito_X_mes - (_ANUALES("56").AcumuladoMensual + mCONCEPTO.Total)
                                                If diferencia > 0 Then
                                                    mCONCEPTO.Cap3 = diferencia
                                                    mCONCEPTO.Total += diferencia
                                                End If
                                            End If
                                        End If
                                    End If


                                End If

                            End If
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If


                End With
            End With

        Catch ex As Exception
            ' Errors are reported but not rethrown, so concept 56 keeps whatever values were set
            ' before the failure.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 for concept 56A. If all three are zero, Total is
    ''' left unchanged rather than reset.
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
        End Try
    End Function
    ''' <summary>
    ''' Same precedence for concept 56C: the first nonzero capture becomes Total, and all zeros
    ''' leave Total untouched.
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
        End Try
    End Function
    ''' <summary>
    ''' Concept 58 uses Cap1 when captured. Otherwise it charges gPARAMS02.CuotaSindicalMonto only
    ''' at month end, for category "S" workers whose concept 01 is positive.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("58").Capturado = True Then
                        If mCONCEPTOS.Item("58").Cap1 <> 0 Then
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                        Else
                            mCONCEPTOS.Item("58").Total = 0
                        End If
                    Else
                        ' Inside With mPERIODO, IsMesFin refers to the period. When the conditions
                        ' fail, Total keeps its prior value.
                        If .IsMesFin = True Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("01").Total > 0 Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                        End If
                    End If
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 58A uses Cap1 when captured. Otherwise it charges the inscription amount to category
    ''' "S" workers whose annual PERC accumulation is still 0, so it applies only while nothing has
    ''' accumulated yet this year.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado = True Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        mCONCEPTOS.Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 58B is reset to 0 first, so it is nonzero only when captured with a nonzero Cap1.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    mCONCEPTOS.Item("58B").Total = 0
                    If mCONCEPTOS.Item("58B").Capturado = True Then
                        If mCONCEPTOS.Item("58B").Cap1 <> 0 Then
                            mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                        Else
                            mCONCEPTOS.Item("58B").Total = 0
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 59 charges a daily meal amount for days worked unless the worker's extra data opts
    ''' out; a captured Cap1 overrides the calculation.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim SueldoMinimoDF = gPARAMS02.SalarioMinimoDf
                        Dim _LIMITE_ = SueldoMinimoDF * 2 * 1.2
                        If mCONCEPTOS.Item("59").Capturado = True Then
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            Else
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else
                            Dim _USO_COMEDOR As String = ""
                            Dim row As DataRow()

                            ' Reads uso_comedor from the worker's first extra-data row. A missing
                            ' row or a DBNull leaves an empty string, which does not opt out.
                            row = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                            If row.Length > 0 Then _USO_COMEDOR = IIf(Not IsDBNull(row(0)("uso_comedor")), row(0)("uso_comedor"), "")

                            ' Requires the discount to be enabled in parameters, a positive PERC
                            ' total, and a uso_comedor that does not begin with "N"
                            ' (case-insensitive).
                            If gPARAMS02.DescuentoComedor = True And (mCONCEPTOS.Item("PERC").Total > 0) And Mid(_USO_COMEDOR.Trim.ToUpper, 1, 1) <> "N" Then
                                ' Days are DVIG + DPEND + SEPD minus DAUS, floored at 0.
                                Dim DIAS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                DIAS -= mCONCEPTOS("DAUS").Total
                                DIAS = IIf(DIAS < 0, 0, DIAS)

                                ' Weekly payrolls drop one day and fortnightly payrolls drop two:
                                ' a full week of 7 days with no absences charges 6 × Alimentos.
                                If mPERIODO.TipoNomina = 1 Then 'Semanal
                                    DIAS -= 1
                                End If
                                If mPERIODO.TipoNomina = 2 Then 'Quincenal
                                    DIAS -= 2
                                End If

                                ' A day count of zero or less yields 0 instead of a negative
                                ' charge.
                                mCONCEPTOS.Item("59").Total = IIf(DIAS > 0, gPARAMS02.Alimentos * DIAS, 0)
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 60A is reset to 0, then takes Cap1 only when captured.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                mCONCEPTOS.Item("60A").Total = 0
                If mCONCEPTOS.Item("60A").Capturado = True Then
                    If mCONCEPTOS.Item("60A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        mCONCEPTOS.Item("60A").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 61 is always recomputed: Cap1 counts days of daily salary and Cap2 adds a fixed
    ''' amount. SueldoDiario 200, Cap1 2 and Cap2 50 give 450.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + (.Item("61").Cap2)
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65 takes the first nonzero of Cap1, Cap2, Cap3; all zeros leave Total unchanged.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65A is set only when captured; otherwise Total keeps its prior value.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                If mCONCEPTOS.Item("65A").Capturado = True Then
                    If mCONCEPTOS.Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65B has the same shape as concept 61: Cap1 days times SueldoDiario plus the Cap2
    ''' amount.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65B").Total = (CDbl(.Item("65B").Cap1) * mTRABAJADOR.SueldoDiario) + CDbl(.Item("65B").Cap2)

            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65C copies Cap1 directly to Total.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("65C").Total = CDbl(.Item("65C").Cap1)
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65E copies Cap1 directly to Total.
    ''' </summary>
    Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("65E").Total = CDbl(.Item("65E").Cap1)
            End With

        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 66 is charged only when concept 56 already has a nonzero Total in this run, so d_56
    ''' must be called first.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim _ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                        If .Item("56").Total <> 0 Then

                            ' Captured values take the first nonzero of Cap1, Cap2, Cap3; when all
                            ' are zero, the final branch assigns Cap1, which is 0.
                            If .Item("66").Capturado = True Then
                                If .Item("66").Cap1 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap1
                                ElseIf .Item("66").Cap2 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap2
                                ElseIf .Item("66").Cap3 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap3
                                Else
                                    .Item("66").Total = .Item("66").Cap1
                                End If
                            Else
                                ' Charges nothing once the bimonthly accumulation reaches the
                                ' policy amount. Otherwise the charge is the remainder: policy 150
                                ' with 50 accumulated charges 100.
                                If _ANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin = True Then
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - _ANUALES("66").AcumuladoBimestral
                                    ElseIf mPERIODO.IsBimestreInicio = True Then
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit

                                    Else
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - _ANUALES("66").AcumuladoBimestral
                                    End If
                                Else
                                    .Item("66").Total = 0
                                End If
                            End If
                        Else
                            .Item("66").Total = 0
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 69 copies Cap1 directly to Total.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 73 copies Cap1 directly to Total.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 85 copies Cap1 directly to Total.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 86 copies Cap1 directly to Total.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 99 gets its amount from CLS_CONCEPTO.GetSobreGiro, keyed by worker, current sequence
    ''' and period. The value is stored in Cap1 as well as Total, so it replaces any captured value.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        mCONCEPTOS("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        mCONCEPTOS("99").Total = mCONCEPTOS("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds net pay down to a whole amount and moves the fractional remainder, including the
    ''' worker's AJUSTE_anterior, into AJUS and DEDU. It must run after TOTA, CHEQ and DEDU are
    ''' final.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim _TOTAL As Integer
                ' Workers paid "EFECTIVO" (trimmed, case-insensitive) adjust TOTA; all others
                ' adjust CHEQ.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate rounds toward zero: TOTA 1234.56 plus AJUSTE_anterior 0.30
                    ' gives 1234, so AJUS becomes 0.86 and DEDU grows by 0.86. A negative sum of
                    ' -10.4 gives -10, so AJUS becomes -0.4. _TOTAL is an Integer, so sums beyond
                    ' its range raise an overflow, which the Catch reports.
                    _TOTAL = Decimal.Truncate(CType((.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior), Decimal))
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - _TOTAL
                    .Item("TOTA").Total = _TOTAL
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ' The same truncation applies to CHEQ, and its remainder is added to DEDU.
                    _TOTAL = Decimal.Truncate(CType((.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior), Decimal))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - _TOTAL
                    .Item("CHEQ").Total = _TOTAL
                    .Item("DEDU").Total += .Item("AJUS").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function
End Class
