' Computes payroll deduction totals for one worker and one period, one function per concept code,
' each writing the concept's Total in the concept collection. A captured entry on a concept
' (Capturado, Cap1 to Cap3) takes precedence over any formula. The formulas draw on the worker
' record, the period dates and flags, the global parameters in gPARAMS02 and the global tables
' gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. Several formulas read Totals of other
' concepts (DNOM, DVAC, DIASC, DPEND, SEPD, 40, 41), so those concepts must be computed earlier in
' the run. Every function catches its own exceptions and shows them in a message box instead of
' propagating them.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.PROCESOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.EXTERNO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MODULO_PAGOS

Partial Public Class CLS_TORRELIX
    Implements I_FORMULARIO

    'CREDITO INFONAVIT
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CantidadDiasCalculo As Double
        Dim Dias_Bim As Double
        Dim dsfaltas() As DataRow
        Dim Faltas As Integer
        Dim w_sql As String
        Dim PorCredito As Double
        Dim TDiasAdeudadosNominaMes As Double
        Dim dsDESCUENTOSinfonavit() As DataRow
        Dim Coef As Double

        ' Any exception raised inside is shown in a message box and then swallowed, so concept 56
        ' keeps whatever Total it held when the failure happened and the payroll run carries on.
        Try
            With mPERIODO
                Dim ClavesTrab As CLS_TRABAJADORc
                Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS
                Dim Concepto As CLS_CONCEPTO
                ConceptosAnuales = mANUALES
                ClavesTrab = mTRABAJADOR
                Dim DiasMesNomina As Double

                Dim kPagoConfianza As Double
                ' DiasMesNomina is the calendar length of the month in which the period starts,
                ' for example 28 for a February in a non-leap year. It scales the month-equivalent
                ' Coef values and prorates the fixed fee.
                DiasMesNomina = Date.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)

                '       DIAS BIMESTRE
                '---------------------------------------------------------------------
                'BIMESTRE ENE/FEB = 59
                'BIMESTRE FEB/MAR = 60
                'BIMESTRE MAR/ABR = 61
                'BIMESTRE ABR/MAY = 61
                'BIMESTRE MAY/JUN = 61
                'BIMESTRE JUN/JUL = 62
                'BIMESTRE JUL/AGO = 62
                'BIMESTRE AGO/SEP = 61
                'BIMESTRE SEP/OCT = 61
                'BIMESTRE OCT/NOV = 61
                'BIMESTRE NOV/DIC = 62
                'BIMESTRE DIC/ENE = 62

                kPagoConfianza = 0
                Dim ESasi As Boolean
                ' ESasi holds only when all five tests pass: a 31-day month, a period category
                ' starting with Q or M, a period that closes the month, CategoriaFactor "C" on the
                ' worker, and the PagoConfianza switch set. The And operators are not
                ' short-circuiting, so every test is evaluated.
                ESasi = DiasMesNomina = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And ClavesTrab.CategoriaFactor = "C" And gPARAMS02.PagoConfianza
                If ESasi Then
                    kPagoConfianza = 1
                End If
                Concepto = mCONCEPTOS("56")
                With Concepto
                    ' For a captured concept, the first nonzero of Cap1, Cap2 and Cap3 is used, in
                    ' that order. When all three are zero, Total becomes 0 even though the concept
                    ' is marked as captured.
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1  'Capturada en Creditos
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2  'Capturada del Conversor
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3  'Capturada de Mov Infonavit Mensual
                        Else
                            Concepto.Total = 0
                        End If
                    Else
                        'Calcular
                        If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                            If mTRABAJADOR.TipoCredito = TipoCreditoINFONAVIT.DESCUENTO_POR_PORCENTAJE_DE_SALARIO_MINIMO Or mTRABAJADOR.TipoCredito = TipoCreditoINFONAVIT.CUOTA_FIJA Or mTRABAJADOR.TipoCredito = TipoCreditoINFONAVIT.VSM_AL_2_BIMESTRE_DE_1997_A_MESES Or mTRABAJADOR.TipoCredito = TipoCreditoINFONAVIT.UMAS_A_PORCENTAJE_SBC Then
                                'VALIDAR PAGO POR INCAPACIDAD
                                If mTRABAJADOR.InfonavitProporcional Then
                                    'PAGO PROPORCIONAL DE DESCUENTOS
                                    CantidadDiasCalculo = mTRABAJADOR.DiasCalculoInfonavit
                                    With mPERIODO
                                        ' The window runs from the credit start date to the
                                        ' period's final date, not from the period's start.
                                        ' Matching rows from earlier periods since the credit
                                        ' began therefore also reduce the day count.
                                        w_sql = "(cve146='" & ClavesTrab.Clave.Trim & "') " & _
                                        "and (fha194>='" & Format(ClavesTrab.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaFinal, "dd/MM/yyyy") & "')" & _
                                        " and (tipo IN ('F','O','P','R','S'))"
                                        'MOD 5 NOVIEMBRE 2019
                                        'DE ESTA MANERA READUCE LAS FALTAS INJUSTIFICADAS DE ESTE MES Y MESES ANTERIORES CUANDO EL TRAB TENGA INCAPACIDADES PARCIALES O DE N PERIODOS
                                        'NO DEBERIA INFLUIR LAS INCAPACIDADES DE MES ANTERIOR O POSTERIOR, SOLO DESCONTAR PROPORCIONAL LAS FALTAS SI LAS HAY
                                        'PARA ESTE PRIMER PERIODO QUINCENAL O MENSUAL (INICIO DE MES)
                                        dsfaltas = gdtFALTAS.Select(w_sql)
                                        ' Each matching row counts as one day whatever its
                                        ' content. Faltas is the row count, not a sum of any
                                        ' column.
                                        Faltas = dsfaltas.Length
                                    End With

                                    With mPERIODO
                                        w_sql = "(CLAVE_TRABAJADOR='" & ClavesTrab.Clave.Trim & "') " & _
                                        "and (FECHA>='" & Format(ClavesTrab.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(.FechaFinal, "dd/MM/yyyy") & "')" & _
                                         " and (tipo in ('I','M','T'))" 'SOLO PARA TRABAJADORES CON PAGO PROPORCIONAL
                                    End With
                                    'DIAS INCAPACIDAD
                                    dsfaltas = gdtINCAPACIDADES.Select(w_sql)
                                    Faltas = Faltas + dsfaltas.Length
                                    CantidadDiasCalculo = CantidadDiasCalculo - Faltas
                                    ' The subtraction can go negative when absences exceed the
                                    ' base days, so the count is clamped at 0, which drives the
                                    ' percentage and fixed-fee totals to 0.
                                    If CantidadDiasCalculo <= 0 Then CantidadDiasCalculo = 0
                                Else
                                    'NO EXISTE PAGO PROPORCIONAL DE DESCUENTOS
                                    CantidadDiasCalculo = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                    CantidadDiasCalculo = CantidadDiasCalculo + kPagoConfianza
                                End If

                                ' Both percentage types share one formula. Only the source of
                                ' PorCredito differs, and it depends on the grant date.
                                If mTRABAJADOR.TipoCredito = TipoCreditoINFONAVIT.DESCUENTO_POR_PORCENTAJE_DE_SALARIO_MINIMO Or mTRABAJADOR.TipoCredito = TipoCreditoINFONAVIT.UMAS_A_PORCENTAJE_SBC Then
                                    ' Credits granted on or before this date take their percentage
                                    ' from the rate table. Later grants use ValorCredito directly
                                    ' as the percentage.
                                    If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                        ' Despite its name, TDiasAdeudadosNominaMes holds the
                                        ' minimum salary returned by GetSalarioMinimo_. It is the
                                        ' divisor that turns the integrated salary into a
                                        ' multiple.
                                        TDiasAdeudadosNominaMes = GetSalarioMinimo_(ClavesTrab, mPERIODO)
                                        Dim n_Coef As Double
                                        ' n_Coef is the integrated salary as a multiple of that
                                        ' minimum. For example, 300 / 100 = 3 selects the row
                                        ' where Rango_inferior < 3 and Rango_superior >= 3.
                                        n_Coef = ClavesTrab.SueldoIntegrado / TDiasAdeudadosNominaMes
                                        dsDESCUENTOSinfonavit = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & n_Coef & " AND Rango_superior >= " & n_Coef)
                                        If dsDESCUENTOSinfonavit.Length > 0 Then
                                            ' ValorCredito of 20, 25 or 30 picks the column of the
                                            ' same name. Any other value falls back to
                                            ' ValorCredito itself. When no table row matches,
                                            ' PorCredito keeps its initial 0 and the total comes
                                            ' out 0.
                                            If ClavesTrab.ValorCredito = 20 Then
                                                PorCredito = dsDESCUENTOSinfonavit(0)("20%")
                                            ElseIf ClavesTrab.ValorCredito = 25 Then
                                                PorCredito = dsDESCUENTOSinfonavit(0)("25%")
                                            ElseIf ClavesTrab.ValorCredito = 30 Then
                                                PorCredito = dsDESCUENTOSinfonavit(0)("30%")
                                            Else
                                                PorCredito = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        PorCredito = mTRABAJADOR.ValorCredito
                                    End If

                                    ' The total is a percentage of the integrated salary times the
                                    ' day count. For example, 20% of 300 over 15 days gives 20 ×
                                    ' 4500 / 100 = 900. Coef is the same rate over the whole
                                    ' month: 300 × 31 × 0.2 = 1860 in a 31-day month.
                                    Concepto.Total = PorCredito * (mTRABAJADOR.SueldoIntegrado * CantidadDiasCalculo) / 100
                                    Coef = mTRABAJADOR.SueldoIntegrado * DiasMesNomina * (PorCredito / 100)
                                ElseIf mTRABAJADOR.TipoCredito = TipoCreditoINFONAVIT.CUOTA_FIJA Then
                                    'NO APLICA ESTAS CUOTAS nO BIMESTRALES
                                    Concepto.Total = (mTRABAJADOR.ValorCredito / DiasMesNomina) * CantidadDiasCalculo
                                    Coef = mTRABAJADOR.ValorCredito
                                    Coef = Coef / 30 * DiasMesNomina
                                ElseIf mTRABAJADOR.TipoCredito = TipoCreditoINFONAVIT.VSM_AL_2_BIMESTRE_DE_1997_A_MESES Then

                                    Dim Salario_UMA As Double
                                    ' The UMA daily value applies when Aplica_Uma is exactly "SI".
                                    ' Any other value uses SalarioMinimoDf. IIf evaluates both
                                    ' arguments before choosing.
                                    Salario_UMA = IIf(ClavesTrab.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                    ' ValorCredito is taken as a monthly count of daily values,
                                    ' doubled to cover the two-month span and spread over the
                                    ' period's Dias_Bim. For example, 100 × 15 × 2 / 61 × 15 days
                                    ' is about 737.70.
                                    Concepto.Total = Salario_UMA * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * CantidadDiasCalculo

                                    Coef = Salario_UMA * mTRABAJADOR.ValorCredito
                                    Coef = Coef / 30 * DiasMesNomina
                                End If
                            End If
                        Else
                            Concepto.Total = 0
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            ' The message prefix identifies the formula that failed. No error value is returned to
            ' the caller.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message)
        End Try
    End Function
    'REEMBOLSO INFONAVIT
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Reembolso INFONAVIT
        Try
            With mCONCEPTOS
                Dim ClavesTrab As CLS_TRABAJADORc
                Dim PeriodoPago As CLS_PERIODO
                Dim ConceptosPer As CLS_COLLECTION_CONCEPTOS
                ClavesTrab = mTRABAJADOR
                PeriodoPago = mPERIODO
                ConceptosPer = mCONCEPTOS
                '                  CONCEPTOS PERIODICOS
                '--------------------------------------------------------------------------
                With .Item("56B")
                    ' When the concept is not captured, nothing is computed and Total keeps its
                    ' prior value. The local copies of the arguments play no part in the result.
                    If .Capturado Then
                        .Total = .Cap1
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " + ex.Message)
        End Try
    End Function

    'AJUSTE INFONAVIT
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Ajuste de INFONAVIT
        Try
            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2 and Cap3 wins, with no Capturado check. When all
                ' three are zero, Total is left untouched rather than reset to 0.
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
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Uses the same first-nonzero rule as concept 56A, applied to 56C. All-zero
                ' captures leave the prior Total in place.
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
    '                  CUOTAS SINDICALES
    '--------------------------------------------------------------------------
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ClavesTrab As CLS_TRABAJADORc
                Dim PeriodoPago As CLS_PERIODO
                Dim ConceptosPer As CLS_COLLECTION_CONCEPTOS
                Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS
                Dim s_1_smg_smdf As Double
                ConceptosPer = mCONCEPTOS
                PeriodoPago = mPERIODO
                ClavesTrab = mTRABAJADOR
                ConceptosAnuales = mANUALES
                ' SalarioMinimoZona is read once here and used only by the company 012 rule, at
                ' half its value.
                s_1_smg_smdf = gPARAMS02.SalarioMinimoZona
                ' A captured concept takes Cap1 as its total even when Cap1 is 0, which skips
                ' every company rule below.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' And binds tighter than Or, so this reads as (CategoriaFactor "S", a
                    ' nonzero CuotaSindicalMonto and a company outside 001, 002, 003, 004, 005,
                    ' 006 and 012) or (company 005 with a branch other than 005). The second half
                    ' charges the flat amount whatever the CategoriaFactor.
                    If ClavesTrab.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (ClavesTrab.ClaveCompania.Trim <> "001" And ClavesTrab.ClaveCompania.Trim <> "002" And ClavesTrab.ClaveCompania.Trim <> "003" And ClavesTrab.ClaveCompania.Trim <> "004" And ClavesTrab.ClaveCompania.Trim <> "005" And ClavesTrab.ClaveCompania.Trim <> "006" And ClavesTrab.ClaveCompania.Trim <> "012") Or ClavesTrab.ClaveCompania.Trim = "005" And ClavesTrab.ClaveSucursal.Trim <> "005" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        ' The company rules below are independent If blocks, not an ElseIf chain,
                        ' so a later match overwrites an earlier one. When nothing matches, Total
                        ' keeps its prior value. Company 005 reaches this branch only with branch
                        ' 005, because every other 005 branch is charged above.
                        If ClavesTrab.CategoriaFactor.Trim = "S" Then
                            ' Mid(..., 1, 2) excludes any worker type whose first two letters are
                            ' "SM". For example, SueldoDiario 200 × 0.03 × 15 days DNOM gives 90.
                            If ClavesTrab.ClaveCompania.Trim = "001" And Mid(ClavesTrab.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                .Item("58").Total = ClavesTrab.SueldoDiario * 0.03 * .Item("DNOM").Total
                            End If
                            If ClavesTrab.ClaveCompania.Trim = "002" And Mid(ClavesTrab.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                .Item("58").Total = ClavesTrab.SueldoDiario * 0.02 * .Item("DNOM").Total
                            End If
                            If ClavesTrab.ClaveCompania.Trim = "003" Then
                                ' Company 003 charges 3% over nominal, vacation and pending days
                                ' together. For example, 200 × 0.03 × (15 + 2 + 0) = 102.
                                .Item("58").Total = ClavesTrab.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                            End If
                            If ClavesTrab.ClaveCompania.Trim = "004" And ClavesTrab.TipoTrabajador.Trim <> "SMA" And PeriodoPago.IsMesInicio Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            'OBTENER SALDO PARA EL MES EN USO
                            If ClavesTrab.ClaveCompania.Trim = "004" And ClavesTrab.TipoTrabajador.Trim <> "SMA" And ConceptosAnuales.Item("58").AcumuladoMensual = 0 And PeriodoPago.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            'Cuota Sindical compania 005 sucursal 005
                            If ClavesTrab.ClaveCompania.Trim = "005" And ClavesTrab.ClaveSucursal.Trim = "005" And PeriodoPago.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            If ClavesTrab.ClaveCompania.Trim = "006" Then
                                .Item("58").Total = ClavesTrab.SueldoDiario * 0.02 * .Item("DNOM").Total
                            End If
                            If ClavesTrab.ClaveCompania.Trim = "012" Then
                                ' Company 012 pays a flat half of SalarioMinimoZona per period,
                                ' for example 100 when the parameter is 200.
                                .Item("58").Total = s_1_smg_smdf / 2
                            End If
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " + ex.Message)
        End Try
    End Function

    '                  SEGURO VIDA SINDICATO
    '--------------------------------------------------------------------------
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ClavesTrab As CLS_TRABAJADORc
                Dim PeriodoPago As CLS_PERIODO
                Dim ConceptosPer As CLS_COLLECTION_CONCEPTOS
                Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS
                ConceptosPer = mCONCEPTOS
                ConceptosAnuales = mANUALES
                PeriodoPago = mPERIODO
                ClavesTrab = mTRABAJADOR
                ' Only companies 009 and 012 with CategoriaFactor "S" get this concept. Every
                ' other worker leaves Total untouched, because there is no reset.
                If ClavesTrab.ClaveCompania.Trim = "009" Or ClavesTrab.ClaveCompania.Trim = "012" Then
                    If ClavesTrab.CategoriaFactor.Trim = "S" Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            ' At month end, the charge tops the monthly accumulated amount up to
                            ' 69. For example, 34.5 accumulated gives 34.5 and 0 accumulated gives
                            ' 69. Any other period, or a month end already at 69 or more, charges
                            ' 34.5.
                            If PeriodoPago.IsMesFin And ConceptosAnuales("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - ConceptosAnuales("58A").AcumuladoMensual
                            Else
                                .Item("58A").Total = 34.5
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " + ex.Message)
        End Try
    End Function
    'OTROS DESCUENTOS SINDICAL
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ClavesTrab As CLS_TRABAJADORc
                Dim PeriodoPago As CLS_PERIODO
                Dim ConceptosPer As CLS_COLLECTION_CONCEPTOS
                Dim ConceptosAnuales As CLS_COLLECTION_CONCEPTOS
                ConceptosPer = mCONCEPTOS
                ConceptosAnuales = mANUALES
                PeriodoPago = mPERIODO
                ClavesTrab = mTRABAJADOR
                If ClavesTrab.ClaveCompania.Trim = "009" Or ClavesTrab.ClaveCompania.Trim = "012" Then
                    If ClavesTrab.CategoriaFactor.Trim = "S" Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            ' Follows the same top-up rule as 58A with a monthly target of 5 and a
                            ' per-period amount of 2.5. For example, 2.5 already accumulated at
                            ' month end gives 2.5 more.
                            If PeriodoPago.IsMesFin And ConceptosAnuales("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - ConceptosAnuales("58B").AcumuladoMensual
                            Else
                                .Item("58B").Total = 2.5
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " + ex.Message)
        End Try
    End Function
    '   59 COMEDOR EMPLEADOS
    '   ----------------------------------------------------------------------
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim smg As Double
            Dim ClavesTrab As CLS_TRABAJADORc
            Dim PeriodoPago As CLS_PERIODO
            Dim ConceptosPer As CLS_COLLECTION_CONCEPTOS
            Dim Sm As Double

            With mCONCEPTOS
                ConceptosPer = mCONCEPTOS
                ClavesTrab = mTRABAJADOR
                PeriodoPago = mPERIODO
                Sm = gPARAMS02.SalarioMinimoDf
                smg = Sm * 2 * 1.2
                ' Total is reset first, so a worker whose factor is not "C" and who has no capture
                ' ends at 0 rather than keeping an old value.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is a quantity multiplied by the Alimentos parameter. For example,
                        ' 10 × 35 = 350. Cap1 is checked first and used as an amount directly.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Workers with factor "C" are charged the sum of the Totals of concepts 40
                        ' and 41. Those concepts must be calculated before this one.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " + ex.Message)
        End Try
    End Function

    '                  SEGURO DE VIDA
    '---------------------------------------------------------------------------
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ClavesTrab As CLS_TRABAJADORc
                Dim ConceptosPer As CLS_COLLECTION_CONCEPTOS
                ConceptosPer = mCONCEPTOS
                ClavesTrab = mTRABAJADOR
                ' The reset means only company 005, branch 005, with factor "S" ends with a
                ' nonzero uncaptured total, the SeguroVidaSindicato parameter.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1

                Else
                    If ClavesTrab.CategoriaFactor.Trim = "S" Then
                        If ClavesTrab.ClaveCompania.Trim = "005" And ClavesTrab.ClaveSucursal.Trim = "005" Then
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " + ex.Message)
        End Try
    End Function

    'ANTICIPO SUELDO
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ClavesTrab As CLS_TRABAJADORc
                Dim ConceptosPer As CLS_COLLECTION_CONCEPTOS

                ClavesTrab = mTRABAJADOR
                ConceptosPer = mCONCEPTOS
                '                        CONCEPTOS PERIODICOS
                '-----------------------------------------------------------------------------
                Dim SueDiario As Double
                SueDiario = ClavesTrab.SueldoDiario
                ' Computed whether or not the concept is captured: Cap1 is a number of days paid
                ' at SueldoDiario and Cap2 a flat amount added on. For example, 2 × 250 + 100 =
                ' 600, and empty captures give 0.
                .Item("61").Total = SueDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try
    End Function

    '                  PRES. CAJA DE AHORRO
    '----------------------------------------------------------------------------------------
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concept 63 has no formula. Only a captured Cap1 is copied, and an uncaptured
                ' concept keeps its prior Total.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " + ex.Message)
        End Try
    End Function

    '                  Otras deducciones
    '------------------------------------------------------------------------------
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Follows the same capture-only rule as concept 63. Nothing is computed for
                ' concept 65.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " + ex.Message)
        End Try
    End Function

    '65A GASTOS FUNERALES
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim ClavesTrab As CLS_TRABAJADORc
                Dim ConceptosPer As CLS_COLLECTION_CONCEPTOS
                ConceptosPer = mCONCEPTOS
                ClavesTrab = mTRABAJADOR
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    ' A fixed amount of 5 applies only to factor "S" workers of company 001 whose
                    ' type is not exactly "SMA". Everyone else keeps the prior Total.
                    If ClavesTrab.CategoriaFactor.Trim = "S" And ClavesTrab.ClaveCompania.Trim = "001" And ClavesTrab.TipoTrabajador.Trim <> "SMA" Then
                        .Item("65A").Total = 5
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " + ex.Message)
        End Try
    End Function
    '65B ANTICIPO CAJA CHICA
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only, like concept 65: Cap1 is copied when captured and nothing changes
                ' otherwise.
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " + ex.Message)
        End Try
    End Function
    '65C DESCUENTO PARA LLAMADAS
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only rule for 65C. An uncaptured concept keeps its prior Total.
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " + ex.Message)
        End Try
    End Function
    '65F DESCUENTO POR REPOSICION DE TARJETA DE NOMINA
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only rule for 65F, the last formula in the class. An uncaptured concept
                ' keeps its prior Total.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " + ex.Message)
        End Try
    End Function

End Class
