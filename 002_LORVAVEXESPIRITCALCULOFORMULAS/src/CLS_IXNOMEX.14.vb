' Computes one worker's payroll concepts for one period: table-driven and salary-based provisions,
' a fixed allowance, perception and deduction totals, net pay routed by payment type, exempt and
' taxed aggregates, and percentage bases over configured concept lists. Each function takes the
' worker, the period and the concept collection, reads other concepts' Total by key and writes
' into a target concept's Total instead of returning a value. The collection is therefore the
' shared state, and call order matters: DAUS, DNOM, DPEND and the individual perceptions and
' deductions must be set before the provisions and totals, PERC and DEDU before net pay, and EXEN
' before its split. The seniority-based provisions all read the same dbTIPOSINTEGRACION row,
' matched on worker type and seniority. Any exception is shown in a message box and swallowed,
' leaving the target concept as found or partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.FORMULAS.MOD_OVERLOAD

Partial Public Class CLS_IXNOMEX
    Implements I_FORMULARIO

#Region "Calculos Provisiones"
    ''' <summary>
    ''' Sets PINFP to 5% of the integrated daily salary over the days paid: period days, plus a
    ''' possible adjustment day, minus DAUS. Example: SueldoIntegrado 400, 15 period days,
    ''' adjustment 1 and DAUS 2 give 400 * 14 * 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim lPERIODO As CLS_PERIODO = mPERIODO

                Dim mDiasMes As Integer
                Dim mDiasTrab As Integer
                Dim mDiasAjuste As Integer
                ' The month length comes from the period's start date, so only a period starting
                ' in a 31-day month can earn the extra day.
                mDiasMes = System.DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

                mDiasAjuste = 0

                ' The extra day is credited only when all five tests hold: a 31-day month, a
                ' category starting with Q, a month-ending period, a worker type starting with C,
                ' and PagoConfianza on. VB And does not short-circuit, so every test is evaluated
                ' even after one fails.
                If mDiasMes = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin = True And Mid(.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mDiasAjuste = 1

                ' Assigning to an Integer rounds a fractional DAUS total to whole days before it
                ' is subtracted.
                mDiasTrab = lCONCEPTOS("DAUS").Total
                lCONCEPTOS("PINFP").Total = .SueldoIntegrado * (lPERIODO.Dias + mDiasAjuste - mDiasTrab) * 0.05

            End With
        Catch mERR As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & mERR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets PROAG to the table's bonus days prorated over 365, applied to the days in DNOM plus
    ''' DPEND, times the daily salary. Example: 15 table days, DNOM + DPEND = 15 and SueldoDiario
    ''' 300 give 15 / 365 * 15 * 300 ≈ 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TABLA As DataTable

            Dim mNumeroDiasAguinaldo As Integer
            Dim valor As Double
            Dim mAntiguedad As Integer


            ' Seniority is the completed years plus one. Someone hired in December, in a
            ' period ending the next January, gets 0 + 1 = 1 and reads the seniority-1 row.
            mAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            TABLA = dbTIPOSINTEGRACION
            ' Only the first matching row is used if several share the same worker type and
            ' seniority.
            Dim FilaTempo() As DataRow = TABLA.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
            ' With no matching row, valor keeps its default of 0, so PROAG is written as 0 rather
            ' than left unchanged.
            If FilaTempo.Length > 0 Then
                mNumeroDiasAguinaldo = FilaTempo(0).Item("dias_aguinaldo")
                ' The / operator divides in floating point, so 15 / 365 is not truncated to zero.
                valor = ((mNumeroDiasAguinaldo / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            lCONCEPTOS("PROAG").Total = valor

        Catch mERR As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & mERR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same proration as PROAG, written to AGUI, except that the extra day from the 31-day rule is
    ''' added to the days worked. Example: the PROAG inputs plus the extra day give 15 / 365 * 16 *
    ''' 300 ≈ 197.26.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TABLA As DataTable
            Dim mCumpleSab As Integer
            Dim mNumeroDiasAguinaldo As Integer
            Dim valor As Double
            Dim mAntiguedad As Integer
            Dim mDiasMes As Integer

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            mDiasMes = System.DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

            mCumpleSab = 0

            ' Same five-condition test as the other provisions; here the flag is added directly as
            ' a day count.
            If mDiasMes = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin = True And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mCumpleSab = 1

            mAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            TABLA = dbTIPOSINTEGRACION
            Dim FilaTempo() As DataRow = TABLA.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
            If FilaTempo.Length > 0 Then
                mNumeroDiasAguinaldo = FilaTempo(0).Item("dias_aguinaldo")
                valor = ((mNumeroDiasAguinaldo / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + mCumpleSab)) * mTRABAJADOR.SueldoDiario
            End If
            lCONCEPTOS("AGUI").Total = valor
        Catch mERR As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & mERR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets PVAC from dias_vacaciones in the same table row, with the extra day included. Example:
    ''' 12 table days, 15 paid days, adjustment 1 and daily salary 300 give 12 / 365 * 16 * 300 ≈
    ''' 157.81.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TABLA As DataTable
            Dim mNumeroDiasVac As Integer
            Dim valor As Double
            Dim mAntiguedad As Integer
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim mDiasMes As Integer
            Dim mDiasAjuste As Integer

            mDiasMes = System.DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

            mDiasAjuste = 0

            If mDiasMes = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin = True And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mDiasAjuste = 1

            mAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            TABLA = dbTIPOSINTEGRACION
            Dim FilaTempo() As DataRow = TABLA.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
            If FilaTempo.Length > 0 Then
                mNumeroDiasVac = FilaTempo(0).Item("dias_vacaciones")
                valor = ((mNumeroDiasVac / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + mDiasAjuste)) * mTRABAJADOR.SueldoDiario
            End If
            lCONCEPTOS("PVAC").Total = valor
        Catch mERR As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & mERR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets PROPV to the vacation proration scaled by porcentaje_prima, without the extra day.
    ''' Example: 12 table days, 15 paid days, daily 300 and a premium of 25 give 12 / 365 * 15 * 300
    ''' * 0.25 ≈ 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TABLA As DataTable
            Dim mNumeroDiasVac As Integer
            Dim mPrima As Double
            Dim valor As Double
            Dim mAntiguedad As Integer

            mAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            TABLA = dbTIPOSINTEGRACION
            Dim FilaTempo() As DataRow = TABLA.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
            If FilaTempo.Length > 0 Then
                mNumeroDiasVac = FilaTempo(0).Item("dias_vacaciones")
                ' The column is treated as a whole-number percentage and is divided by 100 below.
                mPrima = FilaTempo(0).Item("porcentaje_prima")
                valor = ((mNumeroDiasVac / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (mPrima / 100)
            End If
            lCONCEPTOS("PROPV").Total = valor
        Catch mERR As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & mERR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same day base as PINFP, including the extra day and the DAUS subtraction, at 2%.
    ''' Example: 400 * 14 * 0.02 = 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            Dim mDiasMes As Integer
            Dim mDiasTrab As Integer
            Dim mDiasAjuste As Integer
            Dim valor As Double
            Dim mSueldoPromedio As Double

            With mTRABAJADOR

                Dim lPERIODO As CLS_PERIODO = mPERIODO

                mDiasMes = System.DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

                mDiasAjuste = 0

                If mDiasMes = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin = True And Mid(.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mDiasAjuste = 1

                mDiasTrab = lCONCEPTOS("DAUS").Total
                valor = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + mDiasAjuste - mDiasTrab) * 0.02
                lCONCEPTOS("SAR").Total = valor

            End With

        Catch mERR As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & mERR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes a flat 210 to AYDE only for active workers of type SAB in company 003, branch 003's
    ''' sibling 043; every other worker's AYDE is left as found, not reset to zero.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim valor As Double

            With mTRABAJADOR
                If .Activo Then
                    If .TipoTrabajador.Trim = "SAB" Then
                        If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                            lCONCEPTOS("AYDE").Total = 210
                        End If
                    End If
                End If
            End With
        Catch mERR As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & mERR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets PERC and NOGR, then rebuilds them so repeated runs do not accumulate. PERC sums
    ''' totalized perceptions. NOGR sums perceptions of class AJUSTE whether or not they totalize.
    ''' Example: a totalized perception of 1000 and an untotalized AJUSTE of 50 give PERC 1000 and
    ''' NOGR 50.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
            Next
        Catch mERR As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & mERR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets DEDU and rebuilds it from the Totals of deduction-type concepts flagged Totaliza. It
    ''' must run after every deduction is computed.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTOS("DEDU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
            Next
        Catch mERR As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & mERR.Message)
        End Try
    End Function

#End Region

#Region "CALCULOS NOMINAS ELECTRONICAS"
    ''' <summary>
    ''' Routes net pay, PERC minus DEDU, to TARJ, CHEQ or TOTA by payment type, compared
    ''' case-insensitively. All three are zeroed first, so at most one holds the net; an
    ''' unrecognised payment type leaves all three at 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim valor As Double
            valor = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total

            lCONCEPTOS("CHEQ").Total = 0
            lCONCEPTOS("TOTA").Total = 0
            lCONCEPTOS("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                lCONCEPTOS("TARJ").Total = valor
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                lCONCEPTOS("CHEQ").Total = valor
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                lCONCEPTOS("TOTA").Total = valor
            End If

        Catch mERR As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & mERR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, and it also records an overdraft. Example: PERC
    ''' 1000 and DEDU 1200 give a net of -200, SGIRO 200, and -200 in the payment concept.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim valor As Double
            Dim valorSobreGiro As Integer
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim valorSG As Double

            valor = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total


            ' Overdraft handling runs only when DEDU is non-zero; otherwise CreaSobreGiro is not
            ' called and SGIRO keeps its earlier value.
            If lCONCEPTOS("DEDU").Total <> 0 Then

                ' CreaSobreGiro receives the signed net, even when it is positive.
                valorSobreGiro = CLS_CONCEPTO.CreaSobreGiro(lTRABAJADOR.Clave.Trim, lPERIODO.SecuenciaActual, valor, lPERIODO.Clave.Trim)

                If valor < 0 Then
                    valorSG = valor * -1
                    lCONCEPTOS("SGIRO").Total = valorSG
                Else
                    lCONCEPTOS("SGIRO").Total = 0
                End If

            End If

            lCONCEPTOS("CHEQ").Total = 0
            lCONCEPTOS("TOTA").Total = 0
            lCONCEPTOS("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                lCONCEPTOS("TARJ").Total = valor
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                lCONCEPTOS("CHEQ").Total = valor
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                lCONCEPTOS("TOTA").Total = valor
            End If

        Catch mERR As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & mERR.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque payment, sets CHEQ1 to PERC minus concepts 51, 59, 65 and REDO; for other
    ''' payment types CHEQ1 is left as found. Example: PERC 1000, 51 = 100, 59 = 50, 65 = 0 and REDO
    ''' = 20 give 830.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch mERR As Exception
            MessageBox.Show("c_CHEQ1_ : " & mERR.Message)
        End Try
    End Function

    ''' <summary>
    ''' For cash workers only, writes PERC minus DEDU to TOTA, the same value
    ''' c_CHEQ_NOMINA_ELECTRONICA_ writes when PERC and DEDU have not changed in between. Other
    ''' workers' TOTA is untouched.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch mERR As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & mERR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds EXEN from a local sum, so each run overwrites it. The sum takes the Exento of every
    ''' perception with a non-zero Total, plus concept 49 whatever its type or total. Because the
    ''' test uses Or, concept 49 is counted once even when it is also a qualifying perception.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim valorExento As Double

            valorExento = 0
            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    valorExento += mCONCEPTO.Exento
                End If
            Next

            mCONCEPTOS("EXEN").Total = valorExento
        Catch mERR As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & mERR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage: EXDED gets that share and EXNDE the remainder.
    ''' Example: EXEN 500 and factor 30 give 150 and 350. A factor of 0 leaves both concepts
    ''' untouched. It must run after EXEN is built.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim valorExentoDEDUCIBLE As Double
            Dim valorExentoNoDEDUCIBLE As Double
            Dim valorPorcentajeExento As Double

            If gPARAMS02.FactorSubcidio <> 0 Then
                valorPorcentajeExento = gPARAMS02.FactorSubcidio / 100
                valorExentoDEDUCIBLE = lCONCEPTOS("EXEN").Total * valorPorcentajeExento
                valorExentoNoDEDUCIBLE = lCONCEPTOS("EXEN").Total - valorExentoDEDUCIBLE

                lCONCEPTOS("EXDED").Total = valorExentoDEDUCIBLE
                lCONCEPTOS("EXNDE").Total = valorExentoNoDEDUCIBLE

            End If

        Catch mERR As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & mERR.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim valorGravado01 As Double
            Dim valorGravado02 As Double
            Dim valorGravado03 As Double

            valorGravado01 = 0
            valorGravado02 = 0
            valorGravado03 = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' Gravado is bucketed by Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3,
                ' and other values are ignored. All three targets are overwritten, so each gets 0
                ' when nothing matches.
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        valorGravado01 += mCONCEPTO.Gravado
                    Case 86
                        valorGravado02 += mCONCEPTO.Gravado
                    Case 79
                        valorGravado03 += mCONCEPTO.Gravado
                End Select
            Next

            mCONCEPTOS("PGR1").Total = valorGravado01
            mCONCEPTOS("PGR2").Total = valorGravado02
            mCONCEPTOS("PGR3").Total = valorGravado03

        Catch mERR As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & mERR.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets 2%SN, B2%N and BIETU, then rebuilds them. 2%SN adds each listed perception's Total
    ''' times _2PorcientoSobreNomina, used directly as a multiplier, while B2%N keeps the untaxed
    ''' base. Example: a listed perception of 1000 at rate 0.02 adds 20 to 2%SN and 1000 to B2%N.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO


            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                Dim mClaveComa As String
                ' With spaces removed and commas added at both ends, a list of "1, 5,51" becomes
                ' ",1,5,51,". Key 5 then searches for ",5," and cannot match inside 51.
                mClaveComa = (mCONCEPTO.Clave.Trim & ",")
                ' InStr returns a position. And-ing it with True (-1) keeps it non-zero, so
                ' the test passes only when the key is a whole entry of Conceptos2pSn
                ' and the concept is a totalized perception with a non-zero
                ' total.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mClaveComa) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza) Then
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If

                ' This check matches the key as a whole entry of ConceptosIETU, whether or
                ' not the list ends with a comma. It ignores type, total and Totaliza.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If

            Next

        Catch mERR As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & mERR.Message)
        End Try
    End Function
#End Region
End Class
