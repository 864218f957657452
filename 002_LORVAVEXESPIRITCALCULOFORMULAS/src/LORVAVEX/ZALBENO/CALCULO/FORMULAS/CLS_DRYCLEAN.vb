' Computes the deduction concepts of a payroll run for one worker and one period. Each method
' reads and writes entries of the shared concept collection, keyed by concept code. Most methods
' first honor a captured value: Cap1 when Capturado is set, or the first non-zero of Cap1, Cap2
' and Cap3. Only otherwise do they derive the total from the worker, the period, the annual
' accumulations and global tables and parameters. Several methods read totals that must already be
' in place: d_66 reads concept 56 set by d_56_CreditoInfonavit, d_55 reads PERC, 51, 51A and 52,
' and d_58 and d_59 read 46A to 46D. Every method catches its own exceptions and shows them in a
' message box, leaving totals as they stood when the failure happened.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
#Region "Imports"
Imports LORVAVEX.ZALBENO.MOD_TABLAS
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Imports System.Data.SqlClient

Imports LORVAVEX.MINETRA.CONSOFT_LOGIC

#End Region

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_DRYCLEAN : Implements I_FORMULARIO


        ''' <summary>
        ''' Uses Cap1 when concept 55 is marked as captured. Otherwise it delegates to
        ''' CLS_CONCEPTO.CalculaPensionAlimenticia with the company key, worker key, payroll type,
        ''' period key and the current totals of PERC, 51, 51A and 52, passing zero for the five
        ''' remaining arguments. Like every method here it returns nothing and works only through
        ''' the concept items.
        ''' </summary>
        Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mPERIODO

                            If mCONCEPTOS.Item("55").Capturado = True Then
                                mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                            Else
                                ' LoadKardexBasico is called only on the computed path, just
                                ' before the shared calculation, so a captured value skips this
                                ' load.
                                mTRABAJADOR.LoadKardexBasico()

                                mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0)

                            End If

                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Unlike d_55, a concept 55A that is not captured keeps whatever Total it already had. In
        ''' both cases that total is then added into PGR1 and treated as fully taxable.
        ''' </summary>
        Public Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


            Try
                With mCONCEPTOS
                    If mCONCEPTOS.Item("55A").Capturado = True Then
                        mCONCEPTOS.Item("55A").Total = mCONCEPTOS.Item("55A").Cap1
                    End If

                    ' Accumulates instead of assigning, so each call adds 55A again. For example,
                    ' PGR1 at 100 with 55A at 40 gives 140, and a second call on the same
                    ' collection gives 180.
                    .Item("PGR1").Total += .Item("55A").Total
                    ' Exento is forced to zero before Gravado is derived, so Gravado always equals
                    ' Total.
                    .Item("55A").Exento = 0
                    .Item("55A").Gravado = .Item("55A").Total - .Item("55A").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets the Total of concept 56. A captured concept takes the first non-zero of Cap1, Cap2
        ''' and Cap3, or zero. Otherwise a worker with Tipo_mov_infonavit 1 gets zero, and credit
        ''' types 1 to 4 compute a charge over a day count. Types 1 and 4 apply a percentage to
        ''' SueldoIntegrado, type 2 charges the fixed ValorCredito, and type 3 uses
        ''' gPARAMS02.SalarioMinimoDf times ValorCredito. Any other credit type leaves Total
        ''' unchanged.
        ''' </summary>
        Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                With mPERIODO
                    Dim mANT As CLS_COLLECTION_CONCEPTOS
                    Dim mINFONAVIT As CLS_CONCEPTO

                    Dim mD30 As Double
                    Dim mDIAS As Double

                    Dim mVlrDescto_1 As Double = 0
                    Dim mValorUdi As Double
                    Dim Mfila() As Data.DataRow
                    Dim Mfila_ As Data.DataRow()
                    Dim Mdias_Bimestre As Double
                    Dim mCdgMonetario As String
                    Dim mCdgInfonavit As String
                    Dim mSemanas As Double
                    Dim mExtra As Double
                    Dim mDifCredito As Double
                    Dim mTotalXDias As Double
                    Dim mFaltas As Integer
                    Dim mFechaIni As Date
                    Dim mFechaFin As Date


                    ' mANT is the annual collection passed in. The type 3 month-end check reads
                    ' the monthly accumulations of DVIG, SEPD and 56 from it.
                    mANT = mANUALES

                    Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR


                    mD30 = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                    mINFONAVIT = mCONCEPTOS.Item("56")

                    ' The captures are checked in priority order. For example, Cap1 0, Cap2 350
                    ' and Cap3 500 give a Total of 350.
                    If mINFONAVIT.Capturado = True Then

                        If mINFONAVIT.Cap1 <> 0 Then
                            mINFONAVIT.Total = mINFONAVIT.Cap1
                        Else
                            If mINFONAVIT.Cap2 <> 0 Then
                                mINFONAVIT.Total = mINFONAVIT.Cap2
                            Else
                                If mINFONAVIT.Cap3 <> 0 Then
                                    mINFONAVIT.Total = mINFONAVIT.Cap3
                                Else
                                    mINFONAVIT.Total = 0
                                End If
                            End If
                        End If

                    Else
                        If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                            mINFONAVIT.Total = 0
                        Else
                            ' Only credit types 1, 2, 3 and 4 reach a calculation. For any other
                            ' value the previous Total of concept 56 stays in place.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                ' Proportional mode starts from DiasCalculoInfonavit plus DFXV. It
                                ' subtracts one day for each absence row in gdtFALTAS of type F,
                                ' O, P, R or S, and for each row in gdtINCAPACIDADES of type I, M
                                ' or T. Both counts cover the credit start date through the period
                                ' end date.
                                If mTRABAJADOR.InfonavitProporcional = True Then


                                    mDIAS = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total


                                    'Consulta
                                    Dim query As String
                                    ' The DataTable.Select filter embeds the trimmed worker key
                                    ' and dd/MM/yyyy dates as literals. Only the number of rows
                                    ' returned is used.
                                    query = "(cve146='" & mTRA.Clave.Trim & "') and " & _
                                    "(fha194>='" & Format(mTRA.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                    "fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                    Mfila_ = gdtFALTAS.Select(query)
                                    mFaltas = Mfila_.Length

                                    query = "(CLAVE_TRABAJADOR='" & mTRA.Clave.Trim & "') and " & _
                                    "(FECHA>='" & Format(mTRA.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                    "FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                    Mfila_ = gdtINCAPACIDADES.Select(query)
                                    mFaltas += Mfila_.Length

                                    ' For example, 15 days plus a DFXV of 0, minus 3 absence rows
                                    ' and 1 incapacity row, leaves 11. Two days minus 4 rows would
                                    ' fall below zero and is clamped to 0 on the next line.
                                    mDIAS -= mFaltas

                                    If mDIAS <= 0 Then mDIAS = 0


                                Else
                                    ' Non-proportional mode sums the period's DVIG, DVAC, DIASC,
                                    ' DPEND, SEPD and DFXV totals and subtracts DAUS. This branch
                                    ' has no clamp, so the day count can fall below zero when DAUS
                                    ' exceeds the other days.
                                    mDIAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + _
                                                mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total
                                    mDIAS -= mCONCEPTOS.Item("DAUS").Total
                                End If

                                ' Mdias_Bimestre feeds only mExtra, which is scaled by it relative
                                ' to 30.
                                Mdias_Bimestre = mTRABAJADOR.DiasTopeInfonavit

                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                    ' For grant dates on or before the fixed date literal, the
                                    ' percentage comes from gdtDESCUENTOsINFONAVIT. The row is
                                    ' chosen by SueldoIntegrado divided by the value from
                                    ' GetSalarioMinimo_, where Rango_inferior < ratio <=
                                    ' Rango_superior. ValorCredito of 20, 25 or 30 picks that
                                    ' row's matching column, and any other ValorCredito is used as
                                    ' the percentage itself. For example, 600 / 200 = 3 matches a
                                    ' row bounded by 2 and 3. Later grants use ValorCredito
                                    ' directly.
                                    If mTRA.FechaOtorgamiento <= "30/1/1998" Then
                                        mValorUdi = GetSalarioMinimo_(mTRA, mPERIODO)

                                        mSemanas = mTRA.SueldoIntegrado / mValorUdi

                                        Mfila_ = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mSemanas & " AND " & "Rango_superior >= " & mSemanas)

                                        ' When no table row matches, mVlrDescto_1 keeps its
                                        ' initial 0, so the Total computed below is 0.
                                        If Mfila_.Length > 0 Then

                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                mVlrDescto_1 = Mfila_(0).Item("20%")
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                mVlrDescto_1 = Mfila_(0).Item("25%")
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                mVlrDescto_1 = Mfila_(0).Item("30%")
                                            Else
                                                mVlrDescto_1 = mTRABAJADOR.ValorCredito
                                            End If

                                        End If

                                    Else
                                        mVlrDescto_1 = mTRABAJADOR.ValorCredito
                                    End If

                                    ' ValorCredito is read as a percentage of SueldoIntegrado
                                    ' times days. For example, 25, 400 and 14 days give 25 * (400
                                    ' * 14) / 100 = 1400.
                                    mINFONAVIT.Total = mVlrDescto_1 * (mTRABAJADOR.SueldoIntegrado * mDIAS) / 100


                                    mExtra = mTRABAJADOR.SueldoIntegrado * Mdias_Bimestre * (mVlrDescto_1 / 100)

                                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                    ' Fixed-amount credit: the full ValorCredito is charged each
                                    ' period, independent of the day count.
                                    mINFONAVIT.Total = mTRABAJADOR.ValorCredito

                                    mExtra = mTRABAJADOR.ValorCredito

                                    mExtra = (mExtra / 30) * Mdias_Bimestre

                                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                    ' Type 3 multiplies SalarioMinimoDf by ValorCredito and 2,
                                    ' then prorates the result. It divides by 60 when
                                    ' CategoriaFactor starts with C, otherwise by the period's
                                    ' Dias_Bim, and multiplies by the day count. For example, 200
                                    ' * 10 * 2 / 60 * 15 = 1000.
                                    mValorUdi = gPARAMS02.SalarioMinimoDf

                                    If Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "C" Then
                                        mINFONAVIT.Total = mValorUdi * mTRABAJADOR.ValorCredito * 2 / 60 * mDIAS
                                    Else
                                        mINFONAVIT.Total = mValorUdi * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * mDIAS
                                    End If

                                    ' mExtra is the month's reference amount: SalarioMinimoDf
                                    ' times ValorCredito, divided by 30 and multiplied by
                                    ' DiasTopeInfonavit. For example, 200 * 10 = 2000, which stays
                                    ' 2000 when the cap is 30 days.
                                    mExtra = mValorUdi * mTRABAJADOR.ValorCredito

                                    mExtra = (mExtra / 30) * Mdias_Bimestre

                                    'Compara Acumulado Mensual
                                    If mPERIODO.IsMesFin Then

                                        ' On the month's last period this check can top up the
                                        ' charge. It applies when the month's DVIG plus SEPD reach
                                        ' 30 days, counting both the accumulation and the current
                                        ' period, and the current charge is positive. Any
                                        ' shortfall between mExtra and the month's charges, the
                                        ' accumulated 56 plus the current Total, is then added.
                                        ' mSemanas is reused here to hold a day count. For
                                        ' example, a reference of 2000, an accumulation of 1400
                                        ' and a current 500 leave 100, so Total becomes 600.
                                        mSemanas = mANT.Item("DVIG").AcumuladoMensual + mANT.Item("SEPD").AcumuladoMensual + mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total

                                        If mSemanas >= 30 Then

                                            If mINFONAVIT.Total > 0 Then

                                                mDifCredito = mExtra - (mANT.Item("56").AcumuladoMensual + mINFONAVIT.Total)

                                                If mDifCredito > 0 Then
                                                    ' Cap3 records the top-up. A negative difference,
                                                    ' meaning more was charged than the reference, is
                                                    ' left as it is and not refunded.
                                                    mINFONAVIT.Cap3 = mDifCredito
                                                    mINFONAVIT.Total += mDifCredito
                                                End If

                                            End If

                                        End If

                                    End If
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
        ''' Takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado. When all
        ''' three are zero, Total keeps its previous value rather than being reset.
        ''' </summary>
        Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS

                    If .Item("56A").Cap1 <> 0 Then
                        .Item("56A").Total = .Item("56A").Cap1
                    Else
                        If .Item("56A").Cap2 <> 0 Then
                            .Item("56A").Total = .Item("56A").Cap2
                        Else
                            If .Item("56A").Cap3 <> 0 Then
                                .Item("56A").Total = .Item("56A").Cap3
                            End If
                        End If
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Uses the same first-non-zero selection as d_56A, here for concept 56C. When all captures
        ''' are zero, Total is left untouched.
        ''' </summary>
        Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                With mCONCEPTOS

                    If .Item("56C").Cap1 <> 0 Then
                        .Item("56C").Total = .Item("56C").Cap1
                    Else
                        If .Item("56C").Cap2 <> 0 Then
                            .Item("56C").Total = .Item("56C").Cap2
                        Else
                            If .Item("56C").Cap3 <> 0 Then
                                .Item("56C").Total = .Item("56C").Cap3
                            End If
                        End If
                    End If

                End With
            Catch ex As Exception
                MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Mirrors d_55A for concept 57A: an optional Cap1 override, then the total is added into
        ''' PGR1 and marked fully taxable. After both methods run, PGR1 holds its prior value plus
        ''' 55A plus 57A.
        ''' </summary>
        Public Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


            Try
                With mCONCEPTOS
                    If mCONCEPTOS.Item("57A").Capturado = True Then
                        mCONCEPTOS.Item("57A").Total = mCONCEPTOS.Item("57A").Cap1
                    End If

                    .Item("PGR1").Total = .Item("PGR1").Total + mCONCEPTOS.Item("57A").Total
                    .Item("57A").Exento = 0
                    .Item("57A").Gravado = .Item("57A").Total - .Item("57A").Exento

                End With
            Catch ex As Exception
                MessageBox.Show("d_57A_FONACOT2 : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Resets 58 to zero first, so every path that assigns nothing ends at zero. A captured
        ''' concept takes Cap1 and exits. Otherwise a charge applies only when three conditions
        ''' hold: the period Categoria starts with S, the trimmed CategoriaFactor equals S, and 46A
        ''' to 46D sum to zero.
        ''' </summary>
        Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim SueldoDiario As Double
            Try
                With mCONCEPTOS
                    With mPERIODO
                        With mTRABAJADOR
                            mCONCEPTOS.Item("58").Total = 0

                            If mCONCEPTOS.Item("58").Capturado = True Then
                                If mCONCEPTOS.Item("58").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                                Else
                                    mCONCEPTOS.Item("58").Total = 0
                                End If

                                ' Exit Function inside the Try makes the captured value final and
                                ' skips the derived calculation.
                                Exit Function
                            End If

                            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    ' Only the sum is tested, so for example 46A at 5 and 46B at
                                    ' -5 still count as zero and allow the charge.
                                    If mCONCEPTOS.Item("46A").Total + _
                                       mCONCEPTOS.Item("46B").Total + _
                                       mCONCEPTOS.Item("46C").Total + _
                                       mCONCEPTOS.Item("46D").Total = 0 Then
                                        If mTRABAJADOR.CuotaSindPuesto <> 0 Then
                                            ' SueldoDiario is a local sum of this period's totals
                                            ' for 01, 20 and 02 to 02K, not the worker's property
                                            ' of the same name. For example, 01 at 1500 and 02 at
                                            ' 300 with CuotaSindPuesto 0.02 give 1800 * 0.02 = 36.
                                            ' When CuotaSindPuesto is zero, the flat
                                            ' gPARAMS02.CuotaSindicalMonto is charged instead.
                                            SueldoDiario = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total + mCONCEPTOS.Item("20").Total
                                            SueldoDiario += mCONCEPTOS.Item("02A").Total + mCONCEPTOS.Item("02B").Total + mCONCEPTOS.Item("02C").Total
                                            SueldoDiario += mCONCEPTOS.Item("02D").Total + mCONCEPTOS.Item("02E").Total + mCONCEPTOS.Item("02F").Total
                                            SueldoDiario += mCONCEPTOS.Item("02G").Total + mCONCEPTOS.Item("02H").Total + mCONCEPTOS.Item("02I").Total
                                            SueldoDiario += mCONCEPTOS.Item("02J").Total + mCONCEPTOS.Item("02K").Total
                                            mCONCEPTOS.Item("58").Total = SueldoDiario * mTRABAJADOR.CuotaSindPuesto
                                        Else
                                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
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
        ''' A captured concept takes Cap1, or zero. Otherwise a worker whose trimmed CategoriaFactor
        ''' is S and whose annual PERC accumulation is zero is charged
        ''' gPARAMS02.InscripcionSindical. When that condition fails, Total is not reset and keeps
        ''' what it held.
        ''' </summary>
        Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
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
                            .Item("58A").Total = gPARAMS02.InscripcionSindical
                        End If
                    End If


                End With
            Catch ex As Exception
                MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Total is reset first, so only a captured, non-zero Cap1 produces a charge. Every other
        ''' case ends at 0.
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
        ''' Resets 59 to zero, and a captured concept takes Cap1 and exits. Otherwise a fixed total
        ''' applies when 46A to 46D sum to zero, gPARAMS02.DescuentoComedor is on, and the worker's
        ''' uso_comedor does not start with N. The amount depends on whether CategoriaFactor starts
        ''' with C.
        ''' </summary>
        Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


            Dim Mdescto As Double

            Try
                With mCONCEPTOS
                    With mTRABAJADOR
                        With mPERIODO

                            Dim mFila() As Data.DataRow

                            Dim mUsoComedor As String

                            Dim mUMA As Double

                            mUMA = gPARAMS02.SalarioMinimoDf
                            Mdescto = mUMA * 2 * 1.2

                            mCONCEPTOS.Item("59").Total = 0

                            If mCONCEPTOS.Item("59").Capturado = True Then

                                If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                                Else
                                    mCONCEPTOS.Item("59").Total = 0
                                End If

                                Exit Function
                            End If

                            If mCONCEPTOS.Item("46A").Total + _
                              mCONCEPTOS.Item("46B").Total + _
                              mCONCEPTOS.Item("46C").Total + _
                              mCONCEPTOS.Item("46D").Total = 0 Then
                                ' A missing worker row or a DBNull value leaves an empty string.
                                ' That does not start with N, so the discount still applies.
                                mUsoComedor = ""

                                ' When several rows share the worker key, only the first one is
                                ' read.
                                mFila = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                                If mFila.Length > 0 Then _
                                      mUsoComedor = _
                                        IIf(IsDBNull(mFila(0).Item("uso_comedor")), "", _
                                               mFila(0).Item("uso_comedor"))


                                ' The comparison trims and upper-cases uso_comedor, so "n" and "
                                ' no" both exclude the worker.
                                If gPARAMS02.DescuentoComedor And Mid(mUsoComedor.Trim.ToUpper, 1, 1) <> "N" Then
                                    If Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "C" Then
                                        mCONCEPTOS.Item("59").Total = 0.05
                                    Else
                                        mCONCEPTOS.Item("59").Total = 0.01
                                    End If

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
        ''' Reset to zero first; only a captured, non-zero Cap1 then sets the Total.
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
                    End If

                End With
            Catch ex As Exception
                MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Total is Cap1 times the worker's SueldoDiario plus Cap2 as a flat amount. For example,
        ''' Cap1 2, SueldoDiario 300 and Cap2 50 give 650. There is no Capturado check, so zero
        ''' captures give zero.
        ''' </summary>
        Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
        ''' Takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado. When all are
        ''' zero, the earlier Total stays.
        ''' </summary>
        Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS

                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        If .Item("65").Cap2 <> 0 Then
                            .Item("65").Total = .Item("65").Cap2
                        Else
                            If .Item("65").Cap3 <> 0 Then
                                .Item("65").Total = .Item("65").Cap3
                            End If
                        End If
                    End If


                End With

            Catch ex As Exception
                MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' A captured concept takes Cap1, or zero. A concept that is not captured keeps its
        ''' existing Total.
        ''' </summary>
        Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

            Try
                With mCONCEPTOS


                    If .Item("65A").Capturado = True Then
                        If .Item("65A").Cap1 <> 0 Then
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
        ''' Uses the same formula as d_61. For example, Cap1 1.5 with SueldoDiario 400 and Cap2 0
        ''' gives 600.
        ''' </summary>
        Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS
                    .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2
                End With
            Catch ex As Exception
                MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Copies Cap1 on every call, whether or not the concept is captured.
        ''' </summary>
        Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS
                    .Item("65C").Total = .Item("65C").Cap1
                End With


            Catch ex As Exception
                MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Copies Cap1 on every call, whether or not the concept is captured.
        ''' </summary>
        Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS
                    .Item("65F").Total = .Item("65F").Cap1
                End With

            Catch ex As Exception
                MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Charged only when concept 56 already has a non-zero Total, so it depends on
        ''' d_56_CreditoInfonavit having run for this worker. A captured concept takes the first
        ''' non-zero of Cap1 to Cap3 and exits, ending at zero when all are zero. Otherwise the
        ''' amount comes from gPARAMS02.PolizaSeguroInfonavit and the bimester accumulation of 66.
        ''' </summary>
        Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            Try

                With mTRABAJADOR
                    With mPERIODO
                        Dim mPOLIZA As CLS_COLLECTION_CONCEPTOS
                        Dim mACUMULADO As CLS_COLLECTION_CONCEPTOS

                        mPOLIZA = mCONCEPTOS
                        mACUMULADO = mANUALES

                        If mCONCEPTOS.Item("56").Total = 0 Then
                            mCONCEPTOS.Item("66").Total = 0
                        Else
                            If mPOLIZA.Item("66").Capturado = True Then
                                If mPOLIZA.Item("66").Cap1 <> 0 Then
                                    mPOLIZA.Item("66").Total = mPOLIZA.Item("66").Cap1
                                Else
                                    If mPOLIZA.Item("66").Cap2 <> 0 Then
                                        mPOLIZA.Item("66").Total = mPOLIZA.Item("66").Cap2
                                    Else
                                        If mPOLIZA.Item("66").Cap3 <> 0 Then
                                            mPOLIZA.Item("66").Total = mPOLIZA.Item("66").Cap3
                                        Else
                                            mPOLIZA.Item("66").Total = mPOLIZA.Item("66").Cap1
                                        End If
                                    End If
                                End If

                                Exit Function
                            End If


                            ' While the accumulation is below the policy amount, the period pays
                            ' the remainder, except in the bimester's first period, which pays the
                            ' full amount. For example, with a policy of 30 and 10 accumulated, a
                            ' closing or middle period charges 20 and the first period charges 30.
                            ' At or above the amount, the charge is 0.
                            If mACUMULADO.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                If .IsBimestreFin = True Then
                                    mPOLIZA.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mACUMULADO.Item("66").AcumuladoBimestral
                                Else
                                    If .IsBimestreInicio = True Then
                                        mPOLIZA.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                    Else
                                        mPOLIZA.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mACUMULADO.Item("66").AcumuladoBimestral
                                    End If
                                End If
                            Else
                                mPOLIZA.Item("66").Total = 0
                            End If
                        End If
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Copies Cap1 on every call, with no Capturado check.
        ''' </summary>
        Public Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("67A").Total = .Item("67A").Cap1
                End With
            Catch ex As Exception
                MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Copies Cap1 for concept 67B on every call, the same as d_67A does for 67A.
        ''' </summary>
        Public Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS
                    .Item("67B").Total = .Item("67B").Cap1
                End With
            Catch ex As Exception
                MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
            End Try

        End Function

    End Class


End Namespace
