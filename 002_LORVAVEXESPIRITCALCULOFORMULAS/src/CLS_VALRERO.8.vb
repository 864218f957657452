' Calculates payroll deduction concepts, one formula per method, each writing Total (and for some
' also Exento and Gravado) into the entry of the concept collection keyed by its code. Most
' methods give precedence to values captured by the user in Cap1 to Cap3 and otherwise derive the
' amount from worker data, period flags, global parameters in gPARAMS02 and the global DataTables
' gdtFALTAS, gdtINCAPACIDADES, gdtDESCUENTOsINFONAVIT and gdtDATOsEXTRAS. Order of calls matters:
' d_66 reads the Total of "56", so the Infonavit credit must be computed first, and d_55A adds
' into "PGR1", so it must run only once per calculation. Each method catches its own exception and
' shows it in a message box, leaving in place whatever was already written.
Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' When "55A" is captured its Total takes Cap1; otherwise the Total already in the collection
    ''' is kept and still flows into "PGR1" and the tax split below.
    ''' </summary>
    Public Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPT = mCONCEPTOS
            If mCONCEPT("55A").Capturado Then
                mCONCEPT.Item("55A").Total = mCONCEPT.Item("55A").Cap1
            End If
            ' "PGR1" is incremented rather than assigned, so its value depends on what earlier
            ' formulas put there and grows again on every call of this method.
            mCONCEPT("PGR1").Total += mCONCEPT("55A").Total
            mConcept("55A").Exento = 0
            ' With Exento forced to zero, the whole amount is reported as taxable, the opposite of
            ' the split used by d_57A_FONACOT2.
            mConcept("55A").Gravado = mConcept("55A").Total - mConcept("55A").Exento
        Catch ex As Exception
            MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Infonavit credit deduction in concept "56". Captured values win; otherwise a
    ''' worker with Tipo_mov_infonavit equal to 1 gets 0, and credit types 1 to 4 get a day count
    ''' and then an amount by credit type. Any other credit type leaves Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS
        Dim mTOTALFALTAS As Integer
        Dim mDIASIMSSINFONAVIT As Double
        Dim mDiasBim As Double
        Dim TotalPercepciones As Double
        Dim mDiasBimInfo As Double
        Dim mCONCEPTS As CLS_CONCEPTO
        Dim mperiod As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim mValorPorcentaje As Double = 0
        Dim dra() As DataRow
        Dim mphrase As String
        Dim RrowS() As DataRow
        Dim mSalario As Double
        Dim mDatosPrestacion As CLS_TRABAJADORc
        Dim mValorCredito As Double
        Dim mUMA_Mensual As Double
        Try
            mperiod = mPERIODO
            mACUMULADOS = mANUALES
            mDatosPrestacion = mTRABAJADOR

            ' Number of days in the calendar month where the period starts, e.g. 31 for January or
            ' 28 or 29 for February, used to prorate credit type 2.
            mDiasBimInfo = Date.DaysInMonth(mperiod.FechaInicial.Year, mperiod.FechaInicial.Month)
            mCONCEPTS = mCONCEPTOS("56")

            ' Precedence is the first nonzero of Cap1, Cap2, Cap3; when the concept is marked
            ' captured but all three are zero the deduction becomes 0.
            If mCONCEPTS.Capturado Then
                If mCONCEPTS.Cap1 <> 0 Then
                    mCONCEPTS.Total = mCONCEPTS.Cap1
                ElseIf mCONCEPTS.Cap2 <> 0 Then
                    mCONCEPTS.Total = mCONCEPTS.Cap2
                ElseIf mCONCEPTS.Cap3 <> 0 Then
                    mCONCEPTS.Total = mCONCEPTS.Cap3
                Else
                    mCONCEPTS.Total = 0
                End If
            Else
                ' Tipo_mov_infonavit equal to 1 falls to the Else below and zeroes the deduction.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        ''' Verifica si el calculo del infonavit tiene porporcionalidad en faltas e incapacidades
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional mode starts from the worker's Infonavit day count plus
                            ' the "DFXV" days and then removes one day per absence row and per
                            ' incapacity row found below.
                            mDiasBim = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS("DFXV").Total
                            ' Single quotes in the worker key are doubled so the DataTable
                            ' filter expression still parses. Dates use the #MM/dd/yyyy# literal
                            ' form, whatever the current culture.
                            mphrase = "(cve146='" & mDatosPrestacion.Clave.Trim.Replace("'", "''") & "') and (fha194>=#" & Format(mDatosPrestacion.FechaIniciaCredito, "MM/dd/yyyy") & "# and fha194<=#" & Format(mperiod.FechaFinal, "MM/dd/yyyy") & "#) and (tipo IN ('F','O','P','R','S'))"
                            ' Each matching row counts as one day. The date range runs from the
                            ' credit start date to the end of the current period, so absences from
                            ' earlier periods since the credit began are counted as well.
                            dra = gdtFALTAS.Select(mphrase)
                            mTOTALFALTAS = dra.Length

                            mphrase = "(CLAVE_TRABAJADOR='" & mDatosPrestacion.Clave.Trim.Replace("'", "''") & "') and (FECHA>=#" & Format(mDatosPrestacion.FechaIniciaCredito, "MM/dd/yyyy") & "# and FECHA<=#" & Format(mperiod.FechaFinal, "MM/dd/yyyy") & "#) and (tipo in ('I','M','T'))"
                            dra = gdtINCAPACIDADES.Select(mphrase)
                            mTOTALFALTAS = mTOTALFALTAS + dra.Length

                            ' Example: 30 base days with 3 absence rows and 2 incapacity rows give
                            ' 25 days; 30 days against 35 rows are clamped to 0 by the next line.
                            mDiasBim = mDiasBim - mTOTALFALTAS
                            If mDiasBim <= 0 Then mDiasBim = 0
                        Else
                            ' Non-proportional mode adds the day concepts of the current
                            ' calculation and subtracts absent and incapacity days taken from the
                            ' same collection.
                            mDiasBim = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total
                            mDiasBim = mDiasBim - (mCONCEPTOS("DAUS").Total + mCONCEPTOS("DINCAP").Total)
                        End If

                        ''' Cambio del credito por cuota fija
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted on or before the cutoff date in the code take their
                            ' percentage from the discount table by salary range; later credits
                            ' use the worker's own ValorCredito as the percentage.
                            If mDatosPrestacion.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                                ' Para los créditos anteriores a 03/1997 se multiplica por el 
                                ' SD del trabajador por el % de descuento contenido en la tabla
                                mUMA_Mensual = gPARAMS02.UMA_Diario
                                ' The integrated salary is expressed in multiples of UMA_Diario,
                                ' e.g. 500 / 100 = 5, which selects the row with Rango_inferior <
                                ' 5 and Rango_superior >= 5.
                                mSalario = (mDatosPrestacion.SueldoIntegrado / mUMA_Mensual)
                                RrowS = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mSalario & " AND Rango_superior >= " & mSalario)
                                ' If no range row matches, mValorPorcentaje keeps its initial 0
                                ' and the deduction computes to 0.
                                If RrowS.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 selects the table column of
                                    ' that name; any other value is used directly as the
                                    ' percentage.
                                    If mDatosPrestacion.ValorCredito = 20 Then
                                        mValorPorcentaje = RrowS(0)("20%")
                                    ElseIf mDatosPrestacion.ValorCredito = 25 Then
                                        mValorPorcentaje = RrowS(0)("25%")
                                    ElseIf mDatosPrestacion.ValorCredito = 30 Then
                                        mValorPorcentaje = RrowS(0)("30%")
                                    Else
                                        mValorPorcentaje = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ' Para los créditos posteriores a 03/1997 se multiplica por el 
                                ' SD del trabajador por el % de descuento del trabajador
                                mValorPorcentaje = mTRABAJADOR.ValorCredito
                            End If
                            ' Example: 10 percent of an integrated salary of 400 over 30 days
                            ' gives 10 * (400 * 30) / 100 = 1200.
                            mCONCEPTS.Total = mValorPorcentaje * (mTRABAJADOR.SueldoIntegrado * mDiasBim) / 100
                            mValorCredito = mTRABAJADOR.SueldoIntegrado * mDiasBimInfo * (mValorPorcentaje / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Para los créditos bajo el sistema VSM se multiplica el salario diario
                            ' proporcional de aportación patronal
                            mCONCEPTS.Total = mTRABAJADOR.ValorCredito / mDiasBimInfo * mDiasBim
                            mValorCredito = (mTRABAJADOR.ValorCredito)
                            mValorCredito = (mValorCredito / 30) * mDiasBimInfo
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Para los créditos SMZLFN se multiplica el sueldo minimo vigente por 2 por 
                            ' bimestre el valor del credito del trabajador y se divide dentro de los dias del bimestre
                            mSalario = IIf(mDatosPrestacion.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Example: salary 100, ValorCredito 15, Dias_Bim 60 and 30 days give
                            ' (100 * 15 * 2) / 60 * 30 = 1500.
                            mCONCEPTS.Total = (mSalario * mTRABAJADOR.ValorCredito * 2) / mperiod.Dias_Bim * mDiasBim
                            mValorCredito = (mSalario * mTRABAJADOR.ValorCredito)
                            mValorCredito = (mValorCredito / 30) * mDiasBimInfo
                        End If
                    End If
                Else
                    ' Reached only when Tipo_mov_infonavit is 1.
                    mCONCEPTS.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the "56A" adjustment to the first nonzero of Cap1, Cap2, Cap3 without checking
    ''' Capturado; when all three are zero Total keeps whatever value it already had.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTS As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTS = mCONCEPTOS
            If mCONCEPTS("56A").Cap1 <> 0 Then
                mCONCEPTS("56A").Total = mCONCEPTS("56A").Cap1
            ElseIf mCONCEPTS("56A").Cap2 <> 0 Then
                mCONCEPTS("56A").Total = mCONCEPTS("56A").Cap2
            ElseIf mCONCEPTS("56A").Cap3 <> 0 Then
                mCONCEPTS("56A").Total = mCONCEPTS("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same precedence as d_56A_AJUSTE_INFONAVIT_ for "56C": first nonzero capture wins, and all
    ''' zeros leave Total unchanged.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTS As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTS = mCONCEPTOS
            If mCONCEPTS("56C").Cap1 <> 0 Then
                mCONCEPTS("56C").Total = mCONCEPTS("56C").Cap1
            ElseIf mCONCEPTS("56C").Cap2 <> 0 Then
                mCONCEPTS("56C").Total = mCONCEPTS("56C").Cap2
            ElseIf mCONCEPTS("56C").Cap3 <> 0 Then
                mCONCEPTS("56C").Total = mCONCEPTS("56C").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured "57A" takes Cap1; otherwise the existing Total is kept. In both cases the whole
    ''' amount is marked exempt and none of it taxable.
    ''' </summary>
    Public Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS
            If mCONCEPTO("57A").Capturado Then
                mCONCEPTO("57A").Total = mCONCEPTO("57A").Cap1
            End If
            mCONCEPTO("57A").Exento = mCONCEPTO("57A").Total
            mCONCEPTO("57A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_57A_FONACOT2 : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes union dues "58". Total is reset to 0 first, so every path that assigns nothing ends
    ''' at 0. Captured Cap1 wins. Otherwise dues apply only when the period category starts with
    ''' "S", the worker's CategoriaFactor is "S" and the "46A" to "46D" totals sum to zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTotalPercepciones As Double
        Dim mCONCEPTS As CLS_COLLECTION_CONCEPTOS
        Dim mPeriodo1 As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim mtrabajador1 As CLS_TRABAJADORc
        Try
            mCONCEPTS = mCONCEPTOS
            mPeriodo1 = mPERIODO
            mtrabajador1 = mTRABAJADOR
            mCONCEPTS.Item("58").Total = 0

            '**********************CAPTURA DE PERCEPCIONES POR EL USUARIO********
            If mCONCEPTS("58").Capturado Then
                If mCONCEPTS("58").Cap1 <> 0 Then
                    mCONCEPTS("58").Total = mCONCEPTS("58").Cap1
                Else
                    mCONCEPTS("58").Total = 0
                End If
                '*********************************MENSUAL**************************
            Else
                ' Mid is 1-based, so this tests the first character of the period category.
                If Mid(mPeriodo1.Categoria, 1, 1) = "S" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' If the "46A" to "46D" totals sum to anything other than zero, no dues
                        ' are charged and Total stays at the 0 set above.
                        If mCONCEPTS("46A").Total + mCONCEPTS("46B").Total + mCONCEPTS("46C").Total + mCONCEPTS("46D").Total = 0 Then
                            If mTRABAJADOR.CuotaSindPuesto <> 0 Then
                                ' The base is the sum of concepts "01", "02", "20" and "02A"
                                ' through "02K" as already computed in this collection, so those
                                ' formulas must run before this one.
                                mTotalPercepciones = mCONCEPTS("01").Total + mCONCEPTS("02").Total + mCONCEPTS("20").Total
                                mTotalPercepciones = mTotalPercepciones + mCONCEPTS("02A").Total + mCONCEPTS("02B").Total + mCONCEPTS("02C").Total
                                mTotalPercepciones = mTotalPercepciones + mCONCEPTS("02D").Total + mCONCEPTS("02E").Total + mCONCEPTS("02F").Total
                                mTotalPercepciones = mTotalPercepciones + mCONCEPTS("02G").Total + mCONCEPTS("02H").Total + mCONCEPTS("02I").Total
                                mTotalPercepciones = mTotalPercepciones + mCONCEPTS("02J").Total + mCONCEPTS("02K").Total
                                ' CuotaSindPuesto is applied as a plain factor, not divided by
                                ' 100: a base of 5000 with a factor of 0.015 gives 75.
                                mCONCEPTS("58").Total = mTotalPercepciones * mTrabajador.CuotaSindPuesto
                            Else
                                ' A worker whose per-position factor is zero is charged the fixed
                                ' amount from the global parameters.
                                mCONCEPTS("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured "58A" takes Cap1, or 0 if Cap1 is zero. Otherwise a worker with CategoriaFactor "S"
    ''' and no annual "PERC" accumulation is charged the registration fee; in every other case Total
    ''' is left unchanged.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPT = mCONCEPTOS
            '*******************************MENSUAL***************************
            If mCONCEPT("58A").Capturado = True Then
                ' -------- CAPTURA DE DEDUCCIONES POR EL USUARIO -------
                If mCONCEPT("58A").Cap1 <> 0 Then
                    mCONCEPT("58A").Total = mCONCEPT("58A").Cap1
                Else
                    mCONCEPT("58A").Total = 0
                End If
            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                mCONCEPT("58A").Total = gPARAMS02.InscripcionSindical
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to 0 before the capture check, so an uncaptured "58B" always ends at 0
    ''' instead of keeping an earlier value.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO1 As LORVAVEX.ESPIRIT.CLS_PERIODO
        Try
            mCONCEPTOS1 = mCONCEPTOS
            mPERIODO1 = mPERIODO
            mCONCEPTOS1.Item("58B").Total = 0
            If mCONCEPTOS1.Item("58B").Capturado = True Then
                mCONCEPTOS1.Item("58B").Total = mCONCEPTOS1.Item("58B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Percentage dues "58C" are reset to 0. A captured Cap1 wins; otherwise only "S" category
    ''' workers in a month-end period are charged, and in any other period the Total stays 0.
    ''' </summary>
    Public Function d_58C_CUOTA_POR_PORCENTAJE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mACUMULADOMENSUAL As Double
        Dim mDiasBim As Double
        Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS
        Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO1 As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim mTRABAJADOR01 As CLS_TRABAJADORc
        Try

            mCONCEPTOS01 = mCONCEPTOS
            mPERIODO1 = mPERIODO
            mTRABAJADOR01 = mTRABAJADOR
            mACUMULADOS = mANUALES
            mCONCEPTOS01("58C").Total = 0
            If mCONCEPTOS01("58C").Capturado Then
                mCONCEPTOS01("58C").Total = mCONCEPTOS01("58C").Cap1
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If mPERIODO1.IsMesFin Then
                        mDiasBim = mCONCEPTOS01("DVIG").Total + mCONCEPTOS01("DVAC").Total - mCONCEPTOS01("DAUS").Total
                        mACUMULADOMENSUAL = mACUMULADOS("DVIG").AcumuladoMensual - mACUMULADOS("DAUS").AcumuladoMensual
                        ' Example: daily salary 300 with 30 valid days, no vacation days and 2
                        ' absent days gives 300 * 28 * 0.02 = 168.
                        mCONCEPTOS01("58C").Total = mTRABAJADOR01.SueldoDiario * mDiasBim * 0.02
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58C_CUOTA_POR_PORCENTAJE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Canteen deduction "59": reset to 0, captured Cap1 wins, otherwise attendance days are
    ''' computed and charged at gPARAMS02.Alimentos per day when the canteen discount applies.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDIASASISTENCIAOLD As Double
        Dim mcomedor As String
        Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS
        Dim mDIASASISTENCIA As Integer
        Dim importe As Double
        Dim mPERIODO1 As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim dtrows() As DataRow
        Dim mUMA_Mensual As Double
        Dim mTRABAJADOR01 As CLS_TRABAJADORc
        Try
            mCONCEPTOS01 = mCONCEPTOS
            mTRABAJADOR01 = mTRABAJADOR
            mPERIODO1 = mPERIODO
            mUMA_Mensual = gPARAMS02.UMA_Diario
            importe = mUMA_Mensual * 2 * 1.2
            mCONCEPTOS01("59").Total = 0
            If mCONCEPTOS01("59").Capturado Then
                mCONCEPTOS01("59").Total = mCONCEPTOS01("59").Cap1
            Else
                ' mDIASASISTENCIA is an Integer, so each assignment rounds the Double sum to the
                ' nearest whole number with ties going to even. Concept "20" contributes its Cap1,
                ' not its Total.
                mDIASASISTENCIA = mCONCEPTOS01("DVIG").Total + mCONCEPTOS01("DPEND").Total + mCONCEPTOS01("DIASC").Total + mCONCEPTOS01("20").Cap1
                ' Every listed day concept is subtracted, so these totals must be filled before
                ' this formula runs.
                mDIASASISTENCIA = mDIASASISTENCIA - (mCONCEPTOS01("DIASF").Total + mCONCEPTOS01("DIASJ").Total + mCONCEPTOS01("DIASM").Total + mCONCEPTOS01("DIAST").Total + mCONCEPTOS01("DIASP").Total + mCONCEPTOS01("DIASR").Total + mCONCEPTOS01("DIASS").Total + mCONCEPTOS01("DIASX").Total + mCONCEPTOS01("DIASO").Total)
                mDIASASISTENCIA = mDIASASISTENCIA - (mCONCEPTOS01("DINCAP").Total + mCONCEPTOS01("DFXV").Total)

                ' The computed attendance days are stored in Cap2 on every uncaptured run, whether
                ' or not a discount is charged.
                mCONCEPTOS01("59").Cap2 = mDIASASISTENCIA

                mcomedor = ""
                ' Single quotes in the worker key are doubled so the filter expression still
                ' parses; only the first matching row is read.
                dtrows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR01.Clave.Trim.Replace("'", "''") & "'")
                If dtrows.Length > 0 Then
                    ' A DBNull flag or a missing row leaves mcomedor empty.
                    mcomedor = IIf(Not IsDBNull(dtrows(0)("uso_comedor")), dtrows(0)("uso_comedor"), "")
                End If

                ' Se verifica si tiene descuento por comedor de empleados
                If gPARAMS02.DescuentoComedor And Mid(mcomedor.Trim.ToUpper, 1, 1) <> "N" Then
                    mCONCEPTOS01("59").Total = gPARAMS02.Alimentos * mDIASASISTENCIA
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured "60A" takes Cap1; otherwise the Total already in the collection is left
    ''' unchanged.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTS As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTS = mCONCEPTOS
            If mCONCEPTS("60A").Capturado Then
                mCONCEPTS("60A").Total = mCONCEPTS("60A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recomputed on every call with no Capturado check: Cap1 is a number of days at the daily
    ''' salary and Cap2 a fixed amount added on top, e.g. 300 * 2 + 150 = 750.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORs As CLS_TRABAJADORc
        Dim mCONCEPTS As CLS_COLLECTION_CONCEPTOS
        Try
            mTRABAJADORs = mTRABAJADOR
            mCONCEPTS = mCONCEPTOS
            mCONCEPTS("61").Total = (mTRABAJADORs.SueldoDiario * mCONCEPTS("61").Cap1) + mCONCEPTS("61").Cap2
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured "63A" takes Cap1; otherwise the existing Total is kept.
    ''' </summary>
    Public Function d_63A_PRESTAMO_PERSONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("63A").Capturado Then
                mCONCEPTOS_("63A").Total = mCONCEPTOS_("63A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_63A_PRESTAMO_PERSONAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes the "65" Total without a Capturado check; when all
    ''' are zero the previous Total remains.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("65").Cap1 <> 0 Then
                mCONCEPTOS_("65").Total = mCONCEPTOS_("65").Cap1
            ElseIf mCONCEPTOS_("65").Cap2 <> 0 Then
                mCONCEPTOS_("65").Total = mCONCEPTOS_("65").Cap2
            ElseIf mCONCEPTOS_("65").Cap3 <> 0 Then
                mCONCEPTOS_("65").Total = mCONCEPTOS_("65").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured "65A" takes Cap1; otherwise the existing Total is kept, and the balances
    ''' collection is not read.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS_ = mCONCEPTOS
            If mCONCEPTOS_("65A").Capturado Then
                mCONCEPTOS_("65A").Total = mCONCEPTOS_("65A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same formula as d_61_ANTICIPO_SUELDO_, applied to "65B": Cap1 days at SueldoDiario plus the
    ''' Cap2 amount, recomputed on every call.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPT = mCONCEPTOS
            mCONCEPT("65B").Total = (mCONCEPT("65B").Cap1 * mTRABAJADOR.SueldoDiario) + mCONCEPT("65B").Cap2
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured "65C" takes Cap1; otherwise the existing Total is kept.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPT = mCONCEPTOS
            If mCONCEPT("65C").Capturado = True Then
                mCONCEPT("65C").Total = mCONCEPT("65C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' "65F" always takes Cap1 whether or not it is marked captured, so a zero Cap1 clears any
    ''' earlier Total.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPT = mCONCEPTOS
            mCONCEPT("65F").Total = mCONCEPT("65F").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing insurance "66" is charged only while the Infonavit deduction "56" is nonzero, so
    ''' d_56_CreditoInfonavit must run first in the same calculation. Otherwise the Total is set to
    ''' 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO1 As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim mCONCEPTS As CLS_COLLECTION_CONCEPTOS
        Try
            mTRABAJADOR1 = mTRABAJADOR
            mPERIODO1 = mPERIODO
            mCONCEPTS = mCONCEPTOS
            mACUMULADOS = mANUALES
            If mCONCEPTS("56").Total <> 0 Then
                '******************************MENSUAL**************************
                If mCONCEPTS("66").Capturado Then
                    If mCONCEPTS("66").Cap1 <> 0 Then
                        mCONCEPTS("66").Total = mCONCEPTS("66").Cap1
                    ElseIf mCONCEPTS("66").Cap2 <> 0 Then
                        mCONCEPTS("66").Total = mCONCEPTS("66").Cap2
                    ElseIf mCONCEPTS("66").Cap3 <> 0 Then
                        mCONCEPTS("66").Total = mCONCEPTS("66").Cap3
                    Else
                        mCONCEPTS("66").Total = mCONCEPTS("66").Cap1
                    End If
                ElseIf mACUMULADOS("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    ' At the end of the bimester and in any middle period the remaining difference
                    ' is charged, e.g. policy 250 with 100 already accumulated gives 150; only a
                    ' bimester start period charges the full policy amount.
                    If mPERIODO1.IsBimestreFin Then
                        mCONCEPTS("66").Total = gPARAMS02.PolizaSeguroInfonavit - mACUMULADOS("66").AcumuladoBimestral
                    Else
                        If mPERIODO1.IsBimestreInicio Then
                            mCONCEPTS("66").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                            mCONCEPTS("66").Total = gPARAMS02.PolizaSeguroInfonavit - mACUMULADOS("66").AcumuladoBimestral
                        End If
                    End If
                Else
                    mCONCEPTS("66").Total = 0
                End If
            Else
                mCONCEPTS("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total always takes Cap1 with no Capturado check, so a zero capture clears the "67A"
    ''' deduction.
    ''' </summary>
    Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS01 = mCONCEPTOS
            mCONCEPTOS01("67A").Total = mCONCEPTOS01("67A").Cap1
        Catch ex As Exception
            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same unconditional copy of Cap1 into Total, applied to "67B".
    ''' </summary>
    Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS01 = mCONCEPTOS
            mCONCEPTOS01("67B").Total = mCONCEPTOS01("67B").Cap1
        Catch ex As Exception
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
        End Try
    End Function

End Class
