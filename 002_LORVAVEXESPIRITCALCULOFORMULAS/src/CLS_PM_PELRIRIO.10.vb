' Runs one worker's payroll for a period by calling concept routines in a fixed order, each of
' which reads and writes the shared concept collection. The order is day counts first, then
' perceptions, exempt and taxable amounts, deductions and taxes, provisions, and finally the
' totals. Four I_FORMULARIO entry points cover regular payroll, aguinaldo, fondo de ahorro and
' PTU, and each first checks the worker's CalcularNomina flag. The concept, annual, balance and
' overtime collections are passed to every step and changed in place, so each step sees what
' earlier steps wrote. Local helpers apply captured amounts to perception and deduction concepts,
' and one finds the worker's latest hiring anniversary.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.DAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Partial Public Class CLS_PM_PELRIRIO
    Implements I_FORMULARIO
#Region "Fundiciones"
    ''' <summary>
    ''' Fills in perceptions that no earlier step gave an amount. Only concepts of type "P" whose
    ''' Total is still 0 are touched, so a perception already computed by a p_ routine keeps its
    ''' value. The worker, period, annual, balance, overtime and operation arguments are accepted
    ''' but not read here.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' A captured concept takes the first non-zero of Cap1, Cap2 and Cap3 in that
                    ' order. For example, Cap1 = 0, Cap2 = 350 and Cap3 = 90 gives Total = 350. If
                    ' all three are zero, Total stays 0.
                    If mCONCEPTO.Capturado Then
                        If Not mCONCEPTO.Cap1 = 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf Not mCONCEPTO.Cap2 = 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf Not mCONCEPTO.Cap3 = 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                    ' Exento and Gravado are reset even when the concept was not captured. Gravado
                    ' then copies Total only for ClaseCon "NORMAL"; every other class counts as 0
                    ' taxable. An uncaptured perception still has Total 0 here, so both fields end
                    ' up 0.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
            ' Any exception stops the loop and is shown in a message box. Concepts processed
            ' before the failure keep their new values.
            Exit Sub
        Catch EX As Exception
            MessageBox.Show("fnAplicaPercepciones : " & EX.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the amounts of every "D" concept, whatever its current Total. A captured value
    ''' overrides the Total, using the same Cap1-then-Cap2-then-Cap3 rule as perceptions. Otherwise,
    ''' and only when AplicaSaldos is True and the concept has IsManejaSaldo set,
    ''' fnCALCULaSALDoCONCEPTo computes the amount from the balance collection using Operacion.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, AplicaSaldos As Boolean, Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        If Not mCONCEPTO.Cap1 = 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf Not mCONCEPTO.Cap2 = 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf Not mCONCEPTO.Cap3 = 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry an exempt or taxable part, so both fields are zeroed
                    ' for every deduction, whether captured or not.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
            Exit Sub
        Catch EX As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & EX.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso relative to the current clock. The date
    ''' is rebuilt as a day/month/year string for Date.Now.Year and parsed with Convert.ToDateTime.
    ''' </summary>
    Public Function fnUltimoAniversario(FechaIngreso As Date) As Date
        Dim dias As Integer
        Dim fecha_baja As Date
        Dim Fecha_Aniversario As String
        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day
        ' A 29 February hiring date is moved to 28 February in a non-leap year, because that
        ' string would not parse as a valid date.
        If Mes = 2 And Dia = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                Fecha_Aniversario = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
            Else
                Fecha_Aniversario = CStr(Dia) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
            End If
        Else
            Fecha_Aniversario = CStr(Dia) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
        End If
        fecha_baja = Convert.ToDateTime(Fecha_Aniversario)
        ' dias must be positive for this year's date to count. A future anniversary gives a
        ' negative count, and today's date at midnight against a later Date.Now gives a count of
        ' 0. Both send control to the previous year.
        dias = DateDiff(DateInterval.Day, fecha_baja, Date.Now)
        If dias > 0 Then
            Return fecha_baja
        Else
            ' This is the previous-year branch, with the same leap-year handling checked against
            ' Year - 1. Example: hired 15/3/2010 and now is 10/1/2025. The date 15/3/2025 lies
            ' ahead, so dias is negative and 15/3/2024 is returned. Hired 29/2/2012 with the
            ' previous year 2023 gives 28/2/2023.
            If Mes = 2 And Dia = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    Fecha_Aniversario = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
                Else
                    Fecha_Aniversario = CStr(Dia) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                Fecha_Aniversario = CStr(Dia) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
            End If
            Return Convert.ToDateTime(Fecha_Aniversario)
        End If
    End Function
