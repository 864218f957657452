' Pieza de CLS_LORVEZA con las deducciones que llaman sus pasos de cálculo.
' Cada miembro es la forma que comparten la mayoría de las clases de cliente de 002 con el mismo nombre,
' con las claves de concepto de este cliente.
Partial Public Class CLS_LORVEZA

    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("53").Capturado Then

                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("53").Cap1
                            ' A capture also overwrites 45. Formulas that read 45 after this one
                            ' see the captured amount, so 53 and 45 always end up equal.
                            mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("53").Cap1

                        Else
                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("45").Total
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    ' A capture with Cap1 = 0 leaves both 54 and 54A unchanged. Otherwise 54A
                    ' always mirrors 54.
                    If mCONCEPTOS.Item("54").Capturado Then

                        If mCONCEPTOS.Item("54").Cap1 <> 0 Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If

                    Else

                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total
                        ' For TipoNomina 6 both amounts are forced to 0 after being copied from
                        ' 42.
                        If .TipoNomina = 6 Then 'Direccion de recursos humanos: Suspendio Fondo de Ahorro
                            mCONCEPTOS.Item("54").Total = 0
                            mCONCEPTOS.Item("54A").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
                                         'Implements I_FORMULARIO.d_56_CREDITO_INFONAVIT_
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR,
                conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS,
                periodo As CLS_PERIODO = mPERIODO
            ' ===================== variables para descuento infonavit
            Dim cDiasTrabAux As Double, cSal_integrado As Double, cRangoCalculado As Double
            Dim rsx As DataRow(), ValorInfonavit As Double = 0.0, cLower_limit As Double
            Dim Dias_Bim As Integer = 0, diasBimestre As Integer
            ' ===================== dias faltas incapacidades
            Dim DiasFaltas As Integer = 0, DiasIncapacidades As Integer = 0,
                filtro As String, rowsx As DataRow(), cFechaBaja As Boolean = False, NumDiasMes As Double

            With periodo
                Dias_Bim = .Dias
                Dias_Bim = 15
                ' Days of the month in which the period starts; TipoCredito 2 uses this even
                ' when the period runs into the next month.
                NumDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            End With

            With trabajador
                ' Vacation and DPXP days are removed here and added back in every formula
                ' below, so the effective base is DiasTrabajados plus DPEND. Example: 15
                ' worked, 3 DVAC, 1 DPXP and 2 DPEND give 11 here and 11 + 2 + 3 + 1 = 17 days
                ' in the formula.
                cDiasTrabAux = .DiasTrabajados - (conceptos.Item("DVAC").Total + conceptos.Item("DPXP").Total)

                ' A captured amount takes precedence; only Cap1 is used here.
                If conceptos.Item("56").Capturado Then
                    conceptos.Item("56").Total = conceptos.Item("56").Cap1
                Else
                    ' Tipo_mov_infonavit 1 forces the deduction to zero.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                        filtro = "(cve146='" & .Clave & "') and (fha194>='" & Format(periodo.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(periodo.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                        rowsx = gdtFALTAS.Select(filtro)
                        DiasFaltas = rowsx.Length

                        filtro = "(CLAVE_TRABAJADOR = '" & .Clave & "') and (fecha>='" & Format(periodo.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(periodo.FechaCorteFinal, "dd/MM/yyyy") & "')"
                        rowsx = gdtINCAPACIDADES.Select(filtro)
                        DiasIncapacidades = rowsx.Length
                        If ((If(.UltimoMovimiento = "A", True, False) Or If(.UltimoMovimiento = "R", True, False)) And (If(DateTime.Compare(.FechaUltimoMov, periodo.FechaInicial) >= 0 And DateTime.Compare(.FechaUltimoMov, periodo.FechaFinal) <= 0, True, False))) Then cFechaBaja = True

                        With mTRABAJADOR
                            ' TipoCredito 1 or 4 is a percentage of the integrated salary:
                            ' percentage × SueldoIntegrado × days / 100. Example: 20 × 500 ×
                            ' 15 / 100 = 1500. A TipoCredito outside 1 to 4 leaves the total
                            ' unchanged.
                            If .TipoCredito = 1 Or .TipoCredito = 4 Then
                                'INFONAVIT PORCENTAJE
                                If CDate(.FechaOtorgamiento) <= New Date(1998, 1, 30) Then  'INFONAVIT PORCENTAJE VIEJO
                                    Dim cSalMin As Double, cSalInfonavit As Double
                                    ' AplicaUma must equal "SI" exactly, case included; any
                                    ' other value selects the minimum wage.
                                    cSalMin = IIf(conceptos.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                    ' The range is the integrated salary in multiples of the
                                    ' daily base. The table row is matched with an exclusive
                                    ' lower bound and an inclusive upper bound. Example: SDI
                                    ' 500 over a base of 100 gives 5, which falls in a row
                                    ' with 4 < x <= 5. If no row matches, ValorInfonavit stays
                                    ' 0 and the deduction is 0.
                                    cSalInfonavit = .SueldoIntegrado

                                    'Rango CALCULADO INFONAVIT
                                    cRangoCalculado = cSalInfonavit / cSalMin
                                    'Obteniendo Rango Inferior
                                    rsx = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & cRangoCalculado & " AND Rango_superior >= " & cRangoCalculado)
                                    'Porcentaje infonavit
                                    If rsx.Length > 0 Then
                                        ' ValorCredito 20, 25 or 30 picks the table column of
                                        ' that name; any other value is used directly as the
                                        ' percentage.
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            ValorInfonavit = rsx(0)("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            ValorInfonavit = rsx(0)("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            ValorInfonavit = rsx(0)("30%")
                                        Else
                                            ValorInfonavit = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                    'FORMULA PRINCIPAL F4
                                    conceptos.Item("56").Total = ValorInfonavit * (.SueldoIntegrado * (cDiasTrabAux + conceptos.Item("DPEND").Total + conceptos.Item("DVAC").Total + conceptos.Item("DPXP").Total)) / 100
                                Else
                                    'FORMULA PRINCIPAL F4 -- PORCENTAJE NUEVO
                                    conceptos.Item("56").Total = (.ValorCredito * (.SueldoIntegrado * (cDiasTrabAux + conceptos.Item("DPEND").Total + conceptos.Item("DVAC").Total + conceptos.Item("DPXP").Total))) / 100

                                End If

                            ElseIf .TipoCredito = 2 Then
                                ' Fixed monthly amount prorated per calendar day. Example:
                                ' 3100 in a 31-day month is 100 a day, so 17 days give 1700.
                                conceptos.Item("56").Total = (.ValorCredito / NumDiasMes) * (cDiasTrabAux + conceptos.Item("DPEND").Total + conceptos.Item("DVAC").Total + conceptos.Item("DPXP").Total)

                            ElseIf .TipoCredito = 3 Then
                                'COFINAPO SUBSIDIO CASO ESPECIAL
                                If gPARAMS02.FactorSubcidio > 0 Then
                                    Dim mFactor As Double = gPARAMS02.FactorSubcidio
                                    ' Amount = factor × ValorCredito × 2 / Dias_Bim × days.
                                    ' Example: factor 100, ValorCredito 30, Dias_Bim 61 and 15
                                    ' days give about 1475.41.
                                    conceptos.Item("56").Total = mFactor * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (cDiasTrabAux + conceptos.Item("DPEND").Total + conceptos.Item("DVAC").Total + conceptos.Item("DPXP").Total)
                                Else
                                    ' Without a subsidy factor, the UMA or the minimum wage
                                    ' takes the factor's place in the same formula.
                                    Dim cValMedFalInc As Double = IIf(conceptos.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                    diasBimestre = DiasBimestre_(mPERIODO.FechaInicial)
                                    conceptos.Item("56").Total = cValMedFalInc * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (cDiasTrabAux + conceptos.Item("DPEND").Total + conceptos.Item("DVAC").Total + conceptos.Item("DPXP").Total)
                                End If
                            End If
                        End With
                    Else
                        conceptos.Item("56").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so the concept keeps whatever Total it had
            ' when the failure occurred and the run continues.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

   Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																			 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_56A_AJUSTE_INFONAVIT_
     Try

       With mCONCEPTOS
         ' This applies without checking Capturado. The first non-zero of Cap1, Cap2 and Cap3
         ' wins. If all are zero, the existing total is kept.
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

    Public Overridable Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES
                            ' This reads the Total of 56, so 56 must be calculated before this
                            ' rule. With no housing-loan deduction, insurance is 0.
                            If mCONCEPTOS.Item("56").Total <> 0 Then
                                If mCONCEPTOS("56B").Capturado Then
                                    ' Cap1, Cap2 and Cap3 are checked in that order and the
                                    ' first nonzero one wins. If all three are zero, the final
                                    ' branch assigns Cap1, which is 0.
                                    If mCONCEPTOS.Item("56B").Cap1 <> 0 Then mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap1 Else If mCONCEPTOS.Item("56B").Cap2 <> 0 Then mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap2 Else If mCONCEPTOS.Item("56B").Cap3 <> 0 Then mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap3 Else mCONCEPTOS.Item("56B").Total = mCONCEPTOS("56B").Cap1
                                Else
                                    ' Inside the innermost With block, .Item reads from
                                    ' mANUALES, so the accumulated bimonthly amount comes from
                                    ' the annual collection while the result is written to
                                    ' mCONCEPTOS.
                                    If .Item("56B").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        'Verifica si ya es fin de bimestre
                                        If mPERIODO.IsBimestreFin Then
                                            mCONCEPTOS.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("56B").AcumuladoBimestral
                                        End If
                                    Else
                                        mCONCEPTOS.Item("56B").Total = 0
                                    End If
                                End If

                            Else
                                mCONCEPTOS.Item("56B").Total = 0
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_MANTENIMIENTO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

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
                    ' The inscription fee applies only to "S" workers with no perceptions
                    ' accumulated this year. Otherwise Total is left as it was, since there is
                    ' no reset here.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " + ex.Message)
        End Try
    End Function

    Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mVD As Integer
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mSMD As Double = gPARAMS02.SalarioMinimoDf
                        ' Threshold is twice the daily minimum plus 20%. For example, a minimum of
                        ' 100 gives a threshold of 240.
                        Dim mTOPE As Double = mSMD * 2 * 1.2
                        If mCONCEPTOS.Item("59").Capturado Then
                            If mCONCEPTOS.Item("59").Cap1 <> Cero Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            Else
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else
                            ' Only workers above the threshold, with the canteen switch on, are
                            ' charged.
                            If mTRABAJADOR.SueldoDiario > mTOPE AndAlso gPARAMS02.DescuentoComedor Then
                                ' DVIG and DPEND must already hold their totals for this period.
                                ' Because mVD is an Integer, fractional day counts are rounded to
                                ' a whole number before use.
                                mVD = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total
                                ' 20% of the daily minimum per day. For example, 100 * 0.2 * 7
                                ' days = 140.
                                mCONCEPTOS.Item("59").Total = mSMD * 0.2 * mVD
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are only shown, not rethrown, so the calculation continues and this concept
            ' keeps whatever Total it had.
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    ' Union dues apply only to worker types SA and SB. For other types the
                    ' total keeps its previous value.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    Overridable Public Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("60").Capturado Then
                        ' When captured, the first nonzero of Cap1, Cap2 and Cap3 is used. If all
                        ' are zero, the total is not changed.
                        If mCONCEPTOS.Item("60").Cap1 <> 0 Then
                            mCONCEPTOS.Item("60").Total = mCONCEPTOS.Item("60").Cap1
                        ElseIf mCONCEPTOS.Item("60").Cap2 <> 0 Then
                            mCONCEPTOS.Item("60").Total = mCONCEPTOS.Item("60").Cap2
                        ElseIf mCONCEPTOS.Item("60").Cap3 <> 0 Then
                            mCONCEPTOS.Item("60").Total = mCONCEPTOS.Item("60").Cap3
                        End If
                    Else
                        ' Only "SA" and "SB" types pay the union life insurance; every other type
                        ' is set to zero rather than left as it was.
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            mCONCEPTOS.Item("60").Total = gPARAMS02.SeguroVidaSindicato
                        Else
                            mCONCEPTOS.Item("60").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try

    End Function

    ' Las cinco que siguen tienen la forma de su concepto gemelo
    ' (d_58A_CUOTA_INSCRIP_, d_61_ANTICIPO_SUELDO_, d_65C_DIAS_PAGADOS_EXE_, d_55_PENSION_ALIMENTICIA_) y la regla de
    ' captura de las deducciones de este cliente, con la clave de concepto de su nombre.
    Function d_58B_CUOTA_SERVICROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58B").Capturado Then
                    If .Item("58B").Cap1 <> 0 Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        .Item("58B").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_SERVICROC_() : " + ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_DE_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_DE_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_61A_DIAS_PAGADOS_DE_MAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("61A").Cap1 <> 0 Then
                    .Item("61A").Total = .Item("61A").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("61A").Cap2 <> 0 Then
                    .Item("61A").Total = .Item("61A").Cap2
                ElseIf .Item("61A").Cap3 <> 0 Then
                    .Item("61A").Total = .Item("61A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61A_DIAS_PAGADOS_DE_MAS_() : " + ex.Message)
        End Try
    End Function

    Public Function d_61B_AGUINALDOS_PAGADOS_DE_MAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("61B").Cap1 <> 0 Then
                    .Item("61B").Total = .Item("61B").Cap1
                ElseIf .Item("61B").Cap2 <> 0 Then
                    .Item("61B").Total = .Item("61B").Cap2
                ElseIf .Item("61B").Cap3 <> 0 Then
                    .Item("61B").Total = .Item("61B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61B_AGUINALDOS_PAGADOS_DE_MAS_() : " & ex.Message)
        End Try
    End Function

    Function d_68_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("68").Capturado Then
                mCONCEPTOS.Item("68").Total = mCONCEPTOS.Item("68").Cap1
            Else
                mTRABAJADOR.LoadKardexBasico()
                mCONCEPTOS.Item("68").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave,
                                                    mPERIODO.TipoNomina, mPERIODO.Clave,
                                                    mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total,
                                                    mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total,
                                                    0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_68_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try
    End Function

End Class
