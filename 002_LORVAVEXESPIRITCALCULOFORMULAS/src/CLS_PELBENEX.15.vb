' Runs the payroll formula for one worker through the I_FORMULARIO interface.
' ProcesarCalculoNomina drives a regular period and ProcesarCalculoAguinaldo a year-end bonus run.
' Each calls a fixed chain of routines that read and write one shared concept collection, keyed by
' codes such as "02", "30" or "PERC", so the order of the calls is part of the result. The regular
' chain counts days, computes amounts, totals perceptions, applies one tax routine, then
' deductions and provisions, and finally runs its closing routines; the bonus chain is a shorter
' version of the same pattern. fnUltimoAniversario is a standalone helper that returns the latest
' anniversary of a hire date lying before today.
Option Explicit On
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

'Agrega el cálculo de Aguinaldo
Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso when that date is already past, otherwise
    ''' last year's, so an anniversary falling today yields last year's date. The date is rebuilt as
    ''' a day/month/year string and parsed with Convert.ToDateTime, which reads it in the current
    ''' culture; a month-first culture would swap day and month or fail for days above 12. Example:
    ''' hired 15/08/2010, today 01/03/2024: 15/08/2024 is still ahead, so 15/08/2023 is returned.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim ladiferencia As Integer
        Dim milafechaanalisis As Date
        Dim lacadena As String
        Dim elmes As Integer = FechaIngreso.Month
        Dim elDia As Integer = FechaIngreso.Day

        ' A 29 February hire date has no anniversary in a common year, so the 28th stands in for
        ' it. Example: hired 29/02/2016, today 10/03/2023: 2023 is not leap, so 28/02/2023 is
        ' built, is 10 days past and is returned.
        If elmes = 2 And elDia = 29 Then
            If DateTime.IsLeapYear(Date.Now.Year) = False Then
                lacadena = (elDia - 1) & "/" & elmes & "/" & Date.Now.Year.ToString
            Else
                ' In a leap current year the 29th itself is used.
                lacadena = elDia & "/" & elmes & "/" & Date.Now.Year.ToString
            End If
        Else
            lacadena = elDia & "/" & elmes & "/" & Date.Now.Year.ToString
        End If

        ' The parsed date has no time part, while Date.Now does; the comparison below only needs
        ' whole days.
        milafechaanalisis = Convert.ToDateTime(lacadena)
        ' Whole days from the candidate anniversary to now: 0 on the anniversary itself, negative
        ' while it is still ahead this year.
        ladiferencia = DateDiff(DateInterval.Day, milafechaanalisis, Date.Now)

        ' Only a strictly positive difference counts as reached; zero or negative falls back one
        ' year.
        If ladiferencia > 0 Then
            Return milafechaanalisis
        Else
            If elmes = 2 And elDia = 29 Then
                ' Concatenation binds more loosely than subtraction, so Date.Now.Year - 1 is
                ' computed as a number before it is appended. The leap test here is on the
                ' previous year. Example: hired 29/02/2016, today 20/01/2024: 29/02/2024 is ahead,
                ' 2023 is common, so 28/02/2023 is returned.
                If DateTime.IsLeapYear((Date.Now.Year) - 1) = False Then
                    lacadena = (elDia - 1) & "/" & elmes & "/" & (Date.Now.Year) - 1
                Else
                    lacadena = elDia & "/" & elmes & "/" & Date.Now.Year - 1
                End If
            Else
                ' Any other hire date keeps its day and month and only moves back one year.
                lacadena = elDia & "/" & elmes & "/" & Date.Now.Year - 1
            End If
            ' This date is not compared with today, since any date in the previous year is already
            ' past.
            Return Convert.ToDateTime(lacadena)
        End If

    End Function

    ''' <summary>
    ''' Entry point for a regular period. Each routine reads and writes entries of mCONCEPTOS, so a
    ''' routine that reads another entry sees whatever earlier calls left there; moving a call can
    ''' change amounts without any error. mSALDOS, mHORAsEXTRAS and mANUALES go only to the routines
    ''' that take them.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            ' When CalcularNomina is False the whole chain is skipped and only
            ' c_NO_CALCULADO_INCAPACITADO runs, at the Else below.
            If mTRABAJADOR.CalcularNomina = True Then
                ' Every c_ day counter runs before any p_ amount routine, so an amount routine
                ' that uses a day count sees this period's value. c_DVIG and c_DNOM are the last
                ' counters to run.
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
                ' The seventh-day counter runs only when the trimmed period category equals
                ' "SEMANAL"; any other category skips it.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Septimo dia() 'Para calcular el septimo dia en forma automatica
                End If
                '-----------------------------
                '01 SUELDO ORDINARIO
                '-----------------------------

                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                ' p_02_SeptimoDia is the only amount routine gated at the call site, by concept
                ' 02's IsVigente flag. Every other p_ call runs unconditionally, so any skipping
                ' for those happens inside the routine.
                If mCONCEPTOS("02").IsVigente = True Then
                    p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                ' The 02 letter routines run after the base salary and seventh-day routines; 02M
                ' and 02P run after 02Z rather than in letter order.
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

                '--------------------------------------------
                '03 Comision Sobre Ventas
                '--------------------------------------------
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '--------------------------------------------
                '4 CUARTOS EXTRAS
                '--------------------------------------------
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '--------------------------------------------
                '5 DIASPENDIENTES
                '--------------------------------------------
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '--------------------------------------------
                '6 INCENTIVO POR PRODUCTIVIDAD 
                '--------------------------------------------
                p_06_IncentivoProductividad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '--------------------------------------------
                '7 PREMIO POR EFICIENCIA
                '--------------------------------------------
                p_07_PremioEficiencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_07B_PremioEficienciaSumSet(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '--------------------------------------------
                '8 DESC DESPENSA
                '--------------------------------------------
                p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '--------------------------------------------
                '9 HORAS NO TRABAJA
                '--------------------------------------------
                p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '--------------------------------------------
                '10 HORAS_EXTRAS_
                '--------------------------------------------
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                ' p_10_HORAS_EXTRAS_ receives mHORAsEXTRAS without mANUALES or mSALDOS, and runs
                ' before the double and triple hour routines 10A, 10B and 11A.
                p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_10B_HorasDoblesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_11A_HorasTriplesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '--------------------------------------------
                '12 ANTICIPO_SUELDO_
                '--------------------------------------------
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Calls spelled with a capital P prefix are invoked exactly like the p_ routines;
                ' VB name lookup ignores case.
                P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '--------------------------------------------
                '13 GRATIFICACIONES_
                '--------------------------------------------
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------
                '14 RETROACTIVO_
                '--------------------------------------------
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------
                '15 TURNOS_DOBLES_
                '--------------------------------------------
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------
                '15A Transporte_
                '--------------------------------------------
                P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '--------------------------------------------
                '16 COMPENSACIONES_
                '--------------------------------------------
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '--------------------------------------------
                '17 FESTIVO_TRABAJADO_
                '--------------------------------------------
                P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------
                '19 PRIMA_DOMINICAL_
                '--------------------------------------------
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------
                '20 VACACIONES_
                '--------------------------------------------
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20B_GRATIF_X_VACACIONES(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '--------------------------------------------
                '21 PRIMA_VACACIONAL_
                '--------------------------------------------
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                '--------------------------------------------
                '22 PREMIO_X_PRODUCTIVIDAD_
                '--------------------------------------------
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------
                '23 COMPENSACION_F_
                '--------------------------------------------
                p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                '--------------------------------------------
                '24 FONDO_FIJO_
                '--------------------------------------------
                p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------
                '26 REEMBOLSO_X_RESPONSABILIDAD
                '--------------------------------------------
                p_26_RembolsoResponsabilidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '--------------------------------------------
                '27 AYUDA_RENTA_
                '--------------------------------------------
                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------
                '29 OTRAS PERCEPCIONES
                '--------------------------------------------
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '--------------------------------------------
                '30 AGUINALDO_
                '--------------------------------------------
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' p_30_AGUINALDO_ on the line above also runs in this regular chain, with the same
                ' arguments it gets in ProcesarCalculoAguinaldo; PTU, special gratification and
                ' retirement gratification follow it.
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '--------------------------------------------
                '35 PROPINAS
                '--------------------------------------------
                p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '--------------------------------------------
                '40 PremioPuntualidad
                '--------------------------------------------
                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' --------------------------------------------
                '41 PREMIO_ASISTENCIA_
                '--------------------------------------------
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '--------------------------------------------
                '42 FONDO_AHORRO_
                '--------------------------------------------
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                '--------------------------------------------
                '45 VALES_DESPENSA_
                '--------------------------------------------
                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '--------------------------------------------
                '46 SUBSIDIO_POR_INCAP_
                '--------------------------------------------
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_46A_INCAPACIDAD_AL_40(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46B_INCAPACIDAD_AL_60(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46C_INC_R_TRABAJO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46D_INC_MATERNIDAD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46E_INC_IMSS_60_N(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '---------------------------------------------------
                '47 Rembolso de gastos médicos y dentales 10H
                '---------------------------------------------------
                p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '---------------------------------------------------
                '48 Indemnizacion por riesgo en enfermeria 10H
                '---------------------------------------------------
                p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_49Y_LIQ_CAJA_AHORRO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_49Z_LIQ_INTERESES_CAJA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '--------------------------------------------
                '50 Ajuste SueldosNetos
                '--------------------------------------------
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_50 and p_50B run among the perception routines, before the perception total
                ' and before any tax routine.
                p_50B_AJUSTE_ISPT_INVERTIDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '---------------------------------------------------------------------------------------------
                '56B Rembolso Infonavit
                '---------------------------------------------------------------------------------------------
                p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' d_57A_FONACOT2 carries a d_ prefix but runs here among the perception routines,
                ' before the tax step and outside the PERC > 0 guard, so it executes even when the
                ' perceptions total is zero.
                d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '--------------------------------------------
                '60 PREVISION_SOCIAL_
                '--------------------------------------------
                c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' fnAplicaPercepciones runs after every amount routine and after
                ' c_49_PREVISION_SOCIAL_, and before the first perceptions total, so any entry it
                ' writes is there when c_PERC_PERCEPCIONES_ runs.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                ' This first perceptions total comes before the exempt and taxable routines, the
                ' tax step and the PERC > 0 test, so the PERC entry reflects the amounts above
                ' when those run. c_PERC_PERCEPCIONES_ is called again near the end.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Exempt amounts are computed before taxable ones, and both before any tax
                ' routine.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '--------------------------------------------
                '51 I.S.P.T_
                '--------------------------------------------
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    ' With Tabla_Ispt "99" the tax routine comes from the global
                    ' gPARAMS02.ISPTProyectaPeriodo, and values 1 to 5 each pick one routine.
                    ' There is no Case Else, so any other value calls no ISPT routine at all,
                    ' although the adjustments after the If still run.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 'Calcula ISPT()
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 'Calcula el ISPT_Proyecta               
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 'Calcula el ISPT_ProyectaSUBSMen                                
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        Case 4 'Calcula el ISPT_ProyectaDiasFijos               
                            d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 5 'Calcula el ISPT_ProporcionInversa             
                            d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    End Select
                Else
                    ' Any trimmed Tabla_Ispt other than "99" uses the table-driven routine and
                    ' ignores the global setting.
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' d_51x_REGLAMENTO_86_ runs after whichever tax routine was chosen, or none. The
                ' credit adjustment, which also takes mSALDOS, and the annual adjustment follow
                ' it.
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '---------------------------------------------------------------------------------------------
                '51x Complemento Subsidio al Empleo
                '-----------------------------------------------------------------------------------------------
                d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Every deduction from here to d_86 runs only when the PERC total is above zero. A
                ' worker with zero or negative perceptions gets none of them, but the tax, subsidy
                ' complement and provision routines still run because they sit outside this block.
                If mCONCEPTOS("PERC").Total > 0 Then
                    ' fnAplicaSaldoSyDeducciones runs first in the block, with True and "N",
                    ' before IMSS and every other deduction.
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                    d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The Infonavit deductions run as credit, then adjustment, then complement;
                    ' the 56B refund was already handled among the perceptions.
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
                '------------------------------------
                'IMSS NUEVO
                '------------------------------------
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The provision routines, starting with the IMSS provision on the line above, run
                ' after the deduction block whether or not it ran.
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perceptions are totalled a second time, after every routine that could have
                ' changed a perception entry.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Deductions are totalled once, after every deduction routine and the provisions.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The regular chain calls c_CHEQ_NOMINA_ELECTRONICA2_, while the bonus chain calls
                ' c_CHEQ_NOMINA_ELECTRONICA_; the two are different routines.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_DOS_POR_CIENTO_SN_ is the final step in both chains and runs after the closing
                ' totals.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' An excluded worker gets only this call; no day, amount, tax, deduction or
                ' provision routine runs.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' An exception stops the chain at the failing routine and is shown in a message box
            ' prefixed with the class and method name. The Sub then returns normally, so entries
            ' written by routines that already ran stay in mCONCEPTOS and the caller sees no
            ' exception. MessageBox.Show blocks until the user dismisses it.
            MessageBox.Show("CLS_PELBENEX.ProcesarCalculo : " & ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Entry point for a year-end bonus run. Compared with the regular chain, its only day counter
    ''' is bonus days, its only perceptions are the bonus and its adjustment, it has no IMSS or
    ''' provision routines, and its deductions do not depend on the PERC total.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina = True Then

                ' Bonus days are counted before p_30_AGUINALDO_, so that routine sees this run's
                ' count if it reads it.
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' p_890Z_AJUSTE_ runs right after the bonus amount and before the first
                ' perceptions total.
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The first total comes before the exempt and taxable split and the tax step; it
                ' is rebuilt after d_590Z_AJUSTE_.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Here the tax routine depends on concept 30's Reglamento instead of the period's
                ' Tabla_Ispt. A value of 80 uses the global ISPTProyectaPeriodo choice, 86 uses
                ' d_51x_REGLAMENTO_86_, and any other value computes no tax. Under 80 the
                ' Reglamento-86 routine is not called, whereas the regular chain always runs it
                ' after the tax routine.
                If mCONCEPTOS("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 'Calcula ISPT()
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 'Calcula el ISPT_Proyecta               
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 'Calcula el ISPT_ProyectaSUBSMen                                
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        Case 4 'Calcula el ISPT_ProyectaDiasFijos               
                            d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 5 'Calcula el ISPT_ProporcionInversa             
                            d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only alimony, salary advance and personal loan deductions run in the bonus
                ' chain, and they run whether or not the PERC total is positive.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_63A_PRESTAMO_PERSONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '---------------------------------------------------------------------------------------------
                'Especial para cuando se paga el aguinaldo en dos periodos
                'por resolucion del 303
                '---------------------------------------------------------------------------------------------
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perceptions and deductions are totalled after d_590Z_AJUSTE_, so both totals and
                ' the closing routine see whatever it wrote.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Same exclusion as in the regular chain: an excluded worker gets only this call.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' Same error handling as ProcesarCalculoNomina: the run stops at the failing routine,
            ' earlier entries remain, and the caller sees no exception.
            MessageBox.Show("CLS_PELBENEX.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
End Class
