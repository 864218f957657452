' Runs one worker's payroll calculation for each of four kinds of run: regular payroll, aguinaldo,
' fondo de ahorro and PTU. Each entry point implements I_FORMULARIO and calls the concept routines
' in a fixed order over the shared mCONCEPTOS collection. Values written by earlier steps stay in
' the collection for later ones, including the PERC, DNOM and DVAC totals that the regular flow
' tests before deciding on deductions. Two helpers fill Total, Exento and Gravado from captured
' values or saldos for percepciones and deducciones. A date helper returns the latest past
' anniversary of a hire date. Errors are caught per entry point and shown in a message box, so a
' failed run leaves the concepts partly calculated.
Imports System.Math 'Funciones matematicas
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Compatibility
Imports System.Runtime.InteropServices
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.UTILERIAS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CONSULTAS
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class CLS_ZENROZO
    Implements I_FORMULARIO
#Region "Rutinas Copiadas"


    ''' <summary>
    ''' Fallback pass for percepciones. It runs after the p_ routines, so only concepts whose Total
    ''' is still 0 are touched. Of the parameters, only mCONCEPTOS is read; the worker, period,
    ''' annual, saldo, overtime and Operacion arguments are unused here.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal Operacion As String)
        Try
            Dim miCONCEPTO As CLS_CONCEPTO

            For Each miCONCEPTO In mCONCEPTOS
                ' TipoConcepto is trimmed and upper-cased before the test, so " p " matches. And
                ' does not short-circuit, so both tests are always evaluated. A concept whose
                ' TipoConcepto is Nothing throws, and the Catch ends the whole loop.
                If miCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And miCONCEPTO.Total = 0 Then
                    If miCONCEPTO.Capturado = True Then
                        ' The first nonzero captured value wins, in the order Cap1, Cap2, Cap3.
                        ' For example, Cap1 = 0, Cap2 = 150 and Cap3 = 90 give Total = 150, and
                        ' Cap3 is ignored.
                        If miCONCEPTO.Cap1 <> 0 Then
                            miCONCEPTO.Total = miCONCEPTO.Cap1
                        ElseIf miCONCEPTO.Cap2 <> 0 Then
                            miCONCEPTO.Total = miCONCEPTO.Cap2
                        ElseIf miCONCEPTO.Cap3 <> 0 Then
                            miCONCEPTO.Total = miCONCEPTO.Cap3
                        Else
                            ' When all three captured values are zero, Total stays 0. An
                            ' uncaptured concept also keeps its zero Total.
                            miCONCEPTO.Total = 0
                        End If
                    End If
                    ' Exento is reset and Gravado is set for every matching concept, even one that
                    ' ends with a zero Total.
                    miCONCEPTO.Exento = 0
                    ' ClaseCon is compared exactly, with no trim and case-sensitive, so only
                    ' "NORMAL" makes the whole Total taxable. IIf evaluates both branches and
                    ' returns an Object, which is converted to the type of Gravado.
                    miCONCEPTO.Gravado = IIf(miCONCEPTO.ClaseCon = "NORMAL", miCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            ' An exception stops the loop. Concepts already visited keep their new values, and the
            ' calling sequence carries on after the message.
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills deducciones. A captured concept takes its first nonzero Cap value. An uncaptured one
    ''' that manages a saldo is passed to fnCALCULaSALDoCONCEPTo when AplicaSaldos is set. Unlike
    ''' the percepciones pass, there is no Total = 0 test, so a captured deduction replaces any
    ''' Total already set by an earlier routine.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal AplicaSaldos As Boolean, _
                                        ByVal Operacion As String)
        Try
            Dim miCONCEPTO As CLS_CONCEPTO

            For Each miCONCEPTO In mCONCEPTOS
                If miCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    ' Captured values take precedence over the saldo. A captured deduction whose
                    ' three Cap values are all zero ends with Total 0, and its saldo is not
                    ' consulted.
                    If miCONCEPTO.Capturado Then
                        If miCONCEPTO.Cap1 <> 0 Then
                            miCONCEPTO.Total = miCONCEPTO.Cap1
                        ElseIf miCONCEPTO.Cap2 <> 0 Then
                            miCONCEPTO.Total = miCONCEPTO.Cap2
                        ElseIf miCONCEPTO.Cap3 <> 0 Then
                            miCONCEPTO.Total = miCONCEPTO.Cap3
                        Else
                            miCONCEPTO.Total = 0
                        End If
                    Else
                        ' An uncaptured deduction is left with whatever Total it already had when
                        ' AplicaSaldos is False or the concept does not manage a saldo.
                        If AplicaSaldos = True Then
                            If miCONCEPTO.IsManejaSaldo = True Then
                                ' The concept itself is passed together with the whole saldo
                                ' collection and Operacion, so the called routine works on this
                                ' concept in place.
                                Call fnCALCULaSALDoCONCEPTo(miCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Both fields are forced to zero for every deduction, whatever branch ran
                    ' above.
                    miCONCEPTO.Exento = 0
                    miCONCEPTO.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uses only the month and day of FechaIngreso; its year and time are ignored. Returns this
    ''' year's anniversary if it is at least one full day in the past, otherwise last year's. The
    ''' function has no Try, so an invalid date built below reaches the caller as an exception.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As DateTime
        Dim xD As Integer
        Dim Xm As Integer
        Dim Xesbisiesto As Boolean
        Dim FechaJS As DateTime
        Dim DiasTrab As Integer

        Xm = FechaIngreso.Month
        xD = FechaIngreso.Day

        ' Although Xesbisiesto is declared Boolean, the If yields 1 or 0, which converts to True
        ' or False. It is True only for a 29 February hire date when the current year is not leap.
        Xesbisiesto = If((Xm = 2 And xD = 29) AndAlso (Not Date.IsLeapYear(Date.Now.Year)), 1, 0)
        If Xesbisiesto Then
            ' The date is built from its parts, so no culture's date format is assumed. A 29
            ' February hire date becomes the 28th when the current year is not leap.
            FechaJS = New Date(Date.Now.Year, Xm, xD - 1)
        Else
            FechaJS = New Date(Date.Now.Year, Xm, xD)
        End If

        ' DateDiff by day counts whole elapsed days. FechaJS is at midnight and Date.Now carries
        ' the time of day, so on the anniversary day itself the result is 0 and the previous
        ' year's date is returned.
        DiasTrab = DateDiff(DateInterval.Day, FechaJS, Date.Now)

        ' A positive count means this year's anniversary has passed. Zero or negative means it is
        ' today or still ahead, so the anniversary falls back one year.
        If DiasTrab > 0 Then
            Return FechaJS
        Else
            ' The leap test is repeated for the previous year, because that year may also lack a
            ' 29 February even when the current year has one.
            If (Xm = 2 And xD = 29) AndAlso (Not Date.IsLeapYear(Date.Now.Year - 1)) Then
                Xesbisiesto = 1
            Else
                Xesbisiesto = 0
            End If
            If Xesbisiesto Then
                FechaJS = New Date(Date.Now.Year - 1, Xm, xD - 1)
            Else
                FechaJS = New Date(Date.Now.Year - 1, Xm, xD)
            End If
            Return FechaJS
        End If
    End Function
#End Region

    '--------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------
    '                             N O M I N A

    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Regular payroll. The sequence is: day-count concepts (c_ routines), then, in operation
        ' mode A, percepciones, the fallback pass, totals and taxable splits, the deductions block
        ' when its condition holds, and provisions. The closing totals and
        ' c_CHEQ_NOMINA_ELECTRONICA2_ run in every mode.
        Try
            ' A worker with CalcularNomina False gets only c_NO_CALCULADO_INCAPACITADO, and none
            ' of the routines below.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' ->-> TIEMPOS

                    .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' faltas injustificadas
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' Incapacidad enfermedad en general
                    .c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' Incapacidad por maternidad
                    .c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' incapacidad por riesgo de trabajo
                    .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' Permiso Solidario
                    .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' permiso sin goce de sueldo
                    .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' retardos 
                    .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' Dias de Suspencion
                    .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' Permiso con sueldo
                    .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' Dias de Descanso si vacaciones
                    .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' vacaciones

                    ' c_DVIG_DiasTrabajados and c_DNOM_DiasDeNomina run after all the absence,
                    ' leave and vacation day routines above. The DNOM total is tested later to
                    ' decide whether deductions are applied.
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Categoria is trimmed but compared case-sensitively. Only "SEMANAL" periods
                    ' get c_SEPD_SeptimoDia here and p_02_SeptimoDia below.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' Only the first character of Modo_Operacion is compared. Any other first
                    ' character skips every percepción, deduction and provision routine, leaving
                    ' only the day routines and the closing totals.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then '09-03-2021

                        .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' SUELDO NORMAL
                        If mPERIODO.Categoria.Trim = "SEMANAL" Then
                            .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        End If
                        .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' faltas injustificadas
                        .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' Incapacidad - enfermedad en general
                        .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' Incapacidad por maternidad
                        .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' incapacidad por riesgo de trabajo
                        .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' permiso solidaridad
                        .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' permiso sin goce de sueldo
                        .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' retardos
                        .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' Dias de Suspencion
                        .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' permiso con goce de sueldo"
                        .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Permiso de paternidad 
                        .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' COMISIONES
                        .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' CUARTOS EXTRAS
                        .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' DÍAS PENDIENTES DE PAGO
                        .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '09-03-2021

                        ' p_10_HORAS_EXTRAS_ receives only the overtime collection, with no annual
                        ' or saldo collections.
                        .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS) ' EXTRAS

                        .p_12_TiketRestaurant(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' ticket restaurant  
                        .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) ' Prima Vacacional

                        .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'Otras Percepciones
                        .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' Premio de Puntualidad   
                        .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' Oto Premio
                        .p_41A_PremioAsistenciaMensual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '31/08/2020
                        ' The literal "N" passed here is the same value given as Operacion to the
                        ' two fallback helpers in this flow.
                        .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N") ' Fondo de Ahorro
                        .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_45A_ValesDespensaFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  '08/03/2021
                        .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '08/03/2021

                        .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   ' Renglón Ajustador.

                        ' Runs after every p_ routine, so it only fills percepciones those
                        ' routines left at a zero Total, and it sets Exento and Gravado for them.
                        Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        ' Totals percepciones before the exento and gravado routines and before
                        ' the PERC test below. It runs again in the closing steps, once the
                        ' deductions are in place.
                        .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' OK
                        'se modifico condiciones 22-03-2021
                        If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then
                            ' AplicaSaldos is True here, so uncaptured deductions that manage a
                            ' saldo are computed from mSALDOS before the specific d_ routines run.
                            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                            ' Tabla_Ispt "99", after trimming, selects one of three ISPT routines
                            ' by ISPTProyectaPeriodo. A value other than 1, 2 or 3 runs none of
                            ' them. Any other table uses d_51_ISPT_SegunTabla instead.
                            If mPERIODO.Tabla_Ispt.Trim = "99" Then
                                Select Case gPARAMS02.ISPTProyectaPeriodo
                                    Case 1
                                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'METODO ACTUAL
                                    Case 2
                                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'todos los trabajadores
                                    Case 3
                                        .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'solo para selectivamente
                                End Select
                            Else
                                .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            End If

                            ' These ISR routines run after the base ISPT routine chosen above, in
                            ' this fixed order, and all of them run whichever ISPT branch was
                            ' taken.
                            .d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                  ' 28/01/2020
                            .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Ajuste anual 21-01-2020
                            .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                            .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            .d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                        ' The provision routines sit outside the deductions condition, so they run
                        ' for every mode A calculation, even when no deductions were applied.
                        .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' These closing steps run in every mode for a calculated worker. Percepciones
                    ' are totalled again, then deducciones, before c_CHEQ_NOMINA_ELECTRONICA2_.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' Any exception ends the rest of the sequence for this worker. Values already written
            ' to the concepts remain, and only a message box reports it.
            MessageBox.Show("CLS_ZENROZO.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    '--------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------
    '                             A G U I N A L D O

    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                        Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ' Aguinaldo run. It computes p_30_AGUINALDO_, totals and taxable splits, then a tax
        ' routine chosen by the Reglamento of concept "30", the annual adjustment and two
        ' deductions, and finally the closing totals.
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Reglamento 80 uses the same three-way ISPTProyectaPeriodo choice as regular
                    ' payroll, without the Tabla_Ispt test. Reglamento 86 uses
                    ' d_51x_REGLAMENTO_86_. Any other value runs no base tax routine, but the
                    ' annual adjustment below still runs.
                    If mCONCEPTOS("30").Reglamento = 80 Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'METODO ACTUAL
                            Case 2
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'Todos los trabajadores
                            Case 3
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'solo para selectivamente
                        End Select
                    ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                        ' 28/01/2020
                    End If
                    ' Runs whatever branch the Reglamento test took.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Ajuste anual 21-01-2020
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' d_63_PRES_CAJA_AHORRO_ is called only in this flow among the four shown.
                    .d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The second totals pass picks up the deductions computed above.
                    ' c_DOS_POR_CIENTO_SN_ runs after c_CHEQ_NOMINA_ELECTRONICA2_ here, whereas in
                    ' regular payroll it runs before the closing totals.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_ZENROZO.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    '--------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------
    '                            F O N D O   D E    A H O R R O

    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                        Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        ' Fondo de ahorro run. It computes the worker and company returns and p_44Z_LIQFAEMPTRAB_,
        ' then totals and taxable splits, then the closing totals. No tax or deduction routine is
        ' called.
        Try
            ' There is no Else branch, so a worker with CalcularNomina False is left untouched
            ' instead of going through c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_PERC_PERCEPCIONES_ is called again directly after
                    ' c_PGR1_PERCEPCION_GRAVADA_, with no deduction routine in between, before
                    ' deducciones are totalled.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_ZENROZO.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    '--------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------
    '                             P T U

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                    Implements I_FORMULARIO.ProcesarCalculoPTU
        ' PTU run. It computes p_31_PTU_PAGO_, totals and exempt splits, tax through
        ' d_51x_REGLAMENTO_86_PTU_ only, and alimony, then the closing totals. Unlike the other
        ' flows, c_PGR1_PERCEPCION_GRAVADA_ is not called and percepciones are totalled only once.
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' No ISPTProyectaPeriodo or Tabla_Ispt choice applies here; this routine is
                    ' the only tax step in the PTU flow.
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' As in the nomina and aguinaldo flows, a worker not to be calculated goes through
                ' c_NO_CALCULADO_INCAPACITADO.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' An exception stops the remaining PTU steps, and values already written to the
            ' concepts remain.
            MessageBox.Show("CLS_ZENROZO.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub
End Class
