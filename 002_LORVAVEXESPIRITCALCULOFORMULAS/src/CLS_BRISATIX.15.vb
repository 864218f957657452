' Computes one worker's payroll for a period, and separately a year-end bonus run, by calling a
' fixed sequence of per-concept routines on the same worker, period, concept, balance, overtime
' and annual collections. The regular run counts days first, then computes earnings, totals and
' tax, then deductions, then provisions, and recomputes the totals at the end. The bonus run
' follows the same outline with far fewer steps. Each step is handed the same mCONCEPTOS
' collection, so moving a call changes which recorded values the calls around it see.
' fnUltimoAniversario is a date helper that returns the latest anniversary of a date that falls
' strictly before today.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds this year's anniversary of FechaIngreso. It returns that date if it is already past,
    ''' and otherwise the same day and month of the previous year. For example, a date of 15 March
    ''' gives 15 March of this year when today is 10 June. On 15 March itself the day difference is
    ''' 0, so the result is 15 March of last year.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mDias As Integer
        Dim mFecha As Date
        Dim mFechaStr As String
        Dim MES_NAC As Integer = FechaIngreso.Month
        Dim DIA_NAC As Integer = FechaIngreso.Day

        ' A 29 February date has no match in a common year. The code uses 28 February in that
        ' case, so Convert.ToDateTime is never given an invalid day.
        If MES_NAC = 2 And DIA_NAC = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                mFechaStr = CStr(DIA_NAC - 1) + "/" + CStr(MES_NAC) + "/" + (Date.Now.Year.ToString)
            Else
                mFechaStr = CStr(DIA_NAC) + "/" + CStr(MES_NAC) + "/" + (Date.Now.Year.ToString)
            End If
        Else
            mFechaStr = CStr(DIA_NAC) + "/" + CStr(MES_NAC) + "/" + (Date.Now.Year.ToString)
        End If
        ' The string is built as day/month/year. Convert.ToDateTime parses it with the current
        ' culture, so the day and month are read correctly only where that culture puts the day
        ' first.
        mFecha = Convert.ToDateTime(mFechaStr)
        ' DateDiff by day counts calendar-day boundaries and ignores the time of Date.Now. Because
        ' of this, mDias is 0 all through the anniversary day and becomes positive only from the
        ' next day.
        mDias = DateDiff(DateInterval.Day, mFecha, Date.Now)
        If mDias > 0 Then
            fnUltimoAniversario = mFecha
        Else
            ' The fallback repeats the 29 February check against the previous year, because that
            ' year's leap status can differ from the current year's.
            If MES_NAC = 2 And DIA_NAC = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    mFechaStr = CStr(DIA_NAC - 1) + "/" + CStr(MES_NAC) + "/" + CStr(Date.Now.Year - 1)
                Else
                    mFechaStr = CStr(DIA_NAC) + "/" + CStr(MES_NAC) + "/" + CStr(Date.Now.Year - 1)
                End If
            Else
                mFechaStr = CStr(DIA_NAC) + "/" + CStr(MES_NAC) + "/" + CStr(Date.Now.Year - 1)
            End If
            fnUltimoAniversario = Convert.ToDateTime(mFechaStr)
        End If

    End Function
    ''' <summary>
    ''' Runs the full payroll for one worker. It works in these stages: day counters (c_), earnings
    ''' (p_), earnings totals, income tax, deductions (d_), provisions, and final totals. Any
    ''' exception stops the remaining steps and is only reported in a message box.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        Try

            ' When CalcularNomina is False, none of the stages run and only
            ' c_NO_CALCULADO_INCAPACITADO is called for this worker.
            If mTRABAJADOR.CalcularNomina = True Then

                ' All day counters run before any amount is computed, so the p_ routines below
                ' come after every day count has been recorded.
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASU_DiasPermisoSinGoceApoyo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASZ_DiasPermisoConGoceContingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The comparison trims the category but is case-sensitive. Only a period
                ' categorised exactly "SEMANAL" gets the c_SEPD step.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' p_01 runs before every other earning, with the same "N" argument that p_42
                ' receives further down.
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                ' p_02 runs only when concept "02" is marked IsVigente. Every other p_ call below
                ' runs unconditionally.
                If mCONCEPTOS("02").IsVigente = True Then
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
                p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02U_PermisoSinGoceApoyo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02Z_PermisoConGoceContingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_06_IncentivoProductividad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_07_PremioEficiencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_07B_PremioEficienciaSumSet(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_10B_HorasDoblesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_11A_HorasTriplesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20B_GRATIF_X_VACACIONES(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_26_RembolsoResponsabilidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                'Nuevo valesDespensa
                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_46A_INCAPACIDAD_AL_40(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46B_INCAPACIDAD_AL_60(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46C_INC_R_TRABAJO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46D_INC_MATERNIDAD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46E_INC_IMSS_60_N(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_49Y_LIQ_CAJA_AHORRO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_49Z_LIQ_INTERESES_CAJA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50B_AJUSTE_ISPT_INVERTIDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' c_49 and fnAplicaPercepciones run after every individual earning and before
                ' c_PERC. This places them before the first totalling pass.
                c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                ' First totalling pass: the earnings total, the exempt part and the taxed part are
                ' computed here, before the income tax step that follows.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The trimmed tax table code "99" selects a method by the global setting
                ' gPARAMS02.ISPTProyectaPeriodo. Any other code uses d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    ' Only the values 1 to 5 are handled. There is no Case Else, so any other
                    ' setting leaves this run with no d_51 tax step at all.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        Case 4
                            d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 5
                            d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' These four tax adjustments run after whichever tax method was chosen, including
                ' when no method ran.
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                ' Deductions are applied only when the earnings total from the first pass is above
                ' zero. A zero or negative total skips every deduction below but still runs the
                ' provisions and final totals.
                If mCONCEPTOS("PERC").Total > 0 Then
                    ' fnAplicaSaldoSyDeducciones is the first deduction step and receives True and
                    ' "N". It runs before d_52 and the other individual deductions.
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                    d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_58C_CUOTA_POR_PORCENTAJE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_60_UNIFORME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                ' Provisions are computed for every calculated worker, whether or not the
                ' deduction block ran.
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Second totalling pass: c_PERC runs again after the tax, deductions and
                ' provisions. c_DEDU then follows, and the two closing routines run only after
                ' both totals are in place.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The exception is not rethrown. The caller continues with whatever concepts were
            ' recorded before the failure, and the message names the class and the entry point.
            MessageBox.Show("CLS_BRISATIX.ProcesarCalculo : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Runs the year-end bonus calculation for one worker. It uses the same gate and the same error
    ''' handling as the regular run, but only the bonus-related concepts, tax and a few deductions.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try

            If mTRABAJADOR.CalcularNomina = True Then

                ' The bonus day count is computed first, ahead of p_30 and the p_890Z earnings
                ' step.
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The earnings total is taken after p_30 and p_890Z, so that c_EXEN and c_PGR1
                ' split the bonus into its exempt and taxed parts.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax method depends on the Reglamento value of concept "30" rather than on
                ' the period's tax table. A value of 80 uses the same five-way setting as the
                ' regular run, and 86 uses d_51x. Any other value computes no tax in this run.
                If mCONCEPTOS("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        Case 4
                            d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 5
                            d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Unlike the regular run, these deductions are not gated on the earnings total
                ' being above zero.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_63A_PRESTAMO_PERSONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The totals are recomputed after the deductions and the d_590Z step, so that the
                ' closing routines below see the final earnings and deductions.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' This run calls c_CHEQ_NOMINA_ELECTRONICA_, whereas the regular run calls
                ' c_CHEQ_NOMINA_ELECTRONICA2_ at the same point.
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' As in the regular run, the error is shown and swallowed, and the steps after the
            ' failing one do not run.
            MessageBox.Show("CLS_BRISATIX.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try

    End Sub
End Class
