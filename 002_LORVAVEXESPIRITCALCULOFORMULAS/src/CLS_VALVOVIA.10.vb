' Partial class of payroll deduction formulas, each filling in the Total of one concept in the
' CLS_COLLECTION_CONCEPTOS it is given. Each method looks up its concept by key, and a flagged or
' non-zero captured value (Cap1, then Cap2 or Cap3 where checked) usually takes precedence over
' computing. Otherwise the amount is built from worker fields, gPARAMS02 parameters, the global
' tables gdtINCAPACIDADES, gdtDESCUENTOsINFONAVIT and gdtDATOsEXTRAS, and the Totals of other
' concepts, so those concepts must already be computed when these run. Methods with an R suffix
' repeat the same logic against keys ending in R. Results come back only by changing concept
' objects in place, and any exception is shown in a MessageBox instead of being raised.
Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

#Region "FUNCIONES"

    ''' <summary>
    ''' Only a captured "54DR" gets a value, copied from Cap1; when it is not captured, its Total is
    ''' left as it was on entry, because nothing here clears or computes it.
    ''' </summary>
    Public Function d_54D_R_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ANTICIPO DE FONDO DE AHORRO
        Dim Concepto As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Dim trabajador As CLS_TRABAJADORc
        Try
            Concepto = mCONCEPTOS
            periodo = mPERIODO
            trabajador = mTRABAJADOR

            Dim _Concepto As CLS_CONCEPTO
            With mCONCEPTOS
                ' Any exception from this lookup or the property reads is caught below and shown
                ' with the method name, and Total keeps its previous value.
                _Concepto = mCONCEPTOS("54DR")
                If _Concepto.Capturado Then
                    _Concepto.Total = _Concepto.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_R_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept "55" from Cap1 when captured; otherwise it reloads the worker's base kardex
    ''' values and asks CLS_CONCEPTO.CalculaPensionAlimenticia for the amount.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PENSION ALIMENTICIA
        Dim Concepto As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Dim trabajador As CLS_TRABAJADORc
        ' Receives the amount from CalculaPensionAlimenticia before it is written to the "55"
        ' Total.
        Dim pensionAlimenticia As Double
        Try
            trabajador = mTRABAJADOR
            Concepto = mCONCEPTOS
            periodo = mPERIODO
            With mCONCEPTOS
                Dim _Concepto As CLS_CONCEPTO
                _Concepto = mCONCEPTOS("55")
                ' The computed path passes the current Totals of "PERC", "51", "51A" and "52",
                ' followed by five literal zeros, so those four concepts must be calculated before
                ' this method runs or their stale values go into the pension.
                If _Concepto.Capturado Then
                    _Concepto.Total = _Concepto.Cap1
                Else
                    'Cargamos los valores Base del Trabajador
                    '----------------------------------------------------------
                    mTRABAJADOR.LoadKardexBasicoRema()

                    'Calculamos la Pensión Alimenticia si la tiene
                    '----------------------------------------------------------
                    pensionAlimenticia = CLS_CONCEPTO.CalculaPensionAlimenticia( _
                                                    mTRABAJADOR.ClaveCompania, _
                                                    mTRABAJADOR.Clave, _
                                                    mPERIODO.TipoNomina, _
                                                    mPERIODO.Clave, _
                                                    mCONCEPTOS("PERC").Total, _
                                                    mCONCEPTOS("51").Total, _
                                                    mCONCEPTOS("51A").Total, _
                                                    mCONCEPTOS("52").Total, 0, 0, 0, 0, 0)
                    'Asignamos el valor de los descuentos
                    '----------------------------------------------------------
                    mCONCEPTOS("55").Total = pensionAlimenticia
                End If
            End With
        Catch ex As Exception
            ' Reached also when LoadKardexBasicoRema or the pension calculation throws; "55" then
            ' keeps whatever Total it had.
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as d_55_PENSION_ALIMENTICIA_, writing to "55R"; the computed path still reads the
    ''' non-R Totals "PERC", "51", "51A" and "52", so only the target key differs.
    ''' </summary>
    Public Function d_55_R_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PENSION ALIMENTICIA
        Dim Concepto As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Dim trabajador As CLS_TRABAJADORc
        Dim pensionAlimenticia As Double
        Try
            trabajador = mTRABAJADOR
            Concepto = mCONCEPTOS
            periodo = mPERIODO
            With mCONCEPTOS
                Dim _Concepto As CLS_CONCEPTO
                _Concepto = mCONCEPTOS("55R")
                ' Captured "55R" takes Cap1; otherwise the kardex is reloaded and the pension is
                ' recalculated exactly as for "55".
                If _Concepto.Capturado Then
                    _Concepto.Total = _Concepto.Cap1
                Else
                    'Cargamos los valores Base del Trabajador
                    '----------------------------------------------------------
                    mTRABAJADOR.LoadKardexBasicoRema()

                    'Calculamos la Pensión Alimenticia si la tiene
                    '----------------------------------------------------------
                    pensionAlimenticia = CLS_CONCEPTO.CalculaPensionAlimenticia( _
                                                    mTRABAJADOR.ClaveCompania, _
                                                    mTRABAJADOR.Clave, _
                                                    mPERIODO.TipoNomina, _
                                                    mPERIODO.Clave, _
                                                    mCONCEPTOS("PERC").Total, _
                                                    mCONCEPTOS("51").Total, _
                                                    mCONCEPTOS("51A").Total, _
                                                    mCONCEPTOS("52").Total, 0, 0, 0, 0, 0)
                    'Asignamos el valor de los descuentos
                    '----------------------------------------------------------
                    mCONCEPTOS("55R").Total = pensionAlimenticia
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_R_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "56". When captured, the first non-zero of Cap1, Cap2, Cap3 wins, else 0.
    ''' When not captured, Tipo_mov_infonavit 1 forces 0, and the four listed credit types get a day
    ''' count and then a type-specific formula. Any other credit type leaves Total untouched.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim periodo As CLS_PERIODO
        ' Holds the number of days charged, not a count of incapacities: the starting days minus
        ' incapacity records or the DINCAP Total.
        Dim incapacidades As Double
        ' Number of calendar days in the month of the period's start date (28 to 31), used to
        ' prorate monthly amounts.
        Dim mescompleto As Double
        Dim montoMensual As Double

        Dim _Concepto As CLS_CONCEPTO
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim SalarioMinimoDf As Double
        Dim count As Integer
        ' Starts at 0, so a PCS/PDSM credit granted on or before the cutoff date whose ratio
        ' matches no discount row ends with Total 0.
        Dim ValorCredito As Double = 0
        Dim row() As DataRow, rowDesInfo() As DataRow
        Dim infoDCI As Double
        Dim filter As String
        Dim Trab As CLS_TRABAJADORc
        Dim salarioMinimo As Double

        Try
            periodo = mPERIODO
            Conceptos = mANUALES
            Trab = mTRABAJADOR
            ' A period starting in a 31-day month gives 31 even if the period itself is shorter.
            mescompleto = System.DateTime.DaysInMonth(periodo.FechaInicial.Year, periodo.FechaInicial.Month)

            ' The daily base is the UMA only when Aplica_Uma equals "SI"; any other value,
            ' including blank, uses the minimum wage. Only the PSM formula reads it.
            SalarioMinimoDf = IIf(Trab.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            _Concepto = mCONCEPTOS("56")
            With _Concepto
                ' Captured values have priority Cap1 > Cap2 > Cap3; a captured concept with all
                ' three zero is forced to 0 rather than computed.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Tipo_mov_infonavit 1 skips the calculation entirely and sets Total to 0
                    ' below.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        If mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitAVSM Or _
                           mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitPCS Or _
                           mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitPDSM Or _
                           mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitPSM Then

                            'Checamos si el Infonavit es por días, o por los dias completos (p.e. 30)
                            'AGREGADO EL 14 DE AGOSTO DE 2002
                            'El calculo de infonavit es por días y no por dias divididos entre 30
                            'para evitar errores de centavos

                            If mTRABAJADOR.InfonavitProporcional = True Then
                                ' Proportional mode starts from DiasCalculoInfonavit and subtracts
                                ' one day per incapacity row of type I, M or T for this worker
                                ' dated from the credit start to the period end. For example, 15
                                ' days with 3 rows gives 12. The result is clamped so it is never
                                ' negative: 2 days with 5 rows gives 0.
                                incapacidades = mTRABAJADOR.DiasCalculoInfonavit

                                count = 0
                                ' The worker key is trimmed and both dates are formatted as
                                ' dd/MM/yyyy before being put into the DataTable.Select
                                ' expression.
                                filter = "(CLAVE_TRABAJADOR='" & Trab.Clave.Trim & "') and (FECHA>='" & Format(Trab.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                row = gdtINCAPACIDADES.Select(filter)
                                ' Each matching row counts as exactly one day, whatever its
                                ' contents.
                                count += row.Length
                                incapacidades = incapacidades - count

                                If incapacidades <= 0 Then
                                    incapacidades = 0
                                End If
                            Else
                                ' Non-proportional mode sums the day concepts DVIG, DVAC, DIASC,
                                ' DPEND and SEPD and subtracts DINCAP. These Totals must be
                                ' computed earlier, and unlike the proportional branch this result
                                ' is not clamped at zero.
                                incapacidades = mCONCEPTOS("DVIG").Total + _
                                                mCONCEPTOS("DVAC").Total + _
                                                mCONCEPTOS("DIASC").Total + _
                                                mCONCEPTOS("DPEND").Total + _
                                                mCONCEPTOS("SEPD").Total
                                incapacidades = incapacidades - mCONCEPTOS("DINCAP").Total
                            End If

                            ' PCS and PDSM charge a percentage of the integrated daily wage times
                            ' the days, with the percentage taken either from the worker or from
                            ' the discount table.
                            If mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitPCS Or mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitPDSM Then
                                ' For grants on or before the cutoff date, the integrated wage
                                ' divided by the minimum wage selects the gdtDESCUENTOsINFONAVIT
                                ' row with Rango_inferior < ratio <= Rango_superior. A wage of 300
                                ' against a minimum of 100 gives 3.0, which falls in a row
                                ' spanning (2.5, 3.0] but not (3.0, 3.5].
                                If (Trab.FechaOtorgamiento <= New Date(1998, 1, 30)) Then
                                    salarioMinimo = GetSalarioMinimo_(Trab, periodo)

                                    ' Double division, so the ratio keeps its fractional part
                                    ' before being written into the filter text.
                                    infoDCI = Trab.SueldoIntegrado / salarioMinimo

                                    rowDesInfo = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & infoDCI & " AND Rango_superior >= " & infoDCI)
                                    ' A ValorCredito of 20, 25 or 30 is replaced by the table's
                                    ' "20%", "25%" or "30%" column for the first matching row; any
                                    ' other value is used as is.
                                    If rowDesInfo.Length > 0 Then
                                        If Trab.ValorCredito = 20.0 Then
                                            ValorCredito = CDbl(rowDesInfo(0)("20%"))
                                        ElseIf Trab.ValorCredito = 25 Then
                                            ValorCredito = CDbl(rowDesInfo(0)("25%"))
                                        ElseIf Trab.ValorCredito = 30 Then
                                            ValorCredito = CDbl(rowDesInfo(0)("30%"))
                                        Else
                                            ValorCredito = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    ValorCredito = mTRABAJADOR.ValorCredito
                                End If
                                ' Percentage applied to wage times days: ValorCredito 25,
                                ' SueldoIntegrado 200 and 14 days give 25 * (200 * 14) / 100 =
                                ' 700.
                                .Total = ((ValorCredito * (mTRABAJADOR.SueldoIntegrado * incapacidades)) / 100)

                            ElseIf mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitAVSM Then
                                'Los Creditos AVSM estan en viceversa no hay diferencia en la proporcion de dias
                                .Total = ((mTRABAJADOR.ValorCredito / mescompleto) * incapacidades)
                                ' The AVSM Total above prorates the fixed monthly ValorCredito by
                                ' calendar days, so 3100 in a 31-day month for 15 days gives 1500.
                                ' montoMensual rescales ValorCredito from a 30-day basis: 3000
                                ' becomes 3100 in a 31-day month.
                                montoMensual = mTRABAJADOR.ValorCredito
                                montoMensual = (montoMensual / 30) * mescompleto

                            ElseIf mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitPSM Then
                                ' PSM multiplies the daily base by ValorCredito and prorates by
                                ' calendar days. A base of 100, ValorCredito 20, a 30-day month
                                ' and 15 days give (100 * 20 / 30) * 15 = 1000.
                                .Total = ((SalarioMinimoDf * mTRABAJADOR.ValorCredito) / mescompleto) * incapacidades
                                ' Monthly equivalent on a 30-day basis, rescaled to the actual
                                ' month length the same way as the AVSM branch.
                                montoMensual = SalarioMinimoDf * mTRABAJADOR.ValorCredito
                                montoMensual = (montoMensual / 30) * mescompleto
                            End If
                        End If
                    Else
                        ' Applies only when Tipo_mov_infonavit is 1; every other movement type
                        ' goes through the credit-type branches above.
                        .Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            ' The message text uses an upper-case label that differs from the method name, which
            ' matters when searching for it.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirror of d_56_CreditoInfonavit for "56R". The captured priority, the credit-type formulas
    ''' and the gdtINCAPACIDADES query are identical; only the non-proportional day count reads the
    ''' R-suffixed day concepts.
    ''' </summary>
    Public Function d_56_R_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim periodo As CLS_PERIODO
        Dim incapacidades As Double
        Dim mescompleto As Double
        Dim montoMensual As Double

        Dim _Concepto As CLS_CONCEPTO
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim SalarioMinimoDf As Double
        Dim count As Integer
        Dim ValorCredito As Double = 0
        Dim row() As DataRow, rowDesInfo() As DataRow
        Dim infoDCI As Double
        Dim filter As String
        Dim Trab As CLS_TRABAJADORc
        Dim salarioMinimo As Double

        Try
            periodo = mPERIODO
            Conceptos = mANUALES
            Trab = mTRABAJADOR
            mescompleto = System.DateTime.DaysInMonth(periodo.FechaInicial.Year, periodo.FechaInicial.Month)

            ' As in d_56_CreditoInfonavit, the UMA is used only when Aplica_Uma is exactly
            ' "SI".
            SalarioMinimoDf = IIf(Trab.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' All results of this method land in "56R"; "56" is never touched here.
            _Concepto = mCONCEPTOS("56R")
            With _Concepto
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        If mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitAVSM Or _
                           mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitPCS Or _
                           mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitPDSM Or _
                           mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitPSM Then

                            'Checamos si el Infonavit es por días, o por los dias completos (p.e. 30)
                            'AGREGADO EL 14 DE AGOSTO DE 2002
                            'El calculo de infonavit es por días y no por dias divididos entre 30
                            'para evitar errores de centavos

                            If mTRABAJADOR.InfonavitProporcional = True Then
                                ' Same proportional day count as in d_56_CreditoInfonavit, with
                                ' the same table, filter and zero clamp.
                                incapacidades = mTRABAJADOR.DiasCalculoInfonavit

                                count = 0
                                filter = "(CLAVE_TRABAJADOR='" & Trab.Clave.Trim & "') and (FECHA>='" & Format(Trab.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                row = gdtINCAPACIDADES.Select(filter)
                                count += row.Length
                                incapacidades = incapacidades - count

                                If incapacidades <= 0 Then
                                    incapacidades = 0
                                End If
                            Else
                                ' Non-proportional days come from DVIGR, DVACR, DIASCR, DPENDR and
                                ' SEPDR minus DINCAPR, so those R concepts must be computed before
                                ' this runs; the result is not clamped.
                                incapacidades = mCONCEPTOS("DVIGR").Total + _
                                                mCONCEPTOS("DVACR").Total + _
                                                mCONCEPTOS("DIASCR").Total + _
                                                mCONCEPTOS("DPENDR").Total + _
                                                mCONCEPTOS("SEPDR").Total
                                incapacidades = incapacidades - mCONCEPTOS("DINCAPR").Total
                            End If

                            If mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitPCS Or mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitPDSM Then
                                ' Same cutoff date and rate-table lookup as the non-R method.
                                If (Trab.FechaOtorgamiento <= New Date(1998, 1, 30)) Then
                                    salarioMinimo = GetSalarioMinimo_(Trab, periodo)

                                    infoDCI = Trab.SueldoIntegrado / salarioMinimo

                                    rowDesInfo = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & infoDCI & " AND Rango_superior >= " & infoDCI)
                                    If rowDesInfo.Length > 0 Then
                                        If Trab.ValorCredito = 20.0 Then
                                            ValorCredito = CDbl(rowDesInfo(0)("20%"))
                                        ElseIf Trab.ValorCredito = 25 Then
                                            ValorCredito = CDbl(rowDesInfo(0)("25%"))
                                        ElseIf Trab.ValorCredito = 30 Then
                                            ValorCredito = CDbl(rowDesInfo(0)("30%"))
                                        Else
                                            ValorCredito = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    ValorCredito = mTRABAJADOR.ValorCredito
                                End If
                                ' Same percentage formula as "56": ValorCredito * SueldoIntegrado
                                ' * days / 100.
                                .Total = ((ValorCredito * (mTRABAJADOR.SueldoIntegrado * incapacidades)) / 100)

                            ElseIf mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitAVSM Then
                                'Los Creditos AVSM estan en viceversa no hay diferencia en la proporcion de dias
                                .Total = ((mTRABAJADOR.ValorCredito / mescompleto) * incapacidades)
                                montoMensual = mTRABAJADOR.ValorCredito
                                montoMensual = (montoMensual / 30) * mescompleto

                            ElseIf mTRABAJADOR.TipoCredito = enumTiposCreditoInfonavit.InfonavitPSM Then
                                .Total = ((SalarioMinimoDf * mTRABAJADOR.ValorCredito) / mescompleto) * incapacidades
                                montoMensual = SalarioMinimoDf * mTRABAJADOR.ValorCredito
                                montoMensual = (montoMensual / 30) * mescompleto
                            End If
                        End If
                    Else
                        .Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_R_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2, Cap3 for "56A" without checking Capturado. If all
    ''' three are zero, Total keeps its previous value instead of being reset to 0.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'AJUSTE INFONAVIT
        Try
            With mCONCEPTOS
                'AJUSTE INFONAVIT
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike d_56A_AJUSTE_INFONAVIT_, "56AR" requires Capturado and reads only Cap1, so a value
    ''' entered in Cap2 or Cap3 is ignored here.
    ''' </summary>
    Public Function d_56A_R_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'AJUSTE INFONAVIT
        Dim Concepto As CLS_COLLECTION_CONCEPTOS
        Try
            Concepto = mCONCEPTOS

            With mCONCEPTOS
                Dim _Concepto As CLS_CONCEPTO
                _Concepto = mCONCEPTOS("56AR")
                If _Concepto.Capturado Then
                    _Concepto.Total = _Concepto.Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_R_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    'INFONAVIT COMPLEMENTARIO
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same first-non-zero rule as the adjustment for "56C": Capturado is not checked, all-zero
        ' captures leave Total unchanged, and the annual, balance and overtime arguments are not
        ' read.
        Try
            'COMPLEMENTO INFONAVIT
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
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' R counterpart for "56CR" with the same Cap1 &gt; Cap2 &gt; Cap3 priority and no reset when
    ''' all are zero.
    ''' </summary>
    Public Function d_56C_R_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'COMPLEMENTO INFONAVIT
            With mCONCEPTOS
                If .Item("56CR").Cap1 <> 0 Then
                    .Item("56CR").Total = .Item("56CR").Cap1
                ElseIf .Item("56CR").Cap2 <> 0 Then
                    .Item("56CR").Total = .Item("56CR").Cap2
                ElseIf .Item("56CR").Cap3 <> 0 Then
                    .Item("56CR").Total = .Item("56CR").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56C_R_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    'CUOTA SINDICAL
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured "58" takes Cap1, or 0 when Cap1 is zero. Otherwise the flat
        ' CuotaSindicalMonto is charged only to workers whose trimmed CategoriaFactor is "S" and
        ' whose concept "01" Total is positive; everyone else keeps the existing Total.
        Dim Concepto As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Try
            Concepto = mCONCEPTOS
            periodo = mPERIODO
            With mCONCEPTOS
                If mCONCEPTOS("58").Capturado Then
                    If mCONCEPTOS("58").Cap1 <> 0 Then
                        mCONCEPTOS("58").Total = mCONCEPTOS("58").Cap1
                    Else
                        mCONCEPTOS("58").Total = 0
                    End If
                Else
                    ' And evaluates both conditions, and "01" must already be calculated so that a
                    ' period with no "01" amount carries no union fee.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And mCONCEPTOS("01").Total > 0 Then
                        mCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule for "58R", gated on "01R" instead of "01".
    ''' </summary>
    Public Function d_58_R_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Try
            Concepto = mCONCEPTOS
            periodo = mPERIODO
            With mCONCEPTOS
                If mCONCEPTOS("58R").Capturado Then
                    If mCONCEPTOS("58R").Cap1 <> 0 Then
                        mCONCEPTOS("58R").Total = mCONCEPTOS("58R").Cap1
                    Else
                        mCONCEPTOS("58R").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And mCONCEPTOS("01R").Total > 0 Then
                        mCONCEPTOS("58R").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_R_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    'CUOTA DE INCORPORACION
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' A captured "58A" takes Cap1 or 0. Otherwise InscripcionSindical is charged to "S"
        ' workers only while the annual accumulation of "PERC" in mANUALES is exactly 0; any
        ' positive accumulation skips the charge.
        Dim Concepto As CLS_COLLECTION_CONCEPTOS
        Try
            Concepto = mCONCEPTOS
            With mCONCEPTOS
                If mCONCEPTOS("58A").Capturado Then
                    If mCONCEPTOS("58A").Cap1 <> 0 Then
                        mCONCEPTOS("58A").Total = mCONCEPTOS("58A").Cap1
                    Else
                        mCONCEPTOS("58A").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                        mCONCEPTOS("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' R counterpart for "58AR", checking the annual accumulation of "PERCR" in mANUALES.
    ''' </summary>
    Public Function d_58A_R_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto As CLS_COLLECTION_CONCEPTOS
        Try
            Concepto = mCONCEPTOS
            With mCONCEPTOS
                If mCONCEPTOS("58AR").Capturado Then
                    If mCONCEPTOS("58AR").Cap1 <> 0 Then
                        mCONCEPTOS("58AR").Total = mCONCEPTOS("58AR").Cap1
                    Else
                        mCONCEPTOS("58AR").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And mANUALES("PERCR").AcumuladoAnual = 0 Then
                        mCONCEPTOS("58AR").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch ex As Exception
            ' Shows the same label as d_58A_CUOTA_INSCRIP_, so the message alone does not tell
            ' which of the two failed.
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
    'CUOTA EXTRAORDINARIA
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' "58B" is never computed: its Total is reset to 0 first, and only a captured non-zero
        ' Cap1 replaces it.
        Try
            With mCONCEPTOS
                Dim p As CLS_PERIODO
                p = mPERIODO
                ' Clearing first means a concept that is not captured always ends at 0, whatever
                ' value it held before.
                mCONCEPTOS("58B").Total = 0
                If mCONCEPTOS("58B").Capturado Then
                    If mCONCEPTOS("58B").Cap1 <> 0 Then
                        '-------------------------------------------------------------
                        mCONCEPTOS("58B").Total = mCONCEPTOS("58B").Cap1
                        '-------------------------------------------------------------
                    Else
                        '-------------------------------------------------------------
                        mCONCEPTOS("58B").Total = 0
                        '-------------------------------------------------------------
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset-then-capture rule for "58BR".
    ''' </summary>
    Public Function d_58B_R_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim p As CLS_PERIODO
                p = mPERIODO
                mCONCEPTOS("58BR").Total = 0
                If mCONCEPTOS("58BR").Capturado Then
                    If mCONCEPTOS("58BR").Cap1 <> 0 Then
                        '-------------------------------------------------------------
                        mCONCEPTOS("58BR").Total = mCONCEPTOS("58BR").Cap1
                        '-------------------------------------------------------------
                    Else
                        '-------------------------------------------------------------
                        mCONCEPTOS("58BR").Total = 0
                        '-------------------------------------------------------------
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_R_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "59" is reset to 0 and then filled either from capture or from meal days times
    ''' gPARAMS02.Alimentos.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'COMEDOR DE EMPLEADOS
        Dim Concepto As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Dim trabajador As CLS_TRABAJADORc
        Dim SalarioMinimoDf As Double
        Dim maxComedor As Double
        Dim comedor As DataRow()
        Dim usoComedor As String

        Try
            Dim diferencia As Double
            Concepto = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO

            SalarioMinimoDf = gPARAMS02.SalarioMinimoDf

            ' Twice the daily minimum wage times 1.2, so a minimum of 100 gives 240.
            maxComedor = (SalarioMinimoDf * 2) * 1.2

            With mCONCEPTOS
                ' The reset guarantees 0 whenever no branch below assigns a value.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    ' A captured non-zero Cap1 is an amount. Otherwise a non-zero Cap2 counts
                    ' meals priced at Alimentos, applied only when the automatic DescuentoComedor
                    ' is off. With it on, a captured Cap2 leaves the concept at 0.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        'SI NO DESCONTAR ; NO=-------> 1 = NO. DE VECES QUE SE HACE EL DESCUENTO
                        If gPARAMS02.DescuentoComedor = False Then
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        End If
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' The uso_comedor flag comes from the first gdtDATOsEXTRAS row for the worker;
                    ' a missing row or DBNull leaves it empty.
                    usoComedor = ""
                    comedor = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & trabajador.Clave.Trim() & "'")
                    If comedor.Length > 0 Then
                        usoComedor = IIf(Not IsDBNull(comedor(0).Item("uso_comedor")), comedor(0).Item("uso_comedor"), "")
                    End If

                    ' An empty flag passes the test, because Mid of "" is "" and not "N", so
                    ' workers without extra data are charged. Only a value starting with n or N
                    ' opts out, and then only when the automatic discount is on and "PERC" is
                    ' positive.
                    If gPARAMS02.DescuentoComedor = True And .Item("PERC").Total > 0 And Mid(usoComedor.Trim().ToUpper(), 1, 1) <> "N" Then
                        ' Meal days are the DVIG + DPEND + SEPD Totals, floored at 0. With
                        ' Alimentos 20 and 7 days, the Total is 140; zero days leaves 0.
                        diferencia = Concepto("DVIG").Total + Concepto("DPEND").Total + Concepto("SEPD").Total
                        diferencia = IIf((diferencia < 0), 0, diferencia)
                        .Item("59").Total = IIf((diferencia > 0), gPARAMS02.Alimentos * diferencia, 0)
                    End If
                End If
            End With

        Catch ex As Exception
            ' Any failure, including a DataTable.Select error on the worker key, leaves "59" at
            ' the 0 set above, or at the captured value if that was already assigned.
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function


#End Region

End Class
