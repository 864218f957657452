' Computes payroll concepts for one worker in one period. These cover provisions (housing,
' year-end bonus, vacation, vacation premium, retirement), a fixed sports allowance, perception
' and deduction totals, net pay routed by payment type, exempt and taxable subtotals, and
' payroll-tax and IETU bases. Every method takes the same worker, period and concept collection,
' reads other concepts' totals by key and writes results back into Total; none returns a value.
' Results therefore depend on call order: DNOM, DPEND and DAUS must be set before the provisions,
' PERC and DEDU before the net-pay methods, and EXEN before its split. An exception stops a method
' where it occurs and is only shown in a message box.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.DAL
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CALDENOR
    Implements I_FORMULARIO
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DiasMes As Integer
                        ' Inside the innermost With, dotted members such as FechaInicial,
                        ' Categoria, IsMesFin and Dias belong to the period. The month length
                        ' comes from the period's start date.
                        DiasMes = Date.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
                        Dim adicional As Integer = 0
                        ' A period gets one extra day only when all five conditions hold: a 31-day
                        ' month, a category starting with "Q", a period that closes the month, a
                        ' worker type starting with "C", and the PagoConfianza flag. Because And
                        ' does not short-circuit, every operand is evaluated even after one is
                        ' False.
                        If (DiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then
                            adicional = 1
                        End If
                        ' With Option Strict Off, the Double total is converted to Integer by
                        ' banker's rounding, so 2.5 becomes 2 and 3.5 becomes 4.
                        Dim rDAUS As Integer = mCONCEPTOS.Item("DAUS").Total
                        ' 5% of the integrated salary over the paid days. For example,
                        ' SueldoIntegrado 400, Dias 15, adicional 1 and DAUS 2 give 400 × 14 ×
                        ' 0.05 = 280.
                        Dim PINFP As Double = mTRABAJADOR.SueldoIntegrado * (.Dias + adicional - rDAUS) * 0.05
                        mCONCEPTOS.Item("PINFP").Total = PINFP
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Accrues the share of the annual bonus days that corresponds to the days paid this period. It
    ''' uses the seniority table but not the extra 31st day.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Completed years plus one, the seniority key used in the table lookup; someone
                ' hired in December with a period ending the next January gets 1.
                Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dias_aguinaldo As Integer
                Dim aguinaldo As Double
                Dim DT As Data.DataTable
                ' The table is keyed by worker type and seniority year, and each row supplies
                ' dias_aguinaldo, dias_vacaciones and porcentaje_prima. The same lookup is
                ' repeated in the bonus, vacation and premium methods.
                DT = MOD_TABLAS.dbTIPOSINTEGRACION
                Dim DTRs() As Data.DataRow
                ' Seniority is concatenated into a quoted literal, so the match depends on how the
                ' antiguedad column compares with text. Only the first matching row is used.
                DTRs = DT.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                ' When no row matches, aguinaldo keeps its default 0, and 0 is still written to
                ' PROAG, overwriting any earlier value.
                If (DTRs.Length > 0) Then
                    dias_aguinaldo = DTRs(0)("dias_aguinaldo")
                    ' The annual days are prorated over DNOM plus DPEND. For example, 15 bonus
                    ' days, DNOM 14, DPEND 1 and SueldoDiario 300 give 15/365 × 15 × 300 ≈ 184.93.
                    aguinaldo = (dias_aguinaldo / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = aguinaldo
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Same bonus accrual as PROAG, except that the extra 31st day from the rule above is added to
    ''' the days paid. The result goes to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim DiasMes As Integer
                        DiasMes = Date.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
                        Dim adicional As Integer = 0
                        If (DiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then
                            adicional = 1
                        End If
                        Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim dias_aguinaldo As Integer
                        Dim aguinaldo As Double
                        Dim DT As Data.DataTable
                        DT = MOD_TABLAS.dbTIPOSINTEGRACION
                        Dim DTRs() As Data.DataRow
                        DTRs = DT.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                        If (DTRs.Length > 0) Then
                            dias_aguinaldo = DTRs(0)("dias_aguinaldo")
                            ' With adicional = 1, DNOM 15 and DPEND 0, the proration uses 16 days
                            ' instead of 15.
                            aguinaldo = (dias_aguinaldo / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + adicional) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("AGUI").Total = aguinaldo
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Vacation accrual. It has the same structure as AGUI but takes dias_vacaciones from the
    ''' seniority row and writes PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim DiasMes As Integer
                        DiasMes = Date.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
                        Dim adicional As Integer = 0
                        If (DiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then
                            adicional = 1
                        End If
                        Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim dias_vacaciones As Integer
                        Dim vacaciones As Double
                        Dim DT As Data.DataTable
                        DT = MOD_TABLAS.dbTIPOSINTEGRACION
                        Dim DTRs() As Data.DataRow
                        DTRs = DT.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                        ' With no matching row, PVAC is set to 0.
                        If (DTRs.Length > 0) Then
                            dias_vacaciones = DTRs(0)("dias_vacaciones")
                            vacaciones = (dias_vacaciones / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + adicional) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("PVAC").Total = vacaciones
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium: the vacation accrual scaled by the row's porcentaje_prima, with no extra
    ''' 31st day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dias_vacaciones As Integer
                Dim porcentaje_prima As Double
                Dim pantorial As Double
                Dim DT As Data.DataTable
                DT = MOD_TABLAS.dbTIPOSINTEGRACION
                Dim DTRs() As Data.DataRow
                DTRs = DT.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If (DTRs.Length > 0) Then
                    dias_vacaciones = DTRs(0)("dias_vacaciones")
                    porcentaje_prima = DTRs(0)("porcentaje_prima")
                    ' For example, 6 vacation days, 15 days paid, SueldoDiario 300 and a 25%
                    ' premium give 6/365 × 15 × 300 × 0.25 ≈ 18.49.
                    pantorial = (dias_vacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
                End If
                ' If the lookup found nothing, PROPV is written as 0.
                .Item("PROPV").Total = pantorial
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Retirement provision: the same day count as PINFP (period days plus the extra day minus
    ''' DAUS), at 2% of the integrated salary.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim DiasMes As Integer
                        DiasMes = Date.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
                        Dim adicional As Integer = 0
                        If (DiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then
                            adicional = 1
                        End If
                        Dim rDAUS As Integer = mCONCEPTOS.Item("DAUS").Total
                        ' For example, SueldoIntegrado 400 and 14 effective days give 400 × 14 ×
                        ' 0.02 = 112.
                        Dim SAR As Double = mTRABAJADOR.SueldoIntegrado * (.Dias + adicional - rDAUS) * 0.02
                        mCONCEPTOS.Item("SAR").Total = SAR
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active worker of type SAB in company 003 and branch
    ''' 043. In every other case AYDE is left untouched rather than cleared, so an earlier value
    ''' stays.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If .Activo Then
                        If (.TipoTrabajador.Trim = "SAB") Then
                            If (.ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043") Then
                                mCONCEPTOS.Item("AYDE").Total = 210
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Both accumulators are reset before the loop so that repeated runs do not double-count.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("PERC").Total = 0
                .Item("NOGR").Total = 0
                For Each rCPT As CLS_CONCEPTO In mCONCEPTOS
                    ' PERC takes every perception ("P") marked Totaliza.
                    If (rCPT.TipoConcepto.Trim = "P" And rCPT.Totaliza) Then
                        .Item("PERC").Total += rCPT.Total
                    End If
                    ' NOGR takes perceptions of class AJUSTE whether or not they are marked
                    ' Totaliza, so the same concept can add to both totals.
                    If (rCPT.TipoConcepto.Trim = "P" And rCPT.ClaseCon.Trim = "AJUSTE") Then
                        .Item("NOGR").Total += rCPT.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Sums every deduction ("D") marked Totaliza into DEDU after resetting it to 0. The net-pay
    ''' methods read this total.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DEDU").Total = 0
                For Each rCPT As CLS_CONCEPTO In mCONCEPTOS
                    If (rCPT.TipoConcepto.Trim = "D" And rCPT.Totaliza) Then
                        .Item("DEDU").Total += rCPT.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Routes the net pay (PERC minus DEDU) to exactly one of TARJ, CHEQ or TOTA by payment type.
    ''' Both totals must already be up to date.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay is read before the three targets are cleared, so the order of these
                ' lines does not affect the result.
                Dim TOTAL As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' The comparison ignores case and surrounding blanks. A payment type other than
                ' card, cheque or cash leaves all three targets at 0.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TOTAL
                Else : If UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        .Item("CHEQ").Total = TOTAL
                    Else : If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            .Item("TOTA").Total = TOTAL
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, but it first records an overdraft whenever any
    ''' deduction exists.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim TOTAL As Double = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            ' Inside the innermost With, SecuenciaActual and Clave are the
                            ' period's, while the worker key is named explicitly. The net amount
                            ' is passed whether it is positive or negative.
                            Dim retorno As Integer = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, TOTAL, .Clave.Trim)
                            ' A negative net is stored as a positive overdraft: a net of −120
                            ' gives SGIRO 120. If DEDU is 0, SGIRO keeps whatever it held before.
                            If TOTAL < 0 Then
                                Dim SGTotal As Double = TOTAL * -1
                                mCONCEPTOS.Item("SGIRO").Total = SGTotal
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If
                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0
                        ' A negative net is still routed unchanged to the chosen payment concept.
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = TOTAL
                        Else : If UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                                mCONCEPTOS.Item("CHEQ").Total = TOTAL
                            Else : If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                                    mCONCEPTOS.Item("TOTA").Total = TOTAL
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Only for card or cheque payment, sets CHEQ1 to PERC minus the totals of concepts 51, 59, 65
    ''' and REDO. For cash or any other payment type, CHEQ1 is left unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Only for cash payment, TOTA becomes PERC minus DEDU. Otherwise TOTA is left as it was.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Sums the Exento amounts of perceptions with a nonzero total, plus concept 49 whatever its
    ''' type or total. Totaliza is not checked here.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rEXEN As Double = 0
            For Each rCPT As CLS_CONCEPTO In mCONCEPTOS
                ' A concept matching both conditions is still added only once per pass.
                If (rCPT.TipoConcepto.Trim = "P" And rCPT.Total <> 0) Or (rCPT.Clave.Trim = "49") Then
                    rEXEN += rCPT.Exento
                End If
            Next
            ' EXEN is always overwritten, including with 0 when nothing qualifies.
            mCONCEPTOS.Item("EXEN").Total = rEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN into a deductible part at FactorSubcidio percent and a remainder. It must run
    ''' after c_EXEN_EXENTOS_NOMINA_.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' With a factor of 0, neither EXDED nor EXNDE is written, so both keep their
                ' earlier values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim factor As Double = (gPARAMS02.FactorSubcidio / 100)
                    ' For example, EXEN 1000 with a factor of 30 gives EXDED 300 and EXNDE 700.
                    Dim rEXDED As Double = .Item("EXEN").Total * factor
                    Dim rEXNDE As Double = .Item("EXEN").Total - rEXDED
                    .Item("EXDED").Total = rEXDED
                    .Item("EXNDE").Total = rEXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Buckets each concept's Gravado amount by its Reglamento code: 80 goes to PGR1, 86 to PGR2
    ''' and 79 to PGR3. Other codes are ignored.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rPGR1 As Double = 0
            Dim rPGR2 As Double = 0
            Dim rPGR3 As Double = 0
            For Each rCPT As CLS_CONCEPTO In mCONCEPTOS
                Select Case rCPT.Reglamento
                    Case 80
                        rPGR1 += rCPT.Gravado
                    Case 86
                        rPGR2 += rCPT.Gravado
                    Case 79
                        rPGR3 += rCPT.Gravado
                End Select
            Next
            ' All three buckets are overwritten even when empty, so a worker with no matching
            ' concepts gets zeros.
            mCONCEPTOS.Item("PGR1").Total = rPGR1
            mCONCEPTOS.Item("PGR2").Total = rPGR2
            mCONCEPTOS.Item("PGR3").Total = rPGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message())
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rC As String
            ' All three accumulators are reset first because the loop only adds to them.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each rCPT As CLS_CONCEPTO In mCONCEPTOS
                ' The trailing comma stops a key from matching a longer key that starts with the
                ' same characters.
                rC = rCPT.Clave.Trim & ","
                ' InStr returns a position, and any nonzero position counts as True. The key and
                ' the list are both comma-wrapped (blanks removed), so "1," is found neither in
                ' "15," nor in "51,".
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & rC) And (rCPT.TipoConcepto.Trim = "P") And (rCPT.Total <> 0) And (rCPT.Totaliza) Then
                    ' The rate parameter multiplies each total directly. For example, a concept of
                    ' 1000 with a rate of 0.02 adds 20 to 2%SN and 1000 to the B2%N base.
                    mCONCEPTOS.Item("2%SN").Total += (rCPT.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += rCPT.Total
                End If
                ' The IETU list is wrapped in commas on both sides, giving the same exact-key
                ' matching. It applies no type, nonzero or Totaliza filter, so any listed concept,
                ' including a deduction, adds to BIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & rCPT.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += rCPT.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message())
        End Try
    End Function
End Class
