' Runs the payroll calculations for one worker: each of four entry points (regular payroll,
' aguinaldo, savings fund, PTU) calls a fixed sequence of per-concept routines on one Me instance,
' and every routine reads and writes concepts in the shared mCONCEPTOS collection. Order is
' therefore the contract: day counts come first, then perceptions, then the perceptions, exempt
' and taxable totals, then tax and deductions, and finally the perception and deduction totals and
' the net. Any exception stops the sequence, is shown in a message box, and is not rethrown, so
' concepts keep whatever values the steps before the failure wrote. fnAplicaSaldoSyDeducciones
' settles deduction totals from captured amounts or balances before tax is computed, and
' fnUltimoAniversario gives the latest anniversary of a date relative to the system clock.
Option Explicit On
Imports System.Data.SqlClient
Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets Total for every concept whose type is "D" (trimmed, case-insensitive). A captured
    ''' deduction takes the first non-zero of Cap1, Cap2, Cap3: with Cap1=0, Cap2=150, Cap3=40 the
    ''' Total is 150, and with all three at zero it is 0. An uncaptured deduction is only changed
    ''' when AplicaSaldos is True and the concept manages a balance; then fnCALCULaSALDoCONCEPTo
    ''' works it out from mSALDOS and Operacion. Otherwise its Total is left as it was. Only
    ''' mCONCEPTOS, mSALDOS, AplicaSaldos and Operacion are read.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
       ByVal AplicaSaldos As Boolean, _
       ByVal Operacion As String)

        ' A failure inside the loop ends the pass, so concepts after the failing one keep their
        ' previous Total, Exento and Gravado.
        Try


            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    If mCONCEPTO.Capturado = True Then

                        ' Capture priority is Cap1, then Cap2, then Cap3. A later slot is ignored
                        ' whenever an earlier one is non-zero.
                        If mCONCEPTO.Cap1 <> 0 Then

                            mCONCEPTO.Total = mCONCEPTO.Cap1

                        ElseIf mCONCEPTO.Cap2 <> 0 Then

                            mCONCEPTO.Total = mCONCEPTO.Cap2

                        ElseIf mCONCEPTO.Cap3 <> 0 Then

                            mCONCEPTO.Total = mCONCEPTO.Cap3

                        Else

                            mCONCEPTO.Total = 0

                        End If

                    Else

                        ' Balance-driven deductions are computed only for concepts that were not
                        ' captured, so a captured amount always overrides the balance calculation.
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo = True Then

                                Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)

                            End If
                        End If

                    End If

                    ' Deductions never carry an exempt or taxable part, so both are cleared for
                    ' every "D" concept, captured or not. Later totals can then sum Exento/Gravado
                    ' without filtering by type.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0

                End If
            Next


        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Returns the hire date's anniversary in the current year if it is at least one full day
    ''' before now, otherwise the anniversary in the previous year. The date is built as a
    ''' "day/month/year" string and read back with Convert.ToDateTime, which follows the current
    ''' culture, so that culture's date order has to match the string.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim LeapYr As Integer
        Dim StrFecha As String
        Dim FechaTemp As Date
        Dim Dia As Integer
        Dim Mes As Integer
        Dim Ano As Integer
        Dim Dif As Integer
        Dia = FechaIngreso.Day
        Mes = FechaIngreso.Month
        ' A 29 February hire date has no anniversary in a non-leap year, so the 28th is used
        ' instead. For example, in a non-leap current year the candidate becomes 28 February.
        LeapYr = IIf(Mes = 2 And Dia = 29 And Not DateTime.IsLeapYear(Now.Year), 1, 0)
        If LeapYr Then
            StrFecha = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & Now.Year.ToString
        Else
            StrFecha = CStr(Dia) & "/" & CStr(Mes) & "/" & Now.Year.ToString
        End If
        FechaTemp = Convert.ToDateTime(StrFecha)
        ' DateDiff by day counts whole days from the candidate (midnight) to now. If the
        ' anniversary is today, Dif is 0 and the previous year's date is returned; a future
        ' anniversary gives a negative Dif with the same result.
        Dif = DateDiff(DateInterval.Day, FechaTemp, Date.Now)
        If Dif > 0 Then
            fnUltimoAniversario = FechaTemp
        Else
            ' The 29 February check is repeated for the previous year, because that year's leap
            ' status can differ from the current one.
            LeapYr = IIf(Mes = 2 And Dia = 29 And Not DateTime.IsLeapYear(Now.Year - 1), 1, 0)
            If LeapYr Then
                StrFecha = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & CStr(Now.Year - 1)
            Else
                StrFecha = CStr(Dia) & "/" & CStr(Mes) & "/" & CStr(Now.Year - 1)
            End If
            fnUltimoAniversario = Convert.ToDateTime(StrFecha)

        End If
    End Function

    ''' <summary>
    ''' Regular payroll sequence. Workers flagged not to be calculated skip all steps and go to
    ''' c_NO_CALCULADO_INCAPACITADO instead.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            Dim i As Integer

            If mTRABAJADOR.CalcularNomina Then


                With Me
                    '****Calcula dias
                    .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Days worked and payroll days run after every absence, incapacity, permit,
                    ' rest and vacation day routine above. Any use they make of those counts
                    ' therefore sees this period's values.
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    If mPERIODO.Categoria.Trim = "SEMANAL" Then .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' Perceptions start here, after all day-count concepts are set. Most receive
                    ' the annual concepts, balances and overtime collections, while the later ones
                    ' (from p_12 on) receive only worker, period and concepts.
                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    If mPERIODO.Categoria.Trim = "SEMANAL" Then .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Overtime is computed from mHORAsEXTRAS before the double-hours concept that
                    ' follows.
                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    ''' HORAS DOBLES

                    .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ''' EVENTOS 
                    .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ''' PROGRAMA MES
                    .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_27B_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    ' First perceptions total, taken after every perception routine. The exempt,
                    ' deductible and taxable totals below run after it, and the tax routines run
                    ' after those.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' Deductions are settled before tax: captured deductions take their captured
                    ' amount, balance deductions are computed with operation "N", and all
                    ' deductions get zero exempt and taxable parts.
                    Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")



                    ' Table "99" (trimmed) selects the ISPT method from the global gPARAMS02
                    ' setting: normal, projected, or projected with monthly employment subsidy. A
                    ' setting outside these three cases computes no ISPT in this branch. Any other
                    ' table goes to d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case ParamsSistema.PeridoCalculoIspt.CalculoNormal
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case ParamsSistema.PeridoCalculoIspt.Proyeccion
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case ParamsSistema.PeridoCalculoIspt.MesCompletoSubemp
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select

                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If


                    ' Runs after ISPT whichever table was used. The credit adjustment, annual
                    ' adjustment and subsidy complement follow it, so they see the ISPT just
                    ' computed.
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Remaining deductions follow the tax steps, so each one runs with the ISPT,
                    ' credit and annual adjustment concepts already set.
                    .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_53B_CUOTA_SINDICAL_B_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_53C_CUOTA_SINDICAL_C_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_77_HrsNoLaboradas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Employer provisions are computed after all deductions and do not depend on
                    ' the order among themselves as far as this method is concerned.
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Second perceptions total, recomputed after every later routine so it
                    ' includes any perception concept changed since the first total.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The deductions total comes before the net routine. This sequence uses
                    ' c_CHEQ_NOMINA_ELECTRONICA2_, while the aguinaldo, savings fund and PTU
                    ' sequences use c_CHEQ_NOMINA_ELECTRONICA_.
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Last step of the sequence, so it runs after the net has been computed.
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End With

            Else

                ' Non-calculated workers get only this routine; no perception, tax or total is
                ' computed for them here.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            ' Steps already run keep their results and later ones are skipped, so the caller
            ' receives partially computed concepts and no exception.
            MessageBox.Show("ProcesarCalculo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Aguinaldo-only sequence: pays concept 30, builds the perceptions, exempt and taxable totals,
    ''' applies tax, then alimony, totals, net and the 2% step. Non-calculated workers go to
    ''' c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            Dim i As Integer

            If mTRABAJADOR.CalcularNomina Then


                With Me

                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The tax routine is chosen by concept "30"'s Reglamento. With 80 the ISPT
                    ' method follows gPARAMS02 as in regular payroll, and with 86
                    ' d_51x_REGLAMENTO_86_ is used. Any other value skips tax, but the annual
                    ' adjustment still runs.
                    If mCONCEPTOS("30").Reglamento = 80 Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case ParamsSistema.PeridoCalculoIspt.CalculoNormal
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case ParamsSistema.PeridoCalculoIspt.Proyeccion
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case ParamsSistema.PeridoCalculoIspt.MesCompletoSubemp
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Perceptions are totalled again after the tax and alimony steps, right before
                    ' the deductions total and the net.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End With

            Else

                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Savings-fund sequence: interest, worker and company fund returns and the fund liquidation,
    ''' then the totals and the net. Unlike the other entry points, a worker not flagged for
    ''' calculation gets no routine at all, and no tax or 2% step runs.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try


            If mTRABAJADOR.CalcularNomina Then

                With Me
                    .p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With

            End If


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' PTU sequence: payment and its compensation, exempt and deductible totals, then the
    ''' PTU-specific tax routine. No taxable-perception total is computed here. Non-calculated
    ''' workers go to c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try


            If mTRABAJADOR.CalcularNomina Then


                With Me


                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Here the perceptions total runs only after the tax step, unlike the other
                    ' sequences, which total perceptions before computing exempt and taxable
                    ' parts.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End With

            Else

                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub


End Class
