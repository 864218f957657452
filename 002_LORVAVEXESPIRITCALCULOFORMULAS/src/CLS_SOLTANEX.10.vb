' Computes the deduction concepts of one worker's payroll for one period by reading and rewriting
' entries of a shared concept collection keyed by code. Each function follows the same shape: when
' a concept is flagged Capturado its Total comes from the captured fields Cap1 to Cap3, and
' otherwise it is derived from the worker, the period, the totals of other concepts, the global
' parameter object gPARAMS02 and global DataTables such as gdtFALTAS or gdtDATOsEXTRAS. Functions
' that read other concepts' totals ("42", "PERC", "DVIG", the "02" family and others) depend on
' those concepts having been computed earlier in the run. Several functions add their amount into
' the "PGR1" accumulator with +=, so each must run at most once per calculation. Errors are caught
' per function and shown in a message box, and any updates made before the failure remain in the
' collection.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_MEMORIAS

Partial Public Class CLS_SOLTANEX
    Implements FORMULAS.I_FORMULARIO


#Region " DEDUCCIONES "


    ''' <summary>
    ''' Uses Cap1 as the Total of "53A" when it is captured, and otherwise keeps the Total it
    ''' already holds. It then adds that amount to the "PGR1" accumulator and marks the concept
    ''' fully taxed, with Exento 0 and Gravado equal to Total. For example, a captured Cap1 of 120
    ''' adds 120 to "PGR1" and leaves Gravado at 120.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If

                .Item("PGR1").Total += .Item("53A").Total
                .Item("53A").Exento = 0
                .Item("53A").Gravado = .Item("53A").Total - .Item("53A").Exento
            End With


        Catch ex As Exception
            ' When a step fails, only the message with the function name is shown and the function
            ' stops; an addition already made to "PGR1" is not rolled back.
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as the "53A" routine, applied to "53B": the captured Cap1 or the
    ''' existing Total is added to "PGR1", and the whole amount is reported as taxed.
    ''' </summary>
    Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
                .Item("PGR1").Total += .Item("53B").Total
                .Item("53B").Exento = 0
                .Item("53B").Gravado = .Item("53B").Total - .Item("53B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets "53C" from Cap1 only when it is captured. Unlike "53A" and "53B", it leaves "PGR1" and
    ''' the exempt/taxed split untouched, and an uncaptured "53C" keeps its previous Total.
    ''' </summary>
    Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gives "54" and its companion "54A" the same amount. A captured nonzero Cap1 is used; when
    ''' the concept is not captured, the Total of concept "42" is copied, so "42" must already be
    ''' computed. For example, a "42" Total of 150 sets both to 150.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS


                If .Item("54").Capturado Then
                    ' A captured "54" whose Cap1 is zero changes neither "54" nor "54A", so both
                    ' keep their prior totals.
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
        End Try
    End Function
    ''' <summary>
    ''' Uses Cap1 for "55" when it is captured. Otherwise it loads the worker's basic kardex and
    ''' delegates the amount to CLS_CONCEPTO.CalculaPensionAlimenticia, passing company, worker,
    ''' payroll type, period key and the totals of "PERC", "51", "51A", "52" and "NOGR". All of
    ''' those concepts must therefore be computed before this function runs.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            mTRABAJADOR.LoadKardexBasico()
                            ' Inside the nested With blocks, the unqualified .TipoNomina and
                            ' .Clave bind to the innermost one, mPERIODO, so they are the period's
                            ' payroll type and key, not the worker's. The six middle arguments are
                            ' passed as literal zeros.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania,
                                                                                    mTRABAJADOR.Clave,
                                                                                    .TipoNomina, .Clave,
                                                                                    mCONCEPTOS.Item("PERC").Total,
                                                                                    mCONCEPTOS.Item("51").Total,
                                                                                    mCONCEPTOS.Item("51A").Total,
                                                                                    mCONCEPTOS.Item("52").Total,
                                                                                    0,
                                                                                    0,
                                                                                    0,
                                                                                    0,
                                                                                    0,
                                                                                    0,
                                                                                    mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies the "53A" steps to "55A": Cap1 when captured, otherwise the existing Total, then an
    ''' addition to "PGR1" and a split that is fully taxed.
    ''' </summary>
    Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("55A").Capturado Then
                    .Item("55A").Total = .Item("55A").Cap1
                End If
                .Item("PGR1").Total += .Item("55A").Total
                .Item("55A").Exento = 0
                .Item("55A").Gravado = .Item("55A").Total - .Item("55A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the housing-credit deduction "56". Captured values take precedence. Otherwise the
    ''' result depends on the worker's movement type and credit type, and on a count of discount
    ''' days taken either from the worker's proportional setting or from this period's day concepts.
    ''' Credit types 1 and 4 apply a percentage of SueldoIntegrado, type 2 prorates a fixed amount
    ''' over the bimester days, and type 3 prorates ValorCredito times a factor.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dias_desconto As Double
        Dim valor_bimestral As Double
        Dim rows As DataRow()
        Dim rango As String
        Dim total_faltas As Integer
        Dim dias_mes As Double
        Dim dias_mes_natural As Double
        Dim UMA_SMDF As Double
        Dim sdiintegr_UMA_SMDF As Double
        Dim Val_credito_por As Double = 0

        Try

            ' dias_mes_natural is the calendar length of the month in which the period starts, for
            ' example 30 for a period starting in April. dias_mes is the period's own day count
            ' and caps the non-proportional discount days.
            dias_mes_natural = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
            dias_mes = mPERIODO.Dias
            With mCONCEPTOS.Item("56")
                ' For a captured "56", the first nonzero among Cap1, Cap2 and Cap3 becomes the
                ' Total, and the Total is 0 when all three are zero.
                If (.Capturado) Then
                    If Not .Cap1 = 0.0 Then
                        .Total = .Cap1
                    Else
                        If Not .Cap2 = 0.0 Then
                            .Total = .Cap2
                        Else
                            If Not .Cap3 = 0.0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0.0
                            End If
                        End If
                    End If
                Else
                    ' A Tipo_mov_infonavit of 1 zeroes the deduction. For any credit type other
                    ' than 1 to 4, the uncaptured Total is left as it was.
                    If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                        .Total = 0
                    Else
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                            If mTRABAJADOR.InfonavitProporcional Then
                                ' In proportional mode, the discount days are the worker's
                                ' DiasCalculoInfonavit plus the "DFXV" total, floored at zero. The
                                ' two Select filters count the worker's absence rows (types F, O,
                                ' P, R, S) and disability rows (types I, M, T) dated from the
                                ' credit start to the period end into total_faltas.
                                dias_desconto = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total
                                rango = "(cve146='" & Trim(mTRABAJADOR.Clave) & "') and " & "(fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and " & "(tipo IN ('F','O','P','R','S'))"
                                rows = gdtFALTAS.Select(rango)
                                total_faltas = rows.Length
                                rango = "(CLAVE_TRABAJADOR='" & Trim(mTRABAJADOR.Clave) & "') and " & "(FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and " & "(tipo in (" & "'I','M','T'" & "))"
                                rows = gdtINCAPACIDADES.Select(rango)
                                total_faltas += rows.Length
                                If dias_desconto <= 0 Then dias_desconto = 0
                            Else
                                ' In non-proportional mode, the discount days are the sum of the
                                ' period's day concepts, capped at the period length. For example,
                                ' DVIG 14, DVAC 2 and DFXV 1 on a 15-day period give 17, which is
                                ' capped to 15.
                                dias_desconto = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DIASZ").Total
                                dias_desconto = IIf(dias_desconto > dias_mes, dias_mes, dias_desconto)
                            End If
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                ' Credits granted on or before the cutoff date use a table rate.
                                ' SueldoIntegrado is divided by UMA_Diario when the concept's
                                ' AplicaUma is "SI", and by SalarioMinimoDf otherwise. The result
                                ' selects the gdtDESCUENTOsINFONAVIT row whose range has an
                                ' exclusive lower bound and an inclusive upper bound around that
                                ' ratio.
                                If mTRABAJADOR.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                                    UMA_SMDF = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    sdiintegr_UMA_SMDF = mTRABAJADOR.SueldoIntegrado / UMA_SMDF

                                    rows = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & sdiintegr_UMA_SMDF & " AND " & "Rango_superior >= " & sdiintegr_UMA_SMDF)
                                    If rows.Length > 0 Then
                                        ' A ValorCredito of 20, 25 or 30 picks the matching
                                        ' percentage column of that row, and any other value is
                                        ' used as the percentage directly. When no row matches,
                                        ' Val_credito_por stays 0 and the deduction becomes 0.
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            Val_credito_por = rows(0)("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            Val_credito_por = rows(0)("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            Val_credito_por = rows(0)("30%")
                                        Else
                                            Val_credito_por = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    Val_credito_por = mTRABAJADOR.ValorCredito
                                End If
                                ' Applies the percentage to the integrated salary over the
                                ' discount days. For example, 20 percent of a SueldoIntegrado of
                                ' 500 over 15 days gives 20 * 500 * 15 / 100 = 1500.
                                .Total = Val_credito_por * (mTRABAJADOR.SueldoIntegrado * dias_desconto) / 100
                                valor_bimestral = mTRABAJADOR.SueldoIntegrado * dias_mes_natural * (Val_credito_por / 100)

                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                valor_bimestral = mTRABAJADOR.ValorCredito
                                ' When the credit starts inside this period, the discount days
                                ' are the days from its start to the period end.
                                If (mTRABAJADOR.FechaIniciaCredito >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIniciaCredito <= mPERIODO.FechaFinal) Then
                                    ' DateDiff counts day boundaries, so a credit that starts on
                                    ' the period's last day gives 0 days. In this case the
                                    ' start-date count replaces the discount days worked out
                                    ' above.
                                    Dim dias_periodo As Double = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mPERIODO.FechaFinal)
                                    dias_desconto = dias_periodo
                                End If
                                ' For type 2, ValorCredito is doubled, spread over the period's
                                ' bimester days, and multiplied by the discount days. For example,
                                ' 1000 * 2 / 60 * 15 = 500.
                                .Total = valor_bimestral * 2 / mPERIODO.Dias_Bim * dias_desconto
                                valor_bimestral = mTRABAJADOR.ValorCredito
                                valor_bimestral = valor_bimestral / 30 * dias_mes_natural
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' For type 3, ValorCredito is multiplied by FactorSubcidio when
                                ' that factor is positive, and otherwise by the same UMA_Diario or
                                ' SalarioMinimoDf choice used above; it is then prorated as for
                                ' type 2. For example, with factor 100, ValorCredito 15, Dias_Bim
                                ' 61 and 15 days, the result is 100 * 15 * 2 / 61 * 15 ≈ 737.70.
                                If gPARAMS02.FactorSubcidio > 0 Then
                                    Dim factor As Double = gPARAMS02.FactorSubcidio
                                    .Total = factor * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * dias_desconto
                                    valor_bimestral = factor * mTRABAJADOR.ValorCredito
                                    valor_bimestral = valor_bimestral / 30 * dias_mes_natural
                                Else
                                    UMA_SMDF = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                    .Total = UMA_SMDF * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * dias_desconto
                                    valor_bimestral = UMA_SMDF * mTRABAJADOR.ValorCredito
                                    valor_bimestral = valor_bimestral / 30 * dias_mes_natural
                                End If
                            End If
                            If mPERIODO.IsBimestreFin Then

                            End If

                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets "56A" to the first nonzero among Cap1, Cap2 and Cap3, whatever the Capturado flag says.
    ''' When all three are zero, the existing Total is kept.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If Not .Item("56A").Cap1 = 0.0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf Not .Item("56A").Cap2 = 0.0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf Not .Item("56A").Cap3 = 0.0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Picks the first nonzero value among Cap1, Cap2 and Cap3 for "56C" in the same way as "56A",
    ''' and keeps the prior Total when all three are zero.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If Not .Item("56C").Cap1 = 0.0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf Not .Item("56C").Cap2 = 0.0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf Not .Item("56C").Cap3 = 0.0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets "57A" from Cap1 when it is captured, and otherwise keeps its Total. The amount is
    ''' reported as fully exempt with Gravado 0, which is the reverse of the "53A" split, and it is
    ''' not added to "PGR1".
    ''' </summary>
    Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("57A").Capturado Then
                    .Item("57A").Total = .Item("57A").Cap1
                End If
                .Item("57A").Exento = .Item("57A").Total
                .Item("57A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_57A_FONACOT2 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes union dues "58". The Total is reset to 0 first, so an uncaptured worker who does
    ''' not qualify ends at zero. To qualify, the period Categoria must start with "S", the worker's
    ''' CategoriaFactor must be "S", and the totals of "46A" to "46D" must add up to zero. A nonzero
    ''' CuotaSindPuesto is then applied as a rate on salary concepts, and otherwise the flat
    ''' CuotaSindicalMonto is charged.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        .Item("58").Total = 0
                        If .Item("58").Capturado Then
                            If Not .Item("58").Cap1 = 0.0 Then
                                .Item("58").Total = .Item("58").Cap1
                            Else
                                .Item("58").Total = 0
                            End If
                        Else
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                                    If .Item("46A").Total + .Item("46B").Total + .Item("46C").Total + .Item("46D").Total = 0 Then

                                        If mTRABAJADOR.CuotaSindPuesto <> 0 Then
                                            ' Adds up the salary concepts "01", "02", "20" and
                                            ' "02A" to "02K", all of which must be computed before
                                            ' this function runs.
                                            Dim percepciones_sueldo As Double = .Item("01").Total + .Item("02").Total + .Item("20").Total
                                            percepciones_sueldo += .Item("02A").Total + .Item("02B").Total + .Item("02C").Total
                                            percepciones_sueldo += .Item("02D").Total + .Item("02E").Total + .Item("02F").Total
                                            percepciones_sueldo += .Item("02G").Total + .Item("02H").Total + .Item("02I").Total
                                            percepciones_sueldo += .Item("02J").Total + .Item("02K").Total

                                            ' For example, salary concepts totalling 3000 with a
                                            ' CuotaSindPuesto of 0.01 give 30.
                                            .Item("58").Total = percepciones_sueldo * mTRABAJADOR.CuotaSindPuesto
                                        Else
                                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the union enrolment fee "58A". A captured Cap1 is used, and a captured zero gives zero.
    ''' An uncaptured worker whose CategoriaFactor is "S" and whose annual "PERC" accumulation is
    ''' still 0 is charged the flat InscripcionSindical. Any other uncaptured worker keeps the prior
    ''' Total, because this function does not reset it.
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("58A").Capturado Then

                    If Not .Item("58A").Cap1 = 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets "58B" to 0 and then takes Cap1 only when it is captured, so an uncaptured "58B"
    ''' always ends at zero.
    ''' </summary>
    Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO
                With mCONCEPTOS
                    .Item("58B").Total = 0
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Resets "58C" to 0 and uses Cap1 when it is captured. Otherwise a worker whose
    ''' CategoriaFactor is "S" is charged only in a period that ends the month, as SueldoDiario
    ''' times the period's DVIG plus DVAC days times 0.02. For example, 400 * (28 + 2) * 0.02 = 240.
    ''' </summary>
    Function d_58C_CUOTA_POR_PORCENTAJE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            .Item("58C").Total = 0
                            If .Item("58C").Capturado Then
                                .Item("58C").Total = .Item("58C").Cap1
                            Else
                                If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                                    If mPERIODO.IsMesFin Then

                                        Dim new_vac, new_dvig As Double
                                        new_vac = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total
                                        new_dvig = mANUALES.Item("DVIG").AcumuladoMensual
                                        .Item("58C").Total = mTRABAJADOR.SueldoDiario * new_vac * 0.02
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_58C_CUOTA_POR_PORCENTAJE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the dining deduction "59". It resets the Total, uses Cap1 when captured, and
    ''' otherwise multiplies gPARAMS02.Alimentos by a day count. The charge applies only when
    ''' DescuentoComedor is on and the worker's uso_comedor in gdtDATOsEXTRAS does not start with
    ''' "N"; a missing row or a null value counts as using the dining room.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim UMA_SMDF As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim SCveds_segurosocial As Double = UMA_SMDF * 2 * 1.2

                        Dim uso_comedor As String
                        Dim rows As DataRow()
                        Dim sum_dias As Integer
                        Dim dias_mes As Integer = mPERIODO.Dias

                        .Item("59").Total = 0
                        If .Item("59").Capturado Then
                            .Item("59").Total = .Item("59").Cap1
                        Else
                            ' Caps the sum of DVIG, DIASC, DIASZ and DVAC at the period days, then
                            ' adds DPEND (which may push past the cap or reduce the count) and
                            ' floors the result at 0. For example, on a 15-day period with DVIG 15
                            ' and DVAC 1, the 16 is capped to 15; a DPEND of -2 brings it to 13,
                            ' which at an Alimentos of 20 gives 260.
                            sum_dias = .Item("DVIG").Total + .Item("DIASC").Total + .Item("DIASZ").Total + .Item("DVAC").Total
                            sum_dias = IIf(sum_dias > dias_mes, dias_mes, sum_dias)
                            sum_dias += mCONCEPTOS.Item("DPEND").Total
                            sum_dias = IIf(sum_dias < 0, 0, sum_dias)
                            ' Cap2 is overwritten here with the computed day count, so after an
                            ' uncaptured run it holds days, not a captured value.
                            .Item("59").Cap2 = sum_dias
                            uso_comedor = ""
                            rows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim() & "'")
                            If rows.Length > 0 Then
                                uso_comedor = IIf(Not IsDBNull(rows(0)("uso_comedor")), rows(0)("uso_comedor"), "")
                            End If
                            If gPARAMS02.DescuentoComedor And Not Mid(uso_comedor.Trim().ToUpper(), 1, 1) = "N" Then
                                .Item("59").Total = gPARAMS02.Alimentos * sum_dias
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
    ''' Uses Cap1 for the uniform deduction "60" when it is captured. Otherwise "60" is charged only
    ''' when the hire date falls inside the period, as the smaller of three daily salaries and 350.
    ''' For example, a daily salary of 100 gives 300, and a daily salary of 150 gives 350. In all
    ''' other cases the prior Total stays.
    ''' </summary>
    Function d_60_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                  ByVal mPERIODO As CLS_PERIODO,
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("60").Capturado Then
                            .Item("60").Total = .Item("60").Cap1
                        Else
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                .Item("60").Total = IIf(mTRABAJADOR.SueldoDiario * 3 < 350, mTRABAJADOR.SueldoDiario * 3, 350)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_UNIFORME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "60A" from Cap1 only when it is captured, and leaves it unchanged otherwise.
    ''' </summary>
    Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always recomputes "61", ignoring the Capturado flag: Cap1 is taken as a number of daily
    ''' salaries and Cap2 is added as a fixed amount. For example, a daily salary of 300 with Cap1 2
    ''' and Cap2 100 gives 700.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "63A" from Cap1 only when it is captured, and leaves it unchanged otherwise.
    ''' </summary>
    Function d_63A_PRESTAMO_PERSONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63A").Capturado Then
                    .Item("63A").Total = .Item("63A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63A_PRESTAMO_PERSONAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first nonzero among Cap1, Cap2 and Cap3 for "65", whatever the Capturado flag says,
    ''' and keeps the existing Total when all three are zero.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("65").Cap1 = 0.0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf Not .Item("65").Cap2 = 0.0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf Not .Item("65").Cap3 = 0.0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region


End Class
