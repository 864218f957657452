' Computes payroll deduction concepts: the IMSS contribution (52), vouchers (53), union dues (53B,
' 53C, 58, 58A), savings fund (54), alimony (55) and INFONAVIT credit amounts (56, 56A, 56C). Each
' method reads concept totals by code from the shared concept collection and writes the Total of
' its own code, sometimes also a companion code such as DNOM, 45, 54A or 52D. Because methods read
' totals that others write (53 overwrites 45, 55 reads 52, 53 reads 45 and 45A), callers must run
' them in dependency order. Captured values (Capturado, Cap1..Cap3) generally override the
' calculated path. Rates and day rows come from global tables and gPARAMS02, and exceptions are
' shown in a message box rather than raised.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.OleDb
Imports ZALBENO.MOD_CALENDARIO

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Calculates concept 52 from the worker's integrated salary, the period's day concepts and the
    ''' newest dbPORCIMSS rate row, as five parts summed into one total. It also clears 52A and may
    ''' mirror 52 into 52D.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DIASMAX As Integer
        Dim DAUSMAX As Integer
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim DIAS As Integer
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim DIASPeriodoCompleto As Integer
        Dim LocalPatronalMovimiento As Double
        Dim LocalPatronalMovimientoB As Double
        Dim PatronalMovimiento As Double
        Dim PatronalMovimientoB As Double
        Dim p_52_Imss As Double
        Dim DIASAUSENTISMO As Integer
        Dim DIASPRIMERO2S As Integer
        Dim DIASMENORES2S As Integer
        Dim DIASMENORES3S As Integer
        Dim DIASMENORES4S As Integer
        Dim DIASCOTIZADOS As Integer
        Dim DIASINCAPACIDAD As Integer
        Dim DIASFALTAS As Integer
        Dim SUELDOINTEGRADO As Double
        Dim PORCENTAJEPRIMERO2S As Double
        Dim PORCENTAJEPRIMERO3S As Double
        Dim PORCENTAJEPRIMERO4S As Double
        Dim VAL_TO_CALCULATES_PCT As Double
        Dim VAL_TO_CALCULATES_CUOTA As Double
        Dim VST_TO_CALCULATES_CUOTA As Integer
        Dim VST_TO_CALCULATES_PCT As Integer
        Dim CONCEPT_49 As CLS_CONCEPTO
        Dim CONCEPT_DNOM As CLS_CONCEPTO
        Dim DIASPrimas3S As Integer
        Dim DIASPrimas4S As Integer
        Dim PROMEDIO_INF As Double
        Dim PrimaVacacional As Double
        Dim SMDF As Double
        Dim SMSF As Double
        Dim DIASAjustePF As Integer

        Try
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            ANUALES = mANUALES

            ' SMDF is the base for every salary threshold below: the eligibility cutoff, the
            ' excess-over-three-multiples part and the two capped bases.
            SMDF = gPARAMS02.SalarioMinimoDf
            SMSF = GetSalarioMinimo_(TRABAJADOR, PERIODO)

            ' Days in the calendar month of the period start, e.g. a period starting on 16 January
            ' gives 31; used only to decide the one-day adjustment below.
            DIASPeriodoCompleto = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            DIASAUSENTISMO = ANUALES("DAUS").AcumuladoMensual
            DIASAUSENTISMO = DIASAUSENTISMO - (ANUALES("DINCAP").AcumuladoMensual + ANUALES("DIASM").AcumuladoMensual + ANUALES("DIAST").AcumuladoMensual)

            If DAUSMAX >= 7 Then
                DIASAUSENTISMO = DIASAUSENTISMO - 7
            Else
                DIASAUSENTISMO = 0
            End If

            ' Period absence days minus the incapacity-type concepts DINCAP, DIASM and DIAST, e.g.
            ' DAUS 5 with DINCAP 3 gives 2 plain absence days.
            DIAS = CONCEPTOS("DAUS").Total
            DIAS = DIAS - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)

            DIASMAX = DIASAUSENTISMO + DIAS
            DIASMAX = IIf(DIASMAX < 0, 0, DIASMAX)
            ' Sum of the period's paid-day concepts; the day counts below are built from it.
            DIASPRIMERO2S = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPXP").Total

            DIASAjustePF = 0
            ' Adds one day only for a 31-day month when the category starts with Q, the period
            ' closes the month, the worker type starts with C and PagoConfianza is on. VB's And
            ' evaluates every operand, so a null TipoTrabajador throws even when an earlier test
            ' is false.
            If DIASPeriodoCompleto = 31 And Mid$(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid$(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DIASAjustePF = 1
            End If

            CONCEPT_49 = mCONCEPTOS("52")
            ' Day multipliers for the five parts. With 15 paid days, DAUS 2 and no incapacity:
            ' DIASPrimas3S, DIASPrimas4S and DIASMENORES3S are 17, DIASMENORES4S and DIASMENORES2S
            ' are 15. With DAUS 3 and DINCAP 3, DIAS is already 0 and the subtraction here gives
            ' 15 + 0 - 3 = 12. None of these counts is floored at 0.
            DIASPrimas3S = DIASPRIMERO2S + DIAS - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            DIASPrimas4S = DIASPRIMERO2S + DIAS - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)

            DIASMENORES3S = DIASPRIMERO2S + DIAS - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            DIASMENORES4S = DIASPRIMERO2S - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            DIASMENORES2S = DIASPRIMERO2S - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)

            ' For a captured amount, the first nonzero of Cap1, Cap2, Cap3 becomes the total, and
            ' only Cap1 is also added to DNOM. E.g. Cap1 0 and Cap2 120 give 52 = 120 with DNOM
            ' unchanged. All three zero gives 0.
            If CONCEPT_49.Capturado Then

                If CONCEPT_49.Cap1 <> 0 Then
                    CONCEPT_49.Total = CONCEPT_49.Cap1
                    CONCEPT_DNOM = mCONCEPTOS("DNOM")
                    CONCEPT_DNOM.Total = CONCEPT_DNOM.Total + CONCEPT_49.Cap1
                ElseIf CONCEPT_49.Cap2 <> 0 Then
                    CONCEPT_49.Total = CONCEPT_49.Cap2
                ElseIf CONCEPT_49.Cap3 <> 0 Then
                    CONCEPT_49.Total = CONCEPT_49.Cap3
                Else
                    CONCEPT_49.Total = 0
                End If
            Else
                ' Salaries under the fixed multiple of SMDF set 52 to 0 and skip the rate lookup
                ' and the 52A/52D updates, so those keep their earlier values.
                If TRABAJADOR.SueldoIntegrado < (SMDF * 1.0452) Then
                    CONCEPTOS("52").Total = 0
                Else
                    PrimaVacacional = ((CONCEPTOS("DVAC").Total * CONCEPTOS("21").Total) + CONCEPTOS("30").Total) / 365
                    PROMEDIO_INF = (CONCEPTOS("10").Total + CONCEPTOS("19").Total + CONCEPTOS("18").Total + CONCEPTOS("17").Total + CONCEPTOS("45").Total) / (DIASPRIMERO2S)

                    SUELDOINTEGRADO = TRABAJADOR.SueldoIntegrado

                    'Calculo de Porcentajes sobre tabla
                    Dim ROWs = dbPORCIMSS.Select("FECHA<=#" & PERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    ' The rate row is the newest dbPORCIMSS row dated up to the period start, so
                    ' recalculating an old period uses the rates that applied to that period.
                    ' If no row matches, every rate and multiple stays 0 and concept 52 comes out
                    ' as 0.
                    If ROWs.Length > 0 Then
                        ' ROWs is sorted by FECHA descending, so the first element is the latest
                        ' applicable rate row.
                        Dim ROW = ROWs(0)
                        ' Each column falls back to 0 when DBNull, because assigning DBNull to a
                        ' Double would throw. The two multiples (cvst, ivst) go into Integer
                        ' variables, so fractional values are rounded to whole numbers.
                        PORCENTAJEPRIMERO3S = IIf(Not IsDBNull(ROW("cpt")), ROW("cpt"), 0)
                        PORCENTAJEPRIMERO2S = IIf(Not IsDBNull(ROW("pdt")), ROW("pdt"), 0)
                        PORCENTAJEPRIMERO4S = IIf(Not IsDBNull(ROW("crpt")), ROW("crpt"), 0)
                        VAL_TO_CALCULATES_PCT = IIf(Not IsDBNull(ROW("ivt")), ROW("ivt"), 0)
                        VAL_TO_CALCULATES_CUOTA = IIf(Not IsDBNull(ROW("cvt")), ROW("cvt"), 0)
                        VST_TO_CALCULATES_CUOTA = IIf(Not IsDBNull(ROW("cvst")), ROW("cvst"), 0)
                        VST_TO_CALCULATES_PCT = IIf(Not IsDBNull(ROW("ivst")), ROW("ivst"), 0)
                    End If

                    DIASCOTIZADOS = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("SEPD").Total + DIASAjustePF + CONCEPTOS("DPXP").Total
                    DIASINCAPACIDAD = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total
                    If PERIODO.Categoria = "QUINCENAL" And DIASINCAPACIDAD >= 15 Then DIASCOTIZADOS = DIASCOTIZADOS - DIASAjustePF
                    DIASFALTAS = CONCEPTOS("DAUS").Total - DIASINCAPACIDAD
                    DIASCOTIZADOS = IIf(DIASCOTIZADOS <= 0, 0, DIASCOTIZADOS)
                    DIASINCAPACIDAD = IIf(DIASINCAPACIDAD <= 0, 0, DIASINCAPACIDAD)
                    DIASFALTAS = IIf(DIASFALTAS <= 0, 0, DIASFALTAS)
                    If DIASCOTIZADOS < DIASINCAPACIDAD + DIASFALTAS Then DIASINCAPACIDAD = 0

                    ' Excess part: only the salary above three times SMDF is charged, and a
                    ' negative result is clamped to 0. E.g. salary 500, SMDF 100, cpt 1.1 and 15
                    ' days give (500 - 300) * 0.011 * 15 = 33. A salary at or below 300 gives 0.
                    p_52_Imss = (SUELDOINTEGRADO - (SMDF * 3)) * (PORCENTAJEPRIMERO3S / 100) * DIASPrimas3S
                    If p_52_Imss < 0 Then p_52_Imss = 0
                    ' Two uncapped parts on the full integrated salary: pdt% over DIASPrimas4S and
                    ' crpt% over DIASMENORES3S.
                    PatronalMovimiento = (SUELDOINTEGRADO * (PORCENTAJEPRIMERO2S / 100)) * DIASPrimas4S
                    PatronalMovimientoB = (SUELDOINTEGRADO * (PORCENTAJEPRIMERO4S / 100)) * DIASMENORES3S
                    ' Capped part: at or above ivst times SMDF, the base is fixed at that cap.
                    ' E.g. SMDF 100, ivst 25 and salary 3000 give base 2500. With ivt 1.125 and 15
                    ' days that is 2500 * 0.01125 * 15 = 421.875. Below the cap, the real salary
                    ' is used.
                    If TRABAJADOR.SueldoIntegrado >= (VST_TO_CALCULATES_PCT * SMDF) Then
                        LocalPatronalMovimiento = SMDF * VST_TO_CALCULATES_PCT * (VAL_TO_CALCULATES_PCT / 100) * DIASMENORES4S
                    Else
                        LocalPatronalMovimiento = (TRABAJADOR.SueldoIntegrado * (VAL_TO_CALCULATES_PCT / 100) * DIASMENORES4S)
                    End If

                    ' Same capping rule as above, but with cvst as the multiple, cvt as the rate
                    ' and DIASMENORES2S as the days.
                    If TRABAJADOR.SueldoIntegrado >= (VST_TO_CALCULATES_CUOTA * SMDF) Then
                        LocalPatronalMovimientoB = SMDF * VST_TO_CALCULATES_CUOTA * (VAL_TO_CALCULATES_CUOTA / 100) * DIASMENORES2S
                    Else
                        LocalPatronalMovimientoB = (TRABAJADOR.SueldoIntegrado * (VAL_TO_CALCULATES_CUOTA / 100) * DIASMENORES2S)
                    End If

                    If p_52_Imss < 0 Then p_52_Imss = 0
                    ' Concept 52 is the sum of the excess part, the two uncapped parts and the two
                    ' capped parts.
                    CONCEPTOS("52").Total = p_52_Imss + PatronalMovimiento + PatronalMovimientoB + LocalPatronalMovimiento + LocalPatronalMovimientoB

                    '52A
                    CONCEPTOS("52A").Total = 0
                    ' For SAB workers of company 003 or 005 at branch 043, 52D is set to the
                    ' negative of 52, so the pair nets to zero. In every other case 52D is left as
                    ' it was.
                    If TRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                        If (TRABAJADOR.ClaveCompania.Trim = "003" Or TRABAJADOR.ClaveCompania.Trim = "005") And TRABAJADOR.ClaveSucursal.Trim = "043" Then
                            CONCEPTOS("52D").Total = CONCEPTOS("52").Total * -1
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ' Any exception stops the method after a message box, and totals already written stay
            ' in place.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    '53. L37 Vales de Despensa 472.51
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("53").Capturado Then
                CONCEPTOS("53").Total = CONCEPTOS("53").Cap1
                CONCEPTOS("45").Total = CONCEPTOS("53").Cap1
            Else
                CONCEPTOS("53").Total = CONCEPTOS("45").Total + CONCEPTOS("45A").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    '53B. Cuota Sindical B 0.00
    Public Function d_53B_CUOTA_SINDICAL_B_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            If CONCEPTOS("53B").Capturado Then
                If Mid$(PERIODO.Categoria.Trim, 1, 1) = "C" And (TRABAJADOR.ClaveCompania.Trim = "003" Or TRABAJADOR.ClaveCompania.Trim = "005") And TRABAJADOR.ClaveSucursal.Trim = "043" Then
                    'Mes inicial
                    If PERIODO.IsMesInicio Then
                        'Sindicalizados
                        If Mid$(TRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                            CONCEPTOS("53B").Total = CONCEPTOS("53B").Cap1
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_B_ : " & ex.Message)
        End Try
    End Function

    '53C. Cuota Sindical C 0
    Public Function d_53C_CUOTA_SINDICAL_C_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            If CONCEPTOS("53C").Capturado Then
                If Mid$(PERIODO.Categoria.Trim, 1, 1) = "C" And (TRABAJADOR.ClaveCompania.Trim = "003" Or TRABAJADOR.ClaveCompania.Trim = "005") And TRABAJADOR.ClaveSucursal.Trim = "043" Then
                    'Mes inicial
                    If PERIODO.IsMesInicio Then
                        'Sindicalizados
                        If Mid$(TRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                            CONCEPTOS("53C").Total = CONCEPTOS("53C").Cap1
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTA_SINDICAL_C_ : " & ex.Message)
        End Try
    End Function

    '54. Fondo de Ahorro 0
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            ' A captured concept with Cap1 of 0 leaves 54 and 54A unchanged. Otherwise both
            ' receive the same amount: Cap1 when captured, or concept 42's total when not.
            If CONCEPTOS("54").Capturado Then
                If CONCEPTOS("54").Cap1 <> 0 Then
                    CONCEPTOS("54").Total = CONCEPTOS("54").Cap1
                    CONCEPTOS("54A").Total = CONCEPTOS("54").Cap1
                End If
            Else
                CONCEPTOS("54").Total = CONCEPTOS("42").Total
                CONCEPTOS("54A").Total = CONCEPTOS("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    'Pension Alimenticia
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            If CONCEPTOS("55").Capturado Then
                CONCEPTOS("55").Total = CONCEPTOS("55").Cap1
            Else
                ' Called before the shared calculation each time the amount is not captured.
                TRABAJADOR.LoadKardexBasico()
                CONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(TRABAJADOR.ClaveCompania, TRABAJADOR.Clave, PERIODO.TipoNomina, PERIODO.Clave, CONCEPTOS("PERC").Total _
                    , CONCEPTOS("51").Total, CONCEPTOS("51A").Total, CONCEPTOS("52").Total, 0, 0, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    'E6 Descuento INFONAVIT proporcional a los días trabajados 1,879.99  4847.72
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasDescontarBruto As Double
        Dim DiasSumarLiquidos As Double
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim ROWs As Data.DataRow()
        Dim ValorPorcentajePatron As Double
        Dim CONCEPT_40 As CLS_CONCEPTO
        Dim SMSF As Double
        Dim PERIODO As CLS_PERIODO
        Dim PORC_PATRON As Double = 0
        Dim ROWS2 As Data.DataRow()
        Dim strCMD As String
        Dim SalarioMinimo As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim DiasFaltas As Integer
        Dim VSM As Double
        Try
            PERIODO = mPERIODO
            ANUALES = mANUALES
            TRABAJADOR = mTRABAJADOR

            DiasSumarLiquidos = Date.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)
            CONCEPT_40 = mCONCEPTOS("56")
            If CONCEPT_40.Capturado Then
                If CONCEPT_40.Cap1 <> 0 Then
                    CONCEPT_40.Total = CONCEPT_40.Cap1
                ElseIf CONCEPT_40.Cap2 <> 0 Then
                    CONCEPT_40.Total = CONCEPT_40.Cap2
                ElseIf CONCEPT_40.Cap3 <> 0 Then
                    CONCEPT_40.Total = CONCEPT_40.Cap3
                Else
                    CONCEPT_40.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        If mTRABAJADOR.InfonavitProporcional Then
                            ' In proportional mode, each matching fault row (types F, O, P, R, S)
                            ' and each incapacity row (I, M, T) from the credit start to the
                            ' period end removes one day. E.g. DiasCalculoInfonavit 30 with 2
                            ' faults and 1 incapacity gives 27. The result is floored at 0.
                            DiasDescontarBruto = mTRABAJADOR.DiasCalculoInfonavit

                            strCMD = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            ROWs = gdtFALTAS.Select(strCMD)
                            DiasFaltas = ROWs.Length

                            strCMD = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            ROWs = gdtINCAPACIDADES.Select(strCMD)
                            DiasFaltas += ROWs.Length

                            DiasDescontarBruto = DiasDescontarBruto - DiasFaltas
                            If DiasDescontarBruto <= 0 Then
                                DiasDescontarBruto = 0
                            End If
                        Else
                            ' In non-proportional mode, the count is the paid-day concepts minus
                            ' DAUS, with no floor at 0.
                            DiasDescontarBruto = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            DiasDescontarBruto -= mCONCEPTOS("DAUS").Total
                        End If

                        DiasSumarLiquidos = mTRABAJADOR.DiasTopeInfonavit

                        ' Types 1 and 4 are percentage credits. For grants on or before the fixed
                        ' date, the percentage comes from the gdtDESCUENTOsINFONAVIT band
                        ' containing VSM, picked by column when ValorCredito is 20, 25 or 30.
                        ' Later grants use ValorCredito directly.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            If TRABAJADOR.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                                SMSF = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                                VSM = TRABAJADOR.SueldoIntegrado / SMSF

                                ' Bands are half-open: lower < VSM <= upper. If no band matches,
                                ' PORC_PATRON stays 0 and 56 becomes 0.
                                ROWS2 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & VSM & " AND Rango_superior >= " & VSM)

                                If ROWS2.Length > 0 Then
                                    If TRABAJADOR.ValorCredito = 20 Then
                                        PORC_PATRON = ROWS2(0).Item("20%")
                                    ElseIf TRABAJADOR.ValorCredito = 25 Then
                                        PORC_PATRON = ROWS2(0).Item("25%")
                                    ElseIf TRABAJADOR.ValorCredito = 30 Then
                                        PORC_PATRON = ROWS2(0).Item("30%")
                                    Else
                                        PORC_PATRON = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                PORC_PATRON = mTRABAJADOR.ValorCredito
                            End If

                            ' E.g. 25%, salary 400 and 27 days give 25 * (400 * 27) / 100 = 2700.
                            CONCEPT_40.Total = PORC_PATRON * (mTRABAJADOR.SueldoIntegrado * DiasDescontarBruto) / 100
                            ValorPorcentajePatron = mTRABAJADOR.SueldoIntegrado * DiasSumarLiquidos * (PORC_PATRON / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 treats ValorCredito as a monthly amount over 30 days, e.g.
                            ' 1500 / 30 * 27 = 1350.
                            CONCEPT_40.Total = mTRABAJADOR.ValorCredito / 30 * DiasDescontarBruto

                            ValorPorcentajePatron = mTRABAJADOR.ValorCredito
                            ValorPorcentajePatron = ValorPorcentajePatron / 30 * DiasSumarLiquidos
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            SalarioMinimo = gPARAMS02.SalarioMinimoDf
                            ' Type 3 treats ValorCredito as a multiple of SalarioMinimoDf, e.g.
                            ' 100 * 20 / 30 * 27 = 1800.
                            CONCEPT_40.Total = SalarioMinimo * mTRABAJADOR.ValorCredito / 30 * DiasDescontarBruto

                            ValorPorcentajePatron = SalarioMinimo * mTRABAJADOR.ValorCredito
                            ValorPorcentajePatron = ValorPorcentajePatron / 30 * DiasSumarLiquidos
                        End If
                    End If
                Else
                    CONCEPT_40.Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado: the first nonzero of Cap1, Cap2, Cap3 becomes 56A's total. If all three
    ''' are zero, the total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("56A").Cap1 <> 0 Then
                CONCEPTOS("56A").Total = CONCEPTOS("56A").Cap1
            ElseIf CONCEPTOS("56A").Cap2 <> 0 Then
                CONCEPTOS("56A").Total = CONCEPTOS("56A").Cap2
            ElseIf CONCEPTOS("56A").Cap3 <> 0 Then
                CONCEPTOS("56A").Total = CONCEPTOS("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    'Descuento Complemento Infonavit
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("56C").Cap1 <> 0 Then
                CONCEPTOS("56C").Total = CONCEPTOS("56C").Cap1
            ElseIf CONCEPTOS("56C").Cap2 <> 0 Then
                CONCEPTOS("56C").Total = CONCEPTOS("56C").Cap2
            ElseIf CONCEPTOS("56C").Cap3 <> 0 Then
                CONCEPTOS("56C").Total = CONCEPTOS("56C").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 58 takes Cap1 or 0. Otherwise only workers whose trimmed CategoriaFactor is
    ''' exactly S and whose concept 01 is positive are charged, and all others keep the previous
    ''' total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Try
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            If CONCEPTOS("58").Capturado Then
                If CONCEPTOS("58").Cap1 <> 0 Then
                    CONCEPTOS("58").Total = CONCEPTOS("58").Cap1
                Else
                    CONCEPTOS("58").Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS("01").Total > 0 Then

                    ' The listed company and branch pairs pay half of SalarioMinimoZona every
                    ' period. Company 004 branch 025 pays CuotaSindicalMonto every period. Every
                    ' other pair pays it only in month-closing periods.
                    If (mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.ClaveSucursal.Trim = "041") Or (mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.ClaveSucursal.Trim = "042") Or (mTRABAJADOR.ClaveCompania.Trim = "005" And (mTRABAJADOR.ClaveSucursal.Trim = "036" Or mTRABAJADOR.ClaveSucursal.Trim = "039")) Then
                        CONCEPTOS("58").Total = gPARAMS02.SalarioMinimoZona / 2

                    ElseIf mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.ClaveSucursal.Trim = "025" Then
                        CONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto

                    Else
                        If PERIODO.IsMesFin Then CONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    'Cuota Sindical INSCRIPCION 58A
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("58A").Capturado Then
                If CONCEPTOS("58A").Cap1 <> 0 Then
                    CONCEPTOS("58A").Total = CONCEPTOS("58A").Cap1
                Else
                    CONCEPTOS("58A").Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                    CONCEPTOS("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
