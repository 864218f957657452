' Drives the calculation of one worker's payroll for one period by calling this class's concept
' routines in a fixed order. There are separate entry points for regular payroll, PTU, aguinaldo
' and savings-fund runs. Each entry point hands the same mCONCEPTOS collection to every step in
' turn, and several of them call c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ again near the end.
' A worker whose CalcularNomina flag is false is not calculated. fnAplicaSaldoSyDeducciones
' settles deduction concepts from captured values or balances, and fnUltimoAniversario gives the
' latest anniversary before today. An exception in any step ends the run and is shown in a message
' box instead of being raised.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.CAPTURA

Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO
#Region "Aguinaldo..."
    ''' <summary>
    ''' Settles every deduction concept in mCONCEPTOS. A captured concept takes its first nonzero
    ''' capture field as Total. An uncaptured concept goes to fnCALCULaSALDoCONCEPTo, with Operacion
    ''' passed straight through, but only when AplicaSaldos is on and the concept keeps a balance.
    ''' In every other case Total is left as it was.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
        ByVal AplicaSaldos As Boolean, _
        ByVal Operacion As String)
        ' An exception on one concept ends the loop at that point, so the concepts after it keep
        ' their earlier values. The message box is the only report, and the caller carries on.
        Try
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                ' The type is trimmed and upper-cased before the comparison, so " d " also counts
                ' as a deduction. Concepts of any other type are not touched.
                If Concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If Concepto.Capturado Then
                        ' The priority is Cap1, then Cap2, then Cap3. Example: Cap1 = 0, Cap2 =
                        ' 150, Cap3 = 80 gives Total = 150. If all three are zero, Total is 0 even
                        ' though the concept is marked as captured.
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    Else
                        ' A captured value always wins over a balance, because this path is
                        ' reached only when Capturado is false.
                        If AplicaSaldos Then
                            If Concepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' These are reset for every deduction concept, whichever branch ran, so after
                    ' this method no deduction has an exempt or taxable part.
                    Concepto.Exento = 0
                    Concepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
#End Region
#Region "PTU"
    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls strictly before today, in
    ''' either the current year or the previous one. A 29 February date is moved to 28 February in a
    ''' year that has no 29 February, because parsing 29/2 in such a year would throw.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Dia As Integer
        Dim Mes As Integer = FechaIngreso.Month
        Dia = FechaIngreso.Day
        Dim FechaAniversario As Date
        Dim Fecha As String
        Dim Dias As Integer

        ' Only the month and day of FechaIngreso are used, and the year comes from Now, so the
        ' result depends on the machine clock.
        If Mes = 2 And Dia = 29 AndAlso Not Date.IsLeapYear(Now.Year) Then
            Fecha = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & Now.Year.ToString
        Else
            Fecha = CStr(Dia) & "/" & CStr(Mes) & "/" & Now.Year.ToString
        End If
        ' The text is built day first (for example "28/2/..."), so it is parsed with an explicit
        ' day/month/year pattern.
        FechaAniversario = DateTime.ParseExact(Fecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' Counts the days from the anniversary, taken at midnight, to the current moment. The week
        ' arguments have no effect on a day interval.
        Dias = CInt(DateDiff(DateInterval.Day, FechaAniversario, Now(), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
        ' A positive count means this year's anniversary has already passed. On the anniversary
        ' day itself the count is 0, so the previous year's date is returned. Example: for a 15
        ' March hire, on 10 June the result is 15 March of this year; on 1 February it is 15 March
        ' of last year.
        If Dias > 0 Then
            Return FechaAniversario
        Else
            ' The leap-year test is repeated for the previous year, because that year can differ
            ' from the current one. A 29 February hire gives 29/2 of last year only when last year
            ' was a leap year.
            If Mes = 2 And Dia = 29 AndAlso Not Date.IsLeapYear(Now.Year - 1) Then
                Fecha = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & CStr(Now.Year - 1)
            Else
                Fecha = CStr(Dia) & "/" & CStr(Mes) & "/" & CStr(Now.Year - 1)
            End If
            Return DateTime.ParseExact(Fecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

    ''' <summary>
    ''' Computes a PTU run. The PTU payment and its compensation come first, then the exemption and
    ''' deductible steps, then d_51x_REGLAMENTO_86_PTU_, and last the perception, deduction, net and
    ''' 2% steps.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAjADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' A worker flagged as not to be calculated goes through c_NO_CALCULADO_INCAPACITADO
            ' and nothing else. The payroll and aguinaldo entry points use the same guard.
            If mTRABAJAdOR.CalcularNomina = False Then
                c_NO_CALCULADO_INCAPACITADO(mTRABAJAdOR, mPERIODO, mCONCEPTOS) : Exit Sub
            End If
            With Me
                .p_31_PTU_PAGO_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                .p_31A_COMPENSACION_PTU_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                ' Unlike the payroll run, the exemption steps here run before
                ' c_PERC_PERCEPCIONES_, and no c_PGR1_PERCEPCION_GRAVADA_ step runs before the
                ' rule-86 step.
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                .d_51x_REGLAMENTO_86_PTU_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                .c_PERC_PERCEPCIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_ELLAVO.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

#End Region
#Region "Proceso de Calculo"
    ''' <summary>
    ''' Computes the regular payroll in strict sequence. The order is: day counters (the c_D steps),
    ''' perceptions (the p_ steps), perception totals and taxable base, deduction settlement and
    ''' income tax, the other deductions, provisions, and finally the closing totals, net and 2%
    ''' steps.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAjADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            If mTRABAJAdOR.CalcularNomina Then
                With Me
                    ' Every day-counter step runs before the first perception step, and
                    ' c_DNOM_DiasDeNomina is the last of them.
                    .c_DIASF_DiasFaltaInjustificada(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DINCAP_DiasIncapacidadEG(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DIASM_DiasIncapacidadMaternidad(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DIAST_DiasIncapacidadRT(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DIASO_DiasPermisoSolidario(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DIASP_DiasPermisoSinSueldo(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DIASR_DiasRetardo(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DIASS_DiasSuspendido(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DiasDeAusentismos(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DIASC_DiasPermisoConSueldo(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DDESC_DiasDeDescanso(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DIASX_DiasDescansoXVacaciones(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DVAC_DiasDeVacaciones(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DVIG_DiasTrabajados(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DNOM_DiasDeNomina(mTRABAJAdOR, mPERIODO, mCONCEPTOS)


                    ' The seventh-day counter and its perception run only when the trimmed period
                    ' category is exactly "SEMANAL". The comparison is case-sensitive, so
                    ' "Semanal" skips both.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        .c_SEPD_SeptimoDia(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    End If

                    .p_01_Sueldo(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        .p_02_SeptimoDia(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If
                    .p_02A_FaltaInjust(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02B_IncapEG(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02C_IncapMaternidad(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02D_IncapRT(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02E_PermisoSolidario(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02F_PermisoSSueldo(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02G_Retardos(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02H_Suspendido(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02I_PermisoCSueldo(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02P_PermisoPaternidad(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_03_Comisiones(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_04_CuartosExtras(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_05_DiasPendientes(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_06_Destajos(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_07_NivelacionPuesto(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_08_DescDespensa(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_10_HORAS_EXTRAS_(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    .p_10A_HorasDobles(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_12_ANTICIPO_SUELDO_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_13_GRATIFICACIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_14_RETROACTIVO_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_15_TURNOS_DOBLES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_16_COMPENSACIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_16A_EVENTOS_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_16B_PMOMES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_18_DESCANSOTRABAJADO_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_19_PRIMA_DOMINICAL_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_20_VACACIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_21_PRIMA_VACACIONAL_(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_21A_P_VACACION_EJER_ANT_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_23_COMPENSACION_F_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_24_FONDO_FIJO_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_25_INCENTIVO_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_27_AYUDA_RENTA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_27B_AYUDA_RENTA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_30_AGUINALDO_(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_31_PTU_PAGO_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_32B_GRATIF_RETIRO_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_40_PremioPuntualidad(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_41_PremioAsistencia(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The "N" passed here is the same value that fnAplicaSaldoSyDeducciones later
                    ' receives as its Operacion.
                    .p_42_FondoAhorro(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    .p_45_ValesDespensa(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_45A_ComplementoVales(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_46_SUBSIDIO_POR_INCAP_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .p_56B_RembolsoInfonavit(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' These four steps start only after every perception step has run, and they
                    ' come before fnAplicaSaldoSyDeducciones and the income-tax steps.
                    .c_PERC_PERCEPCIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    ' AplicaSaldos = True, so uncaptured deductions that keep a balance are
                    ' settled from mSALDOS here, before any d_ step runs. The call also zeroes
                    ' Exento and Gravado on every deduction concept.
                    fnAplicaSaldoSyDeducciones(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAs, True, "N")

                    ' Table "99" (after trimming) picks one of three ISPT routines through
                    ' gPARAMS02.ISPTProyectaPeriodo. A setting other than 1, 2 or 3 matches no
                    ' Case, so no d_51 routine runs for the worker. Any other table goes to
                    ' d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                .d_51_ISPT_(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                .d_51_ISPT_Proyecta(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' The rule-86 step, the credit adjustment, the annual adjustment and the
                    ' subsidy complement always follow the main ISPT step, whichever branch chose
                    ' it.
                    .d_51x_REGLAMENTO_86_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_51C_AJUSTE_CREDITO_(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_51D_AjusteAnualIspt(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_51E_ComplementoSubsidioEmpleo(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_52_Imss(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_53_VALES_DESPENSA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_53B_CUOTA_SINDICAL_B_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_53C_CUOTA_SINDICAL_C_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_54_FONDO_AHORRO_(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_56_CreditoInfonavit(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_56C_ComplementoInfonavit(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_58_CUOTA_SINDICAL_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_58A_CUOTA_INSCRIP_(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_59_COMEDOREMPLEADOS_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_60A_SEGVIDAMONT_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_61_ANTICIPO_SUELDO_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_65_OTRAS_DEDUCCIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_65A_Descuento_Tintoreria_(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_65B_Retroactivo_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_65C_DescuentoLlamadas_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_66_SEGURO_VIVIENDA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_69_NotasConsumo_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_77_HrsNoLaboradas_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .d_99_SobreGiro_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)

                    ' The provision steps start only after the last deduction step,
                    ' d_99_SobreGiro_, has run.
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_PROVISION_SAR_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_AYDE_Deportes_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    ' c_PERC_PERCEPCIONES_ runs a second time here, after every deduction and
                    ' provision step, and c_DEDU_DEDUCCIONES_ follows it just before the net and
                    ' 2% steps.
                    .c_PERC_PERCEPCIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    ' The payroll run calls c_CHEQ_NOMINA_ELECTRONICA2_, whereas the PTU,
                    ' aguinaldo and savings-fund runs call c_CHEQ_NOMINA_ELECTRONICA_.
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJAdOR, mPERIODO, mCONCEPTOS) : Exit Sub
            End If

        Catch ex As Exception
            ' After the message box the sub returns normally, so the caller cannot tell a failed
            ' worker from a finished one. The steps after the failing one are never run.
            MessageBox.Show("CLS_ELLAVO.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Computes an aguinaldo-only run. p_30_AGUINALDO_ comes first, then perceptions, exemptions
    ''' and taxable base. Next comes a tax step chosen by concept "30", then the annual adjustment
    ''' and the alimony deduction. The run ends with the closing totals, net and 2% steps.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAjADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try
            If mTRABAJAdOR.CalcularNomina = False Then
                c_NO_CALCULADO_INCAPACITADO(mTRABAJAdOR, mPERIODO, mCONCEPTOS) : Exit Sub
            End If

            With Me
                Call .p_30_AGUINALDO_(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call .c_PERC_PERCEPCIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                Call .c_EXEN_DEDUCIBLE_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)

                ' Reglamento 80 uses the same ISPTProyectaPeriodo switch as the payroll run, and
                ' 86 uses d_51x_REGLAMENTO_86_. Any other value runs no income-tax step at all.
                ' The concept is looked up by the key "30".
                If mCONCEPTOS("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            .d_51_ISPT_(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            .d_51_ISPT_Proyecta(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            .d_51_ISPT_ProyectaSUBSMen(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    Call .d_51x_REGLAMENTO_86_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                End If
                ' The annual adjustment and the alimony deduction run whichever tax branch was
                ' taken, including when none was.
                Call .d_51D_AjusteAnualIspt(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .d_55_PENSION_ALIMENTICIA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)

                ' The perception and deduction steps run again after the tax and alimony steps,
                ' ahead of the net and 2% steps.
                Call .c_PERC_PERCEPCIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                Call .c_DEDU_DEDUCCIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                Call .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_ELLAVO.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Computes a savings-fund run: interest, the worker and company refunds, and the liquidation
    ''' step, then perceptions, exemptions and taxable base, and finally the closing perception,
    ''' deduction and net steps. Neither an income-tax step nor c_DOS_POR_CIENTO_SN_ runs here.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJAdOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try
            ' Unlike the other entry points, a worker who is not to be calculated leaves here
            ' without calling c_NO_CALCULADO_INCAPACITADO, so this run does not touch that
            ' worker's concepts.
            If mTRABAJAdOR.CalcularNomina = False Then
                Exit Sub
            End If

            With Me
                Call .p_28_INTERESES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                Call .p_44_DevolucionFondoAhorroTrabajador(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJAdOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call .p_44Z_LIQFAEMPTRAB_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ runs both before the exemption steps and again after the
                ' taxable base, right before the deduction and net steps.
                Call .c_PERC_PERCEPCIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)

                Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                Call .c_EXEN_DEDUCIBLE_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)

                Call .c_PERC_PERCEPCIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                Call .c_DEDU_DEDUCCIONES_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
                Call .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJAdOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            ' As in the other entry points, a failure stops the remaining steps, and the only
            ' report is this message box.
            MessageBox.Show("CLS_ELLAVO.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

#End Region
End Class
