' Runs the calculation flows for one worker and one period (regular nomina, aguinaldo,
' FondoAhorro, PTU and a special period) as fixed sequences of routines that all read and write
' the same mCONCEPTOS collection, looked up by concept code. Each flow is gated on the worker's
' CalcularNomina flag. Each flow computes its day counts and perceptions first, then totals and
' exempt/taxable amounts, then deductions, and ends by recomputing totals and calling
' c_CHEQ_NOMINA_ELECTRONICA2_, so each step sees the values the earlier ones left. The tax routine
' is chosen from gPARAMS02 settings, the period's Tabla_Ispt and a concept's Reglamento value. Any
' exception ends the flow where it happened and is shown in a message box rather than passed to
' the caller.
Option Strict Off
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MODULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.DATOS
Imports LORVAVEX.ESPIRIT.DATOS
Imports System.Windows.Forms
Imports System.Data.SqlClient

Partial Public Class CLS_TALVITIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Finishes every concept whose TipoConcepto is "D". A captured one takes the first non-zero of
    ''' Cap1, Cap2 and Cap3 as its Total. A non-captured one is handed to fnCALCULaSALDoCONCEPTo
    ''' with mSALDOS and Operacion, but only when AplicaSaldos is True and the concept
    ''' IsManejaSaldo. Otherwise its Total stays as earlier routines left it. In every branch Exento
    ''' and Gravado end at 0. Concepts of any other type are left untouched.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            For Each oCONCEPTO In mCONCEPTOS
                ' Trim and ToUpper let padded or lower-case codes such as " d " match. A Nothing
                ' TipoConcepto throws here, which ends the loop through the Catch.
                If oCONCEPTO.TipoConcepto.Trim().ToUpper() = "D" Then
                    If oCONCEPTO.Capturado Then
                        ' The order sets priority: a value in Cap1 hides Cap2 and Cap3 even when
                        ' they are filled. Example: Cap1=0, Cap2=150, Cap3=200 gives Total 150. If
                        ' all three are 0, Total becomes 0.
                        If oCONCEPTO.Cap1 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap1
                        ElseIf oCONCEPTO.Cap2 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap2
                        ElseIf oCONCEPTO.Cap3 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap3
                        Else
                            oCONCEPTO.Total = 0
                        End If
                    Else
                        ' Both conditions must hold before a balance is touched.
                        ' ProcesarCalculoNomina always passes True for AplicaSaldos, so there the
                        ' concept's IsManejaSaldo flag alone decides.
                        If AplicaSaldos Then
                            If oCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(oCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' This reset runs after either branch, so every D concept leaves this method
                    ' with no exempt or taxable amount, whatever earlier steps stored.
                    oCONCEPTO.Exento = 0
                    oCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            ' An exception stops the loop, so concepts after the failing one are not processed and
            ' the caller is not told.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls strictly before today. Only
    ''' its month and day are used; the year of FechaIngreso plays no part. The date is built as
    ''' day/month/year text and parsed by Convert.ToDateTime under the current culture, so that
    ''' culture must read the day first. Example: FechaIngreso 15 March and today 20 June 2024 gives
    ''' d = 15/03/2024 and a positive day difference, so 15/03/2024 is returned. On 10 January 2024
    ''' the difference is negative and 15/03/2023 is returned.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim i As Integer
        Dim d As Date
        ' Despite its name, mYear holds the month of FechaIngreso, and mMon on the next line holds
        ' its day. Every use below follows these contents.
        Dim mYear As Integer = FechaIngreso.Month
        Dim mMon As Integer = FechaIngreso.Day
        Dim sdate As String
        ' A 29 February date is moved to day 28 when the current year is not a leap year, because
        ' 29/2 in such a year would make Convert.ToDateTime throw.
        If mYear = 2 And mMon = 29 Then
            If Not DateTime.IsLeapYear(Date.Now.Year) Then
                sdate = CStr(mMon - 1) & "/" & mYear & "/" & Date.Now.Year.ToString
            Else
                sdate = mMon & "/" & mYear & "/" & Date.Now.Year.ToString
            End If
        Else
            sdate = mMon & "/" & mYear & "/" & Date.Now.Year.ToString
        End If

        d = Convert.ToDateTime(sdate)
        ' This counts whole days from midnight of d to the current moment, truncated. An
        ' anniversary falling today gives 0 and is treated as not yet passed, so the previous
        ' year's date is returned.
        i = DateDiff(DateInterval.Day, d, Date.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)


        If i > 0 Then
            Return d
        Else
            ' The same leap-day rule is checked against the previous year. Example: a 29/02 date
            ' checked early in 2025 falls back to 2024, which is a leap year, so day 29 is kept
            ' and 29/02/2024 is returned.
            If mYear = 2 And mMon = 29 Then
                If Not DateTime.IsLeapYear(Date.Now.Year - 1) Then
                    sdate = CStr(mMon - 1) & "/" & mYear & "/" & CStr(Date.Now.Year - 1)
                Else
                    sdate = mMon & "/" & mYear & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                sdate = mMon & "/" & mYear & "/" & CStr(Date.Now.Year - 1)
            End If
            d = Convert.ToDateTime(sdate)
            Return d
        End If

    End Function

    ''' <summary>
    ''' Builds a worker's regular period in mCONCEPTOS in stages. The day-count routines run first.
    ''' Then, only when Modo_Operacion starts with "A", come perceptions, totals, exempt and taxable
    ''' amounts, deductions and provisions. Last, in every mode, come the perception and deduction
    ''' totals and c_CHEQ_NOMINA_ELECTRONICA2_. A worker with CalcularNomina False skips all of this
    ''' and gets only c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            If mTRABAJADOR.CalcularNomina Then
                'DIAS
                'OK ****************************************************************************************************************
                '1 Calculo Dias Faltas Injusificadas
                '************************************************************************************************

                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '************************************************************************************************
                'OK*17 Dias Permiso x Paternidad
                '************************************************************************************************

                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' ************************************************************************************************
                'OK *2 Dias de Incapacidad
                '************************************************************************************************

                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '************************************************************************************************
                'OK 3 Dias de Incapacidad Maternidad
                '************************************************************************************************


                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '************************************************************************************************
                '*4 Dias de Incapacidad de Riges de Trajobo
                '************************************************************************************************

                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '************************************************************************************************
                'OK 6. Dias de Permiso Solidario 
                '************************************************************************************************
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '************************************************************************************************
                ' OK7 DIAS DE PERMISO SIN SUELDO
                '************************************************************************************************
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '************************************************************************************************
                'OK 8. Dias Retardos 
                '************************************************************************************************
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '************************************************************************************************
                'OK 9 Dias Suspendido 
                '************************************************************************************************
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '************************************************************************************************
                'OK 10 dias ausentismos
                '************************************************************************************************
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '************************************************************************************************
                'OK 11. Dias pERMISO pOR DEFUNCION
                '************************************************************************************************
                c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                '************************************************************************************************
                'OK 12. Dias Permiso con Sueldo 
                '************************************************************************************************
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '************************************************************************************************
                'OK 13. Dias de Descanso 
                '************************************************************************************************
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '************************************************************************************************
                'OK 14. Dias  de Descanso por Vacaciones 
                '************************************************************************************************
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '************************************************************************************************
                'Ok15 .Dias de Vacaciones
                '************************************************************************************************
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '************************************************************************************************
                'Ok 19 .Dias de Vacaciones ANTICIPADAS
                '************************************************************************************************
                c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '************************************************************************************************
                'OK16 Dias Trabajados 
                '************************************************************************************************
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '************************************************************************************************
                'OK 17. Dias de Nomina (Se calcula Automaticamente
                '************************************************************************************************
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)




                ' '************************************************************************************************
                'OK18. Sieprimo DIA 
                '************************************************************************************************
                If mPERIODO.Categoria.Trim() = "SEMANAL" Then
                    ' Only periods whose trimmed Categoria equals "SEMANAL" get the seventh-day
                    ' counts. Any other category skips both calls.
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'OK 
                End If

                'OK PERCEPCIONES *******************************************************************************************************************
                'ORD AGU FAHO PTU PREV VAGUI COMP

                If Mid$(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' This is reached only when the first character of Modo_Operacion is "A". In
                    ' other modes the method goes straight from the day counts to the closing
                    ' totals after this block.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    If mPERIODO.Categoria.Trim() = "SEMANAL" Then
                        ' The seventh-day perception uses the same "SEMANAL" test as the day
                        ' count, so the two calls are paired.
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
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_20F_VACACIONES_ANTICIPADAS(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        ' The vacation seventh-day perception is also limited to weekly periods.
                        ' It runs after p_20_VACACIONES_ and p_20F_VACACIONES_ANTICIPADAS in this
                        ' sequence.
                        p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' The perception total is taken here, after every perception routine above,
                    ' and taken again after the deductions, so the closing total includes anything
                    ' changed in between.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '-----------------------------------------------------------------------------------------------------------------
                    'DEDUCCIONES


                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'OK 11_11_2016
                    ' c_EXEN_EXENTOS_NOMINA_ and c_PGR1_PERCEPCION_GRAVADA_ run after the
                    ' perception total and before every tax routine in the gate below.
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Deductions run only when the PERC total is non-zero and at least one of DNOM
                    ' or DVAC is non-zero. PERC 0 skips them all, and so does DNOM 0 with DVAC 0.
                    ' And and Or here evaluate every operand, so all three entries are read each
                    ' time. DNOM and DVAC are read only after the day-count routines above have
                    ' run.
                    If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then

                        ' Captured and balance-driven D concepts are settled first, with
                        ' AplicaSaldos True, ahead of the tax routine and the coded deductions
                        ' that follow.
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        'ISPT
                        If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                            ' With table "99" the ISPT routine comes from ISPTProyectaPeriodo. A
                            ' value other than 1, 2 or 3 matches no Case, so no ISPT routine runs.
                            ' Any other table uses d_51_ISPT_SegunTabla.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If


                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' d_51x_REGLAMENTO_86_ runs for every worker who passes the gate, after
                        ' the ISPT routine chosen above and the d_51C and d_51D routines.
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
                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'OK 11_11_2016
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' The provision routines sit outside the deduction gate, so they run for every
                    ' worker calculated in mode "A", even when the deductions were skipped.
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' These three calls run in every mode, so a worker whose Modo_Operacion is not "A"
                ' still gets totals and a c_CHEQ_NOMINA_ELECTRONICA2_ call based on the day counts
                ' alone.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' A worker with CalcularNomina False gets only this routine. None of the day,
                ' perception or deduction steps run.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' A failure at any step skips the rest, leaving mCONCEPTOS partly updated, and no
            ' exception reaches the caller.
            MessageBox.Show("CLS_TALVITIA.ProcesarCalculo : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the aguinaldo flow. c_DAGU_DIAS_AGUINALDO_ runs first, then concept 30 and the 890Z
    ''' adjustment, then totals and exempt/taxable amounts, all before any tax routine. The flow
    ''' ends with pension, caja-ahorro loan and 590Z deductions, the closing totals,
    ''' c_CHEQ_NOMINA_ELECTRONICA2_ and c_DOS_POR_CIENTO_SN_.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            If mTRABAJADOR.CalcularNomina Then
                '************************************************************************************************
                'OK2 dias aguinaldo
                '************************************************************************************************
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Percepciones
                'OK-----------------------------------------------------------------------------------
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' AGUI
                'DEDUCCIONES
                '*************************************
                'ISPT
                If mCONCEPTOS("30").Reglamento = 80 Then
                    ' The tax step follows the Reglamento of concept "30". A value of 80 picks an
                    ' ISPT routine by ISPTProyectaPeriodo (1, 2 or 3; any other value runs none).
                    ' A value of 86 runs d_51x_REGLAMENTO_86_. Any other value runs no tax
                    ' routine. Unlike the regular and special-period flows, Tabla_Ispt is not
                    ' consulted here.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                '-------------------------------------------------------
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The perception total is taken again after the deductions, so the closing totals
                ' include any change made by 590Z.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Here c_DOS_POR_CIENTO_SN_ runs after c_CHEQ_NOMINA_ELECTRONICA2_. The regular
                ' flow calls it among the provisions, before its closing totals.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_TALVITIA.ProcesarCalculoAguinaldo : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs p_44, p_44A and p_44Z, then the perception total, exempt and taxable amounts and the
    ''' deduction total. No tax or coded deduction routine runs. There is no Else branch, so a
    ''' worker with CalcularNomina False gets nothing, not even c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try

            If mTRABAJADOR.CalcularNomina Then
                'captura manual
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ runs a second time here, after the exempt and taxable steps
                ' and right before the deduction total.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_TALVITIA.ProcesarCalculoFondoAhorro : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs c_DPTU_DIAS_PTU_ and p_31_PTU_PAGO_, then the perception total and exempt amounts. The
    ''' tax step is always d_51x_REGLAMENTO_86_PTU_, with no choice by ISPTProyectaPeriodo,
    ''' Tabla_Ispt or Reglamento. A worker with CalcularNomina False gets
    ''' c_NO_CALCULADO_INCAPACITADO instead.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina Then


                '************************************************************************************************
                'OK2 dias PTU
                '************************************************************************************************
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Percepciones
                'OK-----------------------------------------------------------------------------------

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The PTU tax routine runs after c_EXEN_EXENTOS_NOMINA_ and before the pension
                ' deduction and the deduction total.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'deducciones
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_TALVITIA.ProcesarCalculoPTU : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only the p_29 perceptions are calculated. Tax follows the Reglamento of concept "29": 80
    ''' uses the same Tabla_Ispt "99" and ISPTProyectaPeriodo choice as the regular flow, 86 runs
    ''' d_51x_REGLAMENTO_86_, and any other value runs none. There is no Else branch, so a worker
    ''' with CalcularNomina False is left untouched.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina Then
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'Percepciones
                'OK-----------------------------------------------------------------------------------

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '-----------------------------------------------------------------------------------------------------------------
                'DEDUCCIONES


                If mCONCEPTOS("29").Reglamento = 80 Then
                    If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                ' The pension deduction runs after whichever tax routine was chosen, or after none
                ' when Reglamento is neither 80 nor 86.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'deducciones
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This sub is declared without an Implements clause, so it is reached only through
    ''' CLS_TALVITIA itself, not through I_FORMULARIO.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This sub also has no Implements clause, so callers holding only an I_FORMULARIO reference
    ''' cannot reach it.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
        End Try
    End Sub

End Class
