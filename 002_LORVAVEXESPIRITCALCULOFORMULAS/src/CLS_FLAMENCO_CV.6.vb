' Computes payroll deduction concepts by reading and writing the Total of entries in a shared
' concept collection keyed by code strings such as "52", "56" or "58A". Most methods first honor a
' captured amount (Capturado with Cap1, Cap2 or Cap3) and only otherwise derive the amount from
' worker data, period dates, gPARAMS02 parameters and data tables such as dbPORCIMSS, gdtFALTAS,
' gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. Several methods read totals that other methods
' write: d_56B_SEGURO_VIVIENDA_ needs "56", d_55_PENSION_ALIMENTICIA_ needs "52", "51", "51A" and
' "PERC", and d_53 and d_54 copy "45" and "42", so callers must set those totals first. Each
' method catches any exception and shows it in a message box instead of rethrowing, and none
' returns a value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_FLAMENCO_CV


#Region "DEDUCCIONES"
    ''''-------------------------------------
    ''''DESARROLLO METODOS DE CALCULO 45 - 62
    ''''-------------------------------------
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Builds concept "52" as the sum of five parts, each a daily amount times a rate from the
        ' newest dbPORCIMSS row times a day count. A captured amount, or a daily wage at or below
        ' SalarioMinimoDf, ends the method early, and only the fully computed path resets "52A".
        Try
            Dim THIS_CONCEPTOS = mCONCEPTOS
            Dim THIS_PERIODO = mPERIODO
            Dim THIS_TRABAJADOR = mTRABAJADOR
            ' The base is UMA_Diario when the concept's AplicaUma is "SI" and SalarioMinimoDf for
            ' any other value, including an empty one.
            Dim ValorUma As Double = IIf(THIS_CONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim VALOR_UMA As Double = IIf(THIS_CONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Dias As Integer
            ' When "50" is captured, Dias is days worked minus the "DIAS" and "DPXP" totals,
            ' otherwise the "DVIG" total; CInt rounds half to even, so 15 - (2 + 0.5) = 12.5
            ' becomes 12.
            If THIS_CONCEPTOS("50").Capturado Then
                Dias = CInt(THIS_TRABAJADOR.DiasTrabajados - (THIS_CONCEPTOS("DIAS").Total + THIS_CONCEPTOS("DPXP").Total))
            Else
                Dias = CInt(THIS_CONCEPTOS("DVIG").Total)
            End If

            ' The first nonzero of Cap1, Cap2 and Cap3 wins; if all three are zero the Total keeps
            ' its previous value, and because the method exits here "52A" is not touched.
            If THIS_CONCEPTOS("52").Capturado Then
                If Not THIS_CONCEPTOS("52").Cap1 = 0 Then
                    THIS_CONCEPTOS("52").Total = THIS_CONCEPTOS("52").Cap1
                ElseIf Not THIS_CONCEPTOS("52").Cap2 = 0 Then
                    THIS_CONCEPTOS("52").Total = THIS_CONCEPTOS("52").Cap2
                ElseIf Not THIS_CONCEPTOS("52").Cap3 = 0 Then
                    THIS_CONCEPTOS("52").Total = THIS_CONCEPTOS("52").Cap3
                End If
                Exit Function
            End If

            ' The comparison always uses SalarioMinimoDf whatever AplicaUma says, and this early
            ' exit also leaves "52A" as it was.
            If THIS_TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                THIS_CONCEPTOS("52").Total = 0
                Exit Function
            End If

            Dim SARI As Double = (THIS_CONCEPTOS("DIAS").Total * THIS_CONCEPTOS("21").Total + THIS_CONCEPTOS("30").Total) / 365
            Dim SUBC As Double = (THIS_CONCEPTOS("10").Total + THIS_CONCEPTOS("19").Total + THIS_CONCEPTOS("18").Total + THIS_CONCEPTOS("17").Total + THIS_CONCEPTOS("45").Total) / THIS_TRABAJADOR.DiasTrabajados
            ' From here SUBC holds the integrated daily wage, which is the base of the three parts
            ' that scale with salary.
            SUBC = THIS_TRABAJADOR.SueldoIntegrado

            Dim FiltroPorcIMSS As String = "FECHA<='" & Now & "'"
            ' Only rows dated up to the current moment qualify, and the descending sort puts the
            ' latest effective rates at index 0.
            Dim SeleccionadosPorcIMS() As DataRow = dbPORCIMSS.Select(FiltroPorcIMSS, "FECHA DESC")
            Dim PORCENTAJE_CUOTA_PATRONAL As Double
            Dim bPorcIMSS As DataRow
            Dim PORCENTAJE_DENTRO_DE_LOS_PARAMETROS_PERMITIDOS As Double
            Dim PORCENTAJE_ENFERM_MATERN_PRESTACIONES_ESPECIE As Double
            Dim PORCENTAJE_ENFERM_MATERN_PRATN As Double
            Dim PORCENTAJE_INVALIDEZ_VIDA_PATRAN As Double
            Dim MONTO_MAXIMO_ENFERM_MATERN_PRESTAC_ESPECIE_A As Integer
            Dim MONTO_MAXIMO_INVALIDEZ_VIDA_TRABAJADOR As Integer
            ' With no qualifying row every rate and cap stays 0, so each of the five parts below
            ' comes out as 0 and the total is 0.
            If SeleccionadosPorcIMS.Length > 0 Then
                ' Columns cpt, pdt, crpt, ivt and cvt hold percentages that are divided by 100
                ' below, while cvst and ivst are whole multiples of the base that cap the salary
                ' in the two quota parts; a DBNull in any column becomes 0.
                bPorcIMSS = SeleccionadosPorcIMS(0)
                '@CUOTA_PATRONAL, 
                '@PERMITIDO, 
                '@PRESTACION_ESPECIE, 
                '@PRESTACION_DINERO, 
                '@INVALIDEZ_VIDA,
                '@MONTO_MAXIMO_PRESTACION_ESPECIE,
                '@MONTO_MAXIMO_INVALIDEZ_VIDA_TRABAJADOR
                PORCENTAJE_CUOTA_PATRONAL = CDbl(IIf(Not IsDBNull(bPorcIMSS("cpt")), bPorcIMSS("cpt"), 0))
                PORCENTAJE_DENTRO_DE_LOS_PARAMETROS_PERMITIDOS = CDbl(IIf(Not IsDBNull(bPorcIMSS("pdt")), bPorcIMSS("pdt"), 0))
                PORCENTAJE_ENFERM_MATERN_PRESTACIONES_ESPECIE = CDbl(IIf(Not IsDBNull(bPorcIMSS("crpt")), bPorcIMSS("crpt"), 0))
                PORCENTAJE_ENFERM_MATERN_PRATN = CDbl(IIf(Not IsDBNull(bPorcIMSS("ivt")), bPorcIMSS("ivt"), 0))
                PORCENTAJE_INVALIDEZ_VIDA_PATRAN = CDbl(IIf(Not IsDBNull(bPorcIMSS("cvt")), bPorcIMSS("cvt"), 0))
                MONTO_MAXIMO_ENFERM_MATERN_PRESTAC_ESPECIE_A = CInt(IIf(Not IsDBNull(bPorcIMSS("cvst")), bPorcIMSS("cvst"), 0))
                MONTO_MAXIMO_INVALIDEZ_VIDA_TRABAJADOR = CInt(IIf(Not IsDBNull(bPorcIMSS("ivst")), bPorcIMSS("ivst"), 0))
            End If

            ' For example, Dias 12, DPEND 1, DIAS 2 and DPXP 0 give 15 days. When "50" is
            ' captured, Dias already had DIAS and DPXP removed, so this adds them back and the
            ' count equals days worked plus DPEND, apart from rounding.
            Dim DiasPagoEnferMaternidad As Integer = CInt((Dias + THIS_CONCEPTOS("DPEND").Total + THIS_CONCEPTOS("DIAS").Total + THIS_CONCEPTOS("DPXP").Total))
            ' The "DAUS" days are added only to the three salary-proportional parts, not to the
            ' two capped quotas.
            Dim DiasPagoExcedente As Integer = CInt(THIS_CONCEPTOS("DAUS").Total)
            Dim DiasFondoVivienda As Integer = CInt(THIS_CONCEPTOS("DINCAP").Total)
            ' Only the salary above three times the base counts: SUBC 500, base 100, cpt 1.1 and
            ' 15 days give (500 - 300) × 0.011 × 15 = 33, and a wage below three times the base
            ' would give a negative value that the next line turns into 0.
            Dim ExcedenteEnfermedadMaternidad As Double = (SUBC - ValorUma * 3) * (PORCENTAJE_CUOTA_PATRONAL / 100) * (DiasPagoEnferMaternidad + DiasPagoExcedente)
            If ExcedenteEnfermedadMaternidad < 0 Then ExcedenteEnfermedadMaternidad = 0
            ' This part and the next one take the whole SUBC, with no cap and no floor.
            Dim PrestacionDinero As Double = SUBC * (PORCENTAJE_DENTRO_DE_LOS_PARAMETROS_PERMITIDOS / 100) * (DiasPagoEnferMaternidad + DiasPagoExcedente)
            Dim InvalidezVida As Double = SUBC * (PORCENTAJE_ENFERM_MATERN_PRESTACIONES_ESPECIE / 100) * (DiasPagoEnferMaternidad + DiasPagoExcedente)

            Dim CuotaEnferMaternidad As Double
            ' The salary is capped at ivst times the base: with ivst 25 and base 100 the cap is
            ' 2500, so an integrated wage of 3000 is charged as 2500 × ivt% × days, and lower
            ' wages use the wage itself.
            If (THIS_TRABAJADOR.SueldoIntegrado >= (MONTO_MAXIMO_INVALIDEZ_VIDA_TRABAJADOR * ValorUma)) Then
                CuotaEnferMaternidad = (ValorUma * MONTO_MAXIMO_INVALIDEZ_VIDA_TRABAJADOR) * (PORCENTAJE_ENFERM_MATERN_PRATN / 100) * (DiasPagoEnferMaternidad)
            Else
                CuotaEnferMaternidad = (THIS_TRABAJADOR.SueldoIntegrado * (PORCENTAJE_ENFERM_MATERN_PRATN / 100)) * (DiasPagoEnferMaternidad)
            End If

            Dim CuotaInvalidezVida As Double
            ' The same capping is applied with the cvst multiple and the cvt percentage, again
            ' over DiasPagoEnferMaternidad only.
            If (THIS_TRABAJADOR.SueldoIntegrado >= (MONTO_MAXIMO_ENFERM_MATERN_PRESTAC_ESPECIE_A * ValorUma)) Then
                CuotaInvalidezVida = (ValorUma * MONTO_MAXIMO_ENFERM_MATERN_PRESTAC_ESPECIE_A) * (PORCENTAJE_INVALIDEZ_VIDA_PATRAN / 100) * (DiasPagoEnferMaternidad)
            Else
                CuotaInvalidezVida = (THIS_TRABAJADOR.SueldoIntegrado * (PORCENTAJE_INVALIDEZ_VIDA_PATRAN / 100)) * (DiasPagoEnferMaternidad)
            End If

            If ExcedenteEnfermedadMaternidad < 0 Then ExcedenteEnfermedadMaternidad = 0

            ' The parts are summed without rounding.
            THIS_CONCEPTOS("52").Total =
                  ExcedenteEnfermedadMaternidad +
                  PrestacionDinero +
                  InvalidezVida +
                  CuotaEnferMaternidad +
                  CuotaInvalidezVida

            THIS_CONCEPTOS("52A").Total = 0

        Catch ex As Exception
            ' The message names the method, and totals written before the failure stay as they
            ' are.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured nonzero Cap1 is written to both "53" and "45", so the two totals stay equal,
        ' while a captured zero changes neither. Without a capture "53" copies "45", which must
        ' already hold its value for this period.
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If Not .Item("53").Cap1 = 0 Then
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

    Public Function d_53A_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same pattern as concept "53", applied to the "53A" and "45A" pair.
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    If Not .Item("53A").Cap1 = 0 Then
                        .Item("53A").Total = .Item("53A").Cap1
                        .Item("45A").Total = .Item("53A").Cap1
                    End If
                Else
                    .Item("53A").Total = .Item("45A").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Without a capture, "54" and "54A" both take the "42" total; a captured nonzero Cap1 goes
        ' to both instead, and a captured zero leaves both unchanged. mSALDOS and mANUALES are not
        ' read here.
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If Not .Item("54").Cap1 = 0 Then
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

    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim THIS_TRABAJADOR = mTRABAJADOR
            Dim THIS_CONCEPTOS = mCONCEPTOS
            Dim THIS_PERIOD = mPERIODO

            ' A captured concept takes Cap1 as it stands, zero included, with no fallback to Cap2
            ' or Cap3.
            If THIS_CONCEPTOS("55").Capturado Then
                THIS_CONCEPTOS("55").Total = THIS_CONCEPTOS("55").Cap1
            Else
                ' LoadKardexBasico runs on the worker before the shared calculation is called.
                THIS_TRABAJADOR.LoadKardexBasico()
                ' The calculation receives company, worker, payroll type and period keys plus the
                ' "PERC", "51", "51A", "52" and "NOGR" totals, with six zero arguments between
                ' them, so those concepts must be computed before this one.
                THIS_CONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(THIS_TRABAJADOR.ClaveCompania, THIS_TRABAJADOR.Clave,
                                                                                    THIS_PERIOD.TipoNomina, THIS_PERIOD.Clave, THIS_CONCEPTOS("PERC").Total,
                                                                                    THIS_CONCEPTOS("51").Total, THIS_CONCEPTOS("51A").Total, THIS_CONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, THIS_CONCEPTOS("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes "56" from the worker's TipoCredito: types 1 and 4 charge a percentage of the
        ' integrated wage, type 2 prorates a monthly amount, and type 3 charges a multiple of a
        ' daily value spread over the bimester's days. A captured Cap1 is taken as it stands, and
        ' Tipo_mov_infonavit equal to 1 clears the deduction.
        Try
            Dim THIS_TRABAJADOR = mTRABAJADOR
            Dim THIS_CONCEPTOS = mCONCEPTOS
            Dim THIS_PERIODO = mPERIODO
            Dim CONCEPTO As CLS_CONCEPTO
            Dim Bimestral As Integer = THIS_PERIODO.Dias
            Dim BimUMA As Double
            Dim Encontrados() As DataRow
            Dim FactorDiasMes As Double
            Dim DiasCotizados As Double
            Dim VALOR_UMA As Double
            Dim Porcentaje As Double = 0
            Dim Contador_FaltasIM As Integer = 0
            Dim Contador_IncIM As Integer = 0
            Dim Criterio As String
            Dim RegistrosenKardex() As DataRow
            Dim Adelantos As Boolean = False

            Bimestral = 15
            ' FactorDiasMes is the length of the period's starting month, for example 30 or 31,
            ' and divides the monthly amount for type 2 credits.
            FactorDiasMes = System.DateTime.DaysInMonth(THIS_PERIODO.FechaInicial.Year, THIS_PERIODO.FechaInicial.Month)

            '***19/10/2005****
            DiasCotizados = THIS_TRABAJADOR.DiasTrabajados - (THIS_CONCEPTOS("DIAS").Total + THIS_CONCEPTOS("DPXP").Total)
            ' DiasCotizados removes the "DIAS" and "DPXP" days, but each formula below adds them
            ' back together with "DPEND", so with 15 days worked and DPEND 1 every formula
            ' multiplies by 16.
            If THIS_CONCEPTOS("56").Capturado Then
                THIS_CONCEPTOS("56").Total = THIS_CONCEPTOS("56").Cap1
            Else
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    ' The filter matches the worker's rows whose fha194 lies between the period's
                    ' cut dates, both ends included, and whose tipo is F, S, P or X; the number of
                    ' matches goes into Contador_FaltasIM.
                    Criterio = "(cve146='" + THIS_TRABAJADOR.Clave + "') and " & _
                        "(fha194>='" & Format(THIS_PERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and " & _
                        "fha194<='" & Format(THIS_PERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')" & _
                        " and (tipo='" & "F" & "' or tipo='" & "S" & "' or tipo='" & "P" & "' or tipo='" & "X" & "')"
                    RegistrosenKardex = gdtFALTAS.Select(Criterio)
                    Contador_FaltasIM = RegistrosenKardex.Length
                    ' Incapacity rows for the worker dated between the same cut dates are counted
                    ' into Contador_IncIM.
                    Criterio = "(CLAVE_TRABAJADOR = '" + THIS_TRABAJADOR.Clave + "') and " & _
                            "(fecha>='" & Format(THIS_PERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and " & _
                            "fecha<='" & Format(THIS_PERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                    'inc contiene la informacion de las incapacidades que emitio la compaña 
                    RegistrosenKardex = gdtINCAPACIDADES.Select(Criterio)
                    Contador_IncIM = RegistrosenKardex.Length

                    ' Adelantos is set when the last movement is "A" or "R" and its date falls
                    ' within the period, both ends included.
                    If (THIS_TRABAJADOR.UltimoMovimiento = "A" Or THIS_TRABAJADOR.UltimoMovimiento = "R") And (THIS_TRABAJADOR.FechaUltimoMov >= THIS_PERIODO.FechaInicial And THIS_TRABAJADOR.FechaUltimoMov <= THIS_PERIODO.FechaFinal) Then
                        Adelantos = True
                    End If

                    ' A TipoCredito outside 1 to 4 matches no branch and leaves the "56" total as
                    ' it was.
                    If THIS_TRABAJADOR.TipoCredito = 1 Or THIS_TRABAJADOR.TipoCredito = 4 Then
                        ' Credits granted on or before the fixed cutoff date take their percentage
                        ' from the range table, and later ones use ValorCredito directly as the
                        ' percentage.
                        If THIS_TRABAJADOR.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                            VALOR_UMA = IIf(THIS_CONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' BimUMA expresses the integrated wage in multiples of the base, for
                            ' example 450 / 100 = 4.5, which selects the row with Rango_inferior <
                            ' 4.5 and Rango_superior >= 4.5.
                            BimUMA = (THIS_TRABAJADOR.SueldoIntegrado / VALOR_UMA)
                            Encontrados = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " + CStr(BimUMA) + " AND " + "Rango_superior >= " + CStr(BimUMA))
                            If Encontrados.Length > 0 Then
                                ' A ValorCredito of 20, 25 or 30 picks the matching column, and
                                ' any other value is used as the percentage itself. When no range
                                ' row matches, Porcentaje stays 0 and the total is 0.
                                If THIS_TRABAJADOR.ValorCredito = 20 Then
                                    Porcentaje = Encontrados(0).Item("20%")
                                ElseIf THIS_TRABAJADOR.ValorCredito = 25 Then
                                    Porcentaje = Encontrados(0).Item("25%")
                                ElseIf THIS_TRABAJADOR.ValorCredito = 30 Then
                                    Porcentaje = Encontrados(0).Item("30%")
                                Else : Porcentaje = THIS_TRABAJADOR.ValorCredito
                                End If
                            End If
                            ' For example, Porcentaje 20, integrated wage 450 and 16 days give 20
                            ' × 450 × 16 / 100 = 1440.
                            THIS_CONCEPTOS("56").Total = Porcentaje * (THIS_TRABAJADOR.SueldoIntegrado * (DiasCotizados + THIS_CONCEPTOS("DPEND").Total + THIS_CONCEPTOS("DIAS").Total + THIS_CONCEPTOS("DPXP").Total)) / 100
                        Else
                            THIS_CONCEPTOS("56").Total = THIS_TRABAJADOR.ValorCredito * (THIS_TRABAJADOR.SueldoIntegrado * (DiasCotizados + THIS_CONCEPTOS("DPEND").Total + THIS_CONCEPTOS("DIAS").Total + THIS_CONCEPTOS("DPXP").Total)) / 100
                        End If
                    ElseIf THIS_TRABAJADOR.TipoCredito = 2 Then
                        ' For example, ValorCredito 3000 in a 30-day month over 16 days gives 3000
                        ' / 30 × 16 = 1600.
                        THIS_CONCEPTOS("56").Total = ((THIS_TRABAJADOR.ValorCredito / FactorDiasMes) * (DiasCotizados + THIS_CONCEPTOS("DPEND").Total + THIS_CONCEPTOS("DIAS").Total + THIS_CONCEPTOS("DPXP").Total))

                    ElseIf THIS_TRABAJADOR.TipoCredito = 3 Then
                        '19/11/2021
                        If gPARAMS02.FactorSubcidio > 0 Then
                            Dim factorsubsidio As Double = gPARAMS02.FactorSubcidio
                            THIS_CONCEPTOS("56").Total = factorsubsidio * mTRABAJADOR.ValorCredito * 2 / THIS_PERIODO.Dias_Bim * (DiasCotizados + THIS_CONCEPTOS("DPEND").Total + THIS_CONCEPTOS("DIAS").Total + THIS_CONCEPTOS("DPXP").Total)
                        Else

                        ' Otherwise the same formula runs with the base chosen by AplicaUma.
                        VALOR_UMA = IIf(THIS_CONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim DiasBim2 As Integer = DiasBimestre_(THIS_PERIODO.FechaInicial)
                        THIS_CONCEPTOS("56").Total = VALOR_UMA * mTRABAJADOR.ValorCredito * 2 / THIS_PERIODO.Dias_Bim * (DiasCotizados + THIS_CONCEPTOS("DPEND").Total + THIS_CONCEPTOS("DIAS").Total + THIS_CONCEPTOS("DPXP").Total)

                        End If

                    End If
                Else
                    ' A Tipo_mov_infonavit of 1 clears the deduction whatever the credit type.
                    THIS_CONCEPTOS("56").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' No Capturado check is made: the first nonzero of Cap1, Cap2 and Cap3 wins, and if all
        ' three are zero the Total is left unchanged.
        Try
            With mCONCEPTOS
                If Not .Item("56A").Cap1 = 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf Not .Item("56A").Cap2 = 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf Not .Item("56A").Cap3 = 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'CONCEPTO BAJO EXPLOSION DE PERCEPCIONES

        Try
            ' "56" must already be computed, and any nonzero value of it, whatever its sign,
            ' enables this concept. Without a capture, the fixed PolizaSeguroInfonavit amount is
            ' charged only in periods flagged IsBimestreInicio, and every other case sets 0.
            Dim THIS_TRABAJADOR = mTRABAJADOR
            Dim THIS_PERIODO = mPERIODO
            Dim THIS_CONCEPTOS = mCONCEPTOS
            Dim THIS_CONCEPTOS_ANUALES = mANUALES

            If THIS_CONCEPTOS("56").Total <> 0 Then 'AQUI DEBE DE SER POSITIVO
                ' When all three captures are zero the final Else copies Cap1, which sets the
                ' total to 0.
                If THIS_CONCEPTOS("56B").Capturado Then
                    If Not THIS_CONCEPTOS("56B").Cap1 = 0 Then
                        THIS_CONCEPTOS("56B").Total = THIS_CONCEPTOS("56B").Cap1
                    ElseIf Not THIS_CONCEPTOS("56B").Cap2 = 0 Then
                        THIS_CONCEPTOS("56B").Total = THIS_CONCEPTOS("56B").Cap2
                    ElseIf Not THIS_CONCEPTOS("56B").Cap3 = 0 Then
                        THIS_CONCEPTOS("56B").Total = THIS_CONCEPTOS("56B").Cap3
                    Else
                        THIS_CONCEPTOS("56B").Total = THIS_CONCEPTOS("56B").Cap1
                    End If
                Else


                    If THIS_PERIODO.IsBimestreInicio And THIS_CONCEPTOS("56").Total <> 0 Then 'AQUI DEBE DE SER POSITIVO

                        THIS_CONCEPTOS("56B").Total = gPARAMS02.PolizaSeguroInfonavit

                    Else
                        THIS_CONCEPTOS("56B").Total = 0
                    End If
                    Exit Function
                End If
            Else
                ' A zero "56" clears this concept even when an amount was captured.
                THIS_CONCEPTOS("56B").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A set Capturado flag makes Cap1 win even when it is zero, so a captured concept
                ' with only Cap2 filled ends with a total of 0.
                If Not .Item("57").Cap1 = 0 Or .Item("57").Capturado Then
                    .Item("57").Total = .Item("57").Cap1
                ElseIf Not .Item("57").Cap2 = 0 Then
                    .Item("57").Total = .Item("57").Cap2
                ElseIf Not .Item("57").Cap3 = 0 Then
                    .Item("57").Total = .Item("57").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function


    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CONCEPTO MANUAL
        Try
            ' A captured concept takes Cap1 or 0. Without a capture, the fixed CuotaSindicalMonto
            ' is charged only to worker types "SA" and "SB" after trimming, and any other type
            ' keeps its existing total.
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If Not .Item("58").Cap1 = 0 Then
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

    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'CONCEPTO BAJO EXPLOSION DE PERCEPCIONES
        'CONCEPTO MANUAL
        '58A
        Try
            ' Without a capture, InscripcionSindical is charged when the last movement is "A" in
            ' any case, the worker type is "SA" or "SB", and either the movement date falls within
            ' the period or "DPEND" is positive.
            Dim THIS_CONCEPTOS = mCONCEPTOS
            Dim THIS_CONCEPTOS_ANUALES = mANUALES
            If THIS_CONCEPTOS("58A").Capturado Then
                If Not THIS_CONCEPTOS("58A").Cap1 = 0 Then
                    THIS_CONCEPTOS("58A").Total = THIS_CONCEPTOS("58A").Cap1
                Else
                    THIS_CONCEPTOS("58A").Total = 0
                End If
            Else
                ' Inside the last parentheses And binds tighter than Or, so the check reads (date
                ' within period) Or (DPEND > 0). If no condition holds, the total is left
                ' unchanged.
                If (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") _
                   And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or
                        THIS_CONCEPTOS("DPEND").Total > 0) Then
                    THIS_CONCEPTOS("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    Public Function d_58B_CUOTA_SIND_EXT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'CONCEPTO BAJO EXPLOSION DE PERCEPCIONES
        'CONCEPTO MANUAL
        '58B
        Try
            ' Without a capture, a fixed 2.5 is charged when CategoriaFactor starts with "S";
            ' otherwise the total is left unchanged.
            Dim THIS_CONCEPTOS = mCONCEPTOS
            Dim THIS_CONCEPTOS_ANUALES = mANUALES
            If THIS_CONCEPTOS("58B").Capturado Then
                If Not THIS_CONCEPTOS("58B").Cap1 = 0 Then
                    THIS_CONCEPTOS("58B").Total = THIS_CONCEPTOS("58B").Cap1
                Else
                    THIS_CONCEPTOS("58B").Total = 0
                End If
            Else
                If Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                    THIS_CONCEPTOS("58B").Total = 2.5
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_SIND_EXT_ : " & ex.Message)
        End Try
    End Function


    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim THIS_CONCEPTOS = mCONCEPTOS
            Dim THIS_TRABAJADOR = mTRABAJADOR
            Dim THIS_PERIODO = mPERIODO
            Dim VALOR_UMA As Double
            Dim DiasTrabajados As Integer
            VALOR_UMA = IIf(THIS_CONCEPTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The threshold is 2.4 times the base, for example 240 when the base is 100.
            Dim VALOR_COMEDOR = VALOR_UMA * 2 * 1.2

            If THIS_CONCEPTOS("59").Capturado Then
                If Not THIS_CONCEPTOS("59").Cap1 = 0 Then
                    THIS_CONCEPTOS("59").Total = THIS_CONCEPTOS("59").Cap1
                Else
                    THIS_CONCEPTOS("59").Total = 0
                End If
            Else
                ' A daily wage above the threshold with DescuentoComedor on charges 0.2 × base per
                ' day over DVIG plus DPEND days, for example 100 × 0.2 × 15 = 300; every other
                ' case leaves the total unchanged.
                If THIS_TRABAJADOR.SueldoDiario > VALOR_COMEDOR Then

                    If gPARAMS02.DescuentoComedor Then
                        DiasTrabajados = CInt(THIS_CONCEPTOS("DVIG").Total + THIS_CONCEPTOS("DPEND").Total)
                        THIS_CONCEPTOS("59").Total = VALOR_UMA * 0.2 * DiasTrabajados
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function


    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' First nonzero of Cap1, Cap2 and Cap3, with no Capturado check; all zero leaves the
            ' total unchanged.
            With mCONCEPTOS
                If Not .Item("60A").Cap1 = 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf Not .Item("60A").Cap2 = 0 Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf Not .Item("60A").Cap3 = 0 Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Same capture precedence as "60A": the first nonzero of Cap1, Cap2 and Cap3, or an
            ' unchanged total when all are zero.
            With mCONCEPTOS
                If Not .Item("60B").Cap1 = 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf Not .Item("60B").Cap2 = 0 Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf Not .Item("60B").Cap3 = 0 Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    Public Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Same capture precedence as "60A", applied to concept "61".
            Dim THIS_TRABAJADOR = mTRABAJADOR
            Dim THIS_CONCEPTOS = mCONCEPTOS
            Dim _FORMULA As Object
            Dim _CUENTA As String
            With THIS_CONCEPTOS
                If Not .Item("61").Cap1 = 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf Not .Item("61").Cap2 = 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf Not .Item("61").Cap3 = 0 Then
                    .Item("61").Total = .Item("61").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