#End Region
#Region "INTERFACE CALCULOS"
    Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            ' A worker flagged not to be calculated only gets c_NO_CALCULADO_INCAPACITADO, and
            ' none of the steps below run.
            If Not mTRABAJADOR.CalcularNomina Then
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Exit Sub
            End If

            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The seventh-day concepts run only when the trimmed category equals "SEMANAL"
            ' exactly. The comparison is case-sensitive.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_11A_HorasTriplesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15B_Tarjeta_One_Card_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15C_Beneficios_Sociales_Sindicales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20F_VACACIONES_ANTICIPADAS(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_45P_Prevision_Social(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Captured perceptions are applied after every p_ routine, because
                ' fnAplicaPercepciones fills only concepts still at 0. It must also run before the
                ' PERC, exempt and taxable totals so that captured amounts are included in them.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                c_FPEN_FONDO_PENSION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Deductions and taxes run only if there are perceptions and either nomina days or
                ' vacation days. For example, PERC = 1500, DNOM = 0 and DVAC = 3 runs them. PERC =
                ' 0 skips them, and the deduction concepts keep whatever values they had before.
                If Not mCONCEPTOS("PERC").Total = 0 And (Not mCONCEPTOS("DNOM").Total = 0 Or Not mCONCEPTOS("DVAC").Total = 0) Then

                    ' Balances are applied here, with AplicaSaldos True and operation "N", before
                    ' the d_ routines below run.
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' Tabla_Ispt "99" selects the ISPT method from ISPTProyectaPeriodo. A value
                    ' other than 1, 2 or 3 runs no ISPT step at all. Any other table value uses
                    ' d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 '07feb2024
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 '17/05/2021
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Case 3 '07feb2024
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Provisions are computed in mode "A" even when the deduction block was skipped.
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' These totals run in every mode and recompute perceptions and deductions after all
            ' amount steps. c_CHEQ_NOMINA_ELECTRONICA2_ comes last because it follows both totals.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch EX As Exception
            MessageBox.Show("CLS_PM_PELRIRIO.ProcesarCalculo : " & EX.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            ' As in regular payroll, a worker not to be calculated only gets
            ' c_NO_CALCULADO_INCAPACITADO.
            If Not mTRABAJADOR.CalcularNomina Then
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Exit Sub
            End If
            ' The aguinaldo days are computed before the aguinaldo amount and its adjustment. The
            ' perception, exempt and taxable totals are then built before the tax is chosen.
            c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The tax path depends on the Reglamento of concept "30". A value of 80 uses the ISPT
            ' method picked by ISPTProyectaPeriodo, and 86 uses d_51x_REGLAMENTO_86_. Any other
            ' value applies no tax.
            If mCONCEPTOS.Item("30").Reglamento = 80 Then
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1 '07feb2024
                        d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2 '17/05/2021
                        d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    Case 3 '07feb2024
                        d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                End Select
            ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Unlike regular payroll, c_DOS_POR_CIENTO_SN_ runs here after the net-pay step.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch EX As Exception
            MessageBox.Show("CLS_PM_PELRIRIO.ProcesarCalculoAguinaldo : " & EX.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' Here a worker not to be calculated is skipped without calling
            ' c_NO_CALCULADO_INCAPACITADO, unlike the other three entry points.
            If Not mTRABAJADOR.CalcularNomina Then
                Exit Sub
            End If
            ' The worker and company refund parts come first, and then p_44Z_LIQFAEMPTRAB_. No tax
            ' or deduction routine runs on this path, so DEDU sums only what the concepts already
            ' hold.
            p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is computed both before and after the exempt and taxable steps, and the second
            ' result is the one the net-pay step sees.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch EX As Exception
            MessageBox.Show("CLS_PM_PELRIRIO.ProcesarCalculoFondoAhorro : " & EX.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' A worker not to be calculated only gets c_NO_CALCULADO_INCAPACITADO.
            If Not mTRABAJADOR.CalcularNomina Then
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Exit Sub
            End If
            ' PTU days come before the PTU payment. Tax then goes only through
            ' d_51x_REGLAMENTO_86_PTU_ after the exempt amount is set. c_PGR1_PERCEPCION_GRAVADA_
            ' is not called on this path.
            c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The alimony deduction is taken after the tax. DEDU and the net-pay concept follow,
            ' and c_DOS_POR_CIENTO_SN_ runs last.
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch EX As Exception
            MessageBox.Show("CLS_PM_PELRIRIO.ProcesarCalculoPTU : " & EX.Message)
        End Try
    End Sub
#End Region
End Class
