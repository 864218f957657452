' Drives the calculation for one worker through four entry points of the form interface: ordinary
' payroll, aguinaldo, savings fund (44) and PTU runs. Each entry point calls formula methods in a
' fixed order over a shared concept collection. Day counters, perceptions, exempt and taxable
' splits, tax and deductions write totals there that later steps read, and the perception,
' deduction and net totals are summed at the end. Two helpers fill captured amounts into
' perception and deduction concepts and set their exempt and taxable parts, and a date helper
' returns the most recent hire anniversary. Every entry point catches exceptions, shows them in a
' message box and abandons the remaining steps.
Imports Espirit.Constantes
Imports Espirit.Publico

Imports Microsoft.VisualBasic.DateInterval
Imports System.Convert

Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO

#Region "FORMULAS INTERNAS"

#Region "NUEVAS FORMULAS"
''' <summary>
''' Fills each perception whose Total is still 0. Type P is compared after trimming and is
''' case-insensitive. Concepts already valued by an earlier formula are skipped, so this must run
''' after the specific perception formulas. A captured concept takes the first nonzero of Cap1, Cap2
''' and Cap3: with Cap1 = 0, Cap2 = 150 and Cap3 = 80 the Total becomes 150.
''' </summary>
Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
    Try
        For Each KC As CLS_CONCEPTO In mCONCEPTOS
            If KC.TipoConcepto.Trim.ToUpper = "P" And KC.Total = 0 Then
                ' Non-captured perceptions keep Total 0 but still reach the Exento and Gravado
                ' assignments below, so both end at 0.
                If KC.Capturado Then
                    'SI ES UN CONCEPTO FIJO

                    If KC.Cap1 <> 0 Then
                        KC.Total = KC.Cap1
                    ElseIf KC.Cap2 <> 0 Then
                        KC.Total = KC.Cap2
                    ElseIf KC.Cap3 <> 0 Then
                        KC.Total = KC.Cap3
                    Else
                        KC.Total = 0
                    End If
                End If

                KC.Exento = 0
                ' IIf evaluates both arms before choosing. Only a ClaseCon of exactly "NORMAL"
                ' (case and spaces matter) makes the amount taxable, so a captured NORMAL concept
                ' of 150 gets Gravado 150 and Exento 0, and any other class gets both at 0.
                KC.Gravado = IIf(KC.ClaseCon = "NORMAL", KC.Total, 0)
            End If
        Next KC
    Catch ex As Exception
        ' An exception ends the loop at the current concept, leaving later perceptions unfilled.
        ' The error is only shown and not rethrown, so the caller carries on with the next step.
        MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
    End Try
End Sub

''' <summary>
''' Handles every type D concept regardless of its current Total, unlike the perception helper. A
''' captured deduction has its Total replaced by the first nonzero capture field, or 0 when all
''' three are 0. A non-captured one that keeps a balance goes to fnCALCULaSALDoCONCEPTo only when
''' AplicaSaldos is True. Every D concept then ends with Exento and Gravado at 0.
''' </summary>
Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
    Try
        For Each KC As CLS_CONCEPTO In mCONCEPTOS
            If KC.TipoConcepto.Trim.ToUpper = "D" Then
                If KC.Capturado Then
                    'SI ES UN CONCEPTO FIJO
                    If KC.Cap1 <> 0 Then
                        KC.Total = KC.Cap1
                    ElseIf KC.Cap2 <> 0 Then
                        KC.Total = KC.Cap2
                    ElseIf KC.Cap3 <> 0 Then
                        KC.Total = KC.Cap3
                    Else
                        KC.Total = 0
                    End If
                Else
                    ' With AplicaSaldos False, non-captured deductions keep whatever Total they
                    ' already hold.
                    If AplicaSaldos Then
                        If KC.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(KC, mSALDOS, Operacion)
                        End If
                    End If
                End If

                KC.Exento = 0
                KC.Gravado = 0
            End If
        Next KC
    Catch ex As Exception
        ' As with perceptions, a failure stops the pass midway and is only reported, so the
        ' payroll run continues with partly processed deductions.
        MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
    End Try
End Sub
#End Region

