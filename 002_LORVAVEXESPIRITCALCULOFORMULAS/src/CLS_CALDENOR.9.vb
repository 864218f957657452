' Computes payroll deduction concepts for one worker in one period. Each function writes its
' result into the Total of a concept entry in the shared collection, looked up by code. An amount
' captured on the concept comes first, through the Capturado flag and the Cap1–Cap3 fields.
' Otherwise a rule applies, based on worker data, period flags, the gPARAMS02 settings and the
' global absence and discount tables. None of the functions sets a return value; their whole
' effect is on the collection. Some of them read the Totals of other concepts, so those concepts
' must be computed earlier in the run. Any exception is shown in a message box and not rethrown,
' which leaves that Total at whatever value it held when the error occurred.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_IMSS
Imports LORVAVEX.ESPIRIT.MOD_ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_PROCESOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_ESPIRIT_CALCULOS
Imports LORVAVEX.ESPIRIT.CALCULO.CLASSES

Partial Public Class CLS_CALDENOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the housing-credit deduction (concept 56). A captured amount is used first. A
    ''' worker whose Tipo_mov_infonavit is 1 gets zero. Otherwise the amount is prorated by credit
    ''' type over a day count, which is either the worker's own proportional days less absences or
    ''' the period's paid days. For credit types outside 1–4, Total is left unchanged.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Dim MANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dias_a_calc As Double
            Dim DIAS_DEL_MES As Double
            Dim DIF_FALTAS As Integer
            Dim pagado As Double
            Dim tmp As Double
            Dim DESCUENTO_INFONAVIT As Double = 0
            ' Month length comes from the period's start date, so a period that spans two months
            ' uses the first month's length.
            DIAS_DEL_MES = DateTime.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)
            DIF_FALTAS = 0
            ' VB's And and Or do not short-circuit, so every operand here is evaluated. The result
            ' is true only when all of these hold: a 31-day month, a period category starting with
            ' Q or M, a month-end period, a worker factor of "C", and the PagoConfianza setting
            ' enabled. In that case one extra day is added to the non-proportional day count
            ' below.
            Dim cofianza = (DIAS_DEL_MES = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza
            If cofianza Then DIF_FALTAS = 1

            With mCONCEPTOS
                ' When the concept is captured, the first nonzero of Cap1, Cap2, Cap3 wins. If all
                ' three are zero, Total is explicitly set to 0, unlike the 56A and 56C functions.
                If .Item("56").Capturado Then
                    If .Item("56").Cap1 <> 0 Then : .Item("56").Total = .Item("56").Cap1
                    ElseIf .Item("56").Cap2 <> 0 Then : .Item("56").Total = .Item("56").Cap2
                    ElseIf .Item("56").Cap3 <> 0 Then : .Item("56").Total = .Item("56").Cap3
                    Else : .Item("56").Total = 0
                    End If
                Else
                    ' A movement type of 1 forces the deduction to zero in the Else branch at the
                    ' end.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' In proportional mode, the worker's own DiasCalculoInfonavit is the
                            ' base. Each absence row and each incapacity row from the credit start
                            ' date through the period end subtracts one day.
                            If mTRABAJADOR.InfonavitProporcional Then
                                dias_a_calc = mTRABAJADOR.DiasCalculoInfonavit

                                ' The filter matches rows for this worker whose date lies between
                                ' the credit start and the period end, with absence type F, O, P,
                                ' R or S. Each matching row counts as one day.
                                Dim STR As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " & _
                                                 "(fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                                 "fha194<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') " & _
                                                  "and (tipo IN ('F','O','P','R','S'))"
                                '
                                Dim rows() As DataRow = gdtFALTAS.Select(STR)
                                Dim FALTAS As Integer = rows.Length

                                '
                                '2013.02.04. SE AGREGA LA VALIDACIoN DE FALTAS E INCAPACIDADES CUANDO EL INFONAVIT ES PROPORCIONAL
                                Dim DIAS_A_RESTAR As Integer = 0
                                ' Incapacity rows of type I, M or T in the same date window are
                                ' added to the absence count. For example, a base of 30 with 2
                                ' absence rows and 1 incapacity row gives 27 days.
                                STR = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " & _
                                      "(FECHA>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                      "FECHA<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo in ('I','M','T'))"
                                rows = gdtINCAPACIDADES.Select(STR)
                                FALTAS = FALTAS + rows.Length
                                '2013.02.04. SE AGREGA LA VALIDACIoN ANTERIOR

                                dias_a_calc = dias_a_calc - FALTAS
                                ' The day count is clamped at zero, so heavy absences yield no
                                ' deduction rather than a negative one.
                                If dias_a_calc <= 0 Then dias_a_calc = 0
                            Else
                                ' Non-proportional days are the sum of the stored Totals for DNOM,
                                ' DVAC, DIASC, DPEND and SEPD. Those concepts must already hold
                                ' this period's values when this runs.
                                dias_a_calc = .Item("DNOM").Total + _
                                       .Item("DVAC").Total + _
                                       .Item("DIASC").Total + _
                                       .Item("DPEND").Total + _
                                        .Item("SEPD").Total
                                dias_a_calc = dias_a_calc + DIF_FALTAS
                            End If
                            ' Types 1 and 4 treat the credit value as a percentage of the
                            ' integrated daily wage.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                ' Credits granted on or before the fixed cutoff date look up their
                                ' percentage in the discount table. Later credits use ValorCredito
                                ' directly as the percentage.
                                If TRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                    'asignacion manual del % de descuento
                                    Dim gdtDESCUENTOS_INVOT() As DataRow
                                    Dim Salario_ As Double
                                    '
                                    '*********************************************************************************
                                    '20040501 ' INF2VO
                                    '    http://www.infonavit.org.mx/infonavit/tabla_amort/TA_PMR_2004.pdf
                                    '    http://www.infonavit.org.mx/infonavit/branch_2vo._periodo_%281%29.jsp
                                    '*********************************************************************************
                                    Salario_ = GetSalarioMinimo_(TRABAJADOR, PERIODO)


                                    '************************************************
                                    'FORMULA DEL % DE DESCUENTO
                                    '************************************************
                                    Dim rangoSalario As Double = (TRABAJADOR.SueldoIntegrado / Salario_)
                                    ' The table row is chosen by the worker's integrated wage
                                    ' expressed as a multiple of the minimum wage, using lower <
                                    ' ratio <= upper. For example, a wage of 250 over a minimum of
                                    ' 100 gives 2.5, which selects the row with range 2 to 3.
                                    gdtDESCUENTOS_INVOT = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & rangoSalario & " AND " & "Rango_superior >= " & rangoSalario)

                                    '************
                                    'OBTENCION DE % DE DESCUENTO Y ASIGNACION DEL DESCTUENTO A LA VAR.
                                    '************
                                    If gdtDESCUENTOS_INVOT.Length > 0 Then
                                        ' A credit value of 20, 25 or 30 selects the matching
                                        ' percentage column from the first matching row. Any other
                                        ' value is used as the percentage itself. If no row
                                        ' matches, DESCUENTO_INFONAVIT stays 0 and the deduction
                                        ' comes out as 0.
                                        If TRABAJADOR.ValorCredito = 20 Then
                                            DESCUENTO_INFONAVIT = gdtDESCUENTOS_INVOT(0).Item("20%")
                                        ElseIf TRABAJADOR.ValorCredito = 25 Then
                                            DESCUENTO_INFONAVIT = gdtDESCUENTOS_INVOT(0).Item("25%")
                                        ElseIf TRABAJADOR.ValorCredito = 30 Then
                                            DESCUENTO_INFONAVIT = gdtDESCUENTOS_INVOT(0).Item("30%")
                                        Else
                                            DESCUENTO_INFONAVIT = mTRABAJADOR.ValorCredito
                                        End If
                                    End If

                                Else
                                    DESCUENTO_INFONAVIT = mTRABAJADOR.ValorCredito
                                End If
                                ' The deduction is percentage × integrated wage × days / 100. For
                                ' example, 20 × (300 × 15) / 100 = 900.
                                .Item("56").Total = DESCUENTO_INFONAVIT * _
                                    (mTRABAJADOR.SueldoIntegrado * dias_a_calc) / 100
                                '
                                pagado = mTRABAJADOR.SueldoIntegrado * DIAS_DEL_MES * _
                                    (DESCUENTO_INFONAVIT / 100)
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' Type 2 treats ValorCredito as a monthly amount and prorates it
                                ' by days over the month length. For example, 3000 / 30 × 15 =
                                ' 1500.
                                .Item("56").Total = mTRABAJADOR.ValorCredito / DIAS_DEL_MES * _
                                    dias_a_calc
                                pagado = mTRABAJADOR.ValorCredito
                                pagado = (pagado / 30) * DIAS_DEL_MES
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                Dim VSMG As Double
                                ' Type 3 expresses the credit as a multiple of a daily reference
                                ' value. The UMA daily value is used when the worker's Aplica_Uma
                                ' is "SI"; otherwise the minimum wage setting is used.
                                VSMG = IIf(TRABAJADOR.Aplica_Uma = "SI", _
                                           gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The multiple is doubled and spread over the period's Dias_Bim
                                ' days. For example, 100 × 25 × 2 / 60 × 15 = 1250.
                                .Item("56").Total = VSMG * mTRABAJADOR.ValorCredito * 2 / _
                                    PERIODO.Dias_Bim * dias_a_calc
                                pagado = VSMG * mTRABAJADOR.ValorCredito
                                pagado = (pagado / 30) * DIAS_DEL_MES
                            End If
                        End If
                    Else
                        .Item("56").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The refund concept 56B is taken only from a captured Cap1. When it is not captured, its
    ''' Total is left as it was.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            '
            With CONCEPTOS
                If .Item("56B").Capturado Then .Item("56B").Total = .Item("56B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The adjustment takes the first nonzero of Cap1, Cap2, Cap3 without checking Capturado. If
    ''' all three are zero, Total is left unchanged.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then : .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then : .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then : .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule as 56A, applied to the complement concept 56C. The
    ''' extra parameters are not read.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then : .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then : .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then : .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues (concept 58). A captured Cap1 wins. Otherwise a flat setting amount applies to
    ''' the general case, and per-company formulas apply to the companies excluded from it.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' This uses the zone minimum wage, unlike concept 59, which reads the SalarioMinimoDf
            ' setting.
            Dim SALARIOMINIMO As Double = gPARAMS02.SalarioMinimoZona
            With CONCEPTOS
                ' Because And binds tighter than Or, the flat amount applies in two cases. The
                ' first is a factor "S" worker with a nonzero CuotaSindicalMonto in a company
                ' outside the listed codes. The second is any company 005 worker outside branch
                ' 005, whatever their factor.
                If .Item("58").Capturado Then : .Item("58").Total = .Item("58").Cap1
                ElseIf (TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                        (TRABAJADOR.ClaveCompania.Trim <> "001" And _
                        TRABAJADOR.ClaveCompania.Trim <> "002" And _
                        TRABAJADOR.ClaveCompania.Trim <> "003" And _
                        TRABAJADOR.ClaveCompania.Trim <> "004" And _
                        TRABAJADOR.ClaveCompania.Trim <> "006" And _
                        TRABAJADOR.ClaveCompania.Trim <> "012") Or _
                        (TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim <> "005")) _
                        Then
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    '*********************************************************************************
                    '20100315
                    '@CV_NOMINA
                    '*********************************************************************************
                ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" Then
                    '2014.04.17. SE AGREGO CoDIGO PARA EL CASO DE NoMINA SEMANAL
                    If TRABAJADOR.ClaveCompania.Trim = "001" And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then .Item("58").Total = TRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                    ' The company rules below are separate If statements, not an ElseIf chain, so
                    ' a later matching rule overwrites an earlier one. For example, company 002
                    ' charges 2% of daily wage per DNOM day: 200 × 0.02 × 7 = 28.
                    If TRABAJADOR.ClaveCompania.Trim = "002" And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then .Item("58").Total = TRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    ' Company 003 charges 3% of daily wage over nomina, vacation and pending days
                    ' combined.
                    If TRABAJADOR.ClaveCompania.Trim = "003" Then .Item("58").Total = TRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    ' For company 004, the flat amount is charged at month start, and again at
                    ' month end only if nothing has yet been accumulated for 58 this month.
                    If TRABAJADOR.ClaveCompania.Trim = "004" And TRABAJADOR.TipoTrabajador.Trim <> "SMA" And PERIODO.IsMesInicio Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    '2013.11.20 SE CAMBIO EL QUE SE CALCULA COMO 5 PAGOS DE LA CUOTA SINDICAL AL MES POR 8 PAGOS
                    If TRABAJADOR.ClaveCompania.Trim = "004" And TRABAJADOR.TipoTrabajador.Trim <> "SMA" And _
                        ANUALES.Item("58").AcumuladoMensual = 0.0# And PERIODO.IsMesFin Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ' Company 005 branch 005 pays the flat amount only in month-end periods. In
                    ' other periods, Total is not touched here.
                    If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "005" And PERIODO.IsMesFin Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    '******************************************************
                    If TRABAJADOR.ClaveCompania.Trim = "006" Then .Item("58").Total = TRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    ' Company 012 charges half of the zone minimum wage in every period.
                    If TRABAJADOR.ClaveCompania.Trim = "012" Then
                        .Item("58").Total = SALARIOMINIMO / 2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The life-insurance concept 58A applies only to factor "S" workers of companies 009 or 012.
    ''' It charges 34.5 per period and tops up to 69 at month end.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            '
            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                    With CONCEPTOS
                        If .Item("58A").Capturado Then : .Item("58A").Total = .Item("58A").Cap1
                        ElseIf PERIODO.IsMesFin And ANUALES.Item("58A").AcumuladoMensual < 69.0# Then
                            .Item("58A").Total = 69.0# - ANUALES.Item("58A").AcumuladoMensual
                        Else
                            .Item("58A").Total = 34.5
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as 58A, with a monthly target of 5 and a per-period charge of 2.5,
    ''' for the same companies and factor.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            '
            If TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012" Then
                If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                    With CONCEPTOS
                        If .Item("58B").Capturado Then : .Item("58B").Total = .Item("58B").Cap1
                        ElseIf PERIODO.IsMesFin And ANUALES.Item("58B").AcumuladoMensual < 5.0# Then
                            .Item("58B").Total = 5.0# - ANUALES.Item("58B").AcumuladoMensual
                        Else
                            .Item("58B").Total = 2.5
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The canteen deduction (concept 59) is reset to zero first. It comes from a captured amount,
    ''' a captured count of meals, or, for factor "C" workers, the Totals of concepts 40 and 41.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim SALARIOMINIMO As Double = gPARAMS02.SalarioMinimoDf
            Dim TOPEDESCUENTO As Double = SALARIOMINIMO * 2 * 1.2
            With CONCEPTOS
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then : .Item("59").Total = .Item("59").Cap1
                    ' Cap2 is a count multiplied by the Alimentos setting. For example, 5 × 30 =
                    ' 150. Cap1 takes precedence when it is nonzero.
                    ElseIf .Item("59").Cap2 <> 0 Then : .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else : .Item("59").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' This reads the stored Totals of 40 and 41, so those concepts must already be
                    ' computed for this period.
                    .Item("59").Total = .Item("40").Total + .Item("41").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Life insurance 60A is reset to zero. It is then set from a captured Cap1, or from the
    ''' SeguroVidaSindicato setting for factor "S" workers of company 005 branch 005.
    ''' </summary>
    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            CONCEPTOS.Item("60A").Total = 0
            If CONCEPTOS.Item("60A").Capturado Then : CONCEPTOS.Item("60A").Total = CONCEPTOS.Item("60A").Cap1
            ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" Then
                If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "005" Then : CONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The salary advance is daily wage × Cap1 plus Cap2, recomputed on every call whether or not
    ''' the concept is captured. For example, 200 × 3 + 100 = 700.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            CONCEPTOS.Item("61").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("61").Cap1 + CONCEPTOS.Item("61").Cap2
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Like 65, 65B, 65C and 65F below, this concept is set from Cap1 only when captured. Otherwise
    ''' its previous Total is kept.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then .Item("63").Total = .Item("63").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then .Item("65").Total = .Item("65").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Funeral expenses 65A use a captured Cap1. Otherwise a flat 5.0 is charged to factor "S"
    ''' workers of company 001 whose worker type is not "SMA". All other workers keep their previous
    ''' Total.
    ''' </summary>
    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("65A").Capturado Then : .Item("65A").Total = .Item("65A").Cap1
                ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" And TRABAJADOR.ClaveCompania.Trim = "001" And
                    TRABAJADOR.TipoTrabajador.Trim <> "SMA" Then : .Item("65A").Total = 5.0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Petty-cash advance, set from Cap1 only when the concept is captured.
    ''' </summary>
    Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then .Item("65B").Total = .Item("65B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Call discount, set from Cap1 only when the concept is captured.
    ''' </summary>
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Card replacement, set from Cap1 only when the concept is captured.
    ''' </summary>
    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
End Class
