' Computes payroll deductions for one worker and one period by writing totals into entries of a
' shared concept collection keyed by code strings such as "52", "56" or "60A". Each method reads
' earlier entries (day counts, perceptions, other deductions) from that collection, plus global
' parameters in gPARAMS02 and lookup tables. Callers must therefore fill the entries a method
' reads before calling it; for example, the pension method reads "52" and "51A", and the savings
' fund copies "42". Most methods first honour a captured value and only otherwise compute a
' figure. Each method catches its own errors and shows them in a message box, so totals set before
' a failure stay as they were.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_NASAF
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the social security deduction "52" and its capped subtotal "52A" from the
    ''' integrated salary, several day counts and the dated rate table dbPORCIMSS, and writes them
    ''' into the concept collection.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim per As CLS_PERIODO = mPERIODO
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim anu As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim ValorUmaUtilizado As Double
            ' Picks the reference daily amount: the UMA when concept "52" is flagged "SI",
            ' otherwise the minimum wage. It scales both the three-reference threshold of the fee
            ' and the caps of the disability/life and severance branches below.
            ValorUmaUtilizado = IIf(col.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim ValorSalarioUtilizado As Double = IIf(col.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Days in the calendar month of the period's start, for example 31 for a January
            ' start; only 31 can trigger the extra day added below.
            Dim Dim_Mensual As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim Dias_Faltas_IMSS As Integer
            Dim DiasFaltasAcumuladas As Integer
            Dim DiasFaltasPeriodo As Integer
            Dim DiasCalculoImss As Integer
            Dim DiasFaltantes As Integer
            Dim DiasPrestaciones As Integer
            Dim DiasRetiro As Integer
            Dim DiasFaltantesAjusteBimestral As Integer
            Dim DiasAjusteBimestre As Integer
            Dim DesdeMes As Integer
            Dim aplica As Integer
            ' Accumulated absence days from the annual collection, net of the DINCAP, DIASM and
            ' DIAST day counts so those days are not counted twice.
            DiasFaltasAcumuladas = anu.Item("DAUS").AcumuladoMensual
            DiasFaltasAcumuladas = DiasFaltasAcumuladas - (anu.Item("DINCAP").AcumuladoMensual + anu.Item("DIASM").AcumuladoMensual + anu.Item("DIAST").AcumuladoMensual)
            If aplica >= 7 Then
                DiasFaltasAcumuladas = DiasFaltasAcumuladas - 7
            Else
                DiasFaltasAcumuladas = 0
            End If
            ' Same netting for the current period: DAUS minus DINCAP, DIASM and DIAST. Period
            ' absences are subtracted again further down for the two bimester-adjusted day counts.
            DiasFaltasPeriodo = col.Item("DAUS").Total
            DiasFaltasPeriodo = DiasFaltasPeriodo - (col.Item("DINCAP").Total + col.Item("DIASM").Total + col.Item("DIAST").Total)
            Dias_Faltas_IMSS = DiasFaltasAcumuladas + DiasFaltasPeriodo
            Dias_Faltas_IMSS = IIf(Dias_Faltas_IMSS < 0, 0, Dias_Faltas_IMSS)
            ' The base day count is DVIG plus DPEND. Every per-branch day count starts from it,
            ' and it divides the summed perceptions below.
            DiasCalculoImss = col.Item("DVIG").Total + col.Item("DPEND").Total
            aplica = 0
            ' Adds one day when all of these hold: the month has 31 days, the period category
            ' starts with "Q" or "M", the period closes the month, the worker's factor category is
            ' "C", and PagoConfianza is on. For example, a half-month ending on the 31st with 15
            ' DVIG days gives 16.
            If Dim_Mensual = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And tra.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then aplica = 1
            Dim cl As CLS_CONCEPTO = mCONCEPTOS.Item("52")
            DiasCalculoImss = DiasCalculoImss + aplica
            ' The fee, benefits and retirement branches use the base days minus DINCAP, DIASM and
            ' DIAST. The disability/life and severance branches also subtract the period's
            ' absences. With 16 base days, 2 incapacity days and 1 absence, the first three get 14
            ' and the last two get 13.
            DiasFaltantes = DiasCalculoImss - (col.Item("DINCAP").Total + col.Item("DIASM").Total + col.Item("DIAST").Total)
            DiasPrestaciones = DiasCalculoImss - (col.Item("DINCAP").Total + col.Item("DIASM").Total + col.Item("DIAST").Total)
            DiasRetiro = DiasCalculoImss - (col.Item("DINCAP").Total + col.Item("DIASM").Total + col.Item("DIAST").Total)
            DiasFaltantesAjusteBimestral = DiasCalculoImss - DiasFaltasPeriodo - (col.Item("DINCAP").Total + col.Item("DIASM").Total + col.Item("DIAST").Total)
            DiasAjusteBimestre = DiasCalculoImss - DiasFaltasPeriodo - (col.Item("DINCAP").Total + col.Item("DIASM").Total + col.Item("DIAST").Total)
            ' Negative day counts become zero, so no branch can contribute a negative amount.
            DiasFaltantes = IIf(DiasFaltantes < 0, 0, DiasFaltantes)
            DiasPrestaciones = IIf(DiasPrestaciones < 0, 0, DiasPrestaciones)
            DiasRetiro = IIf(DiasRetiro < 0, 0, DiasRetiro)
            DiasFaltantesAjusteBimestral = IIf(DiasFaltantesAjusteBimestral < 0, 0, DiasFaltantesAjusteBimestral)
            DiasAjusteBimestre = IIf(DiasAjusteBimestre < 0, 0, DiasAjusteBimestre)
            ' A captured "52" overrides the calculation with the first nonzero of Cap1, Cap2 and
            ' Cap3, or 0. "52A" is not written on this path.
            If cl.Capturado Then
                If cl.Cap1 <> 0 Then
                    cl.Total = cl.Cap1
                Else
                    If cl.Cap2 <> 0 Then
                        cl.Total = cl.Cap2
                    Else
                        If cl.Cap3 <> 0 Then
                            cl.Total = cl.Cap3
                        Else
                            cl.Total = 0
                        End If
                    End If
                End If
            Else
                Dim sdi As Double
                ' No deduction is taken when the daily salary is below the minimum wage times
                ' 1.0452, or when the operation mode starts with "E". "52A" is not written here
                ' either, so it keeps its earlier value.
                If tra.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Or Mid(gPARAMS02.Modo_Operacion, 1, 1) = "E" Then
                    col("52").Total = 0
                Else
                    Dim sdcIMSS As Double
                    Dim ponderancionIMSS As Double
                    sdi = (col("DVAC").Total * col("21").Total + col("30").Total) / 365
                    ponderancionIMSS = (col("10").Total + col("19").Total + col("18").Total + col("17").Total + col("45").Total) / DiasCalculoImss
                    ' Every branch below uses the worker's integrated salary as its daily base.
                    sdcIMSS = tra.SueldoIntegrado
                    Dim rcP As DataRow()
                    ' Rows are sorted newest first, so rcP(0) is the latest rate row dated no
                    ' later than the period's start date. With no row, every rate and cap stays 0
                    ' and the total comes out 0.
                    rcP = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    Dim DR As DataRow
                    Dim Cuota As Double
                    Dim PrestacionesEspeciales As Double
                    Dim AportacionesRetiro As Double
                    Dim InvalidezVida As Double
                    Dim CesantiaVejez As Double
                    Dim CesantiaVejezTope As Integer
                    Dim InvalidezVidaTope As Integer
                    If rcP.Length > 0 Then
                        DR = rcP(0)
                        ' Each rate and cap column that is DBNull is read as 0. A zero rate zeroes
                        ' its own branch. A zero cap sends the salary comparison into the capped
                        ' formula, which then yields 0.
                        Cuota = IIf(Not IsDBNull(DR("cpt")), DR("cpt"), 0)
                        PrestacionesEspeciales = IIf(Not IsDBNull(DR("pdt")), DR("pdt"), 0)
                        AportacionesRetiro = IIf(Not IsDBNull(DR("crpt")), DR("crpt"), 0)
                        InvalidezVida = IIf(Not IsDBNull(DR("ivt")), DR("ivt"), 0)
                        CesantiaVejez = IIf(Not IsDBNull(DR("cvt")), DR("cvt"), 0)
                        CesantiaVejezTope = IIf(Not IsDBNull(DR("cvst")), DR("cvst"), 0)
                        InvalidezVidaTope = IIf(Not IsDBNull(DR("ivst")), DR("ivst"), 0)
                    End If
                    Dim _cuota As Double
                    Dim _pde As Double
                    Dim _aor As Double
                    Dim _iv_tope As Double
                    Dim _cve_tope As Double
                    ' The fee applies only to the part of the integrated salary above three
                    ' reference amounts. With salary 500, reference 100, rate 0.4 and 14 days:
                    ' (500 − 300) × 0.004 × 14 = 11.2. A salary under 300 gives a negative value,
                    ' which is reset to 0.
                    _cuota = ((sdcIMSS - (ValorUmaUtilizado * 3)) * (Cuota / 100)) * DiasFaltantes
                    If _cuota < 0 Then
                        _cuota = 0
                    End If

                    ' Benefits and retirement rates are charged on the whole integrated salary,
                    ' each times its own day count.
                    _pde = (sdcIMSS * (PrestacionesEspeciales / 100)) * DiasPrestaciones
                    _aor = (sdcIMSS * (AportacionesRetiro / 100)) * DiasRetiro
                    ' Once the integrated salary reaches cap × reference, the charge uses that
                    ' ceiling instead of the salary. With cap 25 and reference 100, a salary of
                    ' 3000 is charged as 2500; a salary of 2000 is charged as is.
                    If tra.SueldoIntegrado >= InvalidezVidaTope * ValorUmaUtilizado Then
                        _iv_tope = ValorUmaUtilizado * InvalidezVidaTope * (InvalidezVida / 100) * DiasFaltantesAjusteBimestral
                    Else
                        _iv_tope = tra.SueldoIntegrado * (InvalidezVida / 100) * DiasFaltantesAjusteBimestral
                    End If
                    If tra.SueldoIntegrado >= CesantiaVejezTope * ValorUmaUtilizado Then
                        _cve_tope = ValorUmaUtilizado * CesantiaVejezTope * (CesantiaVejez / 100) * DiasAjusteBimestre
                    Else
                        _cve_tope = tra.SueldoIntegrado * (CesantiaVejez / 100) * DiasAjusteBimestre
                    End If
                    If (_cuota) < 0 Then
                        _cuota = 0
                    End If
                    ' "52" is the sum of all five parts, while "52A" holds only the two capped
                    ' parts, so other concepts can read that portion separately.
                    col("52").Total = _cuota + _pde + _aor + _iv_tope + _cve_tope
                    col("52A").Total = _iv_tope + _cve_tope
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured "53A" takes Cap1; otherwise Total keeps whatever value it already had. Exento and
    ''' Gravado are zeroed in both cases.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If col("53A").Capturado Then
                col("53A").Total = col("53A").Cap1
            End If
            col("53A").Exento = 0
            col("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The parameter order here puts mSALDOS before mANUALES, unlike the other methods, so callers
    ''' must pass the arguments in this order.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim per As CLS_PERIODO = mPERIODO


            ' A captured entry with Cap1 equal to zero leaves both "54" and "54A" unchanged.
            If col.Item("54").Capturado Then
                If col.Item("54").Cap1 <> 0 Then
                    col.Item("54").Total = col.Item("54").Cap1
                    col.Item("54A").Total = col.Item("54").Cap1
                End If
            Else
                ' Without capture, both totals mirror "42". Payroll type 6 then zeroes them, so
                ' "42" must be computed first.
                col("54").Total = col("42").Total
                col("54A").Total = col("42").Total
                If per.TipoNomina = 6 Then
                    col("54").Total = 0
                    col("54A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the alimony deduction "55", either from Cap1 when captured or through the shared
    ''' CLS_CONCEPTO calculation.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim per As CLS_PERIODO = mPERIODO
            Dim ValorUmaUtilizado As Double

            If col.Item("55").Capturado Then
                col.Item("55").Total = col("55").Cap1
            Else
                Dim vpension As Double

                ' The "51", "51B" and "51C" totals are summed and passed as a single argument.
                vpension = col("51").Total + col("51B").Total + col("51C").Total

                ' The worker's basic kardex is loaded before the call. The calculation receives
                ' the worker and period keys, the PERC total, the summed amount, "51A", "52", six
                ' zeros and NOGR, so "52" must already hold this period's value.
                trab.LoadKardexBasico()
                col.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(trab.ClaveCompania, trab.Clave, per.TipoNomina, per.Clave, col("PERC").Total,
                                                                              vpension,
                                                                              col("51A").Total, col("52").Total, 0, 0, 0, 0, 0, 0, col("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the housing credit deduction "56" from the worker's credit type, a day count and
    ''' either a percentage, a fixed monthly amount or a multiple of a reference value.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ValorUmaUtilizado As Double
        Dim cre As Double
        Dim cont As Double
        Dim ts As String
        Dim r() As DataRow

        'todas las variables temporales de los llamados a funciones se declaran aqui
        'antes de entrar al Try
        Dim _ff As Double = 0

        Try
            Dim per As CLS_PERIODO = mPERIODO
            Dim anu As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim DiasMes As Double
            Dim aplica As Integer
            Dim Tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim f As CLS_CONCEPTO
            ' Days in the month of the period's start, used for the extra-day rule and to prorate
            ' the fixed-amount credit.
            DiasMes = Date.DaysInMonth(per.FechaInicial.Year, per.FechaInicial.Month)
            aplica = 0
            ' Same extra-day rule as in the social security method. It is only added to the day
            ' count on the non-proportional path.
            If (DiasMes = 31) And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And Tra.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then aplica = 1
            f = mCONCEPTOS("56")

            ' A captured "56" takes the first nonzero of Cap1, Cap2 and Cap3, or 0.
            If f.Capturado Then
                If f.Cap1 <> 0 Then
                    f.Total = f.Cap1
                Else
                    If f.Cap2 <> 0 Then
                        f.Total = f.Cap2
                    Else
                        If f.Cap3 <> 0 Then
                            f.Total = f.Cap3
                        Else
                            f.Total = 0
                        End If
                    End If
                End If
            Else
                ' A movement type of 1 zeroes the deduction. Credit types 1 to 4 are calculated,
                ' and any other type leaves Total as it was.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        '==========================================================
                        Dim TotalIncaInfo As Integer
                        'Ajuste Para infonavits parciales.
                        '------------------------------------------------------------------------------------------
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' In proportional mode, start from DiasCalculoInfonavit. Subtract one
                            ' day per absence row of type F, O, P, R or S and one per incapacity
                            ' row of type I, M or T dated from the credit start through the period
                            ' end. For example, 15 − 2 − 1 = 12, never below 0.
                            cre = mTRABAJADOR.DiasCalculoInfonavit
                            ts = "(cve146='" & Tra.Clave.Trim & "') and (fha194>='" & Format(Tra.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(per.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            r = gdtFALTAS.Select(ts)
                            TotalIncaInfo = r.Length
                            ts = "(CLAVE_TRABAJADOR='" & Tra.Clave.Trim & "') and (FECHA>='" & Format(Tra.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(per.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            r = gdtINCAPACIDADES.Select(ts)
                            TotalIncaInfo = TotalIncaInfo + r.Length
                            cre = cre - TotalIncaInfo
                            If cre <= 0 Then cre = 0
                        Else
                            ' In non-proportional mode, the days are the sum of the DNOM, DVAC,
                            ' DIASC, DPEND and SEPD totals plus the possible extra day.
                            cre = mCONCEPTOS("DNOM").Total + _
                            mCONCEPTOS("DVAC").Total + _
                            mCONCEPTOS("DIASC").Total + _
                            mCONCEPTOS("DPEND").Total + _
                            mCONCEPTOS("SEPD").Total
                            cre = cre + aplica
                        End If
                        '------------------------------------------------------------------------------------------
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted up to the cutoff date look up the percentage in
                            ' gdtDESCUENTOsINFONAVIT; later credits use ValorCredito directly as
                            ' the percentage.
                            If Tra.FechaOtorgamiento <= CDate("30/1/1998") Then
                                Dim _vuma As Double
                                _vuma = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                Dim _basei As Double
                                ' The integrated salary is expressed in multiples of the reference
                                ' amount. The table row with lower bound < base ≤ upper bound is
                                ' chosen, and its 20%, 25% or 30% column is used when ValorCredito
                                ' is 20, 25 or 30. If no row matches, _ff stays 0 and the total is
                                ' 0.
                                _basei = Tra.SueldoIntegrado / _vuma

                                Dim _DescInfoVsmr As DataRow()
                                _DescInfoVsmr = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & _basei & " AND Rango_superior >= " & _basei)
                                If _DescInfoVsmr.Length > 0 Then
                                    If Tra.ValorCredito = 20 Then
                                        _ff = _DescInfoVsmr(0).Item("20%")
                                    ElseIf Tra.ValorCredito = 25 Then
                                        _ff = _DescInfoVsmr(0).Item("25%")
                                    ElseIf Tra.ValorCredito = 30 Then
                                        _ff = _DescInfoVsmr(0).Item("30%")
                                    Else
                                        _ff = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                _ff = mTRABAJADOR.ValorCredito
                            End If
                            ' For example, with a factor of 20, an integrated salary of 400 and 15
                            ' days: 20 × 400 × 15 / 100 = 1200.
                            f.Total = _ff * (mTRABAJADOR.SueldoIntegrado * cre) / 100

                            cont = mTRABAJADOR.SueldoIntegrado * DiasMes * (_ff / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then

                            ' Type 2 prorates a fixed monthly amount by calendar days. For
                            ' example, 3100 / 31 × 15 = 1500.
                            f.Total = mTRABAJADOR.ValorCredito / DiasMes * cre
                            cont = mTRABAJADOR.ValorCredito
                            cont = cont / 30 * DiasMes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 charges ValorCredito multiples of either the positive subsidy
                            ' factor or the reference amount, doubled and spread over the
                            ' bimester's days. For example, 100 × 10 × 2 / 61 × 15 ≈ 491.80.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                ''13/08/2009 Factor del subsidio.
                                Dim factor As Double = gPARAMS02.FactorSubcidio
                                f.Total = factor * mTRABAJADOR.ValorCredito * 2 / per.Dias_Bim * cre
                                cont = factor * mTRABAJADOR.ValorCredito
                                cont = cont / 30 * DiasMes
                            Else
                                Dim ValorUmaUtilizado_S As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                f.Total = ValorUmaUtilizado_S * mTRABAJADOR.ValorCredito * 2 / per.Dias_Bim * cre
                                cont = ValorUmaUtilizado_S * mTRABAJADOR.ValorCredito
                                cont = cont / 30 * DiasMes
                            End If
                        End If
                    End If
                Else
                    f.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. When all three
    ''' are zero, Total keeps its earlier value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ANtes habia un calculo, pero se quedo como nada para no 
        ' apurarnos 
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If col("56A").Cap1 <> 0 Then
                col("56A").Total = col("56A").Cap1
            Else
                If col("56A").Cap2 <> 0 Then
                    col("56A").Total = col("56A").Cap2
                Else
                    If col("56A").Cap3 <> 0 Then
                        col("56A").Total = col("56A").Cap3
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured union fee takes Cap1; otherwise a flat CuotaSindicalMonto is charged each period,
    ''' whatever the days worked.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim per As CLS_PERIODO = mPERIODO
            Dim trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim anu As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim ValorUmaUtilizado As Double
            ValorUmaUtilizado = IIf(col.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If col.Item("58").Capturado Then
                col.Item("58").Total = col.Item("58").Cap1
            Else
                col.Item("58").Total = gPARAMS02.CuotaSindicalMonto
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "59" is reset to 0 and only set when captured: Cap1 is taken as an amount, otherwise Cap2 is
    ''' a count priced at gPARAMS02.Alimentos. For example, 10 × 25 = 250.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim per As CLS_PERIODO = mPERIODO
            Dim ValorUmaUtilizado As Double
            ValorUmaUtilizado = IIf(col.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim valor_uma_sm As Double
            valor_uma_sm = ValorUmaUtilizado * 2 * 1.2

            col.Item("59").Total = 0
            If col.Item("59").Capturado Then

                '14/05/2015
                If col("59").Cap1 <> 0 Then
                    col.Item("59").Total = col.Item("59").Cap1
                Else
                    If col("59").Cap2 <> 0 Then
                        col.Item("59").Total = col.Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        col.Item("59").Total = 0
                    End If

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "60" is reset to 0 on every run, so only a captured Cap1 produces a charge.
    ''' </summary>
    Public Function d_60_COSTO_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            col.Item("60").Total = 0
            If col.Item("60").Capturado Then
                col.Item("60").Total = col("60").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_60_COSTO_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 wins; otherwise the flat SeguroVidaSindicato amount is charged.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR

            col.Item("60A").Total = 0
            If col.Item("60A").Capturado Then
                col.Item("60A").Total = col("60A").Cap1
            Else
                col.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' No capture check is made: Cap1 is a number of days at the daily salary and Cap2 a fixed
    ''' amount. For example, 300 × 2 + 100 = 700.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim col As CLS_COLLECTION_CONCEPTOS
            col = mCONCEPTOS
            col("61").Total = tra.SueldoDiario * col("61").Cap1 + col("61").Cap2
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets "63"; otherwise Total keeps its earlier value.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If col.Item("63").Capturado Then col.Item("63").Total = col("63").Cap1
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as the savings-loan deduction: only a captured Cap1 sets "65".
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim col As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If col("65").Capturado Then col.Item("65").Total = col("65").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
End Class
