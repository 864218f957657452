' Runs one worker's payroll, year-end bonus and savings-fund settlement as fixed sequences of
' concept routines that all read and write the same mCONCEPTOS collection, so each step sees the
' totals earlier steps left there and call order matters. The first character of
' gPARAMS02.Modo_Operacion picks the nomina sequence ("A" or "C"), and
' gPARAMS02.ISPTProyectaPeriodo picks the tax variant. Two helpers sweep the collection to fill
' captured perception ("P") and deduction ("D") concepts from the first non-zero capture field and
' reset their exempt and taxed parts. fnREGLAMENTO_IMPUESTOS adds a concept's non-exempt amount
' into PGR1, PGR2 or PGR3 by its Reglamento code, and fnUltimoAniversario finds the latest past
' anniversary of an entry date. Each routine catches its own exceptions and shows them in a
' message box instead of passing them up.
Partial Public Class CLS_DISENO
    Implements I_FORMULARIO

#Region "METODOS"

#Region "ACCION_TAREA"

    ''' <summary>
    ''' Adds Total minus Exento to an accumulator concept chosen by Reglamento: 80 to PGR1, 86 to
    ''' PGR2, 79 to PGR3, and any other code adds nothing. For example, Total 1000, Exento 300 and
    ''' Reglamento 86 add 700 to PGR2. The accumulator is added to, not set, so calling this twice
    ''' for one concept counts it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '------------------------------------------------------------------------------------
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
            '------------------------------------------------------------------------------------
        Catch ex As Exception
            ' Any exception is shown and swallowed, so the caller goes on with whatever totals
            ' were already added.
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "ESPECIFICA PERCEPCIONES"

    ''' <summary>
    ''' Handles only concepts of type "P" whose Total is still zero, so a total already set by a
    ''' specific p_ routine is kept. The type code is trimmed and upper-cased before comparing, so "
    ''' p" also matches.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                          ByVal Operacion As String)
        Try
            For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If oCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And oCONCEPTO.Total = 0 Then
                    ' A captured concept takes the first non-zero of Cap1, Cap2, Cap3 in that
                    ' order. For example, Cap1 0, Cap2 150 and Cap3 200 give 150. A concept that
                    ' is not captured keeps its zero Total.
                    If oCONCEPTO.Capturado Then
                        If oCONCEPTO.Cap1 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap1
                        ElseIf oCONCEPTO.Cap2 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap2
                        ElseIf oCONCEPTO.Cap3 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap3
                        Else
                            oCONCEPTO.Total = 0
                        End If

                    End If
                    '------------------------------------------------------------
                    'SI SE NECESITA CALCULAR ALGO ESPECIFIO AMI PARECER NO!
                    oCONCEPTO.Exento = 0
                    ' Gravado is the whole Total only when ClaseCon is exactly "NORMAL"
                    ' (case-sensitive, not trimmed), otherwise 0. Since Exento was just reset, a
                    ' NORMAL perception is taxed in full. IIf evaluates both branches and returns
                    ' Object, which is converted to Gravado's type.
                    oCONCEPTO.Gravado = IIf(oCONCEPTO.ClaseCon = "NORMAL", oCONCEPTO.Total, 0)
                    '------------------------------------------------------------
                End If
            Next oCONCEPTO
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "ESPECIFICA DEDUCCIONES"

    ''' <summary>
    ''' Processes every "D" concept whatever its current Total, so a captured deduction overwrites
    ''' any earlier total. A concept that is not captured gets a total from its balance only when
    ''' AplicaSaldos is True and the concept manages a balance; ProcesarCalculoNomina passes True.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal AplicaSaldos As Boolean, _
                                             ByVal Operacion As String)
        Try
            For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If oCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If oCONCEPTO.Capturado Then
                        If oCONCEPTO.Cap1 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap1
                        ElseIf oCONCEPTO.Cap2 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap2
                        ElseIf oCONCEPTO.Cap3 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap3
                        Else
                            ' A captured deduction whose three capture fields are all zero is
                            ' forced to 0, which clears any total set earlier.
                            oCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If oCONCEPTO.IsManejaSaldo Then
                                ' The balance routine receives the whole saldos collection and the
                                ' operation code, and is reached only for concepts that are not
                                ' captured.
                                Call MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(oCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    '------------------------------------------------------------
                    'SI SE NECESITA CALCULAR ALGO ESPECIFIO AMI PARECER NO!
                    oCONCEPTO.Exento = 0
                    ' After this sweep, deductions never carry exempt or taxed amounts.
                    oCONCEPTO.Gravado = 0
                    '------------------------------------------------------------

                End If
            Next oCONCEPTO

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

#End Region

    'CALCULO DE ULTIMO ANIVERSARIO
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        ' Returns the latest anniversary of FechaIngreso that is strictly before today by a
        ' whole-day count. It first tries this year's day and month, then falls back to last year.
        ' For example, with entry on 15 March, a run on 10 June of year Y gives 15/3/Y, and a run
        ' on 1 February gives 15/3/(Y-1).
        Dim dia As Integer
        Dim mes As Integer
        Dim Anio As Integer
        Dim Fecha As String
        Dim Ultimo_Aniversario As DateTime
        Dim aniversario_menor As Integer
        Dim CalculoBisiesto As Integer

        dia = FechaIngreso.Day
        mes = FechaIngreso.Month
        ' An entry date of 29 February has no match in a non-leap year, so the flag makes the date
        ' 28 February instead.
        If mes = 2 And dia = 29 Then
            If DateTime.IsLeapYear(DateTime.Now.Year) Then
                CalculoBisiesto = 0
            Else
                CalculoBisiesto = 1
            End If
        Else
            CalculoBisiesto = 0
        End If
        
        If CalculoBisiesto = 1 Then
            ' The date is built as text in day/month/year order and parsed with Convert.ToDateTime
            ' under the current culture, so it reads correctly only where that culture puts the
            ' day first.
            Fecha = (dia - 1) & "/" & mes & "/" & DateTime.Now.Year.ToString

        Else
            Fecha = (dia) & "/" & mes & "/" & DateTime.Now.Year.ToString
        End If


        Ultimo_Aniversario = Convert.ToDateTime(Fecha) 'CONVIERTE EL AÑO ACTUAL

        ' The day count runs from this year's anniversary to now. A positive value means the
        ' anniversary is already past this year; zero or negative sends the code to the previous
        ' year.
        aniversario_menor = DateDiff(DateInterval.Day, Ultimo_Aniversario, DateTime.Now)

        If aniversario_menor > 0 Then
            Return Ultimo_Aniversario
        Else

            'se valida si el mes/dia solicitado es 02/29 y ademas el año anterior NO es bisiesto
            'entonces manda a validar el ultimo aniversario menos 1
            If mes = 2 And dia = 29 And Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                CalculoBisiesto = 1
            Else
                CalculoBisiesto = 0
            End If
            If CalculoBisiesto = 1 Then
                Fecha = (dia - 1) & "/" & mes & "/" & (DateTime.Now.Year - 1)
            Else
                'CONVIERTE UN AÑO MENOR
                Fecha = (dia) & "/" & mes & "/" & (DateTime.Now.Year - 1).ToString
            End If

        End If

        ' Reached only in the previous-year branch, because the positive case has already
        ' returned.
        Return Convert.ToDateTime(Fecha)

    End Function

#Region "PROCESAR"

    ''' <summary>
    ''' For a worker flagged for calculation, runs the "A" sequence (day counts, perceptions, tax
    ''' totals, deductions, provisions) or the "C" sequence (Honorarios path), then always
    ''' recomputes PERC, DEDU and the payment concept. A mode starting with neither letter goes
    ''' straight to those final totals. Workers not flagged are sent to c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' Mid takes only the first character of the mode string. The same test is
                    ' repeated below, so the day-count block always runs before the perception
                    ' block.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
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
                        .c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        'APENAS SE ESTA AJUSTANDO
                        If mPERIODO.Categoria.Trim = "SEMANAL" Then
                            .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                    End If
                    '----------------------------------------------------------------------------------------------
                    '//////////////////////////////////////////////////////////////////////////////////////////////
                    '----------------------------------------------------------------------------------------------
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                        .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        'APENAS SE ESTA AJUSTANDO
                        If mPERIODO.Categoria.Trim = "SEMANAL" Then
                            .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        End If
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
                        .p_02Q_Ajuste_Horas_Pendiente_Pago(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02R_Ajuste_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                        .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Runs after all specific p_ routines, so captured values fill only the
                        ' perceptions those routines left at zero. It also runs before the
                        ' perception, exempt and taxed totals.
                        Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' Deductions run only if PERC is non-zero and at least one of DNOM, DVAC,
                        ' DINCAP, DIAST or DIASM is non-zero. For example, PERC of 5000 with all
                        ' five day counts at zero skips every deduction, tax included. And/Or do
                        ' not short-circuit, so all six lookups always happen.
                        If mCONCEPTOS("PERC").Total <> 0 And _
                            (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0 Or mCONCEPTOS("DINCAP").Total <> 0 Or mCONCEPTOS("DIAST").Total <> 0 Or mCONCEPTOS("DIASM").Total <> 0) Then
                            '----------------------------------------------------------------------------------------------
                            '//////////////////////////////////////////////////////////////////////////////////////////////
                            'DEDUCCIONES
                            '----------------------------------------------------------------------------------------------
                            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                            'se valida si la tabla de la paga es la 99
                            '-----------------------------------------------------------------------
                            If mPERIODO.Tabla_Ispt.Trim = "99" Then
                                ' Captured and balance-driven deductions were set just above,
                                ' before any tax routine. With table "99", the ISPT variant comes
                                ' from the projection setting; a setting outside the three listed
                                ' values computes no ISPT here.
                                Select Case gPARAMS02.ISPTProyectaPeriodo

                                    Case CLS_PARAMS02.eISPTProyectaPeriodo.ESPIRIT
                                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case CLS_PARAMS02.eISPTProyectaPeriodo.PROYECTA
                                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case CLS_PARAMS02.eISPTProyectaPeriodo.PROYECTA_SUBSIDIO
                                        .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                End Select
                            Else
                                ' Any other trimmed table code computes ISPT with
                                ' d_51_ISPT_SegunTabla instead of the projection setting.
                                .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            End If
                            '------------------------------------------------------------------------
                            '//////////////////////////////////////////////////////////////////////////////////////////////

                            .d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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
                        '----------------------------------------------------------------------------------------------
                        '//////////////////////////////////////////////////////////////////////////////////////////////
                        '----------------------------------------------------------------------------------------------
                        .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Provision routines run for every "A"-mode worker, whether or not the
                        ' deduction block ran.
                        .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then

                        ' The "C" path skips the day counts and fnAplicaPercepciones. It
                        ' recomputes perception, exempt and taxed totals before its own ISPT
                        ' routine.
                        .p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_01B_IVAHonorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_51_ISPT_Honorarios_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End If

                    ' These three run for every mode and are the last writes to the collection, so
                    ' PERC is recomputed after every earlier change.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' Workers not flagged for calculation get none of the routines above.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' Any exception stops the remaining steps and leaves the collection partly calculated.
            MessageBox.Show("CLS_DISENO.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Computes the bonus concept "30", derives totals, then picks the tax route by concept 30's
    ''' Reglamento: 80 uses the projection setting, 86 uses d_51x_REGLAMENTO_86_, and any other code
    ''' runs no tax routine. Unlike the nomina sequence, it does not check Tabla_Ispt.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    If mCONCEPTOS("30").Reglamento = 80 Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo

                            Case CLS_PARAMS02.eISPTProyectaPeriodo.ESPIRIT
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case CLS_PARAMS02.eISPTProyectaPeriodo.PROYECTA
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case CLS_PARAMS02.eISPTProyectaPeriodo.PROYECTA_SUBSIDIO
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    ElseIf mCONCEPTOS("30").Reglamento = 86 Then  '----- PROVISION SAR 86
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' These deductions run whatever the Reglamento value was.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Here c_DOS_POR_CIENTO_SN_ runs after the final payment concept, whereas the
                    ' nomina sequence runs it among the provisions before the final totals.
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_DISENO.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Settles the worker and employer savings-fund returns and their combined concept, then
    ''' recomputes totals. This routine has no Else branch, so a worker not flagged for calculation
    ''' gets nothing written, unlike the other two entry points.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' PERC is computed a second time after the exempt and taxed totals, before
                    ' deductions and the payment concept.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DISENO.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

#End Region

#End Region

End Class
