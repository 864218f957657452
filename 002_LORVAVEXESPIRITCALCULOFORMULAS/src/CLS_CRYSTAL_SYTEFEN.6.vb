' Computes payroll deduction and day-count concepts for one employee and one period, writing each
' result into the Total of an entry in the concept collection it receives, keyed by a code such as
' "55" or "DIASF". In every method, a concept flagged Capturado takes its hand-entered Cap values
' in place of the calculation. Several methods read Totals that other methods here write: 55 reads
' 51B and 51C, and 66 reads 56. The order of calls therefore decides which values are already in
' place. The methods share the global gPARAMS02 settings and the DataTables in MOD_TABLAS for
' absences, disabilities and Infonavit discount bands. Any exception is shown in a MessageBox and
' the method returns normally, so the Total keeps whatever value it had when the error occurred.
Partial Public Class CLS_CRYSTAL_SYTEFEN

    Implements I_FORMULARIO

#Region "Concepto 55 PENSION ALIMENTICIA"
    '-----------------------------------------------------------------------------------
    'Concepto 55 PENSION ALIMENTICIA 
    '-----------------------------------------------------------------------------------
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 55 is written into the Total of mCONCEPTOS("55"). Nothing is returned
        ' explicitly, so callers must read the collection after the call.
        Try
            Dim mWkEmpleado As CLS_TRABAJADORc
            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS
            Dim mWkPeriodo As CLS_PERIODO


            Dim mWkPension As Double, mWkIMSS As Double, mWkTotal As Double

            mWkEmpleado = mTRABAJADOR
            mWkConceptos = mCONCEPTOS
            mWkPeriodo = mPERIODO

            ' A captured concept wins over the calculation: Cap1 becomes the Total and the method
            ' exits before any other concept is read.
            If mWkConceptos("55").Capturado = True Then
                mWkConceptos("55").Total = mWkConceptos("55").Cap1
                Exit Function
            End If
            'Pension alimenticia

            mWkIMSS = mWkConceptos("51").Total + mWkConceptos("51B").Total + mWkConceptos("51C").Total
            ' The IMSS amount passed on is the sum of the 51, 51B and 51C Totals. 51B and 51C are
            ' written by d_51x_REGLAMENTO_86_PTU_ and d_51xx_REGLAMENTO_79_, so those methods must
            ' run earlier in the period for their amounts to be counted. The employee's kardex is
            ' loaded just before the shared calculation.
            mWkEmpleado.LoadKardexBasico()
            ' CalculaPensionAlimenticia receives the company, employee, payroll-type and period
            ' keys, then the PERC gross total, the IMSS sum, the 51A and 52 Totals, six positional
            ' zeros and finally the NOGR Total. Its result replaces the Total directly, with no
            ' floor or cap applied here.
            mWkConceptos("55").Total = _
                                    CLS_CONCEPTO.CalculaPensionAlimenticia(mWkEmpleado.ClaveCompania, _
                                mWkEmpleado.Clave, _
                                mWkPeriodo.TipoNomina, _
                                mWkPeriodo.Clave, _
                                mWkConceptos("PERC").Total, _
                                mWkIMSS, _
                                mWkConceptos("51A").Total, _
                                mWkConceptos("52").Total, _
                                0, _
                                0, _
                                0, _
                                0, _
                                0, _
                                0, _
                                mWkConceptos("NOGR").Total)

        Catch ex As Exception

            ' The error is only displayed. The concept keeps its previous Total and the caller is
            ' not told that the calculation failed.
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try
    End Function


#End Region

