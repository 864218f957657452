' Computes one worker's payroll for a period, or their year-end bonus run, by calling per-concept
' routines in a fixed order that all read and write the same concept collection, indexed by
' concept code such as "PERC", "DNOM", "50" or "SUNE". For a regular run, day counts come first,
' then perceptions, then the perception and taxable-base totals. Next come deductions, which only
' run when there are perceptions and paid or vacation days, then provisions. Last comes an
' optional net-salary adjustment that repeats the tax and totals steps until concept 50 closes the
' gap to the "SUNE" target. Workers with CalcularNomina off only get c_NO_CALCULADO_INCAPACITADO,
' and any exception ends the run with a message box, leaving the collection as far as it was
' filled.
Imports ESPIRIT_CONTROL
Imports Microsoft.VisualBasic
Imports ocCalculo = LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS.CLS_CONCEPTOS_CALCULADOS
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS

Partial Public Class CLS_NASAF

#Region "Funciones para el proceso de calculo de nomina"

    ''' <summary>
    ''' Settles every deduction concept (type "D") before the tax and other deduction routines run.
    ''' A captured deduction takes the first non-zero of Cap1, Cap2 and Cap3; an uncaptured one that
    ''' carries a balance is handed to fnCALCULaSALDoCONCEPTo, but only when AplicaSaldos is set.
    ''' Either way its exempt and taxed parts are reset to zero.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Dim objC As CLS_CONCEPTO
        Try
            For Each objC In mCONCEPTOS
                ' Trim and ToUpper let " d" or "d" count as a deduction; all other types pass
                ' through untouched.
                If objC.TipoConcepto.Trim.ToUpper = "D" Then
                    If objC.Capturado Then
                        ' Example: Cap1 = 0, Cap2 = 150, Cap3 = 200 gives Total 150; all three
                        ' zero gives Total 0.
                        If objC.Cap1 <> 0.0# Then
                            objC.Total = objC.Cap1
                        ElseIf objC.Cap2 <> 0.0# Then
                            objC.Total = objC.Cap2
                        ElseIf objC.Cap3 <> 0.0# Then
                            objC.Total = objC.Cap3
                        Else
                            objC.Total = 0.0#
                        End If
                    Else
                        If AplicaSaldos Then
                            If objC.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(objC, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Runs for captured and uncaptured deductions alike, so no deduction keeps an
                    ' exempt or taxed amount from an earlier pass.
                    objC.Exento = 0.0#
                    objC.Gravado = 0.0#
                End If
            Next
        Catch ex As Exception
            ' The exception stops the loop, so concepts after the failing one keep their previous
            ' values.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that lies before the current moment:
    ''' this year's anniversary if it has passed, otherwise last year's.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim ufaestAniversario As Date
        Dim dias As Integer
        Dim mes As Integer
        Dim dia As Integer
        Dim CadenaFecha As String

        ' Only month and day of the hire date are kept; the year comes from the system clock.
        mes = FechaIngreso.Month
        dia = FechaIngreso.Day

        ' A 29 February hire date has no match in a non-leap year, so 28 February is used in its
        ' place.
        If mes = 2 And dia = 29 AndAlso DateTime.IsLeapYear(Date.Now.Year) = False Then
            CadenaFecha = CStr(dia - 1) & "/" & CStr(mes) & "/" & Date.Now.Year.ToString()
        Else
            CadenaFecha = CStr(dia) & "/" & CStr(mes) & "/" & Date.Now.Year.ToString()
        End If

        ' The string is built as day/month/year and parsed with the current culture, so that
        ' culture has to read the day first.
        ufaestAniversario = Convert.ToDateTime(CadenaFecha)
        ' Positive when the anniversary is already behind us. Example: hired 15/03/2010, today
        ' 20/06/2024 gives 15/03/2024 and a count of 97, which is returned.
        dias = DateDiff(DateInterval.Day, ufaestAniversario, Date.Now)

        If dias > 0 Then
            Return ufaestAniversario
        Else
            ' The leap-year test is repeated for the previous year, since that is the year now
            ' being used.
            If mes = 2 And dia = 29 AndAlso DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                CadenaFecha = CStr(dia - 1) & "/" & CStr(mes) & "/" & CStr(Date.Now.Year - 1)
            Else
                CadenaFecha = CStr(dia) & "/" & CStr(mes) & "/" & CStr(Date.Now.Year - 1)
            End If
            Return Convert.ToDateTime(CadenaFecha)
        End If
    End Function

    ''' <summary>
    ''' Regular payroll run for one worker. The order of calls matters: every routine reads and
    ''' writes the shared mCONCEPTOS collection, so each one sees whatever the routines before it
    ''' have already stored.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        Dim TotalP As Double = 0.0#
        Dim objConcepto As CLS_CONCEPTO

        Try
            ' Workers not marked for calculation skip everything below and only get
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then

                'DIAS
                Call c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' The seventh-day count, and later its perception, only run when the period
                ' category is exactly "SEMANAL" after trimming; the comparison is case-sensitive.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERCEPCIONES
                Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                If mPERIODO.Categoria.Trim = "SEMANAL" Then Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                Call p_13_GRATIFICACIONES(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_16_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                Call p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '--- Aplicar Percepciones con Saldo S,P y A
                Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                'DEDUCCIONES:
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The perception total, exempt and taxed bases are computed here because the
                ' deduction gate and the tax routines below read them.
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_60_COSTO_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Deductions only run when there are perceptions and either payroll days or
                ' vacation days. Example: PERC 5000, DNOM 0, DVAC 3 passes the test. Provisions
                ' below run in both cases. And/Or do not short-circuit, so all three concept codes
                ' are looked up every time.
                If mCONCEPTOS("PERC").Total <> 0.0# And (mCONCEPTOS("DNOM").Total <> 0.0# Or
                       mCONCEPTOS("DVAC").Total <> 0.0#) Then


                    '----- Calculo de las deducciones
                    '----- Aplicar deducciones con saldo S, P,A
                    Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' A mode whose first character is "E" skips the whole income-tax block; IMSS
                    ' and the later deductions still run.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) <> "E" Then

                        ' Table "99" picks the tax routine from ISPTProyectaPeriodo. A value other
                        ' than 1, 2 or 3 computes no tax at this step; any other table uses
                        ' d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1 : Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2 : Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3 : Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                        Call d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    ' From here on the deductions run whatever the operating mode.
                    Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_71D_PRESTAMO_PERSONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                'PROVISIONES
                Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' AJUSTE SUELDO NETO
                TotalP = 0.0#

                ' The net-salary adjustment only runs when a target net ("SUNE") exists and
                ' differs from the target stored in 50.Cap3 by an earlier adjustment. Example:
                ' SUNE 9000 with Cap3 9000 goes to the Else branch, which clears concept 50.
                If mCONCEPTOS("SUNE").Total > 0.0# And mCONCEPTOS("50").Cap3 <> mCONCEPTOS("SUNE").Total Then
                    'Sumatoria de Percepciones
                    Dim TotalPercepcionesI As Double = 0.0#
                    Dim TotalDeduccionesI As Double = 0.0#
                    Dim RegistraAjuste As Boolean = False
                    ' Perception concepts that count toward totals are split by sign: positive
                    ' totals add to TotalPercepcionesI, and the size of negative ones adds to
                    ' TotalDeduccionesI.
                    TotalP = mCONCEPTOS("PGR1").Total
                    For Each objConcepto In mCONCEPTOS
                        If objConcepto.TipoConcepto.Trim = "P" And objConcepto.Totaliza Then
                            If objConcepto.Total > 0.0# Then
                                TotalPercepcionesI = TotalPercepcionesI + objConcepto.Total
                            Else
                                TotalDeduccionesI = TotalDeduccionesI - objConcepto.Total
                            End If
                        End If
                    Next

                    ' Tolerance in pesos: the adjustment stops once the shortfall is one cent or
                    ' less.
                    Dim Valor As Double = 0.01#
                    Dim Sueldo As Double = mCONCEPTOS("01").Total
                    Dim Variacion As Double = TotalPercepcionesI - Sueldo
                    ' Tax-type deductions are concepts 51, 51A and 52. The next lines cancel out
                    ' algebraically, so TotalDeducciones equals Isr and Neto equals Sueldo.
                    Dim Isr As Double = mCONCEPTOS("51").Total + mCONCEPTOS("51A").Total + mCONCEPTOS("52").Total
                    Dim RestoDeDeduccion As Double = mCONCEPTOS("DEDU").Total - Isr
                    Dim TotalDeducciones As Double = mCONCEPTOS("DEDU").Total - RestoDeDeduccion
                    Dim Neto As Double = TotalPercepcionesI - Variacion
                    Dim RestoNetoPesos As Double = Neto - TotalDeduccionesI
                    ' Example: Sueldo 10000, no negative perceptions, 51 = 1200, 51A = 0, 52 = 300
                    ' gives NetoPesos 8500. With SUNE 9000, concept 50 starts at 500.
                    Dim NetoPesos As Double = RestoNetoPesos - TotalDeducciones
                    Dim RestoSueldoNeto As Double = mCONCEPTOS("SUNE").Total - NetoPesos
                    Dim Diferencia As Double = mCONCEPTOS("SUNE").Total - NetoPesos

                    Dim Total As Double = RestoSueldoNeto

                    ' The first estimate of the adjustment is written before the loop, so it stays
                    ' in place even if the loop never runs.
                    mCONCEPTOS("50").Total = Total
                    mCONCEPTOS("50").Gravado = Total

                    ' Repeats while the net is positive, still below the target and more than one
                    ' cent short. There is no iteration counter, so it ends only when one of these
                    ' three conditions fails.
                    While NetoPesos > 0.0# And Diferencia > Valor And NetoPesos < mCONCEPTOS("SUNE").Total
                        ' Marks that at least one recalculation happened; this decides below
                        ' whether concept 50 is kept or cleared.
                        RegistraAjuste = True

                        'PERCEPCIONES
                        Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'DEDUCCIONES:
                        Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The taxed base is overwritten with the net computed in the previous pass
                        ' before the tax routine runs. On the first pass that is Sueldo minus the
                        ' negative perceptions.
                        mCONCEPTOS("PGR1").Total = RestoNetoPesos

                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1 : Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2 : Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3 : Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' Deductions, the net amount and the two-percent concept are recomputed so
                        ' that the sums below reflect the new tax.
                        Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        TotalPercepcionesI = 0.0#
                        TotalDeduccionesI = 0.0#
                        For Each objConcepto In mCONCEPTOS
                            If objConcepto.TipoConcepto.Trim = "P" And objConcepto.Totaliza Then
                                If objConcepto.Total > 0.0# Then
                                    TotalPercepcionesI += objConcepto.Total
                                Else
                                    TotalDeduccionesI -= objConcepto.Total
                                End If
                            End If
                        Next

                        Sueldo = mCONCEPTOS("01").Total
                        Variacion = TotalPercepcionesI - Sueldo
                        ' Inside the loop the net base uses all positive perceptions, concept 50
                        ' included, not just the salary as before the loop.
                        RestoNetoPesos = TotalPercepcionesI - TotalDeduccionesI

                        Isr = mCONCEPTOS("51").Total + mCONCEPTOS("51A").Total + mCONCEPTOS("52").Total
                        RestoDeDeduccion = mCONCEPTOS("DEDU").Total - Isr

                        TotalDeducciones = mCONCEPTOS("DEDU").Total - RestoDeDeduccion
                        NetoPesos = RestoNetoPesos - TotalDeducciones
                        ' The net is floored at zero; a zero net then ends the loop at the While
                        ' test.
                        NetoPesos = IIf(NetoPesos < 0.0#, 0, NetoPesos)
                        ' The shortfall is added to the running adjustment rather than replacing
                        ' it. Example: adjustment 500 and a new net of 8900 against SUNE 9000
                        ' gives 600. An overshoot lowers it, and it never goes below zero.
                        RestoSueldoNeto += mCONCEPTOS("SUNE").Total - NetoPesos
                        RestoSueldoNeto = IIf(RestoSueldoNeto < 0.0#, 0, RestoSueldoNeto)

                        Diferencia = mCONCEPTOS("SUNE").Total - NetoPesos
                        ' Concept 50 is only updated while the result is still inside the loop's
                        ' range; otherwise it keeps the last value written.
                        If NetoPesos > 0.0# And NetoPesos < mCONCEPTOS("SUNE").Total And Diferencia > Valor Then
                            Total = RestoSueldoNeto
                            mCONCEPTOS("50").Total = Total
                            mCONCEPTOS("50").Gravado = Total
                        End If
                    End While

                    ' Records the applied adjustment in Cap1 and the target in Cap3 and marks the
                    ' concept captured, so a later run with the same SUNE fails the test on the
                    ' entry condition and clears the adjustment instead of repeating it.
                    mCONCEPTOS("50").Cap1 = mCONCEPTOS("50").Total
                    mCONCEPTOS("50").Cap3 = mCONCEPTOS("SUNE").Total
                    mCONCEPTOS("50").Capturado = True

                    ' When the loop never ran, the adjustment and the target net are both zeroed;
                    ' Capturado stays True in this case.
                    If RegistraAjuste = False Then
                        mCONCEPTOS("50").Cap1 = 0.0#
                        mCONCEPTOS("50").Cap3 = 0.0#
                        mCONCEPTOS("50").Total = 0.0#
                        mCONCEPTOS("50").Gravado = 0.0#
                        mCONCEPTOS("50").Capturado = True
                        mCONCEPTOS("SUNE").Total = 0.0#
                    End If
                Else

                    ' No adjustment applies: concept 50 is cleared and left uncaptured, and the
                    ' totals and tax are computed once without it.
                    mCONCEPTOS("50").Cap1 = 0.0#
                    mCONCEPTOS("50").Cap3 = 0.0#
                    mCONCEPTOS("50").Total = 0.0#
                    mCONCEPTOS("50").Gravado = 0.0#
                    mCONCEPTOS("50").Capturado = False
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 : Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 : Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 : Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                'Recalculo Final
                'PERCEPCIONES
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'DEDUCCIONES:
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' A final pass rebuilds totals, exempt and taxed bases, deductions and net from
                ' whichever branch ran. The tax is not recalculated here, so it keeps the value
                ' from the branch above.
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Workers not marked for calculation get only this routine, with no day counts or
                ' perceptions.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The message box replaces any rethrow, so the caller cannot tell a failed run from a
            ' finished one.
            MessageBox.Show("CLS_NASAF.ProcesarCalculo : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Year-end bonus run: bonus days and bonus perception, then the 50 and 890Z adjustments, then
    ''' totals, tax, a few deductions and the net. There is no iterative net-salary loop here.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            If mTRABAJADOR.CalcularNomina Then
                Call c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERCEPCIONES
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DEDUCCIONES:
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The tax method follows the Reglamento value of concept 30: 80 picks the routine
                ' by ISPTProyectaPeriodo, 86 uses d_51x_REGLAMENTO_86_, and any other value
                ' computes no tax. Unlike the regular run, Tabla_Ispt is not checked.
                If mCONCEPTOS("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 : Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 : Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 : Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perceptions are totalled again after the deductions, and before the deduction
                ' total and net are built, so the net reflects everything set above.
                Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'PERCEPCIONES
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Deduction total, net amount and the two-percent concept close the bonus run in
                ' that order.
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Workers not marked for calculation get no bonus figures, only this routine.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_NASAF.ProcesarCalculoAguinaldo : " + ex.Message)
        End Try
    End Sub

#End Region

End Class
