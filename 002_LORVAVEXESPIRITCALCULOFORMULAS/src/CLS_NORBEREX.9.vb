' Computes one worker's payroll by running a fixed sequence of concept steps over a single
' concepts collection: day counts, perceptions, subtotals, deductions, provisions and net pay,
' each reading and writing Total, Exento and Gravado on the same concept objects. Three entry
' points share this pattern (regular payroll, year-end bonus, savings-fund settlement), and each
' runs a shorter or longer subset of the steps depending on the run type. Helpers here fill
' captured perceptions and deductions, split severance amounts into exempt and taxed parts, and
' accumulate taxed amounts by regulation number. Each method in this file catches its own
' exceptions and reports them in a message box instead of throwing.
Imports System.Windows.Forms
Imports Espirit.Procedimientos
Imports Espirit.Consultas
Imports Espirit.Publico
Imports Consoft.AppFunctions
Imports Consoft.Configuration_Manager
Imports Consoft.Modelo
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.Datos
Imports LORVAVEX.Procnasa

Partial Public Class CLS_NORBEREX
    Implements I_FORMULARIO

#Region "COLECCIONES DE CONCEPTOS"
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits the severance concepts 32, 32A and 33 into exempt and taxed parts against one shared
    ''' limit. The limit is 90 times the minimum wage per rounded year of seniority, and it is used
    ''' up in the fixed order 32, then 32A, then 33.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mAntiguedad As Integer
        Dim mSalarioMinimoDF As Double
        Dim mLimite32 As Double
        Dim mMonto32 As Double
        Dim mMonto32A As Double
        Dim mMonto33 As Double
        Dim mTotalMonto3233 As Double
        Dim mExento32 As Double
        Dim mExento32A As Double
        Dim mExento33 As Double
        Try
            ' Math.Round with no mode rounds halves to even, so 2.5 years counts as 2 and 3.5 as
            ' 4. Zero seniority gives a zero limit, which makes every positive amount fully taxed.
            mAntiguedad = CInt(Math.Round(mTRABAJADOR.Antiguedad, 0))
            mSalarioMinimoDF = gPARAMS02.SalarioMinimoDf
            ' Example: minimum wage 100 and seniority 2 give a limit of 100 * 90 * 2 = 18000.
            mLimite32 = mSalarioMinimoDF * 90 * mAntiguedad
            mTotalMonto3233 = mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total
            mMonto32 = mCONCEPTOS("32").Total
            mMonto32A = mCONCEPTOS("32A").Total
            mMonto33 = mCONCEPTOS("33").Total
            mExento32 = 0
            mExento32A = 0
            mExento33 = 0
            ' A zero or negative combined amount leaves every exempt part at 0, and the taxed
            ' parts then equal the totals.
            If mTotalMonto3233 > 0 Then
                ' If the three amounts fit under the limit together, each one is fully exempt and
                ' no allocation is needed.
                If mTotalMonto3233 <= mLimite32 Then
                    mExento32 = mMonto32
                    mExento32A = mMonto32A
                    mExento33 = mMonto33
                Else
                    ' Allocation example with limit 18000 and amounts 32=15000, 32A=5000, 33=1000
                    ' (sum 21000). 32 is below the limit, so all 15000 is exempt. That leaves
                    ' 3000, and 32A's 5000 is more than that, so 3000 of 32A is exempt. 33 gets
                    ' nothing.
                    If mMonto32 >= mLimite32 Then
                        ' 32 alone uses the whole limit, so 32A and 33 keep their initial 0 exempt
                        ' amounts.
                        mExento32 = mLimite32
                    Else
                        mExento32 = mMonto32
                        If mMonto32A >= mLimite32 - mExento32 Then
                            mExento32A = mLimite32 - mExento32
                        Else
                            mExento32A = mMonto32A
                            If mMonto33 >= mLimite32 - mExento32 - mExento32A Then
                                mExento33 = mLimite32 - mExento32 - mExento32A
                            Else
                                mExento33 = mMonto33
                            End If
                        End If
                    End If
                End If
            Else
                mExento32 = 0
                mExento32A = 0
                mExento33 = 0
            End If
            ' The exempt amounts go both into the separate EX concepts and into Exento on the
            ' source concepts. Gravado is then derived as Total minus Exento. In the example
            ' above, Gravado ends up 0 for 32, 2000 for 32A and 1000 for 33.
            mCONCEPTOS("EX32").Total = mExento32
            mCONCEPTOS("EX32A").Total = mExento32A
            mCONCEPTOS("EX33").Total = mExento33
            mCONCEPTOS("32").Exento = mExento32
            mCONCEPTOS("32A").Exento = mExento32A
            mCONCEPTOS("33").Exento = mExento33
            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Fills perception concepts (type P) that earlier steps left at zero. A captured concept takes
    ''' the first non-zero of Cap1, Cap2, Cap3. It runs after every p_ step, so any perception
    ''' already computed keeps its value.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                ' The type is trimmed and upper-cased, so " p" also matches. A concept with a
                ' non-zero Total skips this block entirely and keeps its Exento and Gravado.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' A non-captured concept with zero Total stays at 0 here, but the lines below
                    ' still reset its Exento and Gravado.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    End If
                    ' Exento is forced to 0 for every concept that reaches this point. Gravado
                    ' equals Total only when ClaseCon is exactly "NORMAL", compared untrimmed; any
                    ' other class leaves it at 0.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a concept's taxed part (Total minus Exento) onto an accumulator concept chosen by its
    ''' regulation number: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3. Any other number is ignored.
    ''' Because it adds with +=, calling it twice for the same concept counts that amount twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mPGR_1 As CLS_CONCEPTO
        Dim mPGR_2 As CLS_CONCEPTO
        Dim mPGR_3 As CLS_CONCEPTO
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mPGR_1 = mCONCEPTOS("PGR1")
                    mPGR_1.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mPGR_2 = mCONCEPTOS("PGR2")
                    mPGR_2.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mPGR_3 = mCONCEPTOS("PGR3")
                    mPGR_3.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets every deduction concept (type D), whatever its current Total. Captured deductions take
    ''' the first non-zero of Cap1, Cap2, Cap3, overwriting any existing Total. Non-captured ones
    ''' that carry a balance are computed from the balances only when AplicaSaldos is True.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    ' If all three captured values are 0, the Total becomes 0 even when an earlier
                    ' step had set it.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        '--- APLICA SALDO
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions are never split into exempt and taxed parts, so both are zeroed
                    ' for every D concept.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that lies strictly before now. It tries
    ''' this year's date first and falls back to last year's. A 29 February hire date becomes 28
    ''' February in a non-leap year.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mFecAniv As Date
        Dim vMES As Integer = FechaIngreso.Month
        Dim vDIA As Integer = FechaIngreso.Day
        Dim FecAnivAnt As String
        Dim FecAniv As String
        Dim DiasAniv As Integer
        Dim vAjusteActual, vAjusteAnterior As Integer
        ' The adjustment is an Integer used as a condition, so 1 means the leap-day hire date must
        ' move back one day.
        vAjusteActual = If((vMES = 2 And vDIA = 29) AndAlso Not DateTime.IsLeapYear(Date.Now.Year), 1, 0)

        If vAjusteActual Then
            FecAnivAnt = CStr(vDIA - 1) & "/" & vMES & "/" & Date.Now.Year.ToString
        Else
            FecAnivAnt = vDIA & "/" & vMES & "/" & Date.Now.Year.ToString
        End If

        ' The text is built as day/month/year and parsed with that exact pattern, whatever the
        ' current culture.
        mFecAniv = DateTime.ParseExact(FecAnivAnt, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff by day truncates partial days. When the anniversary is today, the difference is
        ' 0, not positive, so the previous year's date is returned.
        DiasAniv = DateDiff(DateInterval.Day, mFecAniv, Date.Now)

        ' Example: a March hire date checked in June gives a positive difference and returns this
        ' year's date. Checked in February, the difference is negative and last year's March date
        ' is returned.
        If DiasAniv > 0 Then
            Return mFecAniv
        Else
            ' The leap-day check is repeated for the previous year, because that year can differ
            ' from the current one in leap status.
            If (vMES = 2 And vDIA = 29) AndAlso Not DateTime.IsLeapYear(Now.Year - 1) Then
                vAjusteAnterior = 1
            Else
                vAjusteAnterior = 0
            End If
            If vAjusteAnterior Then
                FecAniv = CStr(vDIA - 1) & "/" & vMES & "/" & CStr(Date.Now.Year - 1)
            Else
                FecAniv = vDIA & "/" & vMES & "/" & CStr(Date.Now.Year - 1)
            End If

            Return DateTime.ParseExact(FecAniv, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function
    ''' <summary>
    ''' Regular payroll run. Steps run in a fixed order because later ones read totals written by
    ''' earlier ones: day counts, then perceptions, then gap filling, subtotals, deductions,
    ''' provisions and net pay.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            ' Calculation runs when the worker is flagged for it, or when incapacity days are at
            ' least the worked days. Otherwise the worker is marked not calculated. Or evaluates
            ' both sides.
            If mTRABAJADOR.CalcularNomina Or mTRABAJADOR.DiasIncapacidad >= mTRABAJADOR.DiasTrabajados Then
                With Me
                    ' The day-count concepts come first, because the perception steps after them
                    ' price those day totals.
                    .c_DVAC_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DPEND_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DiasAusentismo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIPE_DiasPermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DICG_DiasPermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DINC_DiasIncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIMA_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIRT_DiasIncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    ' Perception steps. p_30A pays the proportional year-end bonus here, unlike
                    ' the bonus run, which uses p_30.
                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_03_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_06_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_06A_PermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_06B_PermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_07_IncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_07B_IncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_07C_IncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_10_HorasExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    .p_13_TurnosDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_20_Vacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_22_AyudaTransporte(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_23_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_24_AyudaRenta(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_26_Inscentivo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_27_Bono(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_28_BonoFidelidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_29_GratificacionUA(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '--- Aguinaldo Proporcional
                    .p_30A_Aguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_35_Compensaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_35A_CompensacionesAnterior(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_42B_FONDO_AHORRO_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_45A_DESPENSA_EFECTIVO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_46_Percepcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_46A_Becas_Escolares(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_PSGR_PrevisionSocialGravable(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' After every perception step, remaining captured perceptions are filled in
                    ' with operation "N".
                    .c_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    '--- C A L C U L A - S U B T O T A L E S
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '--- DEDUCCIONES
                    If mCONCEPTOS("PERC").Total > 0 Then

                        ' Captured deductions and balance-driven deductions are set first, so the
                        ' computed d_ steps below run on top of them.
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        ' Table code "99" selects the tax method that also receives the annual
                        ' totals; any other code uses the table-based method.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            .d_51_Ispt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Else
                            .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                        .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The payroll variant of the annual tax adjustment is used here, while the
                        ' bonus run uses d_51D_AjusteAnualIspt.
                        .d_51D_AjusteAnualIsptNOM(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        .d_53_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_53A_DescuentoDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        .d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        .d_54D_PRESTAMO_FONDO_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                        .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        .d_67A_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    '--- SECCION DE PROVISIONES
                    .c_PIMSP_ProvisionImss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PINFP_ProvisionInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_BAPS_ProvisionBAPS(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_AGUI_ProvisionAguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PVAC_ProvisionVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_ProvisionSAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_ProvisionPrimaVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PIMTP_Prov_Imss_Trab_Pat(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_PIMTPC_Prov_Imss_Trab_Pat_cyv(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    ' Gross pay is summed again so the deduction total and net pay use the values
                    ' left after every step above, not the earlier subtotal.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Rounding runs after the net-pay concept has been computed.
                    .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' An exception that a step does not catch itself stops the rest of the sequence. The
            ' caller gets no exception, only this message.
            MessageBox.Show("CLS_NORBEREX.ProcesarCalculo : " & ex.Message)
        End Try

    End Sub
    '--- CALCULO DE AGUINALDO
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_29_GratificacionUA(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_30_Aguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This uses the annual adjustment rather than the payroll variant used by the
                    ' regular run.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_67A_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Subtotals are recomputed after the deductions so that net pay reflects them.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_NORBEREX.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
    '--- CALCULO DE FONDO DE AHORRO FINAL
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Gross pay is needed before the exempt and taxed subtotals, and it is summed
                    ' again afterwards for net pay, as in the other runs.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_NORBEREX.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub
End Class
