' Computes payroll deduction totals for one worker and one period. Each method reads and writes
' CLS_CONCEPTO entries, keyed by concept code, in a shared concept collection. Most methods use a
' captured value first (the Capturado flag and the Cap1–Cap3 fields). Only when there is none do
' they derive an amount from worker data, period dates, gPARAMS02 parameters and in-memory
' DataTables of IMSS rates, absences, disabilities and INFONAVIT discount ranges. Several methods
' read totals that others write: 56B depends on 56, 55 reads 52, and 53 and 54 copy 45 and 42. The
' calling order therefore decides which values they see. Each method traps any exception, shows
' its name and message in a message box, and leaves totals as they stood at the point of failure.
Imports System.Data
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports Procnasa.MINETRA.UTILERIAS
Imports Procnasa.MINETRA.ClassUtilerias

Partial Public Class CLS_WELREVO
    Implements I_FORMULARIO



    ''' <summary>
    ''' Acts only when 51D is captured. Total takes Cap1 when Cap3 is zero and otherwise the fixed
    ''' value 0.01. When the concept is not captured, Total keeps whatever value it already had.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap3 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                Else
                    CONCEPTO.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3, in that order, as the 51B total. For
    ''' example, Cap1 0, Cap2 150 and Cap3 90 gives 150. When all three are zero nothing is assigned
    ''' and the existing total stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51C uses Cap1, or 0 when Cap1 is zero. Otherwise each 51C balance record adds
    ''' what can be discounted this period: the full Descuento while a positive remainder is left,
    ''' or else whatever balance remains.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim SALDO As CLS_SALDOS
            Dim saldo_final As Double

            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            ElseIf Not mSALDOS Is Nothing Then
                For Each SALDO In mSALDOS
                    If SALDO.ClaveConcepto = "51C" Then
                        ' saldo_final is what would remain after this period's discount. Saldo
                        ' 1000 with Descuento 300 gives 700, so 300 is added and Saldo becomes
                        ' 700. Saldo 200 with Descuento 300 gives -100, so only 200 is added and
                        ' Saldo becomes 0. A remainder of exactly 0 takes the second path with the
                        ' same result.
                        saldo_final = SALDO.Saldo - SALDO.Descuento
                        CONCEPTO = mCONCEPTOS.Item("51C")
                        ' Total uses +=, so it builds on the value present on entry and sums over
                        ' several 51C records. Saldo is overwritten each time and ends as the last
                        ' record's remainder.
                        CONCEPTO.Total += IIf(saldo_final > 0, SALDO.Descuento, SALDO.Saldo)
                        mCONCEPTOS.Item("51C").Saldo = IIf(saldo_final > 0, saldo_final, 0)
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap1, Cap2 or Cap3 sets 52, in that order. A worker whose integrated salary is
    ''' below SalarioMinimoDf × 1.0452 gets 0 for both 52 and 52A. Otherwise 52 is the sum of five
    ''' components built from the dbPORCIMSS rate row, the integrated salary, the daily UMA and day
    ''' totals held in the collection.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim periodo As CLS_PERIODO = mPERIODO
                Dim tra As CLS_TRABAJADORc = mTRABAJADOR
                Dim fecha_consulta As String
                Dim porc_excedente_smdf, porc_prestaciones_pesos As Double
                Dim total_ptp, salario_base_cotizacion, base_cotizacion_dias As Double
                Dim DiasPorcentajeInvalidezVejez, DiasPorcentajeCesantiaVejez As Integer
                Dim base_excedente As Double
                Dim monto_prestaciones_dinero_patron As Double
                Dim monto_prestaciones_especimed_patron, porc_prestaciones_especimed_patron As Double
                Dim dias_vig, dias_aus, dias_inc As Integer
                Dim monto_invalidez_vejez_obrero, porc_invalidez_vejez_obrero As Double
                Dim monto_cesantia_vejez_patron, porc_cesantia_vejez_patron As Double
                Dim salario_minimo, salario_minimo_patron As Double
                Dim Dias As DataRow()
                Dim dt As DataRow

                ' The daily UMA is the unit for the excess threshold and for the IV and CV
                ' ceilings below.
                salario_minimo = gPARAMS02.UMA_Diario
                salario_minimo_patron = gPARAMS02.UMA_Diario

                If .Item("52").Cap1 <> 0 Then
                    .Item("52").Total = .Item("52").Cap1
                ElseIf .Item("52").Cap2 <> 0 Then
                    .Item("52").Total = .Item("52").Cap2
                ElseIf .Item("52").Cap3 <> 0 Then
                    .Item("52").Total = .Item("52").Cap3
                ElseIf tra.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    .Item("52").Total = 0
                    .Item("52A").Total = 0
                Else
                    'Obtener Base de Cotizacion
                    base_cotizacion_dias = ((.Item("DIAS").Total * .Item("21").Total) + .Item("30").Total) / 365
                    'Obtener Suma de Bases de Cotizacion
                    total_ptp = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / tra.DiasTrabajados
                    'Obtener Salario Base de Cotizacion del trabajador
                    salario_base_cotizacion = tra.SueldoIntegrado

                    ' Uses the most recent rate row dated on or before the period's start. If none
                    ' exists, every rate stays 0 and the computed total is 0.
                    Dias = dbPORCIMSS.Select("FECHA<=#" & periodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If Dias.Length > 0 Then
                        dt = Dias(0)
                        ' Each rate falls back to 0 when its column is DBNull, so a missing rate
                        ' removes that component from the sum.
                        porc_excedente_smdf = IIf(Not IsDBNull(dt("cpt")), dt("cpt"), 0)
                        porc_prestaciones_pesos = IIf(Not IsDBNull(dt("pdt")), dt("pdt"), 0)
                        porc_prestaciones_especimed_patron = IIf(Not IsDBNull(dt("crpt")), dt("crpt"), 0)
                        porc_invalidez_vejez_obrero = IIf(Not IsDBNull(dt("ivt")), dt("ivt"), 0)
                        porc_cesantia_vejez_patron = IIf(Not IsDBNull(dt("cvt")), dt("cvt"), 0)

                        ' cvst and ivst act as multiples of the UMA that set the salary ceiling
                        ' for the CV and IV components.
                        DiasPorcentajeCesantiaVejez = IIf(Not IsDBNull(dt("cvst")), dt("cvst"), 0)
                        DiasPorcentajeInvalidezVejez = IIf(Not IsDBNull(dt("ivst")), dt("ivst"), 0)
                    End If

                    ' Counted days are the DVIG, DPEND, DIAS and DPXP totals. The excess, money
                    ' and in-kind components also add the DAUS absences, while the IV and CV
                    ' components use only the counted days.
                    dias_vig = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DIAS").Total + .Item("DPXP").Total
                    dias_aus = .Item("DAUS").Total
                    dias_inc = .Item("DINCAP").Total

                    'Obtener Monto_Patron Excedente
                    base_excedente = (salario_base_cotizacion - (salario_minimo * 3)) * (porc_excedente_smdf / 100) * (dias_vig + dias_aus)
                    ' Only the part of the integrated salary above three UMA pays the excess rate,
                    ' and clamping at 0 covers salaries below that level. Example: salary 500, UMA
                    ' 100, rate 0.4 and 15 days gives (500 - 300) × 0.004 × 15 = 12.
                    If base_excedente < 0 Then base_excedente = 0
                    ' The money and in-kind components apply their percentage to the whole
                    ' integrated salary over counted plus absent days. For example, 500 × 0.25% ×
                    ' 15 = 18.75.
                    monto_prestaciones_dinero_patron = salario_base_cotizacion * (porc_prestaciones_pesos / 100) * (dias_vig + dias_aus)
                    monto_prestaciones_especimed_patron = salario_base_cotizacion * (porc_prestaciones_especimed_patron / 100) * (dias_vig + dias_aus)

                    ' The IV base is capped at ivst × UMA. With ivst 25 and UMA 100 the cap is
                    ' 2500, so a salary of 3000 is charged on 2500 and a salary of 400 on 400,
                    ' each times the rate and the counted days.
                    If tra.SueldoIntegrado >= DiasPorcentajeInvalidezVejez * salario_minimo Then
                        monto_invalidez_vejez_obrero = salario_minimo * DiasPorcentajeInvalidezVejez * (porc_invalidez_vejez_obrero / 100) * dias_vig
                    Else
                        monto_invalidez_vejez_obrero = tra.SueldoIntegrado * (porc_invalidez_vejez_obrero / 100) * dias_vig
                    End If

                    ' CV follows the same ceiling rule, with cvst as the multiple.
                    If tra.SueldoIntegrado >= DiasPorcentajeCesantiaVejez * salario_minimo Then
                        monto_cesantia_vejez_patron = salario_minimo * DiasPorcentajeCesantiaVejez * (porc_cesantia_vejez_patron / 100) * dias_vig
                    Else
                        monto_cesantia_vejez_patron = tra.SueldoIntegrado * (porc_cesantia_vejez_patron / 100) * dias_vig
                    End If

                    If base_excedente < 0 Then base_excedente = 0
                    'Sumar Todos Para Obtener Monto IMSS A Pagar
                    .Item("52").Total = base_excedente + monto_prestaciones_dinero_patron + monto_prestaciones_especimed_patron + monto_invalidez_vejez_obrero + monto_cesantia_vejez_patron
                    ' 52A is reset to 0 whenever the total is computed here. When a captured value
                    ' or the low-salary rule applies, this line is not reached.
                    .Item("52A").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 53 is captured with a nonzero Cap1, that value becomes both the 53 and the 45 total.
    ''' Captured with Cap1 zero, nothing changes. When not captured, 53 copies the current 45 total,
    ''' so 45 must already be set when this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as 53: a nonzero captured Cap1 sets both 54 and 54A, and otherwise
    ''' both copy the current 42 total. This method never writes 42, so that path depends on 42
    ''' being computed first.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 55 takes Cap1 directly, even when it is zero. Otherwise the worker's basic kardex
    ''' is loaded first. CLS_CONCEPTO.CalculaPensionAlimenticia then gets the company, worker,
    ''' payroll type, period key and the current PERC, 51, 51A and 52 totals, with the last five
    ''' arguments passed as 0.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Periodo As CLS_PERIODO
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                Periodo = mPERIODO
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Call tra.LoadKardexBasico()

                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(tra.ClaveCompania, tra.Clave, Periodo.TipoNomina, Periodo.Clave, .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0)

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 56 uses Cap1, or 0 when Cap1 is zero. Otherwise TipoCredito picks a formula:
    ''' percentage for 1 and 4, fixed amount for 2, wage multiple for 3. Any other type leaves the
    ''' total unchanged. At the start of a bimester, any nonzero result gets the insurance premium
    ''' added, whether it was captured or not.
    ''' </summary>
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim periodo As CLS_PERIODO

            With mCONCEPTOS
                Dim tra As CLS_TRABAJADORc = mTRABAJADOR
                Dim salario_minimo As Double
                Dim Fila As DataRow()
                Dim FilaDescuento As DataRow()
                Dim bases_para_desc_smdf As Double
                Dim DiasDelPeriodo As Integer
                Dim c As Int32
                Dim diasTrab As Double
                Dim SALARIO_DIARIO As Double
                Dim buscar As String
                Dim valor_credito As Double = 0
                Dim numero_incapacidades As Integer = 0
                Dim numero_incapacidades_periodo As Integer = 0
                Dim existe_alta As Boolean = False
                periodo = mPERIODO
                DiasDelPeriodo = periodo.Dias
                ' The divisor used for type 2 is 15, whatever periodo.Dias returns.
                DiasDelPeriodo = 15

                ' DIAS and DPXP are subtracted here and added back, together with DPEND, in every
                ' formula below. The effective day count is therefore DiasTrabajados + DPEND minus
                ' the absence rows found. For example, 15 + 0 - 2 = 13.
                diasTrab = tra.DiasTrabajados - (.Item("DIAS").Total + .Item("DPXP").Total)

                If mCONCEPTOS.Item("56").Capturado Then
                    If mCONCEPTOS.Item("56").Cap1 <> 0 Then
                        mCONCEPTOS.Item("56").Total = mCONCEPTOS.Item("56").Cap1
                    Else
                        mCONCEPTOS.Item("56").Total = 0
                    End If
                Else
                    'Kardex_Faltas
                    buscar = "(cve146='" & tra.Clave & "') and (fha194>='" & Format(periodo.FechaCorteInicial, "dd/MM/yyyy") & "' " & "and fha194<='" & Format(periodo.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                    ' Counts absence rows of type F, S, P or X dated within the period's cut-off
                    ' dates, with dates written as dd/MM/yyyy. The formulas subtract this count,
                    ' held in numero_incapacidades, from the days.
                    Fila = gdtFALTAS.Select(buscar)
                    numero_incapacidades = Fila.Length

                    'Kardex_Incapacidades
                    buscar = "(CLAVE_TRABAJADOR = '" & tra.Clave & "') and (fecha>='" & Format(periodo.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(periodo.FechaCorteFinal, "dd/MM/yyyy") & "')"
                    Fila = gdtINCAPACIDADES.Select(buscar)
                    ' Disability rows in the same cut-off range are only counted. The count
                    ' decides, for type 2, whether the fixed amount can be charged.
                    numero_incapacidades_periodo = Fila.Length

                    ' existe_alta is set when the last movement code is A or R and is dated inside
                    ' the period.
                    If (tra.UltimoMovimiento = "A" Or tra.UltimoMovimiento = "R") And _
                        (tra.FechaUltimoMov >= periodo.FechaInicial And tra.FechaUltimoMov <= periodo.FechaFinal) Then
                        existe_alta = True
                    End If

                    ' Types 1 and 4 charge a percentage of the integrated salary times the
                    ' effective days. For credits whose grant date compares on or before the fixed
                    ' date, the percentage comes from the discount table. Others use ValorCredito
                    ' directly, for example 20 × 400 × 13 / 100 = 1040.
                    If tra.TipoCredito = 1 Or tra.TipoCredito = 4 Then
                        'Checar fecha de otorgamiento
                        If tra.FechaOtorgamiento <= "30/1/1998" Then

                            'Obtener_Salario_Mínimo_Infonavit
                            salario_minimo = GetSalarioMinimo_(tra, periodo)
                            'Calcular_Bases_Para_Descuento
                            bases_para_desc_smdf = tra.SueldoIntegrado / salario_minimo
                            'Hallar_Valor_Salario_Infonavit
                            FilaDescuento = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & bases_para_desc_smdf & " AND Rango_superior >= " & bases_para_desc_smdf)

                            ' The table row is the one with the salary multiple above
                            ' Rango_inferior and at most Rango_superior; salary 400 over a wage of
                            ' 100 gives multiple 4. ValorCredito 20, 25 or 30 picks the matching
                            ' column, and any other value is used as is. With no matching row,
                            ' valor_credito stays 0 and the total is 0.
                            If FilaDescuento.Length > 0 Then
                                If tra.ValorCredito = 20 Then
                                    valor_credito = FilaDescuento(0).Item("20%")
                                ElseIf tra.ValorCredito = 25 Then
                                    valor_credito = FilaDescuento(0).Item("25%")
                                ElseIf tra.ValorCredito = 30 Then
                                    valor_credito = FilaDescuento(0).Item("30%")
                                Else
                                    valor_credito = tra.ValorCredito
                                End If
                            End If
                            mCONCEPTOS.Item("56").Total = valor_credito * (tra.SueldoIntegrado * (diasTrab + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total - numero_incapacidades)) / 100
                        Else
                            mCONCEPTOS.Item("56").Total = tra.ValorCredito * (tra.SueldoIntegrado * (diasTrab + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total - numero_incapacidades)) / 100
                        End If
                    ElseIf tra.TipoCredito = 2 Then
                        ' Type 2 is a monthly amount. With no absences, no disabilities and no
                        ' entry in the period, it is charged as ValorCredito / (30 / 15), so 3000
                        ' gives 1500. Otherwise it is prorated per day, for example 3000 / 30 × 13
                        ' = 1300.
                        If numero_incapacidades = 0 And numero_incapacidades_periodo = 0 And Not existe_alta Then
                            mCONCEPTOS.Item("56").Total = tra.ValorCredito / (30 / DiasDelPeriodo)
                        Else
                            mCONCEPTOS.Item("56").Total = tra.ValorCredito / 30 * (diasTrab + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total - numero_incapacidades)
                        End If
                    ElseIf tra.TipoCredito = 3 Then
                        ' Type 3 is a number of daily wages: the UMA when Aplica_Uma is SI,
                        ' otherwise SalarioMinimoDf. The amount is doubled for the bimester,
                        ' spread over its c days, then applied to the effective days. Example:
                        ' wage 100, ValorCredito 10, c 61 and 15 days gives 100 × 10 × 2 / 61 × 15
                        ' ≈ 491.80.
                        SALARIO_DIARIO = IIf(tra.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        c = DiasBimestre_(periodo.FechaInicial)
                        mCONCEPTOS.Item("56").Total = SALARIO_DIARIO * tra.ValorCredito * 2 / c * (diasTrab + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total - numero_incapacidades)
                    End If
                End If

                ' The insurance premium is added only in the bimester's first period, and only
                ' when there is a discount to attach it to.
                If periodo.IsBimestreInicio And Not mCONCEPTOS.Item("56").Total = 0 Then
                    mCONCEPTOS.Item("56").Total += gPARAMS02.PolizaSeguroInfonavit
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the 56A total. When all three are zero the
    ''' total is unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
    ''' 56B applies only while 56 is nonzero, so 56 must be computed first; with 56 at zero it is
    ''' forced to 0. When not captured, amounts are spread so the bimester accumulation reaches 13
    ''' and never exceeds it.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Periodo As CLS_PERIODO
            ' span is the share charged in each period between the bimester's first and last
            ' periods.
            Const span As Double = 3.25
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Periodo = mPERIODO
            With mCONCEPTOS

                If .Item("56").Total <> 0 Then
                    If .Item("56B").Capturado Then
                        If .Item("56B").Cap1 <> 0 Then
                            .Item("56B").Total = .Item("56B").Cap1
                        ElseIf .Item("56B").Cap2 <> 0 Then
                            .Item("56B").Total = .Item("56B").Cap2
                        ElseIf .Item("56B").Cap3 <> 0 Then
                            .Item("56B").Total = .Item("56B").Cap3
                        Else
                            ' A captured 56B with all three fields zero falls back to Cap1, which
                            ' gives 0.
                            .Item("56B").Total = .Item("56B").Cap1
                        End If
                    ' Examples by AcumuladoBimestral: a last period with 9 accumulated charges 4,
                    ' and a first period charges the full 13. A middle period with 9.75 charges
                    ' 3.25, while one with 11 charges 2. IsBimestreFin is tested first, so a
                    ' period that is both first and last charges the remainder.
                    ElseIf .Item("56B").AcumuladoBimestral < 13 Then
                        If Periodo.IsBimestreFin Then
                            .Item("56B").Total = 13 - .Item("56B").AcumuladoBimestral
                        ElseIf Periodo.IsBimestreInicio Then
                            .Item("56B").Total = 13
                        ElseIf .Item("56B").AcumuladoBimestral + span <= 13 Then
                            .Item("56B").Total = span
                        Else
                            .Item("56B").Total = 13 - .Item("56B").AcumuladoBimestral
                        End If
                    Else
                        .Item("56B").Total = 0
                    End If
                Else
                    .Item("56B").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' A nonzero Cap1, or any captured 57, sets the total to Cap1, so a captured zero clears it.
    ''' Otherwise Cap2 and then Cap3 are tried, and if both are zero the total is left as it was.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("57").Cap1 <> 0 Or .Item("57").Capturado Then
                    .Item("57").Total = .Item("57").Cap1
                ElseIf .Item("57").Cap2 <> 0 Then
                    .Item("57").Total = .Item("57").Cap2
                ElseIf .Item("57").Cap3 <> 0 Then
                    .Item("57").Total = .Item("57").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 58 uses Cap1, or 0 when Cap1 is zero. When not captured, only worker types SA and
    ''' SB, compared after trimming, get the fixed CuotaSindicalMonto, and other workers' totals are
    ''' not assigned. A Nothing TipoTrabajador throws and ends in the catch.
    ''' </summary>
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
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 58A uses Cap1, or 0 when Cap1 is zero. When not captured, InscripcionSindical is
    ''' charged to SA or SB workers whose last movement is A. That movement must fall inside the
    ''' period, or the worker must have DPEND days pending.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    Dim _flag As Integer
                    ' IsNot Nothing is tested first with AndAlso, so a missing movement yields a
                    ' flag of 0 instead of an exception. ToUpper makes the match case-insensitive.
                    If (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") Then
                        _flag = 1
                    Else
                        _flag = 0
                    End If
                    ' _flag is joined to the Boolean conditions with And. A flag of 0 makes the
                    ' whole test false, and a flag of 1 lets the other conditions decide.
                    If _flag And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And _
                        ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) _
                         Or .Item("DPEND").Total > 0) Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 59 uses Cap1, or 0 when Cap1 is zero. When not captured, it is charged only when
    ''' the daily salary exceeds 2.4 times the reference wage, the DescuentoComedor parameter is on
    ''' and the trimmed department is not 0901. Otherwise the total is not assigned.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Periodo As CLS_PERIODO
            Dim salario_minimo, base_calculo As Double
            Dim dias As Integer

            With mCONCEPTOS
                Dim tra As CLS_TRABAJADORc = mTRABAJADOR
                Periodo = mPERIODO
                salario_minimo = IIf(tra.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' With a reference wage of 100, the threshold is 100 × 2 × 1.2 = 240.
                base_calculo = salario_minimo * 2 * 1.2

                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    If tra.SueldoDiario > base_calculo And gPARAMS02.DescuentoComedor And tra.ClaveDepartamento.Trim <> "0901" Then
                        ' Days are DVIG plus DPEND, stored in an Integer, so a fractional sum is
                        ' rounded to the nearest whole number, with ties going to even. Example:
                        ' wage 100 and 15 days gives 100 × 0.2 × 15 = 300.
                        dias = .Item("DVIG").Total + .Item("DPEND").Total
                        .Item("59").Total = salario_minimo * 0.2 * dias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

End Class
