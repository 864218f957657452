' Runs the I_FORMULARIO calculation entry points (regular payroll, aguinaldo, savings-fund payout
' and PTU) for one worker and period over a shared collection of concepts looked up by code. Each
' entry point calls formula routines in a fixed order, and each routine reads and writes Total,
' Exento and Gravado on concepts that later routines depend on. Day counts come before amounts,
' amounts before the PERC, EXEN and PGR1 summaries, and those before ISR and the other deductions.
' PERC and DEDU are recomputed before the electronic-payroll step. Global settings in gPARAMS02
' choose the operation mode and the ISPT method, and the entry points show exceptions in a message
' box and return normally instead of passing them on.
Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO


#Region "SECCION - OTRAS_FORMULAS"

#Region "SECCION DE REGLAMENTOS"

    ''' <summary>
    ''' Adds a concept's taxable part (Total minus Exento) to PGR1, PGR2 or PGR3 according to its
    ''' Reglamento, for example Total 1000, Exento 300, Reglamento 86 adds 700 to PGR2. The call
    ''' only adds, so the target totals must be reset before concepts are walked, and a second call
    ''' with the same concept adds its amount again.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only Reglamento values 80, 86 and 79 are accumulated; any other value leaves every
            ' PGR total unchanged.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller keeps going even if a PGR key
            ' could not be updated.
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "SECCION DE RESUMENES"

    ''' <summary>
    ''' Fills in perception concepts (TipoConcepto "P") that are still zero after the specific
    ''' formulas have run, and marks them fully taxable or non-taxable. Concepts whose Total is
    ''' already non-zero are not touched, so amounts and Exento/Gravado splits set by earlier
    ''' formulas are kept.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            For Each mCONCEPTO In mCONCEPTOS

                ' The type code is trimmed and upper-cased before comparing, so " p" also matches;
                ' Total must be exactly 0 for the concept to be considered.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then

                    ' For captured concepts the first non-zero capture field wins in the order
                    ' Cap1, Cap2, Cap3, so Cap1 = 0, Cap2 = 150, Cap3 = 200 gives Total 150; all
                    ' three zero keeps Total at 0.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If

                    ' Exento is reset for every zero-Total perception, captured or not, so none of
                    ' these concepts contributes to the exempt summary.
                    mCONCEPTO.Exento = 0
                    ' ClaseCon is compared exactly, without trimming or case folding: only
                    ' "NORMAL" makes the whole Total taxable, and any other class leaves Gravado
                    ' at 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)

                End If

            Next

        Catch ex As Exception
            ' An exception ends the loop early: concepts already visited keep their new values,
            ' later ones stay unchanged, and control still returns to the caller.
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares every deduction concept (TipoConcepto "D") before the specific deduction formulas
    ''' run. A captured deduction takes its first non-zero capture field. A non-captured one that
    ''' carries a balance may be recalculated from mSALDOS. Unlike fnAplicaPercepciones, this runs
    ''' whatever the current Total is, so a captured deduction's Total is always overwritten.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            For Each mCONCEPTO In mCONCEPTOS


                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    ' Captured deductions ignore balances completely; Cap1, then Cap2, then Cap3
                    ' is used, and with all three at zero the Total is forced to 0 even if it held
                    ' a value before.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else 'Los calculos no aplican para las variables
                        ' Balance handling happens only when the caller passes AplicaSaldos = True
                        ' and the concept itself is flagged IsManejaSaldo; the Operacion code is
                        ' passed through unchanged to the balance routine.
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' Deductions are never split into exempt and taxable parts, so both are
                    ' cleared for every "D" concept reached here.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0

                End If

            Next

        Catch ex As Exception
            ' Errors stop the loop and are reported in a message box, leaving the remaining
            ' deductions as they were.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub

#End Region

#Region "Funciones Recusivas Generales"

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso strictly before today. It builds the
    ''' anniversary in the current year as a day/month/year string, and falls back to the previous
    ''' year if that date is today or still in the future. Example: hire date 15 Mar, today 10 Mar
    ''' 2024 gives 15 Mar 2023; on 20 Mar 2024 it gives 15 Mar 2024.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim diferencia As Integer
        Dim fecha As DateTime
        Dim SoloFecha As String
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day

        ' A 29 February hire date is moved to the 28th in a non-leap year so the built date
        ' exists; in a leap year the 29th is kept.
        If mes = 2 And dia = 29 Then
            If Not DateTime.IsLeapYear(DateTime.Now.Year) Then
                SoloFecha = (dia - 1) & "/" & mes & "/" & DateTime.Now.Year.ToString
            Else
                SoloFecha = (dia) & "/" & mes & "/" & DateTime.Now.Year.ToString
            End If
        Else
            SoloFecha = (dia) & "/" & mes & "/" & DateTime.Now.Year.ToString
        End If

        ' The string is parsed with Convert.ToDateTime, which uses the current culture, so the
        ' "day/month/year" layout depends on the machine's date settings.
        fecha = Convert.ToDateTime(SoloFecha)
        ' DateDiff in days counts midnight boundaries, so on the anniversary itself the difference
        ' is 0 and the previous year's date is returned; only a strictly positive difference keeps
        ' the current year.
        diferencia = DateDiff(DateInterval.Day, fecha, DateTime.Now)
        If diferencia > 0 Then
            Return fecha
        Else

            ' The same 29 February rule is applied again, checked against the previous year's leap
            ' status.
            If mes = 2 And dia = 29 Then
                If Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                    SoloFecha = (dia - 1) & "/" & mes & "/" & (DateTime.Now.Year - 1)
                Else
                    SoloFecha = (dia) & "/" & mes & "/" & (DateTime.Now.Year - 1)
                End If
            Else
                SoloFecha = (dia) & "/" & mes & "/" & (DateTime.Now.Year - 1)
            End If
            Return Convert.ToDateTime(SoloFecha)
        End If
    End Function

