' Computes the deduction concepts of a payroll run for one worker and period. Each method reads
' and writes entries of the shared concept collection, keyed by concept code such as "53A" or
' "56". Most methods first check Capturado and, when it is set, take a captured amount instead of
' calculating one. Several methods read totals that other concepts must already hold (for example
' "42", "PERC", "DVIG" and "46A"), so callers must run those first, and three methods also add
' into "PGR1". Every method traps its own exceptions and shows the message in a dialog, leaving
' any totals already written.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FIJOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_BRISATIX
#Region "    DEDUCCIONES    "

    ''' <summary>
    ''' Sets the "53A" total from the captured amount, adds it into "PGR1", and records the whole
    ''' total as taxed with zero exempt.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Without a capture the total keeps whatever value it already held on entry.
            If lconcepto("53A").Capturado Then
                lconcepto("53A").Total = lconcepto("53A").Cap1
            End If
            ' Because this uses +=, the method must run only once per calculation of "PGR1": with
            ' "PGR1" at 100 and "53A" at 40 one call gives 140, and a second call gives 180.
            lconcepto("PGR1").Total += lconcepto("53A").Total
            lconcepto("53A").Exento = 0
            lconcepto("53A").Gravado = lconcepto("53A").Total - lconcepto("53A").Exento
        Catch mié As Exception
            ' The error is shown and swallowed, so the caller goes on with any totals written
            ' before the failure.
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & mié.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as "53A": captured amount, added into "PGR1", all taxed and none exempt.
    ''' </summary>
    Public Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lconcepto("53B").Capturado Then
                lconcepto("53B").Total = lconcepto("53B").Cap1
            End If
            ' A repeated call adds this total into "PGR1" again.
            lconcepto("PGR1").Total += lconcepto("53B").Total
            lconcepto("53B").Exento = 0
            lconcepto("53B").Gravado = lconcepto("53B").Total - lconcepto("53B").Exento
        Catch mié As Exception
            MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & mié.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured amount feeds "53C". Unlike "53A" and "53B", it touches neither "PGR1" nor
    ''' the exempt/taxed split.
    ''' </summary>
    Public Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPeriodo As CLS_PERIODO = mPERIODO

            If lconcepto("53C").Capturado Then
                lconcepto("53C").Total = lconcepto("53C").Cap1
            End If
        Catch mié As Exception
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & mié.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "54" and its companion "54A" to the same amount.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lconcepto("54").Capturado Then
                ' A capture with Cap1 of zero leaves both totals unchanged instead of zeroing
                ' them.
                If lconcepto("54").Cap1 <> 0 Then
                    lconcepto("54").Total = lconcepto("54").Cap1
                    lconcepto("54A").Total = lconcepto("54").Cap1
                End If
            Else
                ' Mirrors the total of "42", so "42" must be calculated before this method. For
                ' example, "42" at 350 gives 350 in both "54" and "54A".
                lconcepto("54").Total = lconcepto("42").Total
                lconcepto("54A").Total = lconcepto("42").Total
            End If
        Catch mié As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & mié.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount wins. Otherwise the total comes from the shared CLS_CONCEPTO calculation.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTraba As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCpt As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO

            If mCpt("55").Capturado Then
                mCpt("55").Total = mCpt("55").Cap1
            Else
                ' Worker kardex data is loaded just before the calculation. The calculation
                ' receives company, worker and period keys plus the totals of "PERC", "51", "51A",
                ' "52" and "NOGR", which must already be computed; six arguments are passed as
                ' fixed zeros.
                mTraba.LoadKardexBasico()
                mCpt("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTraba.ClaveCompania, mTraba.Clave, lPeriodo.TipoNomina, lPeriodo.Clave, mCpt("PERC").Total,
                    mCpt("51").Total, mCpt("51A").Total, mCpt("52").Total, 0, 0, 0, 0, 0, 0, mCpt("NOGR").Total)
            End If
        Catch mié As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & mié.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same pattern as "53A" for "55A": captured amount, added into "PGR1", fully taxed.
    ''' </summary>
    Public Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lconcepto("55A").Capturado Then
                lconcepto("55A").Total = lconcepto("55A").Cap1
            End If
            ' Running this twice counts "55A" twice in "PGR1".
            lconcepto("PGR1").Total += lconcepto("55A").Total
            lconcepto("55A").Exento = 0
            lconcepto("55A").Gravado = lconcepto("55A").Total - lconcepto("55A").Exento
        Catch mié As Exception
            MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & mié.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculates "56". A captured amount wins; otherwise the amount depends on the worker's credit
    ''' type, a day count, and either a percentage, a fixed credit value or a factor.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' porcentajeDescuento stays 0 unless a branch sets it, so a failed table lookup gives a
        ' total of zero for types 1 and 4.
        Dim porcentajeDescuento As Double = 0
        Try

            Dim lconcepto As CLS_CONCEPTO
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim INFNUEVO As Double
            ' Number of days in the calendar month of the period's start date, such as 31; it only
            ' scales INFNUEVO.
            Dim vDiasPeriodo As Double = DateTime.DaysInMonth(lPeriodo.FechaInicial.Year, lPeriodo.FechaInicial.Month)
            Dim lFaltas As Double
            Dim lDias As Double = lPeriodo.Dias

            lconcepto = mCONCEPTOS("56")
            ' The first nonzero of Cap1, Cap2 and Cap3 wins; if all three are zero the total is
            ' zero.
            If lconcepto.Capturado Then
                If lconcepto.Cap1 <> 0 Then
                    lconcepto.Total = lconcepto.Cap1
                ElseIf lconcepto.Cap2 <> 0 Then
                    lconcepto.Total = lconcepto.Cap2
                ElseIf lconcepto.Cap3 <> 0 Then
                    lconcepto.Total = lconcepto.Cap3
                Else
                    lconcepto.Total = 0
                End If
            Else
                'MENU DE INFONAVIT STANDARD
                'nuevo calculo total
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    ' Only credit types 1 to 4 are calculated, and any other type leaves the total
                    ' as it was on entry. A Tipo_mov_infonavit of 1 instead forces zero in the
                    ' Else branch.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' genero el ajuste segun infonavit proporcional o no

                        If mTRABAJADOR.InfonavitProporcional = True Then
                            ' In proportional mode the day count is the worker's
                            ' DiasCalculoInfonavit plus the "DFXV" total, floored at zero further
                            ' down.
                            lFaltas = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS("DFXV").Total
                            Dim sql As String
                            Dim algo() As DataRow

                            ' Counts rows in the global absence table for this worker, from the
                            ' credit start date to the period end, for the listed types. Single
                            ' quotes in the key are doubled so they cannot end the filter's string
                            ' literal, and dates go into the filter as dd/MM/yyyy text.
                            sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(lPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            algo = gdtFALTAS.Select(sql)

                            Dim faltasNR As Integer
                            faltasNR = algo.Length

                            ' Incapacity rows of types I, M and T in the same date range are added
                            ' into faltasNR.
                            sql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(lPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            algo = gdtINCAPACIDADES.Select(sql)

                            faltasNR = faltasNR + algo.Length
                            If lFaltas <= 0 Then
                                lFaltas = 0
                            End If
                        Else
                            ' In non-proportional mode the day count is the sum of the seven day
                            ' concepts listed, capped at the period's days. For example,
                            ' 10+2+0+0+0+3+0 = 15 with Dias at 14 gives 14.
                            lFaltas = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total + mCONCEPTOS("DIASZ").Total
                            lFaltas = IIf(lFaltas > lDias, lDias, lFaltas)
                        End If

                        ' para el valor del descuento debemos de buscarlo en base al porcentaje y el salario que gana el trabajador
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then


                            ' Credits granted on or before the fixed cutoff look up the percentage
                            ' in the discount table by salary multiple. Later credits use
                            ' ValorCredito directly as the percentage.
                            If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                Dim importeUMA As Double
                                Dim temp As Double
                                Dim vDescuento() As DataRow
                                ' The divisor is the daily UMA when concept "56" has AplicaUma set
                                ' to "SI", and the minimum wage parameter otherwise.
                                importeUMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                temp = mTRABAJADOR.SueldoIntegrado / importeUMA
                                ' Picks the row whose range holds the multiple, with the lower
                                ' bound exclusive and the upper bound inclusive. For example,
                                ' SueldoIntegrado 600 with divisor 100 gives 6, which matches a
                                ' row with Rango_inferior 5 and Rango_superior 6.
                                vDescuento = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & temp & " AND Rango_superior >= " & temp)
                                If vDescuento.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 selects the matching percent
                                    ' column of the first matched row. Any other value is used as
                                    ' the percentage itself.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        porcentajeDescuento = vDescuento(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        porcentajeDescuento = vDescuento(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        porcentajeDescuento = vDescuento(0)("30%")
                                    Else
                                        porcentajeDescuento = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                porcentajeDescuento = mTRABAJADOR.ValorCredito

                            End If

                            ' Example: 20 percent, SueldoIntegrado 300 and 15 days give 20 * 300 *
                            ' 15 / 100 = 900. INFNUEVO applies the same percentage using the
                            ' calendar month's days instead of the day count.
                            lconcepto.Total = porcentajeDescuento * (mTRABAJADOR.SueldoIntegrado * lFaltas) / 100
                            INFNUEVO = mTRABAJADOR.SueldoIntegrado * vDiasPeriodo * (porcentajeDescuento / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            'Cálculo SMDV

                            Dim SMDV As Double, dle As Double
                            ' ValorCredito is spread over the period's Dias_Bim through the factor
                            ' 2 / Dias_Bim.
                            SMDV = mTRABAJADOR.ValorCredito

                            ' When the credit starts inside the period, SMDV is first replaced by
                            ' that rate times the days from the start date to the period end. For
                            ' example, 600 * 2 / 60 * 10 = 200, and the total formula that follows
                            ' then spreads this 200 again.
                            If mTRABAJADOR.FechaIniciaCredito >= lPeriodo.FechaInicial And mTRABAJADOR.FechaIniciaCredito <= lPeriodo.FechaFinal Then

                                dle = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, lPeriodo.FechaFinal)
                                SMDV = (SMDV * 2 / lPeriodo.Dias_Bim) * dle

                            End If

                            ' Example without that adjustment: ValorCredito 600, Dias_Bim 60 and
                            ' 15 days give 600 * 2 / 60 * 15 = 300.
                            lconcepto.Total = (SMDV * 2 / lPeriodo.Dias_Bim) * lFaltas
                            INFNUEVO = mTRABAJADOR.ValorCredito
                            ' INFNUEVO converts the value to a 30-day rate times the calendar
                            ' month's days, so 600 / 30 * 31 = 620.
                            INFNUEVO = (INFNUEVO / 30) * (vDiasPeriodo)

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            ' A positive FactorSubcidio multiplies ValorCredito. Otherwise the
                            ' daily UMA or the minimum wage does, chosen by AplicaUma as for type
                            ' 1.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim mFactorSbc As Double = gPARAMS02.FactorSubcidio
                                ' Example: factor 100, ValorCredito 3, Dias_Bim 60 and 15 days
                                ' give 100 * 3 * 2 / 60 * 15 = 150.
                                lconcepto.Total = mFactorSbc * mTRABAJADOR.ValorCredito * 2 / lPeriodo.Dias_Bim * lFaltas
                                INFNUEVO = mFactorSbc * (mTRABAJADOR.ValorCredito)
                                INFNUEVO = (INFNUEVO / 30) * (vDiasPeriodo)
                            Else
                                Dim importeUMA As Double
                                importeUMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                lconcepto.Total = importeUMA * mTRABAJADOR.ValorCredito * 2 / lPeriodo.Dias_Bim * lFaltas
                                INFNUEVO = (importeUMA * (mTRABAJADOR.ValorCredito))
                                INFNUEVO = (INFNUEVO / 30) * (vDiasPeriodo)
                            End If

                        End If
                        If lPeriodo.IsBimestreFin Then
                        End If
                    End If
                Else
                    ' A Tipo_mov_infonavit of 1 zeroes the deduction whatever the credit type.
                    lconcepto.Total = 0
                End If
            End If


        Catch mié As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & mié.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado; for example, Cap1
    ''' 0 and Cap2 150 give 150. When all three are zero the total keeps its entry value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lconcepto("56A").Cap1 <> 0 Then
                lconcepto("56A").Total = lconcepto("56A").Cap1
            ElseIf lconcepto("56A").Cap2 <> 0 Then
                lconcepto("56A").Total = lconcepto("56A").Cap2
            ElseIf lconcepto("56A").Cap3 <> 0 Then
                lconcepto("56A").Total = lconcepto("56A").Cap3
            End If

        Catch mié As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & mié.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same first-nonzero rule as "56A", applied to "56C"; all-zero captures leave the total
    ''' unchanged.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lconcepto("56C").Cap1 <> 0 Then
                lconcepto("56C").Total = lconcepto("56C").Cap1
            ElseIf lconcepto("56C").Cap2 <> 0 Then
                lconcepto("56C").Total = lconcepto("56C").Cap2
            ElseIf lconcepto("56C").Cap3 <> 0 Then
                lconcepto("56C").Total = lconcepto("56C").Cap3
            End If
        Catch mié As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & mié.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the captured amount and records the whole total as exempt with nothing taxed, the
    ''' opposite split to "53A".
    ''' </summary>
    Public Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lconcepto("57A").Capturado Then
                lconcepto("57A").Total = lconcepto("57A").Cap1
            End If

            lconcepto("57A").Exento = lconcepto("57A").Total
            lconcepto("57A").Gravado = 0
        Catch mié As Exception
            MessageBox.Show("d_57A_FONACOT2 : " & mié.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculates "58" either from the captured amount or as a union fee that is a factor of salary
    ''' totals or a flat parameter.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            ' The total is reset to zero first, so any path that does not assign it leaves zero
            ' rather than the entry value.
            lconcepto("58").Total = 0
            If lconcepto("58").Capturado Then
                If lconcepto("58").Cap1 <> 0 Then
                    lconcepto("58").Total = lconcepto("58").Cap1
                Else
                    lconcepto("58").Total = 0
                End If
            Else
                ' The fee is calculated only when the period category starts with "S", the
                ' worker's CategoriaFactor is "S", and the four "46" concepts total zero.
                If Mid(lPeriodo.Categoria, 1, 1) = "S" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If lconcepto("46A").Total + lconcepto("46B").Total + lconcepto("46C").Total + lconcepto("46D").Total = 0 Then
                            If mTRABAJADOR.CuotaSindPuesto <> 0 Then
                                ' The base is the sum of "01", "02", "20" and "02A" through "02K",
                                ' all of which must already be calculated.
                                Dim sueldoakiver As Double = lconcepto("01").Total + lconcepto("02").Total + lconcepto("20").Total
                                ' agregamos la suma de los nuevos percepciones graves
                                sueldoakiver += lconcepto("02A").Total + lconcepto("02B").Total + lconcepto("02C").Total
                                sueldoakiver += lconcepto("02D").Total + lconcepto("02E").Total + lconcepto("02F").Total
                                sueldoakiver += lconcepto("02G").Total + lconcepto("02H").Total + lconcepto("02I").Total
                                sueldoakiver += lconcepto("02J").Total + lconcepto("02K").Total

                                ' Example: a base of 5000 with CuotaSindPuesto 0.01 gives 50. A
                                ' worker with zero CuotaSindPuesto pays the flat
                                ' CuotaSindicalMonto instead.
                                lconcepto("58").Total = sueldoakiver * mTRABAJADOR.CuotaSindPuesto

                            Else

                                lconcepto("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                        End If
                    End If

                End If
            End If
        Catch mié As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & mié.Message)
        End Try
    End Function
    ''' <summary>
    ''' Calculates "58A" from the captured amount or from the InscripcionSindical parameter.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lconcepto("58A").Capturado Then
                If lconcepto("58A").Cap1 <> 0 Then
                    lconcepto("58A").Total = lconcepto("58A").Cap1
                Else
                    lconcepto("58A").Total = 0
                End If
            Else

                ' Charged only to "S" workers whose annual "PERC" accumulation is zero. VB's And
                ' evaluates both sides, so annual "PERC" is read for every worker. The total is
                ' not reset first, so when the condition fails it keeps its entry value.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                    lconcepto("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If
        Catch mié As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & mié.Message)
        End Try
    End Function
    ''' <summary>
    ''' The total is reset to zero, then replaced by the captured Cap1 when Capturado is set.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO


            lconcepto("58B").Total = 0
            If lconcepto("58B").Capturado Then
                lconcepto("58B").Total = lconcepto("58B").Cap1
            End If
        Catch mié As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & mié.Message)
        End Try
    End Function
    ''' <summary>
    ''' Calculates "58C". The total is reset to zero, then set from the capture or, for "S" workers,
    ''' from salary and days.
    ''' </summary>
    Public Function d_58C_CUOTA_POR_PORCENTAJE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            lconcepto("58C").Total = 0
            If lconcepto("58C").Capturado Then
                lconcepto("58C").Total = lconcepto("58C").Cap1
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' Applies only in a period that closes a month. The amount is 2 percent of
                    ' daily salary times the "DVIG" plus "DVAC" days, so 200 * 30 * 0.02 = 120.
                    If lPeriodo.IsMesFin Then
                        Dim meDiasVIg As Double
                        Dim mSalDiarioInt As Double
                        meDiasVIg = lconcepto("DVIG").Total + lconcepto("DVAC").Total
                        mSalDiarioInt = lANUALES("DVIG").AcumuladoMensual
                        lconcepto("58C").Total = lTrabajador.SueldoDiario * meDiasVIg * 0.02
                    End If
                End If
            End If
        Catch mié As Exception
            MessageBox.Show("d_58C_CUOTA_POR_PORCENTAJE_ : " & mié.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculates "59" as a per-day charge times a day count, unless a capture overrides it.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim mUMA As Double = IIf(lconcepto("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mUMA = mUMA * 2 * 1.2
            Dim mDiasPer As Integer = mPERIODO.Dias
            Dim mDesComedor As String
            Dim Q() As DataRow
            Dim mTotalFaltas As Integer

            ' The total is reset to zero, so a worker excluded below owes nothing.
            lconcepto("59").Total = 0
            If lconcepto("59").Capturado Then
                lconcepto("59").Total = lconcepto("59").Cap1
            Else
                ' The day count is "DVIG" + "DIASC" + "DIASZ" + "DVAC", capped at the period's
                ' days, then "DPEND" is added and the result is floored at zero. For example, 15
                ' capped at 14, plus a "DPEND" of -2, gives 12. The Integer variable rounds
                ' fractional totals on assignment.
                mTotalFaltas = lconcepto("DVIG").Total + lconcepto("DIASC").Total + lconcepto("DIASZ").Total + lconcepto("DVAC").Total
                mTotalFaltas = IIf(mTotalFaltas > mDiasPer, mDiasPer, mTotalFaltas)
                mTotalFaltas = mTotalFaltas + mCONCEPTOS("DPEND").Total
                mTotalFaltas = IIf(mTotalFaltas < 0, 0, mTotalFaltas)
                ' The day count is written into Cap2 of "59", so it stays readable after the
                ' calculation.
                lconcepto("59").Cap2 = mTotalFaltas

                'descuento de comedor
                mDesComedor = ""
                ' The worker's row in the extra-data table supplies uso_comedor. A missing row or
                ' a DBNull leaves an empty string.
                Q = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & lTrabajador.Clave.Trim.Replace("'", "''") & "'")
                If Q.Length > 0 Then mDesComedor = IIf(Not IsDBNull(Q(0)("uso_comedor")), Q(0)("uso_comedor"), "")
                ' The charge applies when the global switch is on and the value does not start
                ' with N in either case, so an empty value does not block it. Example: Alimentos
                ' 40 times 12 days = 480.
                If gPARAMS02.DescuentoComedor = True And Mid(mDesComedor.Trim.ToUpper, 1, 1) <> "N" Then
                    lconcepto("59").Total = gPARAMS02.Alimentos * mTotalFaltas
                End If
            End If
        Catch mié As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & mié.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets "60" from the capture, or charges new hires in the period.
    ''' </summary>
    Public Function d_60_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPeriodo As CLS_PERIODO = mPERIODO

            If lconcepto("60").Capturado Then
                lconcepto("60").Total = lconcepto("60").Cap1
            Else
                ' Only a worker whose hire date falls inside the period is charged; other workers
                ' keep the entry value.
                If lTrabajador.FechaIngreso >= lPeriodo.FechaInicial And lTrabajador.FechaIngreso <= lPeriodo.FechaFinal Then
                    ' The charge is three daily salaries capped at 350: a salary of 100 gives 300,
                    ' and a salary of 150 gives 450, which is capped to 350.
                    lconcepto("60").Total = IIf(lTrabajador.SueldoDiario * 3 < 350, lTrabajador.SueldoDiario * 3, 350)
                End If
            End If
        Catch mié As Exception
            MessageBox.Show("d_60_UNIFORME_ : " & mié.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only a captured amount feeds "60A"; otherwise the total is left untouched.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lconcepto("60A").Capturado Then
                lconcepto("60A").Total = lconcepto("60A").Cap1
            End If
        Catch mié As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & mié.Message)
        End Try
    End Function
    ''' <summary>
    ''' Always calculated, whatever Capturado says: daily salary times Cap1, plus Cap2. For example,
    ''' 200 * 3 + 50 = 650.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lConcepto As CLS_COLLECTION_CONCEPTOS
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            lConcepto = mCONCEPTOS

            lConcepto("61").Total = (lTrabajador.SueldoDiario * lConcepto("61").Cap1) + lConcepto("61").Cap2

        Catch mié As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & mié.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured amount feeds "63A"; otherwise the total is left untouched.
    ''' </summary>
    Public Function d_63A_PRESTAMO_PERSONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lConcepto As CLS_COLLECTION_CONCEPTOS
            lConcepto = mCONCEPTOS

            If lConcepto("63A").Capturado Then
                lConcepto("63A").Total = lConcepto("63A").Cap1
            End If
        Catch mié As Exception
            MessageBox.Show("d_63A_PRESTAMO_PERSONAL_ : " & mié.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 regardless of Capturado. When all three are
    ''' zero the total keeps its entry value.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lconcepto("65").Cap1 <> 0 Then
                lconcepto("65").Total = lconcepto("65").Cap1
            ElseIf lconcepto("65").Cap2 <> 0 Then
                lconcepto("65").Total = lconcepto("65").Cap2
            ElseIf lconcepto("65").Cap3 <> 0 Then
                lconcepto("65").Total = lconcepto("65").Cap3
            End If

        Catch mié As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & mié.Message)
        End Try
    End Function

#End Region


End Class
