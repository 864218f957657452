' Computes one worker's amounts for a period, concept by concept, by reading and writing the items
' of a CLS_COLLECTION_CONCEPTOS that are looked up by code. Most methods follow one pattern. When
' an item is Capturado, an entered value becomes Total: Cap1, or the first nonzero of Cap1, Cap2
' and Cap3. Otherwise Total is derived from other concepts' totals, worker fields, the gPARAMS02
' parameters and global DataTables. No method returns a value, so any concept a method reads (for
' example "42", "PERC" or the day concepts) must already hold its result when that method runs.
' Each method catches its own exceptions and shows them in a MessageBox, keeping whatever it had
' written before the failure.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONALIDADES

Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets Total from Cap1 when captured, otherwise keeps the Total already there. It then adds
    ''' that Total into "PGR1" and marks the whole amount as taxed. With Cap1 = 150, Total = 150,
    ''' "PGR1" grows by 150, Exento = 0 and Gravado = 150.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1
                ' "PGR1" is accumulated with +=, not assigned, so running this method twice in one
                ' calculation adds the amount twice.
                .Item("PGR1").Total += .Item("53A").Total
                .Item("53A").Exento = 0
                ' Exento is forced to 0 just above, so Gravado always equals Total here.
                .Item("53A").Gravado = .Item("53A").Total - .Item("53A").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as d_53A_CUOTA_SIND_EXTRAORD on item "53B", including the addition
    ''' into "PGR1" and the fully taxed split.
    ''' </summary>
    Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("53B").Capturado Then .Item("53B").Total = .Item("53B").Cap1
                .Item("PGR1").Total += .Item("53B").Total
                .Item("53B").Exento = 0
                .Item("53B").Gravado = .Item("53B").Total - .Item("53B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only copies Cap1 into Total when captured. Unlike "53A" and "53B", it neither adds into
    ''' "PGR1" nor sets Exento or Gravado. The nested With blocks do not change which objects are
    ''' used, since every access is fully qualified.
    ''' </summary>
    Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("53C").Capturado Then mCONCEPTOS.Item("53C").Total = mCONCEPTOS.Item("53C").Cap1
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " + ex.Message)
        End Try
    End Function

    'CONCEPTO CAPTURADO
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured item with Cap1 = 0 leaves both "54" and "54A" unchanged rather than
                ' zeroing them. A nonzero Cap1 is written to both items.
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' When not captured, both "54" and "54A" mirror the Total of concept "42", so
                    ' "42" has to be calculated before this method. With "42" = 320, both become
                    ' 320.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    'CONCEPTO CAPTURADO
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' A captured amount is taken as is. Only the non-captured path loads
                        ' worker data and calls the shared calculation.
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' Loads the worker's basic record before CalculaPensionAlimenticia is
                            ' called, in case that calculation depends on it.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Passes the current Totals of "PERC", "51", "51A", "52" and "NOGR"
                            ' with six literal zeros in between. Those concepts must be computed
                            ' before "55", and the result replaces Total outright.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave,
                                                                mPERIODO.TipoNomina, mPERIODO.Clave,
                                                                mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total,
                                                                mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total,
                                                                0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as "53A": takes the captured Cap1, adds Total into "PGR1" with +=, and makes
    ''' the whole amount Gravado with Exento = 0.
    ''' </summary>
    Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("55A").Capturado Then .Item("55A").Total = .Item("55A").Cap1
                .Item("PGR1").Total += .Item("55A").Total
                .Item("55A").Exento = 0
                .Item("55A").Gravado = .Item("55A").Total - .Item("55A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the amount of item "56". A captured value wins. Otherwise the worker's movement
    ''' type and credit type choose a day count and a formula. A worker whose TipoCredito is not 1
    ''' to 4 keeps whatever Total the item already had.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim drFONACOT() As DataRow
        Dim dblBONIF As Double
        Dim dblUMA As Double
        Dim dblDIAS As Double, dblDIAS_MES As Double
        Dim mINF_CONC As CLS_CONCEPTO
        Dim mPERIO As CLS_PERIODO, mAnual As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADORc
        Dim NDIAS_IMSS As Double, NDIAS_SDI As Integer
        Dim NDIAS_BIM As Double
        Dim queryEXP As String
        Dim drEXP() As DataRow

        Try
            mPERIO = mPERIODO
            mAnual = mANUALES
            mTRAB = mTRABAJADOR
            ' Number of days in the calendar month of the period's start date, for example 30 for
            ' a period that starts in April.
            NDIAS_IMSS = Date.DaysInMonth(mPERIO.FechaInicial.Year, mPERIO.FechaInicial.Month)
            NDIAS_BIM = mPERIO.Dias

            mINF_CONC = mCONCEPTOS.Item("56")

            ' Takes the first nonzero of Cap1, Cap2 and Cap3, in that order. With Cap1 = 0 and
            ' Cap2 = 500 the Total is 500, and all three at zero give 0.
            If mINF_CONC.Capturado Then
                If mINF_CONC.Cap1 <> 0 Then
                    mINF_CONC.Total = mINF_CONC.Cap1
                ElseIf mINF_CONC.Cap2 <> 0 Then
                    mINF_CONC.Total = mINF_CONC.Cap2
                ElseIf mINF_CONC.Cap3 <> 0 Then
                    mINF_CONC.Total = mINF_CONC.Cap3
                Else
                    mINF_CONC.Total = 0
                End If
            Else
                ' A worker with Tipo_mov_infonavit = 1 goes to the else branch below and gets
                ' Total = 0 whatever the credit type.
                If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional = True Then

                            ' In proportional mode the days come from the worker's
                            ' DiasCalculoInfonavit plus the "DFXV" concept, with no cap at the
                            ' period length.
                            dblDIAS = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total

                            queryEXP = "(cve146=" & "'" & mTRABAJADOR.Clave.Trim & "') and " & "(fha194>=" & "'" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "'" & " and " & "fha194<=" & "'" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "'" & ")" & " and " & "(tipo IN ('F','O','P','R','S'))"
                            drEXP = gdtFALTAS.Select(queryEXP)
                            NDIAS_SDI = drEXP.Length

                            queryEXP = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" _
                                    & " and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "'" _
                                    & " and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "')" _
                                    & " and (tipo in ('I','M','T'))"
                            drEXP = gdtINCAPACIDADES.Select(queryEXP)
                            NDIAS_SDI = NDIAS_SDI + drEXP.Length

                            ' Negative day counts are floored to 0 so the amount below cannot turn
                            ' negative through the days factor.
                            If dblDIAS <= 0 Then dblDIAS = 0
                        Else
                            ' In non-proportional mode the days are the sum of seven day concepts,
                            ' so all of them must already be calculated for this period.
                            dblDIAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total +
                                        mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total +
                                        mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total +
                                        mCONCEPTOS.Item("DIASZ").Total

                            ' Caps the summed days at the period's Dias. A sum of 16 in a 15-day
                            ' period counts as 15.
                            dblDIAS = IIf(dblDIAS > NDIAS_BIM, NDIAS_BIM, dblDIAS)
                        End If

                        ''''''BONIFICACION PARA BAJO INGRESO
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' For credit types 1 and 4, a grant on or before the cutoff date takes
                            ' its percentage from the discount table. A later grant uses
                            ' ValorCredito directly as the percentage.
                            If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                ' The base is UMA_Diario when the concept's AplicaUma is "SI", and
                                ' SalarioMinimoDf for any other value.
                                dblUMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI",
                                            gPARAMS02.UMA_Diario,
                                            gPARAMS02.SalarioMinimoDf)


                                Dim dblNSD As Double

                                ' Expresses the integrated salary as a multiple of the base. A
                                ' salary of 500 over a base of 100 gives 5.
                                dblNSD = mTRABAJADOR.SueldoIntegrado / dblUMA

                                ' Selects the table row whose range holds that multiple, with an
                                ' exclusive lower bound and an inclusive upper bound. With ranges
                                ' 4–5 and 5–6, a multiple of exactly 5 matches the 4–5 row.
                                drFONACOT = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & dblNSD & " AND Rango_superior >= " & dblNSD)

                                ' If no row matches, dblBONIF keeps its initial 0 and the Total
                                ' computed below is 0.
                                If drFONACOT.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 reads the matching percentage
                                    ' column of the row. Any other value falls back to
                                    ' ValorCredito itself.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        dblBONIF = drFONACOT(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        dblBONIF = drFONACOT(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        dblBONIF = drFONACOT(0)("30%")
                                    Else
                                        dblBONIF = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                dblBONIF = mTRABAJADOR.ValorCredito
                            End If

                            ' The percentage is applied to the integrated salary times the days.
                            ' With 25, 400 and 15 days: 25 × 400 × 15 / 100 = 1500.
                            mINF_CONC.Total = (((dblBONIF * (mTRABAJADOR.SueldoIntegrado * dblDIAS) / 100)))

                            dblDIAS_MES = mTRABAJADOR.SueldoIntegrado * NDIAS_IMSS * (dblBONIF / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            Dim dblFINFON As Double


                            dblFINFON = mTRABAJADOR.ValorCredito
                            ' For type 2, a credit that starts inside the period replaces the day
                            ' count with the days from its start to the period end. That
                            ' difference excludes the start day, so a start on the 10th and an end
                            ' on the 15th gives 5.
                            If mTRABAJADOR.FechaIniciaCredito >= mPERIODO.FechaInicial _
                           And mTRABAJADOR.FechaIniciaCredito <= mPERIODO.FechaFinal Then

                                dblDIAS = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mPERIODO.FechaFinal)
                            End If

                            ' The fixed amount ValorCredito is doubled, spread over Dias_Bim and
                            ' multiplied by the days. With 1000, 60 and 15: 1000 × 2 / 60 × 15 =
                            ' 500.
                            mINF_CONC.Total = dblFINFON * 2 / mPERIODO.Dias_Bim * dblDIAS
                            dblDIAS_MES = mTRABAJADOR.ValorCredito
                            dblDIAS_MES = (dblDIAS_MES / 30 * NDIAS_IMSS)
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            Dim dbLSUB As Double
                            ' For type 3, the multiplier of ValorCredito is FactorSubcidio when it
                            ' is positive. Otherwise it is the same UMA or minimum-wage base
                            ' chosen for types 1 and 4.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                dbLSUB = gPARAMS02.FactorSubcidio
                                ' With a factor of 100, ValorCredito 3, Dias_Bim 60 and 15 days:
                                ' 100 × 3 × 2 / 60 × 15 = 150.
                                mINF_CONC.Total = dbLSUB * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * dblDIAS
                                dblDIAS_MES = dbLSUB * mTRABAJADOR.ValorCredito
                                dblDIAS_MES = (dblDIAS_MES / 30 * NDIAS_IMSS)
                            Else
                                dblUMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mINF_CONC.Total = dblUMA * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * dblDIAS
                                dblDIAS_MES = dblUMA * mTRABAJADOR.ValorCredito
                                dblDIAS_MES = (dblDIAS_MES / 30 * NDIAS_IMSS)
                            End If
                        End If

                        If mPERIODO.IsBimestreFin Then

                        End If
                    End If
                Else
                    ' Tipo_mov_infonavit = 1 clears the amount for this period.
                    mINF_CONC.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does not check Capturado. The first nonzero of Cap1, Cap2 and Cap3 becomes Total, and when
    ''' all three are zero the Total is left as it was rather than reset.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero rule over Cap1 to Cap3 as "56A" on item "56C", with no Capturado
    ''' check and no reset when all three are zero.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_56C_ComplementoInfonavit : " + ex.Message)
        End Try
    End Function

    'CONCEPTO CAPTURADO
    Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' Unlike "53A" and "55A", the whole Total is recorded as Exento with Gravado = 0,
                ' and nothing is added into "PGR1".
                If .Item("57A").Capturado Then .Item("57A").Total = .Item("57A").Cap1
                .Item("57A").Exento = .Item("57A").Total
                .Item("57A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_57A_FONACOT2 : " + ex.Message)
        End Try
    End Function

    'CONCEPTO CAPTURADO
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' Resets Total first, so every path below that assigns nothing leaves "58"
                        ' at 0 instead of a value from an earlier run.
                        mCONCEPTOS.Item("58").Total = 0
                        If mCONCEPTOS.Item("58").Capturado Then
                            If mCONCEPTOS.Item("58").Cap1 <> 0 Then
                                mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                            Else
                                mCONCEPTOS.Item("58").Total = 0
                            End If
                        Else
                            ' The automatic fee needs all three: the period Categoria starting
                            ' with "S", the worker's trimmed CategoriaFactor equal to "S", and the
                            ' "46A" to "46D" totals summing to exactly 0.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("46A").Total + mCONCEPTOS.Item("46B").Total + mCONCEPTOS.Item("46C").Total + mCONCEPTOS.Item("46D").Total = 0 Then
                                        If mTRABAJADOR.CuotaSindPuesto <> 0 Then
                                            ' The base adds "01", "02", "20" and "02A" through
                                            ' "02K". With a base of 3000 and a CuotaSindPuesto of
                                            ' 0.02, the fee is 60.
                                            Dim dbTOTAL As Double = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total + mCONCEPTOS.Item("20").Total
                                            dbTOTAL += mCONCEPTOS.Item("02A").Total + mCONCEPTOS.Item("02B").Total + mCONCEPTOS.Item("02C").Total
                                            dbTOTAL += mCONCEPTOS.Item("02D").Total + mCONCEPTOS.Item("02E").Total + mCONCEPTOS.Item("02F").Total
                                            dbTOTAL += mCONCEPTOS.Item("02G").Total + mCONCEPTOS.Item("02H").Total + mCONCEPTOS.Item("02I").Total
                                            dbTOTAL += mCONCEPTOS.Item("02J").Total + mCONCEPTOS.Item("02K").Total

                                            mCONCEPTOS.Item("58").Total = dbTOTAL * mTRABAJADOR.CuotaSindPuesto
                                        Else
                                            ' A CuotaSindPuesto of 0 means a flat fee taken from
                                            ' gPARAMS02.CuotaSindicalMonto instead of a
                                            ' percentage.
                                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " + ex.Message)
        End Try
    End Function

    'CONCEPTO CAPTURADO
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    ' Charges InscripcionSindical only when the worker's CategoriaFactor is "S"
                    ' and the annual "PERC" accumulation is still 0. Otherwise the existing Total
                    ' stays. And evaluates both conditions in every case.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " + ex.Message)
        End Try
    End Function

    'CONCEPTO CAPTURADO
    Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    ' Resets to 0 before applying a captured Cap1, so a non-captured "58B" always
                    ' ends at 0.
                    mCONCEPTOS.Item("58B").Total = 0
                    If mCONCEPTOS.Item("58B").Capturado Then mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " + ex.Message)
        End Try
    End Function

    'CONCEPTO CAPTURADO
    Function d_58C_CUOTA_POR_PORCENTAJE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES
                            ' Reset first, so the computed fee applies only at month end and any
                            ' other period leaves 0 unless a value is captured.
                            mCONCEPTOS.Item("58C").Total = 0
                            If mCONCEPTOS.Item("58C").Capturado Then
                                mCONCEPTOS.Item("58C").Total = mCONCEPTOS.Item("58C").Cap1
                            Else
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    If mPERIODO.IsMesFin Then
                                        Dim dbTOTAL As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total
                                        Dim dbTOTAL_ANUAL As Double = mANUALES.Item("DVIG").AcumuladoMensual

                                        ' Two percent of the daily salary times the "DVIG" plus
                                        ' "DVAC" days of this period. With 300 and 30 days: 300 ×
                                        ' 30 × 0.02 = 180.
                                        mCONCEPTOS.Item("58C").Total = mTRABAJADOR.SueldoDiario * dbTOTAL * 0.02
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58C_CUOTA_POR_PORCENTAJE_ : " + ex.Message)
        End Try
    End Function

    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dblUMA As Double
        Dim dblALIM As Double
        Dim dblDIAS As Integer
        Dim mPERIO As CLS_PERIODO
        Dim mINF_CONC As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADORc
        Dim NUM_DIAS As Integer


        Try
            mINF_CONC = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPERIO = mPERIODO

            dblUMA = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            dblALIM = dblUMA * 2 * 1.2

            NUM_DIAS = mPERIODO.Dias

            ' Resets Total so that a worker who does not qualify below ends at 0.
            mCONCEPTOS.Item("59").Total = 0

            If mCONCEPTOS.Item("59").Capturado Then
                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
            Else
                ' dblDIAS is an Integer, so the summed Double days are rounded on assignment, with
                ' halves going to the even number (14.5 becomes 14).
                dblDIAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIASC").Total +
                        mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("DVAC").Total
                ' The cap at the period's Dias comes before "DPEND" is added, so pending days can
                ' push the count past the period length. For example, 15 + 1 capped at 15, plus 2,
                ' gives 17.
                dblDIAS = IIf(dblDIAS > NUM_DIAS, NUM_DIAS, dblDIAS)
                dblDIAS += mCONCEPTOS.Item("DPEND").Total
                ' Negative results, such as from a negative "DPEND", are floored to 0.
                dblDIAS = IIf(dblDIAS < 0, 0, dblDIAS)
                ' mINF_CONC refers to the same collection as mCONCEPTOS, so the counted days are
                ' stored in the "59" item's own Cap2.
                mINF_CONC.Item("59").Cap2 = dblDIAS

                Dim sCOM As String = "", drCOM() As DataRow
                ' Uses the first extra-data row for the worker's trimmed Clave. No row, or a
                ' DBNull uso_comedor, leaves sCOM empty.
                drCOM = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                If drCOM.Length > 0 Then
                    sCOM = IIf(Not IsDBNull(drCOM(0)!uso_comedor), drCOM(0)!uso_comedor, "")
                End If
                ' Only a value whose first letter is "N" (in either case) opts out. An empty value
                ' still gets the charge whenever DescuentoComedor is on.
                If gPARAMS02.DescuentoComedor = True And Mid(sCOM.Trim.ToUpper, 1, 1) <> "N" Then
                    ' Charges gPARAMS02.Alimentos per counted day, for example 17 days × 40 = 680.
                    mCONCEPTOS.Item("59").Total = gPARAMS02.Alimentos * dblDIAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " + ex.Message)
        End Try
    End Function

    'CONCEPTO CAPTURADO
    Function d_60_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("60").Capturado Then
                            mCONCEPTOS.Item("60").Total = mCONCEPTOS.Item("60").Cap1
                        Else
                            ' Applies only when the hire date falls inside the period, both ends
                            ' included. A non-captured worker hired in another period keeps the
                            ' existing Total.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And
                               mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then

                                ' Three days of salary, capped at 350. A daily salary of 100 gives
                                ' 300 and one of 150 gives 350.
                                mCONCEPTOS.Item("60").Total = IIf((mTRABAJADOR.SueldoDiario * 3 < 350), mTRABAJADOR.SueldoDiario * 3, 350)
                            End If
                        End If
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("d_60_UNIFORME_ : " + ex.Message)
        End Try
    End Function

    Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured item changes Total. Otherwise the existing value is kept.
                If .Item("60A").Capturado Then .Item("60A").Total = .Item("60A").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " + ex.Message)
        End Try
    End Function

    'CONCEPTO CAPTURADO
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Always recomputed, with no Capturado check: Cap1 multiplies the daily salary
                    ' and Cap2 is added as a fixed amount. With 200, 2 and 50: 200 × 2 + 50 = 450.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try
    End Function

    'CONCEPTO CAPTURADO
    Function d_63A_PRESTAMO_PERSONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies Cap1 into Total only when captured, leaving any other Total untouched.
                If .Item("63A").Capturado Then .Item("63A").Total = .Item("63A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_63A_PRESTAMO_PERSONAL_ : " + ex.Message)
        End Try
    End Function

    'CONCEPTO CAPTURADO
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Uses the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. With
                ' all three at zero, the previous Total is left in place.
                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " + ex.Message)
        End Try
    End Function

End Class