#End Region

#End Region

#Region "PROCESAR CALCULO DE NOMINA"

    ''' <summary>
    ''' Regular payroll run for one worker. Day counters come first because later amount formulas
    ''' read them. Perceptions, the fill-in of remaining perceptions and the PERC/EXEN/PGR1
    ''' summaries follow, and deductions run only when there is something to pay. Final PERC and
    ''' DEDU totals and the electronic payroll step always run for a calculable worker.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            ' Workers with CalcularNomina off skip the whole calculation and go to
            ' c_NO_CALCULADO_INCAPACITADO instead.
            If mTRABAJADOR.CalcularNomina Then

                '#########################################################################
                'Proceso para calcular  los dias trabajados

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
                Call c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Worked days and payroll days are computed after every absence, leave and
                ' vacation counter, so they can use those counts; DNOM is later part of the
                ' deduction gate.
                Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Seventh-day counters exist only for weekly periods; Categoria is trimmed but
                ' case-sensitive, so it must be exactly "SEMANAL".
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                '#########################################################################
                'Proceso para calcular los totales generales
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                    ' The amount formulas, deductions and provisions below run only when the first
                    ' character of gPARAMS02.Modo_Operacion is "A"; in any other mode only the
                    ' final PERC, DEDU and electronic-payroll steps run, over the concept values
                    ' as they already are.
                    Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    '**************************************************************
                    'CALCULOS QUE DEPENDEN DEL DIA
                    '**************************************************************


                    Call p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS,
                                                                        mHORAsEXTRAS)


                    ' Seventh-day pay uses the SEPD day count from the first phase, so it is again
                    ' limited to weekly periods.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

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

                    Call p_11A_HorasTriplesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS,
                                                                           mHORAsEXTRAS)

                    Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_15B_Tarjeta_One_Card_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_15C_Beneficios_Sociales_Sindicales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_20F_VACACIONES_ANTICIPADAS(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        Call p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS,
                                                                           mHORAsEXTRAS)
                    End If

                    Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS,
                                                                     mHORAsEXTRAS)

                    Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS,
                                                                    mHORAsEXTRAS)

                    Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS,
                                                               mHORAsEXTRAS, "N")

                    Call p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS,
                                                               mHORAsEXTRAS)

                    Call p_45P_Prevision_Social(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Runs after all specific perception formulas, so captured values only fill
                    ' perceptions that those formulas left at zero.
                    Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    'PENSION
                    Call c_FPEN_FONDO_PENSION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' PERC, EXEN and PGR1 are computed here, before any deduction, because PERC
                    ' decides whether deductions run and the ISPT routines run after them.
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Deductions and ISR are calculated only when there are perceptions and either
                    ' payroll days or vacation days; a worker with PERC 0, or with both DNOM and
                    ' DVAC at 0, gets no deductions in this run.
                    If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then
                        ' AplicaSaldos is True here, so balance-managed deductions are
                        ' recalculated from mSALDOS before the specific deduction formulas run.
                        Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS,
                                                                                   mHORAsEXTRAS, True, "N")

                        ' Tabla_Ispt "99" (after trimming) chooses between the three ISPT methods
                        ' set in gPARAMS02; any other table code uses d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then

                            ' ISPTProyectaPeriodo values other than 1, 2 or 3 match no case, and
                            ' no ISPT deduction is calculated.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1 ' Mensual
                                    Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2 'Proyecta
                                    Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3 'Proyecta y s/subsidio al empleo mensual
                                    Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select

                        Else

                            Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        End If

                        ' The remaining ISR variants and adjustments run after the main ISPT
                        ' routine so they can work from its result.
                        Call d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Call d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS,
                                                                     mHORAsEXTRAS)

                        Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS,
                                                             mHORAsEXTRAS)

                        Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS,
                                                                      mHORAsEXTRAS)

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

                        Call d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    End If
                    '##########################################################################
                    'CONCEPTOS DE PROVISIONES
                    'PROVISION IMSS
                    'PROVISION INFONAVIT
                    'PROVISION AGUINALDO
                    'PROVISION DE VACACIONES
                    'PROVISION SAR
                    'PROVISION PRIMA DE VACACIONES

                    Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Provisions run inside the "A" mode block but outside the deduction gate, so
                    ' they are calculated even when no deductions were applied.
                    Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                ' PERC is recomputed together with DEDU so the final totals reflect the concept
                ' values after the deduction and provision steps, and the electronic payroll step
                ' reads these totals.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'NOMINA ELECTRONICA 
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else

                ' Reached only when CalcularNomina is off; none of the day, perception or
                ' deduction steps run for this worker.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' Any exception not handled inside a called routine ends the run at that step, leaving
            ' later concepts uncalculated, and is reported in a message box instead of being
            ' raised.
            MessageBox.Show("CLS_PM_BAQ.ProcesarCalculo : " & ex.Message)
        End Try

    End Sub

#End Region

#Region "CALCULO DE AGUINALDO"

    ''' <summary>
    ''' Aguinaldo run: days, amount and adjustment, then the PERC/EXEN/PGR1 summaries, then ISR
    ''' chosen by the Reglamento of concept "30". Pension, savings-fund loan and adjustment
    ''' deductions follow, and final totals are computed before the electronic payroll step.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            ' The same CalcularNomina switch as regular payroll decides between calculating and
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then
                '#########################################################################
                'Proceso para calcular  los dias de aguinaldo
                Call c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '#########################################################################
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The ISR method depends on concept "30"'s Reglamento, not on Tabla_Ispt. With 80
                ' the configured ISPT method is used, 86 uses the Reglamento 86 routine, and any
                ' other value calculates no ISR.
                If mCONCEPTOS("30").Reglamento = 80 Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 ' Mensual
                            Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 'Proyecta
                            Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 'Proyecta y s/subsidio al empleo mensual
                            Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Pension and the other deductions run after ISR and are not gated on PERC or days
                ' as in regular payroll.
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'NOMINA ELECTRONICA 
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Unlike regular payroll, where it runs with the provisions, this percentage
                ' concept is calculated last, after the electronic payroll step.
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else

                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_PM_BAQ.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try

    End Sub

#End Region

#Region "CALCULO DE FONDO DE AHORRO"
    ''' <summary>
    ''' Savings-fund payout run: worker and employer refunds and the settlement concept, then
    ''' summaries and final totals. No ISR or other deduction formula runs here. When CalcularNomina
    ''' is off nothing happens at all, since there is no c_NO_CALCULADO_INCAPACITADO branch in this
    ''' entry point.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try
            If mTRABAJADOR.CalcularNomina Then
                Call p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC is computed before EXEN and PGR1 and then again just before DEDU, so the
                ' final perception total is rebuilt in the same order as in the other runs.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'NOMINA ELECTRONICA 
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_PM_BAQ.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub
#End Region

#Region "CALCULO DE PTU"
    ''' <summary>
    ''' PTU run: PTU days, the PTU payment, the perception and exempt summaries, the PTU-specific
    ''' Reglamento 86 tax, pension, then deduction totals, the electronic payroll step and the
    ''' percentage concept.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then

                Call c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Unlike the other runs, PGR1 is not calculated here and PERC is not recomputed
                ' after the deductions, so the PERC from this step is the one seen by the
                ' electronic payroll step.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Tax on PTU always goes through this routine; neither the ISPT settings in
                ' gPARAMS02 nor a Reglamento value are checked.
                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'NOMINA ELECTRONICA 
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Runs after the electronic payroll step, as in the aguinaldo run.
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else

                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_PM_BAQ.ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub

#End Region

End Class
