' Computes one worker's payroll deduction concepts for one period, plus the unjustified-absence
' day count, by reading and writing the Total of entries in the concept collection keyed by
' concept code. Most methods follow one pattern: a concept marked Capturado takes its captured
' value (Cap1, or the first nonzero of Cap1..Cap3), and otherwise the amount is derived from the
' worker, the period, the gPARAMS02 parameters and the global DataTables of absences, incapacities
' and Infonavit discount ranges. The methods share state only through the collection, so call
' order matters: d_66 reads the Total of 56, d_55 reads the totals of 51, 51B and 51C, and d_51xx
' reads PGR3, so those concepts must be computed first. Each method catches its own exceptions and
' shows them in a message box, so a failure leaves that concept's Total as it stood at that point
' and lets the run continue.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MODULO_NOMINA.NOM_FUNCIONES
Imports LORVAVEX.ESPIRIT.MODULO_INCIDENCIAS.INC_FUNCIONES

Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO

    'Pension Alimenticia
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Alimony deduction. A captured amount wins. Otherwise the month's perceptions are summed
        ' from concepts 51, 51B and 51C and passed, together with the PERC, 51A and 52 totals, to
        ' the shared CLS_CONCEPTO pension calculation, so all of those concepts must already hold
        ' this worker's values.
        Dim PercepcionesMes As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc

        Dim totDesc As Double

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            ' When captured, only Cap1 is used, even if it is zero and Cap2 or Cap3 hold values.
            If CONCEPTOS("55").Capturado Then
                CONCEPTOS("55").Total = CONCEPTOS("55").Cap1
            Else
                PercepcionesMes = CONCEPTOS("51").Total + CONCEPTOS("51B").Total + CONCEPTOS("51C").Total
                ' The worker's basic kardex is loaded right before the pension calculation; keep
                ' this call ahead of CalculaPensionAlimenticia when reordering this branch.
                TRABAJADOR.LoadKardexBasico()
                ' The five trailing arguments are always passed as zero from this method.
                CONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(TRABAJADOR.ClaveCompania, TRABAJADOR.Clave, PERIODO.TipoNomina, _
                                                                               PERIODO.Clave, CONCEPTOS("PERC").Total, PercepcionesMes, CONCEPTOS("51A").Total, CONCEPTOS("52").Total, _
                                                                               0, 0, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function 'termina 55

#Region "INFONAVIT"
    'Credito Infonavit
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Infonavit credit discount for the period. A captured amount wins; otherwise the day
        ' count comes either from a proportional base less absences or from the period's day
        ' concepts. The percentage, fixed-amount or minimum-wage formula is then chosen by
        ' TipoCredito.
        Dim totFaltas As Integer
        Dim diasQuincena As Double
        Dim sdiOtorgamiento As Double

        Dim salarioMinDF As Double


        Dim descuento As Double = 0
        Dim Fil() As DataRow
        Dim regs() As DataRow
        Dim v20 As String
        Dim dtPERIODO As CLS_PERIODO
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim equiv25 As Double
        Dim diasMes As Double
        Dim diasAdicionales As Integer
        Dim extraAdic As Boolean

        Try
            dtPERIODO = mPERIODO
            ANUALES = mANUALES
            TRABAJADOR = mTRABAJADOR

            ' Days in the calendar month of the period start, e.g. 31 for a period starting in
            ' January. Credit types 2 and 3 prorate over this value.
            diasMes = DateTime.DaysInMonth(dtPERIODO.FechaInicial.Year, dtPERIODO.FechaInicial.Month)

            diasAdicionales = 0
            ' One extra day is added only when all five hold: the month has 31 days, the period
            ' category starts with Q or M, the period closes the month, CategoriaFactor is "C" and
            ' PagoConfianza is set. The And operators do not short-circuit, so every operand is
            ' evaluated.
            extraAdic = (diasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin() And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza

            If extraAdic = True Then
                diasAdicionales = 1
            End If

            With mCONCEPTOS("56")

                ' When captured, the first nonzero of Cap1, Cap2, Cap3 becomes the Total, and all
                ' three being zero gives 0.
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

                    ' A movement type of 1 forces the discount to 0. A TipoCredito outside 1..4
                    ' matches no branch, so Total keeps whatever value it already had.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' Proportional mode starts from DiasCalculoInfonavit and subtracts one
                            ' day for every absence or incapacity row from the credit start date
                            ' through the period end. The extra month-end day is not added in this
                            ' mode.
                            If mTRABAJADOR.InfonavitProporcional Then
                                diasQuincena = mTRABAJADOR.DiasCalculoInfonavit

                                'aqui obtengo las incapacidades y faltas para obtener los dias a considerar para el credito
                                v20 = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(dtPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                ' Each matching absence row of type F, O, P, R or S counts as one
                                ' day.
                                Fil = MOD_TABLAS.gdtFALTAS.Select(v20)

                                totFaltas = Fil.Length

                                v20 = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(dtPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                ' Incapacity rows of type I, M or T are counted the same way and
                                ' added to the absence count.
                                Fil = MOD_TABLAS.gdtINCAPACIDADES.Select(v20)

                                totFaltas = totFaltas + Fil.Length

                                diasQuincena = diasQuincena - totFaltas
                                ' The count is clamped at zero, e.g. 15 base days and 17 absences
                                ' give 0 days, not -2.
                                If diasQuincena <= 0 Then
                                    diasQuincena = 0
                                End If


                            Else

                                ' Non-proportional mode sums the day concepts DNOM, DVAC, DIASC,
                                ' DPEND and SEPD, which must already be computed, and then adds
                                ' the month-end extra day when it applies.
                                diasQuincena = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                diasQuincena = diasQuincena + diasAdicionales

                            End If

                            ' Types 1 and 4 discount a percentage of the integrated daily wage
                            ' times the days.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                ' For credits granted on or before that date, the percentage comes
                                ' from the discount-range table using the integrated wage
                                ' expressed in minimum wages. For later credits, ValorCredito is
                                ' the percentage itself.
                                If TRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                    salarioMinDF = MOD_FUNCIONES.GetSalarioMinimo_(TRABAJADOR, dtPERIODO)
                                    sdiOtorgamiento = TRABAJADOR.SueldoIntegrado / salarioMinDF
                                    ' The lower bound is exclusive and the upper bound inclusive.
                                    ' If no range matches, descuento stays 0 and so does the
                                    ' Total.
                                    regs = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & sdiOtorgamiento & " AND Rango_superior >= " & sdiOtorgamiento)
                                    If regs.Length > 0 Then
                                        ' A ValorCredito of 20, 25 or 30 selects the matching
                                        ' column of the range row; any other value is taken as the
                                        ' percentage directly.
                                        If TRABAJADOR.ValorCredito = 20 Then
                                            descuento = CDbl(regs(0)("20%"))
                                        ElseIf TRABAJADOR.ValorCredito = 25 Then
                                            descuento = CDbl(regs(0)("25%"))
                                        ElseIf TRABAJADOR.ValorCredito = 30 Then
                                            descuento = CDbl(regs(0)("30%"))
                                        Else
                                            descuento = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    descuento = mTRABAJADOR.ValorCredito
                                End If

                                ' Example: descuento 20, integrated wage 500 and 15 days give 20 *
                                ' (500 * 15) / 100 = 1500.
                                .Total = descuento * (mTRABAJADOR.SueldoIntegrado * diasQuincena) / 100

                                ' Monthly equivalent at the same percentage over all days of the
                                ' month, e.g. 500 * 31 * 0.20 = 3100.
                                equiv25 = (mTRABAJADOR.SueldoIntegrado * diasMes) * (descuento / 100)

                            ElseIf mTRABAJADOR.TipoCredito = 2 Then

                                ' Type 2 prorates a fixed monthly amount by days, e.g.
                                ' ValorCredito 3100 in a 31-day month with 15 days gives 3100 / 31
                                ' * 15 = 1500.
                                .Total = mTRABAJADOR.ValorCredito / diasMes * diasQuincena

                                equiv25 = mTRABAJADOR.ValorCredito
                                equiv25 = (equiv25 / 30) * diasMes

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then

                                'aqui multiplico por 2 los salarios minimos ya que x sabe cuantas ocasiones 
                                'llegamos a pagar los infonavit al doble
                                salarioMinDF = gPARAMS02.SalarioMinimoDf

                                ' Type 3 spreads the doubled minimum-wage amount over the
                                ' bimester's days, e.g. wage 100, ValorCredito 10, Dias_Bim 60 and
                                ' 15 days give 100 * 10 * 2 / 60 * 15 = 500.
                                .Total = salarioMinDF * mTRABAJADOR.ValorCredito * 2 / dtPERIODO.Dias_Bim * diasQuincena

                                equiv25 = salarioMinDF * mTRABAJADOR.ValorCredito
                                equiv25 = (equiv25 / 30) * diasMes

                            End If

                        End If
                    Else
                        .Total = 0
                    End If

                End If


            End With


        Catch ex As System.Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function 'termina 56

    'AJUSTE INFONAVIT
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            ' The Capturado flag is not checked here; the first nonzero of Cap1, Cap2, Cap3
            ' becomes the Total. If all three are zero, Total is left unchanged rather than set to
            ' 0.
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("56A").Cap1 <> 0 Then
                CONCEPTOS("56A").Total = CONCEPTOS("56A").Cap1
            ElseIf CONCEPTOS("56A").Cap2 <> 0 Then
                CONCEPTOS("56A").Total = CONCEPTOS("56A").Cap2
            ElseIf CONCEPTOS("56A").Cap3 <> 0 Then
                CONCEPTOS("56A").Total = CONCEPTOS("56A").Cap3

            End If
        Catch ex As System.Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function 'TERMINA 56A

#End Region

    'Cuota Sindical
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim SalarioZona As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            ANUALES = mANUALES

            SalarioZona = gPARAMS02.SalarioMinimoZona

            ' A captured Cap1 wins; otherwise the union fee is the flat CuotaSindicalMonto
            ' parameter, the same in every period regardless of days worked.
            If CONCEPTOS("58").Capturado Then
                CONCEPTOS("58").Total = CONCEPTOS("58").Cap1
            Else
                CONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function 'TERMINA 58

    'Comedor empleados
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim AuxSMDF As Double
        Dim SMDF As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            SMDF = gPARAMS02.SalarioMinimoDf
            AuxSMDF = SMDF * 2 * 1.2
            ' Total is reset first, so an uncaptured concept ends at 0. A nonzero Cap1 is taken as
            ' an amount, while Cap2 is taken as a quantity priced at the Alimentos parameter, e.g.
            ' Cap2 10 and Alimentos 35 give 350.
            CONCEPTOS("59").Total = 0.0
            If CONCEPTOS("59").Capturado Then
                If CONCEPTOS("59").Cap1 <> 0 Then
                    CONCEPTOS("59").Total = CONCEPTOS("59").Cap1
                ElseIf CONCEPTOS("59").Cap2 <> 0 Then
                    CONCEPTOS("59").Total = CONCEPTOS("59").Cap2 * gPARAMS02.Alimentos
                Else
                    CONCEPTOS("59").Total = 0.0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function 'TERMINA 59

    'Costo social
    Public Function d_60_COSTO_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            ' Reset to 0 so only a captured Cap1 can produce an amount; there is no computed
            ' default.
            CONCEPTOS("60").Total = 0
            If CONCEPTOS("60").Capturado Then
                CONCEPTOS("60").Total = CONCEPTOS("60").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_60_COSTO_SOCIAL_ : " & ex.Message)
        End Try

    End Function 'TERMINA 60

    'Seguro de vida
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS("60A").Total = 0
            ' Captured Cap1 or, by default, the SeguroVidaSindicato parameter; both branches
            ' overwrite the zero set just above.
            If CONCEPTOS("60A").Capturado Then
                CONCEPTOS("60A").Total = CONCEPTOS("60A").Cap1
            Else
                CONCEPTOS("60A").Total = gPARAMS02.SeguroVidaSindicato
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try

    End Function 'TERMINA 60A

    'Anticipos de sueldo
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ' The Capturado flag is not checked: the amount is days of wage plus a fixed amount,
            ' e.g. SueldoDiario 400, Cap1 2 and Cap2 100 give 900. Both captures at zero give 0.
            CONCEPTOS("61").Total = (TRABAJADOR.SueldoDiario * CONCEPTOS("61").Cap1) + CONCEPTOS("61").Cap2

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function 'termina 61

    'PRESTAMOS CAJA DE AHORRO
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS
            ' Only a captured Cap1 is applied; an uncaptured concept keeps whatever Total it
            ' already held.
            If CONCEPTOS("63").Capturado Then
                CONCEPTOS("63").Total = CONCEPTOS("63").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try

    End Function 'termina 63

    'Otras Deducciones
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS
            ' Same rule as the other manual deductions: captured Cap1, otherwise Total untouched.
            If CONCEPTOS("65").Capturado Then
                CONCEPTOS("65").Total = CONCEPTOS("65").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function 'termina 65

    'Seguro de vivienda
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES

            ' The housing insurance is charged only when concept 56 has a nonzero Total, so d_56
            ' must run before this method in the same calculation.
            If CONCEPTOS("56").Total <> 0 Then

                ' When captured, the first nonzero capture is used; when all are zero, Cap1 gives
                ' 0.
                If CONCEPTOS("66").Capturado Then
                    If CONCEPTOS("66").Cap1 <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                    ElseIf CONCEPTOS("66").Cap2 <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap2
                    ElseIf CONCEPTOS("66").Cap3 <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap3
                    Else
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                    End If

                Else

                    ' The policy amount is spread over the bimester. Non-final periods take an
                    ' equal share, and the final period takes whatever is still missing from the
                    ' accumulated amount. Example: policy 30 over 4 periods gives 7.5 each, and if
                    ' 22.5 has accumulated by the final period it takes 7.5. Once the accumulated
                    ' amount reaches the policy, the charge is 0.
                    If ANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If PERIODO.IsBimestreFin Then
                            CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES("66").AcumuladoBimestral
                        Else
                            CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit / PERIODO.PeriodosBimestre
                        End If
                    Else
                        CONCEPTOS("66").Total = 0
                    End If

                End If

            Else
                CONCEPTOS("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function 'termina 66

    'Responsabilidades
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS
            ' Captured Cap1 only; nothing is derived for this concept.
            If CONCEPTOS("68").Capturado Then
                CONCEPTOS("68").Total = CONCEPTOS("68").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try

    End Function 'termina 68

    'DESCUENTOS COMEDOR
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS
            ' Captured Cap1 only; an uncaptured concept keeps its previous Total.
            If CONCEPTOS("75").Capturado Then
                CONCEPTOS("75").Total = CONCEPTOS("75").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try

    End Function 'termina 75

    'DUPLICADO GAFETE
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS
            ' Captured Cap1 only, with no default amount.
            If CONCEPTOS("84").Capturado Then
                CONCEPTOS("84").Total = CONCEPTOS("84").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function 'termina 84

    'ReposicionTarjetaVales_
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS
            ' Captured Cap1 only, with no default amount.
            If CONCEPTOS("85").Capturado Then
                CONCEPTOS("85").Total = CONCEPTOS("85").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try

    End Function 'termina 85

    'ReposicionTarjetaNomina
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS
            ' Captured Cap1 only, with no default amount.
            If CONCEPTOS("86").Capturado Then
                CONCEPTOS("86").Total = CONCEPTOS("86").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try

    End Function 'termina 86

    'ISPT asimilados
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Computes 51B, the extra tax on concepts 08A, 31 and 31A when their Reglamento is 86.
        ' Each amount is converted to a monthly portion and added to a 30-day wage. The tax
        ' increase over the wage-only tax gives an average rate, which is applied to the full
        ' amount.
        Dim SDM As Double
        Dim tasaPromedio As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ISPT_PERIODO As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ISPT_ASIMIL As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ISPT_BIM As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ISPT_DIFERENCIA_BIM As Double
        Dim ISPT_GRAVADO_BIM As Double
        Dim ISPT_EXENTO_BIM As Double
        Dim TasaPromedioBim As Double
        Dim MesAcumuladoBim As Double
        Dim MesAcumuladoGravadoAnual As Double
        Dim SDM_Bim As Double
        Dim DiasMes As Integer

        Try
            CONCEPTOS = mCONCEPTOS

            DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The monthly base uses a fixed 30 days, e.g. SueldoDiario 400 gives 12000.
            ' ISPT_PERIODO is calculated once on this base and reused by every block below.
            SDM = mTRABAJADOR.SueldoDiario * 30
            ISPT_GRAVADO_BIM = 0
            ISPT_EXENTO_BIM = 0

            'calcula el impuesto correspondiente al mes 
            ISPT_PERIODO.CalculoReglamento113_(SDM)

            ' A captured Cap1 replaces the whole calculation.
            If CONCEPTOS("51B").Capturado Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            Else
                'si quieren que el impuesto se ajuste en el bimestre en el que paga el reparto
                If CONCEPTOS("08A").Reglamento = 86 Then

                    ' Example: an 08A total of 36500 gives a monthly portion of 36500 / 365 * 30.4
                    ' = 3040. If the tax on SDM + 3040 exceeds the wage-only tax by 304, the rate
                    ' is 0.1 and the charge is 36500 * 0.1 = 3650.
                    MesAcumuladoBim = CONCEPTOS("08A").Total

                    MesAcumuladoGravadoAnual = (MesAcumuladoBim / 365) * 30.4
                    SDM_Bim = SDM + MesAcumuladoGravadoAnual
                    ISPT_ASIMIL.CalculoReglamento113_(SDM_Bim)
                    ISPT_DIFERENCIA_BIM = ISPT_ASIMIL.ISPT - ISPT_PERIODO.ISPT

                    ' This check skips the rate division when the amount is zero, leaving no tax
                    ' for this part.
                    If MesAcumuladoGravadoAnual <> 0 Then
                        TasaPromedioBim = ISPT_DIFERENCIA_BIM / MesAcumuladoGravadoAnual
                        ISPT_EXENTO_BIM = MesAcumuladoBim * TasaPromedioBim
                    Else
                        ISPT_EXENTO_BIM = 0
                    End If

                Else
                    ISPT_EXENTO_BIM = 0
                End If

                If CONCEPTOS("31").Reglamento = 86 Then

                    ' For concept 31, only the part above its exempt portion EX31 is taxed. Its
                    ' charge accumulates into ISPT_GRAVADO_BIM, while 08A's charge went to
                    ' ISPT_EXENTO_BIM.
                    MesAcumuladoBim = CONCEPTOS("31").Total - CONCEPTOS("EX31").Total

                    MesAcumuladoGravadoAnual = (MesAcumuladoBim / 365) * 30.4
                    SDM_Bim = SDM + MesAcumuladoGravadoAnual
                    ' ISPT_ASIMIL is recalculated from SDM plus this concept's portion only, so
                    ' each concept's rate is measured on the wage alone and not stacked on the
                    ' previous concept.
                    ISPT_ASIMIL.CalculoReglamento113_(SDM_Bim)
                    ISPT_DIFERENCIA_BIM = ISPT_ASIMIL.ISPT - ISPT_PERIODO.ISPT

                    If MesAcumuladoGravadoAnual <> 0 Then
                        TasaPromedioBim = ISPT_DIFERENCIA_BIM / MesAcumuladoGravadoAnual
                        ISPT_GRAVADO_BIM = ISPT_GRAVADO_BIM + (MesAcumuladoBim * TasaPromedioBim)
                    Else
                        ISPT_GRAVADO_BIM = ISPT_GRAVADO_BIM + 0
                    End If

                Else
                    ISPT_GRAVADO_BIM = ISPT_GRAVADO_BIM + 0
                End If

                If CONCEPTOS("31A").Reglamento = 86 Then

                    ' Concept 31A is taxed on its whole total and accumulates into the same
                    ' ISPT_GRAVADO_BIM total as 31.
                    MesAcumuladoBim = CONCEPTOS("31A").Total

                    MesAcumuladoGravadoAnual = (MesAcumuladoBim / 365) * 30.4
                    SDM_Bim = SDM + MesAcumuladoGravadoAnual
                    ISPT_ASIMIL.CalculoReglamento113_(SDM_Bim)
                    ISPT_DIFERENCIA_BIM = ISPT_ASIMIL.ISPT - ISPT_PERIODO.ISPT

                    If MesAcumuladoGravadoAnual <> 0 Then
                        TasaPromedioBim = ISPT_DIFERENCIA_BIM / MesAcumuladoGravadoAnual
                        ISPT_GRAVADO_BIM = ISPT_GRAVADO_BIM + (MesAcumuladoBim * TasaPromedioBim)
                    Else
                        ISPT_GRAVADO_BIM = ISPT_GRAVADO_BIM + 0
                    End If

                Else
                    ISPT_GRAVADO_BIM = ISPT_GRAVADO_BIM + 0
                End If

                'agrega total de ambas tasas al impuesto correspondiente al mes
                CONCEPTOS("51B").Total = ISPT_GRAVADO_BIM + ISPT_EXENTO_BIM

                ' A negative combined result, possible if the tax difference is negative, is
                ' clamped to 0.
                If CONCEPTOS("51B").Total < 0 Then
                    CONCEPTOS("51B").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function 'TERMINA 51B

    ''' <summary>
    ''' Computes 51C as concept PGR3 taxed at the worker's average monthly rate, where the rate is
    ''' the tax on a full month's wage divided by that wage. A captured value takes the first
    ''' nonzero of Cap1..Cap3.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim SDM As Double
        Dim ISPT_PERIODO As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim DiasMes As Integer
        Dim TasaPromedio_ As Double = 0
        Dim BaseUtil As Double
        Dim ImpUtil As Double
        Dim CONCEPTO As CLS_CONCEPTO

        Try

            CONCEPTO = mCONCEPTOS("51C")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Unlike 51B's fixed 30, this monthly base uses the real days of the period's
                ' starting month, e.g. 400 * 31 = 12400 in January.
                SDM = mTRABAJADOR.SueldoDiario * DiasMes

                'calcula el impuesto correspondiente al mes 
                ISPT_PERIODO.CalculoReglamento113_(SDM)

                ' Example: a tax of 1240 on 12400 gives a rate of 0.1, so a PGR3 of 5000 yields
                ' 500.
                TasaPromedio_ = ISPT_PERIODO.ISPT / SDM

                BaseUtil = mCONCEPTOS("PGR3").Total
                ImpUtil = BaseUtil * TasaPromedio_

                CONCEPTO.Total = ImpUtil

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function 'TERMINA 51C

    ''' <summary>
    ''' Counts unjustified absence days (type F rows) in the period window and stores the count in
    ''' DIASF. It is Overridable so a derived class can apply its own counting rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TotalDiasFalta As Integer
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim regs() As DataRow
        Dim v20 As String
        Dim FechaInicial As Date
        Dim FechaFinal As Date
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TotalDiasFalta = 0

            ' A captured Cap1 is taken as the day count as entered.
            If CONCEPTOS("DIASF").Capturado Then
                CONCEPTOS("DIASF").Total = CONCEPTOS("DIASF").Cap1
            Else
                ' The count is computed only when PagoVigencia is "NO"; for any other value, an
                ' uncaptured DIASF keeps its previous Total.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' TipoCorteAusentismo "A" counts within the period's absence-cut dates; any
                    ' other value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = PERIODO.FechaCorteInicial
                        FechaFinal = PERIODO.FechaCorteFinal
                    Else
                        FechaInicial = PERIODO.FechaInicial
                        FechaFinal = PERIODO.FechaFinal

                    End If
                    ' If the worker's last movement falls inside the window, counting starts at
                    ' that date, e.g. a window of the 1st to the 15th with a movement on the 10th
                    ' counts the 10th to the 15th.
                    If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = TRABAJADOR.FechaUltimoMov
                    End If
                    ' Each matching type F row counts as one day; the dates are written as
                    ' dd/MM/yyyy, the same format used by the Infonavit absence filters.
                    v20 = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                    regs = MOD_TABLAS.gdtFALTAS.Select(v20)
                    TotalDiasFalta = regs.Length
                    ' The computed count is written to Cap1 as well as Total, so Cap1 holds the
                    ' calculated value after this runs.
                    CONCEPTOS("DIASF").Cap1 = TotalDiasFalta
                    CONCEPTOS("DIASF").Total = TotalDiasFalta
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try

    End Function '(DIASF)Faltas Injustificadas


End Class