''' <summary>
''' Returns the latest anniversary of FechaIngreso that has already passed, measured from the
''' current clock. Only the day and month of the hire date are used, and the year comes from
''' Date.Now.
''' </summary>
Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
    Dim FechaAniversario As Date
    Dim stringDate As String
    Dim diferencia As Integer
    Dim mes As Integer = FechaIngreso.Month
    Dim dia As Integer = FechaIngreso.Day
    ' The date is built as text in day/month/year order and read as such whatever the current
    ' culture. A 29 February hire falls on 28 February in a year without that day, because
    ' 29/2 would not parse.
    If mes = 2 And dia = 29 And DateTime.IsLeapYear(Date.Now.Year) = False Then
        stringDate = dia - 1 & "/" & mes & "/" & Date.Now.Year.ToString
    Else
        stringDate = dia & "/" & mes & "/" & Date.Now.Year.ToString
    End If

    'Convertimos stringDate a tipo Date
    FechaAniversario = Date.ParseExact(stringDate, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

    'Obtenemos los días de diferencia entre el el Ultimo Aniversario y la Fecha Actual
    diferencia = DateDiff(Microsoft.VisualBasic.DateInterval.Day, FechaAniversario, Date.Now)

    'Si ya pasó la fecha de aniversario enviamos fechaAniversario sino enviamos el año pasado.
    If diferencia > 0 Then

        Return FechaAniversario
    Else

        ' Repeats the leap-year handling for the previous year. Subtraction binds tighter than &,
        ' so Date.Now.Year - 1 is computed as a number before being joined into the text.
        If mes = 2 And dia = 29 And DateTime.IsLeapYear(Date.Now.Year - 1) = False Then

            Return Date.ParseExact(dia - 1 & "/" & mes & "/" & Date.Now.Year - 1, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Else

            Return Date.ParseExact(dia & "/" & mes & "/" & Date.Now.Year - 1, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If

    End If

End Function

#End Region

#Region "PROCESAR CALCULO NOMINA"
'Proceso de calculo Servidores Publicos
Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
    ' Any exception shows a message and skips every remaining step, including the closing totals,
    ' so concepts may be left partly computed.
    Try

        ' Workers with CalcularNomina False only go through c_NO_CALCULADO_INCAPACITADO.
        If mTRABAJADOR.CalcularNomina Then

            ' Day counters run first, before any amount formula. The deduction gate below reads
            ' the DNOM, DVAC, DINCAP, DIAST and DIASM totals from the same collection.
            Me.c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The category must equal "SEMANAL" after trimming, with exact case; any other
            ' category skips both seventh-day steps.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                Me.c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            ' Only a Modo_Operacion whose first character is "A" computes amounts. Otherwise the
            ' run goes straight to the closing totals, which are summed from whatever the concepts
            ' already hold.
            If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                Me.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    Me.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                Me.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_02Q_Ajuste_Horas_Pendiente_Pago(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_02R_Ajuste_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Me.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Me.p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                Me.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Me.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '---------------Percepciones Diarias (Fijas)-------------------

                Me.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '---------------Percepciones Diarias (Fijas)-------------------

                Me.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                Me.p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs after all the specific perception formulas because it only fills
                ' perceptions still at 0. Captured amounts therefore cover the rest without
                ' overwriting computed values.
                Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                ' PERC is summed here so the exempt and taxable steps and the gate below see the
                ' full perception total. It is summed again after the deductions.
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Tax and deductions run only when PERC is nonzero and at least one of the five
                ' day counts is nonzero. For example, PERC 0, or all five counts at 0, skips the
                ' whole block, while the provisions after it still run.
                If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0 Or mCONCEPTOS("DINCAP").Total <> 0 Or mCONCEPTOS("DIAST").Total <> 0 Or mCONCEPTOS("DIASM").Total <> 0) Then
                    ' Captured deductions and balances are applied first, with AplicaSaldos True,
                    ' so the specific deduction formulas that follow see Exento and Gravado
                    ' already zeroed.
                    Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' Table code "99" picks the tax method from gPARAMS02.ISPTProyectaPeriodo.
                    ' Values 1, 2 and 3 select the three variants, and any other value computes no
                    ' ISPT here. Every other table code uses d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                Me.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                Me.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        Me.d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    Me.d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                    Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Me.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    Me.d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '----Reposición de tarjetas---
                    Me.d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If


                ' Provisions run in mode A whether or not the deduction block ran.
                Me.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' PERC, DEDU and CHEQ run for every calculated worker in any mode, in that order, and
            ' close the run.
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Else
            c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        End If
    Catch ex As Exception
        MessageBox.Show("CLS_DISENOS.ProcesarCalculo : " & ex.Message)
    End Try
End Sub
#End Region

#Region "PROCESAR CALCULO AGUINALDO"
Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
    Try
        ' The aguinaldo run computes concept 30 first, then the perception total and the exempt
        ' and taxable split. The tax method is then chosen from concept 30's Reglamento.
        If mTRABAJADOR.CalcularNomina Then
            Me.p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Reglamento 80 reuses the ISPTProyectaPeriodo choice from payroll, and 86 uses the
            ' reglamento-86 formula. Any other value leaves tax uncomputed here, as does 80 with a
            ' setting outside 1 to 3.
            If mCONCEPTOS("30").Reglamento = 80 Then
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        Me.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        Me.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
            ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            Me.d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Totals are summed again after the deductions. Here c_DOS_POR_CIENTO_SN_ runs after
            ' the net step, whereas payroll calls it inside the mode A block before the closing
            ' totals.
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Else
            c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        End If
    Catch ex As Exception
        MessageBox.Show("CLS_DISENOS.ProcesarCalculoAguinaldo : " & ex.Message)
    End Try
End Sub
#End Region

#Region "PROCESAR CALCULO FA (44)"
Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
    Try
        ' Runs the three concept-44 steps, then totals and the exempt and taxable split; no tax
        ' step is called. Unlike the other runs there is no else branch, so a worker with
        ' CalcularNomina False is left untouched.
        If mTRABAJADOR.CalcularNomina Then
            Me.p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is summed a second time after the taxable split, ahead of the deductions and
            ' the net step.
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        End If
    Catch ex As Exception
        MessageBox.Show("CLS_DISENOS.ProcesarCalculoFondoAhorro : " & ex.Message)
    End Try
End Sub
#End Region

#Region "PROCESAR CALCULO PTU"
Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
    Try
        ' Concept 31 is paid, its exempt and deductible parts are set, and tax then comes from the
        ' PTU variant of the reglamento-86 formula. Unlike the other runs,
        ' c_PGR1_PERCEPCION_GRAVADA_ is not called and PERC is summed only once, before the
        ' deductions.
        If mTRABAJADOR.CalcularNomina Then
            Me.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'UN CONCEPTO DE LIQUIDACION, ISPT POR Reglamento
            Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Else
            c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        End If
    Catch ex As Exception
        MessageBox.Show("CLS_DISENOS.ProcesarCalculoPTU : " & ex.Message)
    End Try
End Sub
#End Region

End Class