#Region "Concepto 56 Credito Infonavit"
    '-----------------------------------------------------------------------------------
    'Concepto 56 Infonavit porcentaje  
    '-----------------------------------------------------------------------------------
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Concept 56 is calculated only for TipoCredito 1 to 4. Any other type, when not captured
        ' and not blocked by Tipo_mov_infonavit, leaves the Total unchanged. The day factor
        ' mFactorInc is worked out first and feeds every formula below.
        Try
            Dim mWkPeriodo As CLS_PERIODO
            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS
            Dim mWkANUALES As CLS_COLLECTION_CONCEPTOS
            Dim mWkEmpleado As CLS_TRABAJADORc

            Dim mWkCredito As CLS_CONCEPTO

            Dim mWkPension As Double, xSD As Double, mWkIMSS As Double, mWkTotal As Double
            Dim mINFObase As Double, mValor35 As Double, mValor18 As Double, mFactorInc As Double, mDiasInfonavit As Double
            Dim dr() As DataRow, mSD As Double, mSM As Double
            ' xsdi stays at 0. It is only added into the paid-day sum of the non-proportional
            ' branch.
            Dim xsdi As Double = 0
            mWkPeriodo = mPERIODO
            mWkANUALES = mANUALES
            mWkEmpleado = mTRABAJADOR

            ' Month length used for type 2 credits: category "C" (trimmed) uses a flat 30, any
            ' other category uses the day count of the period's start month, e.g. 28 for a
            ' February start in a non-leap year. A type 2 credit of 3000 over 30 days with 15 paid
            ' days gives 3000 / 30 × 15 = 1500. IIf evaluates both branches before choosing one.
            mDiasInfonavit = IIf(mWkEmpleado.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(mWkPeriodo.FechaInicial.Year, mWkPeriodo.FechaInicial.Month))

            If gPARAMS02.PagoConfianza = True Then
                mFactorInc = 15
            Else
                mFactorInc = 16
            End If

            If gPARAMS02.PagoSindical = True Then
                mFactorInc = 16
            Else
                mFactorInc = 15
            End If

            mWkCredito = mCONCEPTOS("56")

            ' The captured override is checked before the movement-type check, so a captured
            ' amount still applies when Tipo_mov_infonavit is 1.
            If mWkCredito.Capturado = True Then
                mWkCredito.Total = mWkCredito.Cap1
                Exit Function
            End If

            ' Movement type 1 forces a zero deduction whatever the credit type.
            If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                mWkCredito.Total = 0
                Exit Function
            End If

            ' Types 1 and 4 are a percentage of integrated salary, type 2 is a monthly amount
            ' spread over days, and type 3 is a multiple of a daily base spread over the bimester.
            ' All four types share the day factor computed first.
            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or _
                mTRABAJADOR.TipoCredito = 4 Then
                ' Proportional credits start from DiasCalculoInfonavit and subtract one day for
                ' each absence or disability row dated from the credit start date to the end of
                ' the period. Otherwise the factor is the number of days paid in this run.
                If mTRABAJADOR.InfonavitProporcional = True Then
                    mFactorInc = mTRABAJADOR.DiasCalculoInfonavit
                    'Restamos los dias de incapacidad y faltas
                    Dim filterString As String
                    Dim aTableFaltas As System.Data.DataRow()

                    ' Absence rows of types F, O, P, R and S are matched by the trimmed employee
                    ' key and by a date range whose bounds are inserted as dd/MM/yyyy text.
                    filterString = "(cve146='" & mWkEmpleado.Clave.Trim & "') and (fha194>='" & Format(mWkEmpleado.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mWkPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                    aTableFaltas = MOD_TABLAS.gdtFALTAS.Select(filterString)

                    Dim xFaltas As Integer

                    xFaltas = aTableFaltas.Length

                    filterString = "(CLAVE_TRABAJADOR='" & mWkEmpleado.Clave.Trim & "') and (FECHA>='" & Format(mWkEmpleado.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mWkPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                    ' Disability rows of types I, M and T are matched the same way in the
                    ' incapacities table. Each matching row counts as one day.
                    aTableFaltas = MOD_TABLAS.gdtINCAPACIDADES.Select(filterString)

                    xFaltas += aTableFaltas.Length
                    ' Example: 15 calculation days less 2 absences and 1 disability gives 12. A
                    ' count larger than the days would go negative, so the factor is floored at 0
                    ' and the deduction cannot become negative.
                    mFactorInc -= xFaltas

                    If mFactorInc <= 0 Then
                        mFactorInc = 0
                    End If
                Else
                    ' This sum uses the paid-day Totals DNOM, DVAC, DIASC, DPEND and SEPD, which
                    ' must already be computed for the run; e.g. 13 + 2 + 0 + 0 + 0 = 15.
                    mFactorInc = (mCONCEPTOS("DNOM").Total() + mCONCEPTOS("DVAC").Total() + mCONCEPTOS("DIASC").Total() + _
                    mCONCEPTOS("DPEND").Total() + mCONCEPTOS("SEPD").Total()) + xsdi
                End If

                ' For types 1 and 4, a credit granted on or before the fixed cutoff date takes its
                ' percentage from the discount-band table. A credit granted after that date uses
                ' ValorCredito itself as the percentage.
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                    Dim mFechaOtorgamiento As Date = New Date(1998, 1, 30)
                    If mTRABAJADOR.FechaOtorgamiento <= mFechaOtorgamiento Then
                        ' AplicaUma must be exactly "SI" to divide by UMA_Diario. Any other text
                        ' uses SalarioMinimoDf.
                        mSM = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The band key is integrated salary expressed in multiples of the daily
                        ' base, e.g. 600 / 200 = 3.
                        xSD = mTRABAJADOR.SueldoIntegrado / mSM
                        ' A band matches when Rango_inferior < ratio <= Rango_superior, so a ratio
                        ' equal to a lower bound falls into the band below it. The ratio is
                        ' concatenated into the filter as text.
                        dr = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & xSD & " AND Rango_superior >= " & xSD)
                        ' If no band matches, mValor18 stays 0 and the deduction comes out as 0.
                        ' Only a ValorCredito of 20, 25 or 30 selects a column of the matched row;
                        ' any other value is used unchanged.
                        If dr.Length > 0 Then
                            If mTRABAJADOR.ValorCredito = 20 Then
                                mValor18 = dr(0).Item("20%")
                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                mValor18 = dr(0).Item("25%")
                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                mValor18 = dr(0).Item("30%")
                            Else
                                mValor18 = mTRABAJADOR.ValorCredito
                            End If
                        End If
                    Else
                        mValor18 = mTRABAJADOR.ValorCredito
                    End If

                    ' The percentage applies to integrated salary times the day factor, e.g. 20 ×
                    ' (500 × 15) / 100 = 1500.
                    mWkCredito.Total = mValor18 * (mTRABAJADOR.SueldoIntegrado * mFactorInc) / 100

                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                    'Cambiar los descuentos del DinFondo a 30 dias
                    mWkCredito.Total = mTRABAJADOR.ValorCredito / mDiasInfonavit * mFactorInc
                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                    'CReditos en pesos (subsidiados y pesos fijos)

                    Dim xFactor As Double

                    ' A positive FactorSubcidio replaces the daily base. ValorCredito × 2 is
                    ' spread over the bimester's days and then multiplied by the day factor, e.g.
                    ' 100 × 10 × 2 / 60 × 15 = 500. Without that factor, the base is UMA or the
                    ' minimum wage, chosen by AplicaUma.
                    If gPARAMS02.FactorSubcidio > 0 Then
                        xFactor = gPARAMS02.FactorSubcidio
                        mWkCredito.Total = xFactor * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * mFactorInc
                    Else
                        mINFObase = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        mWkCredito.Total = mINFObase * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * mFactorInc
                    End If
                End If
            End If
        Catch ex As Exception

            ' On error the concept keeps whatever Total it held before the exception; that may be
            ' a value from an earlier run.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "Concepto 56A Ajuste del Credito Infonavit"
    '-----------------------------------------------------------------------------------
    'Concepto 56A Ajuste del Credito Infonavit
    '-----------------------------------------------------------------------------------
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' 56A only ever receives a captured Cap1. When it is not captured, its Total is left as it
        ' was.
        Try

            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS

            mWkConceptos = mCONCEPTOS

            If mWkConceptos("56A").Capturado Then
                mWkConceptos("56A").Total = mWkConceptos("56A").Cap1
            End If

        Catch ex As Exception

            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "Concepto 58 Cuota Sindical"
    '-----------------------------------------------------------------------------------
    'Concepto 58 Cuota Sindical
    '-----------------------------------------------------------------------------------
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS
            Dim mWkDVIG As Double
            Dim mWkPeriodo As CLS_PERIODO
            Dim mWkEmpleado As CLS_TRABAJADORc
            Dim xImporte As Double
            Dim mWkANUALES As CLS_COLLECTION_CONCEPTOS


            mWkConceptos = mCONCEPTOS
            mWkPeriodo = mPERIODO
            mWkEmpleado = mTRABAJADOR
            mWkANUALES = mANUALES

            ' Captured Cap1 replaces both configured ways of computing the union fee.
            If mWkConceptos("58").Capturado = True Then
                mWkConceptos("58").Total = mWkConceptos("58").Cap1
                Exit Function
            End If

            ' A positive fixed amount is set first. A positive percentage below replaces it, so
            ' the percentage wins when both are configured. If neither is positive, the Total is
            ' not touched.
            If gPARAMS02.CuotaSindicalMonto > 0 Then
                mWkConceptos("58").Total = gPARAMS02.CuotaSindicalMonto
            End If

            If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                ' Days counted are the DVIG days plus SEPD minus the DAUS absences, e.g. 15 + 0 −
                ' 2 = 13. The percentage is used as a plain multiplier, so it must be held as a
                ' fraction: 13 × 400 × 0.02 = 104.
                mWkDVIG = mWkConceptos("DVIG").Total + mWkConceptos("SEPD").Total - _
                            mWkConceptos("DAUS").Total
                mWkConceptos("58").Total = mWkDVIG * mWkEmpleado.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
                Exit Function
            End If


        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "Concepto 59 Comedor"

    '-----------------------------------------------------------------------------------
    'Concepto 59 Comedor
    '-----------------------------------------------------------------------------------
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS
            Dim mWkDias As Double, mWkImporte As Double
            Dim mWkPeriodo As CLS_PERIODO
            Dim mWkEmpleado As CLS_TRABAJADORc
            Dim mWkComedor As CLS_CONCEPTO

            mWkConceptos = mCONCEPTOS
            mWkPeriodo = mPERIODO
            mWkEmpleado = mTRABAJADOR

            'Descuento por Derechos de alimentos
            mWkComedor = mWkConceptos("59")
            ' The Total is reset to 0 first, so an employee who meets none of the cases below ends
            ' with no charge, even if an earlier value was present.
            mWkComedor.Total = 0
            ' When captured, Cap1 is a direct amount. If Cap1 is zero, Cap2 is a quantity priced
            ' at gPARAMS02.Alimentos, e.g. 10 × 35 = 350. If both are zero, the charge is zero.
            If mWkConceptos("59").Capturado Then
                If mWkConceptos("59").Cap1 <> 0 Then
                    mWkComedor.Total = mWkConceptos("59").Cap1
                Else
                    If mWkConceptos("59").Cap2 <> 0 Then
                        mWkComedor.Total = mWkConceptos("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        mWkComedor.Total = 0
                    End If
                End If
            Else
                ' Only a type equal to one of the listed codes qualifies, so "CES" does and a
                ' fragment such as "AR" does not.
                If InStr(",CAR,CES,CJM,", "," & mWkEmpleado.TipoTrabajador.Trim & ",") Then
                    ' Qualifying worker types are charged the sum of the 40 and 41 Totals, so
                    ' those concepts must already be calculated for this run.
                    mWkComedor.Total = mWkConceptos("40").Total + mWkConceptos("41").Total
                End If
            End If

            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " + ex.Message)
        End Try

    End Function


#End Region

#Region "Concepto 60A Seguro de Vida por Trabajador"

    '-----------------------------------------------------------------------------------
    'Concepto 60A Seguro de Vida por Trabajador
    '-----------------------------------------------------------------------------------
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS, mWkFondo, mWkCreditov As CLS_CONCEPTO
            Dim mWkEmpleado As CLS_TRABAJADORc

            mWkConceptos = mCONCEPTOS
            mWkEmpleado = mTRABAJADOR

            ' Every path below assigns a value, so the reset only matters if an error occurs
            ' before the assignment.
            mWkConceptos("60A").Total = 0
            If mWkConceptos("60A").Capturado = True Then
                mWkConceptos("60A").Total = mWkConceptos("60A").Cap1
                Exit Function
            End If

            ' CategoriaFactor is compared here without trimming. Only exactly "S" gets the
            ' SeguroVidaSindicato amount; any other value, including blank, gets
            ' SeguroVidaConfianza.
            If mWkEmpleado.CategoriaFactor = "S" Then
                mWkConceptos("60A").Total = gPARAMS02.SeguroVidaSindicato
            Else
                mWkConceptos("60A").Total = gPARAMS02.SeguroVidaConfianza
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " + ex.Message)
        End Try

    End Function

#End Region

#Region "Concepto 61 Anticipo Sueldos"

    '-----------------------------------------------------------------------------------
    'Concepto 61 Anticipo Sueldos
    '-----------------------------------------------------------------------------------
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mWkEmpleado As CLS_TRABAJADORc
            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS

            mWkEmpleado = mTRABAJADOR
            mWkConceptos = mCONCEPTOS

            ' When captured, a nonzero Cap1 counts days paid at SueldoDiario, e.g. 3 × 400 = 1200.
            ' Otherwise Cap2 is a direct amount, and 0 applies when both are zero. A concept that
            ' is not captured keeps its Total unchanged.
            If mWkConceptos("61").Capturado Then
                If mWkConceptos("61").Cap1 <> 0 Then
                    mWkConceptos("61").Total = mWkEmpleado.SueldoDiario * mWkConceptos("61").Cap1
                ElseIf mWkConceptos("61").Cap2 <> 0 Then
                    mWkConceptos("61").Total = mWkConceptos("61").Cap2
                Else
                    mWkConceptos("61").Total = 0
                End If
                Exit Function
            End If
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try

    End Function
#End Region

#Region "Concepto 63 Caja de Ahorro"
    '-----------------------------------------------------------------------------------
    'Concepto 63  PRESTAMO CAJA DE AHORRO
    '-----------------------------------------------------------------------------------
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS

            mWkConceptos = mCONCEPTOS

            ' This is a capture-only concept: Cap1 becomes the Total and nothing is calculated
            ' otherwise.
            If mWkConceptos("63").Capturado Then
                mWkConceptos("63").Total = mWkConceptos("63").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " + ex.Message)
        End Try
    End Function
#End Region

#Region "Concepto Concepto 65 Otras Dedcucciones"
    '-----------------------------------------------------------------------------------
    'Concepto 65 Otras Deducciones
    '-----------------------------------------------------------------------------------
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS

            mWkConceptos = mCONCEPTOS

            ' As with concept 63, only a captured Cap1 sets the Total.
            If mWkConceptos("65").Capturado Then
                mWkConceptos("65").Total = mWkConceptos("65").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " + ex.Message)
        End Try

    End Function
#End Region

#Region "Concepto 66 Seguro de Vivienda"


    '-----------------------------------------------------------------------------------
    'Concepto 66 Seguro de Vivienda
    '-----------------------------------------------------------------------------------
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' The argument aliases are kept for the checks below; only mCONCEPTOS and mANUALES entries
        ' are read or written.
        Try
            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS

            Dim mWkPeriodo As CLS_PERIODO
            Dim mWkEmpleado As CLS_TRABAJADORc
            Dim mWkANUALES As CLS_COLLECTION_CONCEPTOS

            mWkEmpleado = mTRABAJADOR
            mWkPeriodo = mPERIODO
            mWkConceptos = mCONCEPTOS
            mWkANUALES = mANUALES

            ' The housing insurance applies only while concept 56 has a nonzero Total, so
            ' d_56_CreditoInfonavit must run first. Without an Infonavit deduction, 66 is forced
            ' to 0, even when 66 is captured.
            If mWkConceptos("56").Total <> 0 Then
                If mWkConceptos("66").Capturado Then
                    mWkConceptos("66").Total = mWkConceptos("66").Cap1
                Else
                    'Valida que no exceda el total anual
                    If mWkANUALES("66").AcumuladoBimestral >= gPARAMS02.PolizaSeguroInfonavit Then
                        mWkConceptos("66").Total = 0
                    Else
                        'SI ESTA ABIERTO UN BIMESTRE PAGA TODO EL POR AHORROS
                        'SINO PAGA LAS QUINCENAS DEL BIMESTRE POR PARTES IGUALES
                        If mWkPeriodo.IsBimestreFin Then
                            mWkConceptos("66").Total = gPARAMS02.PolizaSeguroInfonavit - _
                            mWkANUALES("66").AcumuladoBimestral
                        Else
                            mWkConceptos("66").Total = gPARAMS02.PolizaSeguroInfonavit / mWkPeriodo.PeriodosBimestre
                        End If
                    End If
                End If
            Else
                mWkConceptos("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "Concepto 68 Responsabilidades"
    '-----------------------------------------------------------------------------------
    'Concepto 68  RESPONBILIDADES
    '-----------------------------------------------------------------------------------
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS

            mWkConceptos = mCONCEPTOS
            ' Another capture-only concept: Cap1 becomes the Total, and without capture the Total
            ' is untouched.
            If mWkConceptos("68").Capturado Then
                mWkConceptos("68").Total = mWkConceptos("68").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " + ex.Message)
        End Try

    End Function
#End Region

#Region "Concepto 84 Duplicado Gafete"
    '-----------------------------------------------------------------------------------
    'Concepto 84  Duplicado de Gafete"
    '-----------------------------------------------------------------------------------
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS

            mWkConceptos = mCONCEPTOS
            ' Capture-only, like concepts 63, 65 and 68.
            If mWkConceptos("84").Capturado Then
                mWkConceptos("84").Total = mWkConceptos("84").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " + ex.Message)
        End Try

    End Function
#End Region

#Region "Concepto 85 Reposicion de Tarjeta de Vales de Despensa"
    '-----------------------------------------------------------------------------------
    'Concepto 85 Reposicion de Tarjeta de Vales de Despensa
    '-----------------------------------------------------------------------------------
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS

            mWkConceptos = mCONCEPTOS
            ' Capture-only, so a replacement charge appears only when it is entered by hand.
            If mWkConceptos("85").Capturado Then
                mWkConceptos("85").Total = mWkConceptos("85").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " + ex.Message)
        End Try

    End Function
#End Region

#Region "Concepto 86 Reposicion de Tarjeta de Nomina"
    '-----------------------------------------------------------------------------------
    'Concepto 86 Reposicion de Tarjeta de Nomina
    '-----------------------------------------------------------------------------------
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS

            mWkConceptos = mCONCEPTOS
            ' Capture-only, the same pattern as concept 85.
            If mWkConceptos("86").Capturado Then
                mWkConceptos("86").Total = mWkConceptos("86").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " + ex.Message)
        End Try

    End Function
#End Region

#Region "Reglamento 86 Cobro de Impuestos"

    '-----------------------------------------------------------------------------------
    'Concepto Reglamento 86 Cobro de Impuestos
    '-----------------------------------------------------------------------------------
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Both tax objects are created before the Try block. mWkImpuesto holds the tax on the
        ' plain monthly salary, and mWkImpuestoIncremento is recalculated for each extra payment
        ' and compared against it.
        Dim mWkImpuesto As New CLS_IMPUESTOS, mWkImpuestoIncremento As New CLS_IMPUESTOS
        Dim mWkImpuestosAIS As New CLS_IMPUESTOS
        Try
            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS

            Dim mDIAS As Integer, mSalarioMensual As Double, mImporteAIS As Double, mSalarioTotal As Double
            Dim SalarioFinal As Double, ISPTAnterior As Double, ISPTActual As Double, AISgravable As Double
            Dim mIMPORTE1 As Double, mIMPORTE2 As Double, mTOTAL As Double, DifISPT As Double
            mWkConceptos = mCONCEPTOS

            mDIAS = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The monthly salary here is always 30 daily wages, e.g. 400 × 30 = 12000.
            mSalarioMensual = (mTRABAJADOR.SueldoDiario * 30)
            mIMPORTE2 = 0
            mImporteAIS = 0
            'calculamos el impuesto anterior obteniendo el salrio final

            mWkImpuesto.CalculoReglamento113SinSubsEmp_(mSalarioMensual)

            ' The base tax has already been computed at this point. A captured 51B then skips
            ' every payment calculation below.
            If mWkConceptos("51B").Capturado Then
                mWkConceptos("51B").Total = mWkConceptos("51B").Cap1
                Exit Function
            End If

            ' Each of 08A, 31 and 31A is taxed only when its Reglamento is 86. The amount is
            ' turned into a monthly slice, e.g. 36500 / 365 × 30.4 = 3040. That slice is added to
            ' the salary, and the tax increase over the base gives a rate.
            If mWkConceptos("08A").Reglamento = 86 Then
                mTOTAL = mWkConceptos("08A").Total
                SalarioFinal = ((mTOTAL / 365) * 30.4)
                'calculamos el impuesto actual con la compensacion

                mSalarioTotal = (mSalarioMensual + SalarioFinal)

                mWkImpuestoIncremento.CalculoReglamento113SinSubsEmp_(mSalarioTotal)

                ' DifISPT is the extra tax caused by the monthly slice alone.
                DifISPT = mWkImpuestoIncremento.ISPT - mWkImpuesto.ISPT

                'calculamos el salario total
                If SalarioFinal <> 0 Then
                    ' The rate is the extra tax divided by the slice, applied to the full payment,
                    ' e.g. 608 / 3040 = 0.2 and 36500 × 0.2 = 7300. A zero slice gives 0 instead
                    ' of dividing.
                    mIMPORTE2 = (DifISPT / SalarioFinal)
                    mImporteAIS = mTOTAL * mIMPORTE2
                Else
                    mImporteAIS = 0
                End If
            Else
                mImporteAIS = 0
            End If

            ' For 31, only the part above its exempt amount EX31 is taxed. The 31 and 31A results
            ' accumulate in mIMPORTE1, while the 08A result stays in mImporteAIS.
            If mWkConceptos("31").Reglamento = 86 Then
                'prestmo fdep
                mTOTAL = mWkConceptos("31").Total - mWkConceptos("EX31").Total
                SalarioFinal = ((mTOTAL / 365) * 30.4)

                mSalarioTotal = (mSalarioMensual + SalarioFinal)

                mWkImpuestoIncremento.CalculoReglamento113SinSubsEmp_(mSalarioTotal)

                DifISPT = mWkImpuestoIncremento.ISPT - mWkImpuesto.ISPT

                'calculamos el salario total
                If SalarioFinal <> 0 Then
                    mIMPORTE2 = (DifISPT / SalarioFinal)
                    mIMPORTE1 = mTOTAL * mIMPORTE2
                Else
                    mIMPORTE1 = 0
                End If
            Else
                mIMPORTE1 = 0
            End If

            ' 31A is taxed on its whole Total, and its result is added to the one from 31.
            If mWkConceptos("31A").Reglamento = 86 Then
                'prestmo fdep
                mTOTAL = mWkConceptos("31A").Total
                SalarioFinal = ((mTOTAL / 365) * 30.4)

                mSalarioTotal = (mSalarioMensual + SalarioFinal)

                mWkImpuestoIncremento.CalculoReglamento113SinSubsEmp_(mSalarioTotal)

                DifISPT = mWkImpuestoIncremento.ISPT - mWkImpuesto.ISPT

                'calculamos el salario total
                If SalarioFinal <> 0 Then
                    mIMPORTE2 = (DifISPT / SalarioFinal)
                    mIMPORTE1 = mIMPORTE1 + (mTOTAL * mIMPORTE2)
                Else
                    mIMPORTE1 = mIMPORTE1 + 0
                End If

            Else
                mIMPORTE1 = mIMPORTE1 + 0
            End If

            ' 51B is the sum of both parts. It is floored at 0 when the tax differences make the
            ' sum negative.
            mWkConceptos("51B").Total = mIMPORTE1 + mImporteAIS

            If mWkConceptos("51B").Total < 0 Then
                mWkConceptos("51B").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "reglamento 79 final de relacion laboral"
    ''' <summary>
    ''' Fills concept 51C. A captured concept takes the first nonzero of Cap1, Cap2 and Cap3.
    ''' Otherwise the taxable PTU in PGR3 is taxed at the employee's effective monthly rate, e.g. a
    ''' tax of 1200 on 12000 gives 0.1, so a PGR3 of 5000 gives 500.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mDias As Integer
        Dim mSueldoDiario As Double
        Dim mSueldoMensual As Double
        Dim mSalarioTotal As Double
        Dim mISPT As Double = 0
        Dim mPorcentajeImpuesto As Double = 0
        Dim mImporte As Double
        Dim mPTUGRAVABLE As Double
        Dim mWkImpuesto As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS("51C")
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
                    mDias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' The monthly salary uses the real day count of the start month, e.g. 400 × 31
                    ' = 12400. d_51x_REGLAMENTO_86_PTU_ uses a fixed 30 instead.
                    mSueldoMensual = (mTRABAJADOR.SueldoDiario * mDias)
                    mWkImpuesto.CalculoReglamento113SinSubsEmp_(mSueldoMensual)
                    mISPT = mWkImpuesto.ISPT
                    mPorcentajeImpuesto = mISPT / mSueldoMensual
                    mPTUGRAVABLE = mCONCEPTOS("PGR3").Total
                    mImporte = mPTUGRAVABLE * mPorcentajeImpuesto
                    ' A negative amount is not kept in 51C. Its absolute value is written to the
                    ' Total of concept 800, and 51C becomes 0.
                    If mImporte < 0 Then
                        mCONCEPTOS("800").Total = mImporte * -1
                        .Total = 0
                    Else
                        .Total = mImporte
                    End If
                End If

            End With

        Catch ex As Exception
            ' On error, 51C and 800 keep whatever values they had when the exception was raised.
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try

    End Function

#End Region

#Region "Concepto DAGU Dias de Aguinaldo"
    '-----------------------------------------------------------------------------------
    'Concepto DAGU Dias de Aguinaldo
    '-----------------------------------------------------------------------------------
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mWkEmpleado As CLS_TRABAJADORc
            Dim mWkPeriodo As CLS_PERIODO
            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS

            mWkEmpleado = mTRABAJADOR
            mWkPeriodo = mPERIODO
            mWkConceptos = mCONCEPTOS

            ' Aguinaldo days are capture-only: Cap1 becomes the Total, and without capture the
            ' Total is unchanged.
            If mWkConceptos("DAGU").Capturado Then
                mWkConceptos("DAGU").Total = mWkConceptos("DAGU").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " + ex.Message)
        End Try

    End Function
#End Region

#Region "Concepto DPTU Dias de PTU"
    '-----------------------------------------------------------------------------------
    'Concepto DPTU Dias de PTU
    '-----------------------------------------------------------------------------------
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mWkEmpleado As CLS_TRABAJADORc
            Dim mWkPeriodo As CLS_PERIODO
            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS

            mWkEmpleado = mTRABAJADOR
            mWkPeriodo = mPERIODO
            mWkConceptos = mCONCEPTOS

            ' PTU days follow the same capture-only rule as DAGU.
            If mWkConceptos("DPTU").Capturado Then
                mWkConceptos("DPTU").Total = mWkConceptos("DPTU").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " + ex.Message)
        End Try

    End Function
#End Region

#Region "Concepto DIASF Dias de Falta Injustificada"
    '-----------------------------------------------------------------------------------
    'Concepto DIASF Dias de Falta Injustificada
    '-----------------------------------------------------------------------------------
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mWkEmpleado As CLS_TRABAJADORc
            Dim mWkConceptos As CLS_COLLECTION_CONCEPTOS
            Dim mWkPeriodo As CLS_PERIODO
            Dim xFaltas As Integer = 0

            mWkEmpleado = mTRABAJADOR
            mWkConceptos = mCONCEPTOS
            mWkPeriodo = mPERIODO

            ' Captured Cap1 wins. Otherwise absences are counted only when PagoVigencia is "NO";
            ' any other setting leaves the Total unchanged.
            If mWkConceptos("DIASF").Capturado Then
                mWkConceptos("DIASF").Total = mWkConceptos("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim filterString As String
                    Dim aTableFaltas As System.Data.DataRow()
                    Dim mFechaInicial As Date, mFechaFinal As Date

                    ' TipoCorteAusentismo "A" counts absences between the period's cut-off dates
                    ' instead of its pay dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = mWkPeriodo.FechaCorteInicial
                        mFechaFinal = mWkPeriodo.FechaCorteFinal
                    Else
                        mFechaInicial = mWkPeriodo.FechaInicial
                        mFechaFinal = mWkPeriodo.FechaFinal
                    End If

                    'Si el ultimo movimiento cae dentro del periodo se cuenta a partir de el
                    If mWkEmpleado.FechaUltimoMov >= mFechaInicial And mWkEmpleado.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mWkEmpleado.FechaUltimoMov
                    End If

                    ' Only type F rows count here, a narrower set than the absence types
                    ' subtracted for proportional Infonavit credits.
                    filterString = "(cve146='" & mWkEmpleado.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                    aTableFaltas = MOD_TABLAS.gdtFALTAS.Select(filterString)

                    xFaltas = aTableFaltas.Length

                    ' Payroll type "1" caps the count at 6, e.g. 8 matching rows give 6. Other
                    ' payroll types are not capped.
                    If mWkEmpleado.ClaveTipoNomina.Trim = "1" And xFaltas > 6 Then
                        xFaltas = 6
                    End If

                    ' Cap1 also receives the count, so code that reads Cap1 sees the same value.
                    ' Capturado is not set, so the next run recalculates the count.
                    mWkConceptos("DIASF").Cap1 = xFaltas
                    mWkConceptos("DIASF").Total = xFaltas
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " + ex.Message)
        End Try

    End Function
#End Region

End Class
