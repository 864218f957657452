' Computes the Total of individual payroll concept entries for one worker and one period, writing
' results into the concept objects in mCONCEPTOS instead of returning a value. Nearly every
' routine first checks Capturado, and a captured entry takes its Total from Cap1 (or from Cap2 in
' some cases). Otherwise the value is derived from worker fields, gPARAMS02 settings, or rows
' selected from shared global DataTables. Some routines read Totals set by others, so call order
' matters: d_66 needs concept 56, d_56 may need the day concepts, d_51x needs 08A, 31, EX31 and
' 31A, and d_51xx needs PGR3. Each routine catches its own exceptions and shows them in a message
' box, so a failure leaves whatever Total had been assigned before the failing step.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_ACCESO_DATOS
Imports LORVAVEX.ESPIRIT.MOD_COLLECTIONS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES


Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the Total of concept 56. A captured entry copies Cap1, and Tipo_mov_infonavit = 1
    ''' forces zero. For TipoCredito 1 to 4, the method first works out the days to charge, then
    ''' applies the formula for that credit type: 1 and 4 take a percentage of SueldoIntegrado, 2
    ''' prorates a fixed monthly amount, and 3 prorates a multiple of UMA_Diario or SalarioMinimoDf
    ''' over the bimester. Any other TipoCredito leaves Total untouched.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim DiasMes As Double
        Dim DiasCalculo As Double
        Dim SALARIO_DIARIO As Double
        Dim MONTO_56 As Double
        Dim C56 As CLS_CONCEPTO
        Dim VALOR_CREDITO As Double
        Dim RangoSalarios As DataRow()
        Dim mPERIODO0 As CLS_PERIODO
        Dim DIAS_MES As Integer
        Dim Valor56 As Double
        Dim condicion As String
        Dim rowsAUS As DataRow()
        Dim UMA As Double
        Dim mTRABAJADOR0 As CLS_TRABAJADORc
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
        Try
            ' These locals refer to the same objects as the parameters, so changes made through
            ' them are seen by the caller.
            mPERIODO0 = mPERIODO
            mCONCEPTOSx = mANUALES
            mTRABAJADOR0 = mTRABAJADOR

            ' Uses the calendar month of the period's start date, so a period starting in a 31-day
            ' month gives 31. This value is the proration divisor for credit type 2.
            DiasMes = DateTime.DaysInMonth(mPERIODO0.FechaInicial.Year, mPERIODO0.FechaInicial.Month)

            Dim secum As Integer
            secum = 0
            ' Adds one extra day only when all of these hold: the month has 31 days, the period
            ' Categoria starts with Q or M, it is the month-end period, the worker's
            ' CategoriaFactor is "C", and PagoConfianza is on. The extra day is used only in the
            ' non-proportional branch. An empty Categoria makes Mid return an empty string, so the
            ' condition is false.
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR0.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                secum = 1
            End If

            C56 = mCONCEPTOS.Item("56")
            With C56
                If .Capturado Then
                    .Total = .Cap1
                Else
                    ' A Tipo_mov_infonavit of 1 skips every calculation and sets Total to 0.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        ' Credit types outside 1 to 4 fall through without assigning Total, so any
                        ' earlier value remains.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                            If mTRABAJADOR.InfonavitProporcional = True Then
                                ' In proportional mode the starting days come from the worker, and
                                ' absence rows counted from the credit start date through the
                                ' period end are subtracted.
                                DiasCalculo = mTRABAJADOR.DiasCalculoInfonavit

                                '1.- Oficial 13 Consulta
                                condicion = "(cve146='" & mTRABAJADOR0.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR0.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO0.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                ' Each matching row in gdtFALTAS counts as one day. Rows match on
                                ' the worker key and an fha194 between FechaIniciaCredito and the
                                ' period's FechaFinal, and only types F, O, P, R and S count. Both
                                ' date bounds are formatted as dd/MM/yyyy.
                                rowsAUS = gdtFALTAS.Select(condicion)
                                DIAS_MES = rowsAUS.Length

                                ' Counts rows in gdtINCAPACIDADES over the same range, limited to
                                ' types I, M and T, and adds them to the falta count.
                                condicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR0.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR0.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO0.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                rowsAUS = gdtINCAPACIDADES.Select(condicion)
                                DIAS_MES = DIAS_MES + rowsAUS.Length


                                ' For example, 15 starting days minus 2 faltas and 1 incapacidad
                                ' gives 12. If absences exceed the starting days, the result is
                                ' clamped to 0 rather than going negative.
                                DiasCalculo = DiasCalculo - DIAS_MES
                                If DiasCalculo <= 0 Then DiasCalculo = 0

                            Else
                                ' In non-proportional mode, days are the sum of five day concepts
                                ' (DNOM, DVAC, DIASC, DPEND and SEPD). Those Totals must already
                                ' be computed for this period before this method runs.
                                DiasCalculo = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                DiasCalculo = DiasCalculo + secum
                            End If

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                ' Credits with a FechaOtorgamiento on or before this date look up
                                ' their percentage in gdtDESCUENTOsINFONAVIT. Later credits use
                                ' ValorCredito directly as the percentage.
                                If mTRABAJADOR0.FechaOtorgamiento <= "30/1/1998" Then
                                    SALARIO_DIARIO = GetSalarioMinimo_(mTRABAJADOR0, mPERIODO0)
                                    ' Expresses SueldoIntegrado as a multiple of the salary
                                    ' returned by GetSalarioMinimo_. For example, 450 / 150 gives
                                    ' 3.
                                    VALOR_CREDITO = mTRABAJADOR0.SueldoIntegrado / SALARIO_DIARIO
                                    ' Picks the range where Rango_inferior < value <=
                                    ' Rango_superior, so a value of 3 matches a row spanning (2,
                                    ' 3]. If no row matches, MONTO_56 keeps its default of 0 and
                                    ' Total becomes 0.
                                    RangoSalarios = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & VALOR_CREDITO & " AND Rango_superior >= " & VALOR_CREDITO)
                                    If RangoSalarios.Length > 0 Then
                                        ' A ValorCredito of 20, 25 or 30 selects the column with
                                        ' that name from the matched row. Any other value is used
                                        ' directly as the percentage.
                                        If mTRABAJADOR0.ValorCredito = 20 Then
                                            MONTO_56 = RangoSalarios(0).Item("20%")
                                        ElseIf mTRABAJADOR0.ValorCredito = 25 Then
                                            MONTO_56 = RangoSalarios(0).Item("25%")
                                        ElseIf mTRABAJADOR0.ValorCredito = 30 Then
                                            MONTO_56 = RangoSalarios(0).Item("30%")
                                        Else
                                            MONTO_56 = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    MONTO_56 = mTRABAJADOR.ValorCredito
                                End If
                                ' Total is the percentage of SueldoIntegrado times the days
                                ' charged. For example, 20% with SueldoIntegrado 450 over 15 days
                                ' gives 20 * 6750 / 100 = 1350.
                                .Total = MONTO_56 * (mTRABAJADOR.SueldoIntegrado * DiasCalculo) / 100
                                Valor56 = mTRABAJADOR.SueldoIntegrado * DiasMes * (MONTO_56 / 100)


                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' ValorCredito is a monthly amount spread over the days of the
                                ' calendar month. For example, 3100 / 31 * 15 = 1500.
                                .Total = (mTRABAJADOR.ValorCredito / DiasMes) * DiasCalculo
                                Valor56 = mTRABAJADOR.ValorCredito
                                Valor56 = (Valor56 / 30) * DiasMes

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' Aplica_Uma = "SI" selects UMA_Diario, and any other value
                                ' selects SalarioMinimoDf. IIf evaluates both branches before
                                ' choosing one.
                                UMA = IIf(mTRABAJADOR0.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The base times ValorCredito covers a month, so doubling it gives
                                ' a bimester amount, which is then prorated by Dias_Bim. For
                                ' example, 100 * 30 * 2 / 60 * 15 = 1500.
                                .Total = UMA * mTRABAJADOR.ValorCredito * 2 / mPERIODO0.Dias_Bim * DiasCalculo
                                Valor56 = UMA * mTRABAJADOR.ValorCredito
                                Valor56 = (Valor56 / 30) * DiasMes

                            End If

                        End If

                    Else
                        .Total = 0
                    End If

                End If

            End With
        Catch ex As Exception
            ' Any exception is reported here and Total keeps whatever was last assigned before the
            ' failure.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into Total only when concept 56A is captured. Otherwise nothing is computed and
    ''' the existing Total stays.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Capturado Then
                    .Item("56A").Total = .Item("56A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured entry uses Cap1. Otherwise every worker is charged the same flat
    ''' CuotaSindicalMonto from gPARAMS02, whatever the period.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPERIODOx As CLS_PERIODO = mPERIODO
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mANUALES

                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is reset to 0 first, so an uncaptured entry ends at zero. Cap1 is a direct amount and
    ''' takes precedence. Otherwise Cap2 is multiplied by gPARAMS02.Alimentos, so 10 * 25 = 250.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOx As CLS_PERIODO = mPERIODO
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos

                    Else
                        .Item("59").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is reset to 0, then set from Cap1 if captured. Otherwise CategoriaFactor "S" gets
    ''' SeguroVidaSindicato, and any other value gets SeguroVidaConfianza.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
                .Item("60A").Total = 0

                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If mTRABAJADORx.CategoriaFactor = "S" Then
                        .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    Else
                        .Item("60A").Total = gPARAMS02.SeguroVidaConfianza
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, a nonzero Cap1 is multiplied by SueldoDiario, so 3 * 200 = 600. Otherwise
    ''' Cap2 is taken as a direct amount. Unlike concepts 59 and 60A there is no reset, so an
    ''' uncaptured entry keeps its previous Total.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("61").Capturado Then

                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = mTRABAJADORx.SueldoDiario * .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    Else
                        .Item("61").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as concept 61: a nonzero Cap1 is multiplied by SueldoDiario, otherwise Cap2 is the
    ''' amount, and an uncaptured entry keeps its previous Total.
    ''' </summary>
    Public Function d_60B_SEGURO_AUTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("60B").Capturado Then

                    If .Item("60B").Cap1 <> 0 Then
                        .Item("60B").Total = mTRABAJADORx.SueldoDiario * .Item("60B").Cap1
                    ElseIf .Item("60B").Cap2 <> 0 Then
                        .Item("60B").Total = .Item("60B").Cap2
                    Else
                        .Item("60B").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_SEGURO_AUTO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry is set, from Cap1. An uncaptured entry keeps its previous Total.
    ''' </summary>
    Public Function d_62_PRES_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("62").Capturado Then
                    .Item("62").Total = .Item("62").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_62_PRES_FONDO_AHORRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry is set, from Cap1. An uncaptured entry keeps its previous Total.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry is set, from Cap1. An uncaptured entry keeps its previous Total.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Charges concept 66 only when concept 56 has a nonzero Total in this run, so d_56 must run
    ''' first. Otherwise the charge spreads PolizaSeguroInfonavit across the bimester's periods. For
    ''' example, 30 over 4 periods gives 7.5 each. On the bimester's last period it charges only the
    ''' remainder, so 30 minus 25 already accumulated gives 5. Once the accumulated amount reaches
    ''' the policy amount, the charge is 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES
            If C.Item("56").Total <> 0 Then
                If C.Item("66").Capturado Then
                    C.Item("66").Total = C.Item("66").Cap1
                Else
                    If A.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If mPERIODOx.IsBimestreFin Then
                            C.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - A.Item("66").AcumuladoBimestral
                        Else
                            C.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODOx.PeriodosBimestre
                        End If
                    Else
                        C.Item("66").Total = 0
                    End If
                End If
            Else
                C.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry is set, from Cap1. An uncaptured entry keeps its previous Total.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry is set, from Cap1. An uncaptured entry keeps its previous Total.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry is set, from Cap1. An uncaptured entry keeps its previous Total.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry is set, from Cap1. An uncaptured entry keeps its previous Total.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 51B as the extra tax on concepts 08A, 31 (net of EX31) and 31A, but only
    ''' for those whose Reglamento is 86. For each one, its share is added to a 30-day salary and
    ''' the tax is recomputed. The tax difference divided by that share gives a rate, which is
    ''' applied to the concept's whole amount. The sum is floored at zero.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim isptA As New CLS_IMPUESTOS
        Dim isptB As New CLS_IMPUESTOS
        Dim impuesto As New CLS_IMPUESTOS
        Dim DiasMes As Integer
        Dim SueldoMensual As Double
        Dim BaseImpuestoMensual As Double
        Dim BaseImpuestoAnual As Double
        Dim DifImpuestoAnual As Double
        Dim TasaImpuesto As Double
        Dim DifImpuestoMensual As Double
        Dim BaseMensual As Double
        Dim ImptoAnual As Double


        Try
            With mCONCEPTOS
                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SueldoMensual = mTRABAJADOR.SueldoDiario * 30
                ImptoAnual = 0
                DifImpuestoMensual = 0
                ' The baseline tax on salary alone is computed once and reused as the reference
                ' for all three concept comparisons.
                impuesto.CalculoReglamento113_(SueldoMensual)
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    If .Item("08A").Reglamento = 86 Then
                        BaseImpuestoAnual = .Item("08A").Total
                        ' Scales the full amount by 30.4 / 365. For example, 3650 becomes 304.
                        BaseImpuestoMensual = (BaseImpuestoAnual / 365) * 30.4

                        BaseMensual = SueldoMensual + BaseImpuestoMensual
                        isptB.CalculoReglamento113_(BaseMensual)
                        ' isptB is reused for each concept, so its ISPT is read right after each
                        ' CalculoReglamento113_ call, before the next call overwrites it.
                        DifImpuestoAnual = isptB.ISPT - impuesto.ISPT
                        If BaseImpuestoMensual <> 0 Then
                            ' For example, a tax difference of 30.4 on a share of 304 gives a rate
                            ' of 0.1, and 3650 * 0.1 = 365. The zero check avoids dividing by a
                            ' zero share.
                            TasaImpuesto = DifImpuestoAnual / BaseImpuestoMensual
                            DifImpuestoMensual = BaseImpuestoAnual * TasaImpuesto
                        Else
                            DifImpuestoMensual = 0
                        End If
                    Else
                        DifImpuestoMensual = 0
                    End If

                    If .Item("31").Reglamento = 86 Then
                        ' Only the part of concept 31 above EX31 is taxed here.
                        BaseImpuestoAnual = .Item("31").Total - .Item("EX31").Total
                        BaseImpuestoMensual = (BaseImpuestoAnual / 365) * 30.4

                        BaseMensual = SueldoMensual + BaseImpuestoMensual
                        isptB.CalculoReglamento113_(BaseMensual)
                        DifImpuestoAnual = isptB.ISPT - impuesto.ISPT
                        If BaseImpuestoMensual <> 0 Then
                            TasaImpuesto = DifImpuestoAnual / BaseImpuestoMensual
                            ' The results for concepts 31 and 31A accumulate in ImptoAnual, while
                            ' the 08A result stays in DifImpuestoMensual. The two are added
                            ' together at the end.
                            ImptoAnual = ImptoAnual + BaseImpuestoAnual * TasaImpuesto
                        Else
                            ImptoAnual = ImptoAnual + 0
                        End If
                    Else
                        ImptoAnual = ImptoAnual + 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        BaseImpuestoAnual = .Item("31A").Total
                        BaseImpuestoMensual = (BaseImpuestoAnual / 365) * 30.4

                        BaseMensual = SueldoMensual + BaseImpuestoMensual
                        isptB.CalculoReglamento113_(BaseMensual)
                        DifImpuestoAnual = isptB.ISPT - impuesto.ISPT
                        If BaseImpuestoMensual <> 0 Then
                            TasaImpuesto = DifImpuestoAnual / BaseImpuestoMensual
                            ImptoAnual = ImptoAnual + BaseImpuestoAnual * TasaImpuesto
                        Else
                            ImptoAnual = ImptoAnual + 0
                        End If
                    Else
                        ImptoAnual = ImptoAnual + 0
                    End If

                    ' The sum of the three per-concept amounts becomes Total, and a negative
                    ' result is replaced by 0.
                    .Item("51B").Total = ImptoAnual + DifImpuestoMensual
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 51C to PGR3's Total times the effective tax rate of one month's salary. For
    ''' example, SueldoDiario 300 over a 30-day month gives 9000. An ISPT of 900 then gives a rate
    ''' of 0.1, so a PGR3 of 1000 yields 100. A captured entry simply copies Cap1.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim DiasMes As Integer
        Dim C As CLS_CONCEPTO
        Dim SueldoMensual As Double
        Dim Impuesto As New CLS_IMPUESTOS
        Dim TasaImpuesto As Double
        Dim BaseImpuesto As Double
        Dim DifImpuestoMensual As Double
        Try
            C = mCONCEPTOS.Item("51C")
            With C
                If .Capturado Then
                    .Total = .Cap1
                Else

                    DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' Unlike d_51x, the monthly salary here uses the real number of days in the
                    ' period's starting month.
                    SueldoMensual = mTRABAJADOR.SueldoDiario * DiasMes
                    Impuesto.CalculoReglamento113_(SueldoMensual)
                    TasaImpuesto = Impuesto.ISPT / SueldoMensual
                    BaseImpuesto = mCONCEPTOS.Item("PGR3").Total
                    DifImpuestoMensual = BaseImpuesto * TasaImpuesto
                    .Total = DifImpuestoMensual
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts unjustified absence days (type F rows in gdtFALTAS) into DIASF, but only when
    ''' PagoVigencia is "NO". Otherwise an uncaptured entry is left untouched. The counting window
    ''' is the period's cut dates when TipoCorteAusentismo is "A", and the period dates otherwise.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TotalAusentismo As Integer
        Dim condicion As String
        Dim rowsAUS As DataRow()
        Dim FechaInicial As Date
        Dim FechaFinal As DateTime
        Dim mTRABAJADOR0 As CLS_TRABAJADORc
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOX As CLS_PERIODO
        Try

            mTRABAJADOR0 = mTRABAJADOR
            mCONCEPTOSx = mCONCEPTOS
            mPERIODOX = mPERIODO

            TotalAusentismo = 0
            With mCONCEPTOSx

                If .Item("DIASF").Capturado Then

                    .Item("DIASF").Total = .Item("DIASF").Cap1

                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = mPERIODOX.FechaCorteInicial
                            FechaFinal = mPERIODOX.FechaCorteFinal
                        Else
                            FechaInicial = mPERIODOX.FechaInicial
                            FechaFinal = mPERIODOX.FechaFinal
                        End If

                        ' If the worker's last movement date falls inside the window, counting
                        ' starts there. For example, with a window of the 1st to the 15th and a
                        ' movement on the 10th, only absences from the 10th to the 15th count.
                        If (mTRABAJADOR0.FechaUltimoMov >= FechaInicial And mTRABAJADOR0.FechaUltimoMov <= FechaFinal) Then
                            FechaInicial = mTRABAJADOR0.FechaUltimoMov
                        End If

                        condicion = "(cve146='" & mTRABAJADOR0.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"

                        rowsAUS = gdtFALTAS.Select(condicion)
                        TotalAusentismo = rowsAUS.Length

                        ' Workers with payroll type "1" are capped at 6 days, so 8 rows count as
                        ' 6. Other payroll types are not capped.
                        If mTRABAJADOR0.ClaveTipoNomina.Trim = "1" And TotalAusentismo > 6 Then
                            TotalAusentismo = 6
                        End If

                        ' Cap1 is overwritten with the computed count as well as Total, but
                        ' Capturado is not changed here.
                        .Item("DIASF").Cap1 = TotalAusentismo
                        .Item("DIASF").Total = TotalAusentismo
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paternity-leave days (type PP rows in gdtAUSENTISMOSc) into DPXP. It uses the same
    ''' window and last-movement rule as DIASF, but without the PagoVigencia check or any cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TotalAusentismo As Integer
        Dim condicion As String
        Dim rowsAUS As DataRow()
        Dim FechaInicial As Date
        Dim FechaFinal As DateTime
        Dim mTRABAJADOR0 As CLS_TRABAJADORc
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOX As CLS_PERIODO
        Try

            mTRABAJADOR0 = mTRABAJADOR
            mCONCEPTOSx = mCONCEPTOS
            mPERIODOX = mPERIODO

            TotalAusentismo = 0
            With mCONCEPTOSx

                If .Item("DPXP").Capturado Then

                    .Item("DPXP").Total = .Item("DPXP").Cap1

                Else
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = mPERIODOX.FechaCorteInicial
                        FechaFinal = mPERIODOX.FechaCorteFinal
                    Else
                        FechaInicial = mPERIODOX.FechaInicial
                        FechaFinal = mPERIODOX.FechaFinal
                    End If

                    If (mTRABAJADOR0.FechaUltimoMov >= FechaInicial And mTRABAJADOR0.FechaUltimoMov <= FechaFinal) Then
                        FechaInicial = mTRABAJADOR0.FechaUltimoMov
                    End If

                    condicion = "(cve146='" & mTRABAJADOR0.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    rowsAUS = gdtAUSENTISMOSc.Select(condicion)
                    TotalAusentismo = rowsAUS.Length

                    ' Like DIASF, the computed count is written into Cap1 as well as into Total.
                    .Item("DPXP").Cap1 = TotalAusentismo
                    .Item("DPXP").Total = TotalAusentismo


                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

End Class
