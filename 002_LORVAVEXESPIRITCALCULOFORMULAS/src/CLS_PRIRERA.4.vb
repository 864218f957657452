' Payroll deduction formulas, each of which reads and writes the Total of one concept in the
' worker's concept collection rather than returning a value. Most formulas first honour a manually
' captured amount (Capturado with Cap1, Cap2 or Cap3) and otherwise derive the amount from worker
' data, period dates and the global gPARAMS02 parameters. Some formulas read totals that others
' produce. The pension formula adds 51B and 51C, and the housing insurance formula reads 56, so
' the calling order decides which values they see. Any exception is caught and shown in a message
' box, leaving the concept Total as it was at the point of failure.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_RECURSOS
Imports LORVAVEX.ESPIRIT.COMUN.MOD_EVENTOS
Imports System.Windows.Forms

Partial Public Class CLS_PRIRERA


    Implements I_FORMULARIO
    ''' <summary>
    ''' Pension deduction for concept 55: a captured concept takes Cap1 as is; otherwise the tax
    ''' totals are summed and handed to the shared pension calculator.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrabajador1 = mTRABAJADOR
            Dim mConceptos1 = mCONCEPTOS
            Dim mPeriodo1 = mPERIODO
            Dim TOTPER As Double
            ' Only Cap1 is used when captured, so an amount typed into Cap2 or Cap3 is ignored and
            ' a zero Cap1 gives a zero deduction.
            If mConceptos1.Item("55").Capturado Then
                mConceptos1.Item("55").Total = mConceptos1.Item("55").Cap1
                Exit Function
            End If
            ' Sums the tax concepts 51, 51B and 51C. 51B and 51C are filled by the regulation 86
            ' and regulation 79 formulas below, so they only count here if those ran earlier in
            ' the same calculation.
            TOTPER = mConceptos1.Item("51").Total + mConceptos1.Item("51B").Total + mConceptos1.Item("51C").Total
            ' Pensiones Alimenticias
            mTrabajador1.LoadKardexBasico()
            ' Passes total perceptions (PERC), the summed tax, concepts 51A and 52, and five
            ' literal zeros for the remaining arguments.
            mConceptos1.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTrabajador1.ClaveCompania, mTrabajador1.Clave, mPeriodo1.TipoNomina, mPeriodo1.Clave, mConceptos1.Item("PERC").Total, TOTPER, mConceptos1.Item("51A").Total, mConceptos1.Item("52").Total, 0, 0, 0, 0, 0)
        Catch mEX As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & mEX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing credit deduction for concept 56. It first settles the number of days to charge, then
    ''' applies one of three formulas chosen by TipoCredito. Credit types outside 1 to 4 leave the
    ''' Total untouched.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside the Try so it stays 0 unless a discount table row or the worker's
        ' ValorCredito sets it, which makes the type 1 or 4 Total zero when no table row matches.
        Dim mPorcentajeDescuentoInfonavit As Double = 0
        Try
            Dim mPeriodo1 = mPERIODO
            Dim DiasPeriodo As Double
            Dim mANUALES1 = mANUALES
            Dim mTRABAJADOR1 = mTRABAJADOR
            Dim normal As Double, salario As Double
            Dim credito As Double
            ' Days in the calendar month of the period start date (28 to 31), not the number of
            ' days in the payroll period.
            DiasPeriodo = DateTime.DaysInMonth(mPeriodo1.FechaInicial.Year, mPeriodo1.FechaInicial.Month)
            Dim febrero As Integer = 0
            ' Adds one extra day only in 31-day months, and only at month end, for categories
            ' starting with Q or M, for factor category C, and when PagoConfianza is on; it is
            ' used only in the non-proportional day count.
            Dim _feb As Boolean = DiasPeriodo = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And (mTRABAJADOR1.CategoriaFactor = "C") And gPARAMS02.PagoConfianza
            If _feb Then
                febrero = 1
            End If

            Dim mCON = mCONCEPTOS.Item("56")
            'Si el concepto esta capturado completo
            If mCON.Capturado = True Then
                If mCON.Cap1 <> 0 Then
                    mCON.Total = mCON.Cap1
                ElseIf mCON.Cap2 <> 0 Then
                    mCON.Total = mCON.Cap2
                ElseIf mCON.Cap3 <> 0 Then
                    mCON.Total = mCON.Cap3
                Else
                    mCON.Total = 0
                End If
                Exit Function
            End If

            'Calculamos el descuento por Credito Infonavit
            If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                    ' Proportional mode starts from DiasCalculoInfonavit and subtracts every
                    ' absence since the credit start date. For example, 60 days with 3 absences
                    ' and 2 disabilities gives 55, and the count is floored at 0.
                    If mTRABAJADOR.InfonavitProporcional = True Then
                        normal = mTRABAJADOR.DiasCalculoInfonavit
                        ' The DataTable filter embeds the worker key with single quotes doubled,
                        ' and formats the dates as dd/MM/yyyy. Absence types F, O, P, R and S are
                        ' counted, one row per day.
                        Dim mWhereFaltas As String = "(cve146='" & mTRABAJADOR1.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mTRABAJADOR1.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPeriodo1.FechaFinal, "dd/MM/yyyy") & "')" & " and (tipo IN ('F','O','P','R','S'))"
                        Dim mDataFaltas() As DataRow = gdtFALTAS.Select(mWhereFaltas)
                        Dim mFaltas As Integer = mDataFaltas.Length
                        ' Se obtienen incapacidades
                        mWhereFaltas = "(CLAVE_TRABAJADOR='" & mTRABAJADOR1.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mTRABAJADOR1.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPeriodo1.FechaFinal, "dd/MM/yyyy") & "')" & " and (tipo in ('I','M','T'))"
                        mDataFaltas = gdtINCAPACIDADES.Select(mWhereFaltas)
                        mFaltas += mDataFaltas.Length
                        normal -= mFaltas
                        If normal <= 0 Then normal = 0
                    Else
                        ' Non-proportional mode adds the day concepts DNOM, DVAC, DIASC, DPEND and
                        ' SEPD, plus the extra 31-day-month day worked out above.
                        normal = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                        normal += febrero
                    End If

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' Credits granted on or before the fixed cutoff look up the percentage in
                        ' the discount table; later ones use ValorCredito directly as the
                        ' percentage.
                        If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                            Dim vsm As Double
                            Dim mDataDESCUENTOsINFONAVIT() As DataRow
                            Dim _rangoVsm As Double

                            vsm = GetSalarioMinimo_(mTRABAJADOR1, mPeriodo1)
                            ' Integrated salary expressed in minimum wages. For example, 450 / 150
                            ' = 3.0 selects the row where Rango_inferior < 3.0 <= Rango_superior.
                            _rangoVsm = mTRABAJADOR1.SueldoIntegrado / vsm
                            'Buscamos descuento
                            mDataDESCUENTOsINFONAVIT = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & _rangoVsm & " AND Rango_superior >= " & _rangoVsm)
                            If mDataDESCUENTOsINFONAVIT.Length > 0 Then
                                ' ValorCredito 20, 25 or 30 selects the matching percentage column
                                ' of the row; any other value is itself used as the percentage.
                                If mTRABAJADOR1.ValorCredito = 20 Then
                                    mPorcentajeDescuentoInfonavit = mDataDESCUENTOsINFONAVIT(0).Item("20%")
                                ElseIf mTRABAJADOR1.ValorCredito = 25 Then
                                    mPorcentajeDescuentoInfonavit = mDataDESCUENTOsINFONAVIT(0).Item("25%")
                                ElseIf mTRABAJADOR1.ValorCredito = 30 Then
                                    mPorcentajeDescuentoInfonavit = mDataDESCUENTOsINFONAVIT(0).Item("30%")
                                Else
                                    mPorcentajeDescuentoInfonavit = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            mPorcentajeDescuentoInfonavit = mTRABAJADOR.ValorCredito
                        End If
                        ' Percentage credit: percent × integrated salary × days / 100. For
                        ' example, 20 × 300 × 15 / 100 = 900.
                        mCON.Total = (mPorcentajeDescuentoInfonavit * (mTRABAJADOR.SueldoIntegrado * normal)) / 100
                        credito = mTRABAJADOR.SueldoIntegrado * DiasPeriodo * (mPorcentajeDescuentoInfonavit / 100)
                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        ' Fixed monthly amount spread over the days of the month. For example,
                        ' 1500 / 30 × 15 = 750.
                        mCON.Total = mTRABAJADOR.ValorCredito / DiasPeriodo * normal
                        credito = mTRABAJADOR.ValorCredito
                        credito = credito / 30 * DiasPeriodo
                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        salario = gPARAMS02.SalarioMinimoDf
                        ' Credit in minimum wages, doubled and spread over the bimester days. For
                        ' example, 100 × 10 × 2 / 60 × 15 = 500.
                        mCON.Total = salario * mTRABAJADOR.ValorCredito * 2 / mPeriodo1.Dias_Bim * normal
                        credito = salario * mTRABAJADOR.ValorCredito
                        credito = credito / 30 * DiasPeriodo
                    End If
                End If
            Else
                mCON.Total = 0
            End If
        Catch mEX As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & mEX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing adjustment concept 56A takes the first nonzero captured field without checking
    ''' Capturado. If all three fields are zero, the existing Total is kept, not reset.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos1 = mCONCEPTOS
            If mConceptos1("56A").Cap1 <> 0 Then
                mConceptos1("56A").Total = mConceptos1("56A").Cap1
            ElseIf mConceptos1("56A").Cap2 <> 0 Then
                mConceptos1("56A").Total = mConceptos1("56A").Cap2
            ElseIf mConceptos1("56A").Cap3 <> 0 Then
                mConceptos1("56A").Total = mConceptos1("56A").Cap3
            End If
        Catch mEX As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & mEX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues for concept 58: a captured concept takes Cap1, otherwise the fixed
    ''' CuotaSindicalMonto parameter applies in every period.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos1 = mCONCEPTOS
            Dim mPeriodo1 = mPERIODO
            Dim mTrabajador1 = mTRABAJADOR
            Dim mAnuales1 = mANUALES

            Dim SalMinimo As Double = gPARAMS02.SalarioMinimoZona
            If mConceptos1("58").Capturado Then
                mConceptos1("58").Total = mConceptos1("58").Cap1
                Exit Function
            End If
            mConceptos1("58").Total = gPARAMS02.CuotaSindicalMonto
        Catch mEX As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & mEX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cafeteria concept 59 is reset to 0 first, so it only carries an amount when captured.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos1 = mCONCEPTOS
            Dim mTrabajador1 = mTRABAJADOR
            Dim mPeriodo1 = mPERIODO
            Dim SalarioMinimo As Double
            Dim tope As Double
            SalarioMinimo = gPARAMS02.SalarioMinimoDf
            tope = SalarioMinimo * 2 * 1.2
            mConceptos1("59").Total = 0
            If mConceptos1("59").Capturado = True Then
                ' Cap1 is a direct amount. Cap2 is a quantity priced by gPARAMS02.Alimentos; for
                ' example, 10 × 25 = 250.
                If mConceptos1("59").Cap1 <> 0 Then
                    mConceptos1("59").Total = mConceptos1("59").Cap1
                ElseIf mConceptos1("59").Cap2 <> 0 Then
                    mConceptos1("59").Total = mConceptos1("59").Cap2 * gPARAMS02.Alimentos
                Else
                    mConceptos1("59").Total = 0
                End If
            End If
        Catch mEX As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & mEX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 60 is reset to 0 and only a captured Cap1 gives it a value.
    ''' </summary>
    Public Function d_60_COSTO_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos1 = mCONCEPTOS
            Dim mTrabajador1 = mTRABAJADOR
            mConceptos1("60").Total = 0
            If mConceptos1("60").Capturado Then
                mConceptos1("60").Total = mConceptos1("60").Cap1
            End If
        Catch mEX As Exception
            MessageBox.Show("d_60_COSTO_SOCIAL_ : " & mEX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Life insurance concept 60A: a captured Cap1 overrides, otherwise the SeguroVidaSindicato
    ''' parameter is charged.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos1 = mCONCEPTOS
            Dim mTrabajador1 = mTRABAJADOR
            mConceptos1("60A").Total = 0
            If mConceptos1("60A").Capturado Then
                mConceptos1("60A").Total = mConceptos1("60A").Cap1
            Else
                mConceptos1("60A").Total = gPARAMS02.SeguroVidaSindicato
            End If
        Catch mEX As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & mEX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Salary advance: Cap1 counts days at SueldoDiario and Cap2 adds a direct amount, with no
    ''' Capturado check. For example, 200 × 3 + 100 = 700.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrabajador1 = mTRABAJADOR
            Dim mConceptos1 = mCONCEPTOS
            mConceptos1("61").Total = (mTrabajador1.SueldoDiario * mConceptos1("61").Cap1) + mConceptos1("61").Cap2
        Catch mEX As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & mEX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 63 is set only when captured; otherwise the previous Total remains. The same applies
    ''' to 65, 68, 75, 84, 85 and 86 below.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos1 = mCONCEPTOS
            If mConceptos1("63").Capturado Then
                mConceptos1("63").Total = mConceptos1("63").Cap1
            End If
        Catch mEX As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & mEX.Message)
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos1 = mCONCEPTOS
            If mConceptos1("65").Capturado Then
                mConceptos1("65").Total = mConceptos1("65").Cap1
            End If
        Catch mEX As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & mEX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing insurance premium for concept 66. It is charged only while a housing credit
    ''' deduction exists, and it is spread over the bimester up to the policy amount.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPeriodo1 = mPERIODO
            Dim mTrabajador1 = mTRABAJADOR
            Dim mConceptos1 = mCONCEPTOS
            Dim mAnuales1 = mANUALES
            ' Reads the Total left by the concept 56 formula, so that formula must run first or
            ' this one sees a stale value.
            If mConceptos1("56").Total = 0 Then
                mConceptos1("66").Total = 0
                Exit Function
            End If
            If mConceptos1("66").Capturado Then
                If mConceptos1("66").Cap1 <> 0 Then
                    mConceptos1("66").Total = mConceptos1("66").Cap1
                ElseIf mConceptos1("66").Cap2 <> 0 Then
                    mConceptos1("66").Total = mConceptos1("66").Cap2
                ElseIf mConceptos1("66").Cap3 <> 0 Then
                    mConceptos1("66").Total = mConceptos1("66").Cap3
                Else
                    ' When all captured fields are zero, this assigns Cap1, which is 0.
                    mConceptos1("66").Total = mConceptos1("66").Cap1
                End If
            Else
                ' Charges an even share each period and the exact remainder at bimester end. For
                ' example, a policy of 30 over 4 periods gives 7.5 each; with 20 accumulated, the
                ' final period charges 10; once 30 is reached, it charges 0.
                If mAnuales1("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    If mPeriodo1.IsBimestreFin Then
                        mConceptos1("66").Total = gPARAMS02.PolizaSeguroInfonavit - mAnuales1("66").AcumuladoBimestral
                    Else
                        mConceptos1("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPeriodo1.PeriodosBimestre
                    End If
                Else
                    mConceptos1("66").Total = 0
                End If
            End If
        Catch mEX As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & mEX.Message)
        End Try
    End Function
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos1 = mCONCEPTOS
            If mConceptos1("68").Capturado Then
                mConceptos1("68").Total = mConceptos1("68").Cap1
            End If
        Catch mEX As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & mEX.Message)
        End Try
    End Function
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos1 = mCONCEPTOS
            If mConceptos1("75").Capturado Then
                mConceptos1("75").Total = mConceptos1("75").Cap1
            End If
        Catch mEX As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & mEX.Message)
        End Try
    End Function
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos1 = mCONCEPTOS
            If mConceptos1("84").Capturado Then
                mConceptos1("84").Total = mConceptos1("84").Cap1
            End If
        Catch mEX As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & mEX.Message)
        End Try
    End Function
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos1 = mCONCEPTOS
            If mConceptos1("85").Capturado Then
                mConceptos1("85").Total = mConceptos1("85").Cap1
            End If
        Catch mEX As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & mEX.Message)
        End Try
    End Function
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos1 = mCONCEPTOS
            If mConceptos1("86").Capturado Then
                mConceptos1("86").Total = mConceptos1("86").Cap1
            End If
        Catch mEX As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & mEX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Tax attributable to regulation 86 payments, stored in 51B. Each lump sum is turned into a
    ''' monthly share, and the extra tax that share causes on the monthly salary gives a rate. That
    ''' rate is then applied to the whole lump sum.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oImpuesto As New CLS_IMPUESTOS
        Dim oNuevoImpuesto As New CLS_IMPUESTOS
        Dim oNuevoImpuestoMes As New CLS_IMPUESTOS
        Try
            '************************/
            '******* REGLAMENTO 86 **/
            '************************/
            Dim mConceptos1 = mCONCEPTOS
            Dim mDiasMes As Integer
            Dim mSDI As Double
            Dim mSDINuevo As Double
            Dim mImpuesto86 As Double
            Dim mImpuesto86y08A As Double
            Dim mImpuesto86yPTU As Double
            Dim mImpuesto86ExcP As Double
            Dim mT86 As Double
            Dim mT86y08A As Double
            Dim mImpFactor As Double
            Dim mImpuestoAnual As Double
            Dim mImpuestoMes As Double
            mDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Monthly base taken as 30 days of daily salary, regardless of the month length
            ' computed above.
            mSDI = mTRABAJADOR.SueldoDiario * 30
            mImpuesto86ExcP = 0
            mImpuesto86yPTU = 0
            ' Baseline tax on the plain monthly salary; each scenario below is compared against
            ' this ISPT.
            oImpuesto.CalculoReglamento113_(mSDI)
            If mConceptos1.Item("51B").Capturado Then
                mConceptos1.Item("51B").Total = mConceptos1.Item("51B").Cap1
                Exit Function
            End If
            If mConceptos1.Item("08A").Reglamento = 86 Then
                mT86y08A = mConceptos1.Item("08A").Total
                ' Monthly share of an annual payment, using 30.4 days per month. For example, 3650
                ' / 365 × 30.4 = 304.
                mImpuesto86y08A = mT86y08A / 365 * 30.4
                mSDINuevo = mSDI + mImpuesto86y08A
                oNuevoImpuesto.CalculoReglamento113_(mSDINuevo)
                mImpuestoAnual = oNuevoImpuesto.ISPT - oImpuesto.ISPT
                If mImpuesto86y08A <> 0 Then
                    ' The extra tax divided by the monthly share gives a marginal rate, applied to
                    ' the full payment. For example, 60 / 304 ≈ 0.197, and 0.197 × 3650 ≈ 720.
                    mImpuestoMes = mImpuestoAnual / mImpuesto86y08A
                    mImpuesto86yPTU = mT86y08A * mImpuestoMes
                Else
                    mImpuesto86yPTU = 0
                End If
            Else
                mImpuesto86yPTU = 0
            End If
            If mConceptos1.Item("31").Reglamento = 86 Then
                ' For concept 31 only the taxable part counts, that is, the Total minus its exempt
                ' concept EX31.
                mT86 = mConceptos1.Item("31").Total - mConceptos1.Item("EX31").Total
                mImpuesto86 = mT86 / 365 * 30.4
                mSDINuevo = mSDI + mImpuesto86
                ' The same oNuevoImpuesto object is reused and recalculated for each concept, so
                ' each difference reflects only that concept added to the baseline.
                oNuevoImpuesto.CalculoReglamento113_(mSDINuevo)
                mImpuestoAnual = oNuevoImpuesto.ISPT - oImpuesto.ISPT
                If mImpuesto86 <> 0 Then
                    mImpuestoMes = mImpuestoAnual / mImpuesto86
                    mImpFactor = mT86 * mImpuestoMes
                    mImpuesto86ExcP = mImpuesto86ExcP + mImpFactor
                Else
                    mImpuesto86ExcP = mImpuesto86ExcP + 0
                End If
            Else
                mImpuesto86ExcP = mImpuesto86ExcP + 0
            End If
            If mConceptos1.Item("31A").Reglamento = 86 Then
                mT86 = mConceptos1.Item("31A").Total
                mImpuesto86 = mT86 / 365 * 30.4
                mSDINuevo = mSDI + mImpuesto86
                oNuevoImpuesto.CalculoReglamento113_(mSDINuevo)
                mImpuestoAnual = oNuevoImpuesto.ISPT - oImpuesto.ISPT
                If mImpuesto86 <> 0 Then
                    mImpuestoMes = mImpuestoAnual / mImpuesto86
                    mImpFactor = mT86 * mImpuestoMes
                    mImpuesto86ExcP = mImpuesto86ExcP + mImpFactor
                Else
                    mImpuesto86ExcP = mImpuesto86ExcP + 0
                End If
            Else
                mImpuesto86ExcP = mImpuesto86ExcP + 0
            End If
            mConceptos1.Item("51B").Total = mImpuesto86ExcP + mImpuesto86yPTU
            ' A negative sum, such as one caused by an exempt part larger than the total, is
            ' clamped to 0.
            If mConceptos1.Item("51B").Total < 0 Then mConceptos1.Item("51B").Total = 0
            '***************************************
        Catch mEX As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & mEX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Regulation 79 tax on the subsidy, stored in 51C: a captured value takes the first nonzero
    ''' field; otherwise the PGR3 total is scaled by the effective tax rate of the monthly salary.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim factor As Double = 0
        Dim oImpuesto As New CLS_IMPUESTOS
        Try
            '************************/
            '******* REGLAMENTO 79 **/
            '************************/
            Dim subsidio As Double
            Dim subsidioRegla_79 As Double
            Dim mDiasMes As Integer
            Dim mSueldoMes As Double
            Dim mConcepto51C As CLS_CONCEPTO
            mConcepto51C = mCONCEPTOS("51C")
            If mConcepto51C.Capturado Then
                If mConcepto51C.Cap1 <> 0 Then
                    mConcepto51C.Total = mConcepto51C.Cap1
                ElseIf mConcepto51C.Cap2 <> 0 Then
                    mConcepto51C.Total = mConcepto51C.Cap2
                ElseIf mConcepto51C.Cap3 <> 0 Then
                    mConcepto51C.Total = mConcepto51C.Cap3
                Else
                    mConcepto51C.Total = 0
                End If
            Else
                mDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Monthly salary uses the actual length of the month of the period start. For
                ' example, 300 × 31 = 9300.
                mSueldoMes = mTRABAJADOR.SueldoDiario * mDiasMes
                oImpuesto.CalculoReglamento113_(mSueldoMes)
                'subsidio dle reglamento 79
                If mSueldoMes <> 0 Then factor = oImpuesto.ISPT / mSueldoMes
                subsidio = mCONCEPTOS("PGR3").Total
                subsidioRegla_79 = subsidio * factor
                mConcepto51C.Total = subsidioRegla_79
            End If
        Catch mEX As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absence days for DIASF, counted from the absences table. The count is written to
    ''' both Cap1 and Total, so later formulas see it as the captured value.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR1 = mTRABAJADOR
            Dim mCONCEPTOS1 = mCONCEPTOS
            Dim mPeriodo1 = mPERIODO
            Dim mDataFaltas() As DataRow
            Dim mWhere As String
            Dim mDIASFI As Integer = 0
            Dim dfecha1 As Date
            Dim dfecha2 As Date
            If mCONCEPTOS1("DIASF").Capturado Then
                mCONCEPTOS1("DIASF").Total = mCONCEPTOS1("DIASF").Cap1
                Exit Function
            End If
            '--------
            ' Checamos si checa pagos despues de la fecha final
            '--------
            If gPARAMS02.PagoVigencia = "NO" Then
                ' Type "A" counts absences within the period's cut dates; any other type uses the
                ' period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dfecha1 = mPeriodo1.FechaCorteInicial
                    dfecha2 = mPeriodo1.FechaCorteFinal
                Else
                    dfecha1 = mPeriodo1.FechaInicial
                    dfecha2 = mPeriodo1.FechaFinal
                End If
                ' If the worker's last movement falls inside the window, counting starts at that
                ' date instead, so earlier absences in the window are not counted.
                If mTRABAJADOR1.FechaUltimoMov >= dfecha1 And mTRABAJADOR1.FechaUltimoMov <= dfecha2 Then
                    dfecha1 = mTRABAJADOR1.FechaUltimoMov
                End If
                mWhere = "(cve146='" & mTRABAJADOR1.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(dfecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(dfecha2, "dd/MM/yyyy") & "')" & " and (tipo ='F')"
                mDataFaltas = gdtFALTAS.Select(mWhere)
                ' Each matching row of type F counts as one day.
                mDIASFI = mDataFaltas.Length
                mCONCEPTOS1("DIASF").Cap1 = mDIASFI
                mCONCEPTOS1("DIASF").Total = mDIASFI
            End If
        Catch mEX As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & mEX.Message)
        End Try
    End Function

End Class
