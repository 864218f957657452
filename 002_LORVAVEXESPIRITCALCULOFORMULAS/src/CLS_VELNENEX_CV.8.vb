' Runs the payroll calculation for one worker under this formula set. Each Procesar entry point,
' reached through I_FORMULARIO except the last two, calls concept formulas in a fixed order
' against the shared mCONCEPTOS collection, keyed by clave. The usual order is day counts, then
' perceptions, then the perception totals (PERC, EXEN, PGR1), then deductions and provisions, and
' finally the deduction total and net pay. Helper routines here fill captured amounts into
' perception and deduction concepts, add taxable amounts to an accumulator chosen by regulation
' number, and fill day counts for workers who are not calculated. Every routine catches its own
' exceptions and shows them in a message box, so a failure stops the rest of that routine while
' the caller carries on.
Imports System.Math
Imports System.Data.SqlClient
Imports LORVAVEX_PROCN_COM.LORVAVEX.Rutinas
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO
    ''' <summary>
    ''' Used by ProcesarCalculoPTU for a worker whose payroll is not calculated. It copies the
    ''' worker's incapacity, vacation and absence day counts into DINCAP, DVAC and DAUS, then zeroes
    ''' one pay concept chosen by payment type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Payment type is trimmed and upper-cased before comparing, so " cheque" matches.
            ' TARJETA or CHEQUE zeroes CHEQ and any other type zeroes TOTA. Or evaluates both
            ' sides, and a Nothing TipoPago throws into the Catch below, leaving the day counts
            ' already written.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch exc As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & exc.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim tmpCONC As CLS_CONCEPTO
            For Each tmpCONC In mCONCEPTOS
                ' InStr gives the 1-based position of the trimmed clave inside the ConceptosIETU
                ' string, or 0 when it is absent, so the test is a position search within one
                ' string rather than a lookup in a list.
                If InStr(gPARAMS02.ConceptosIETU, tmpCONC.Clave.Trim) <> 0 Then

                End If
            Next
        Catch exc As Exception
            MessageBox.Show("c_IETU() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills perception concepts (TipoConcepto "P") that the formulas left at zero.
    ''' ProcesarCalculoNomina calls it after every p_ formula, so a nonzero formula result always
    ''' wins over a captured amount. mANUALES, mSALDOS, mTIEMPoEXTRA and Operacion are accepted but
    ''' not read here.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim tmpCONC As CLS_CONCEPTO
        Try

            For Each tmpCONC In mCONCEPTOS
                ' The Total = 0 gate means a concept that already has a value keeps it, along with
                ' its Exento and Gravado.
                If tmpCONC.TipoConcepto.Trim.ToUpper = "P" And tmpCONC.Total = 0 Then
                    ' Captured values are tried in the order Cap1, Cap2, Cap3, and the first
                    ' nonzero one becomes the total. For example, Cap1 0, Cap2 150 and Cap3 80
                    ' give 150. When all three are zero the total stays 0.
                    If tmpCONC.Capturado Then
                        If Not tmpCONC.Cap1 = 0 Then
                            tmpCONC.Total = tmpCONC.Cap1
                        ElseIf Not tmpCONC.Cap2 = 0 Then
                            tmpCONC.Total = tmpCONC.Cap2
                        ElseIf Not tmpCONC.Cap3 = 0 Then
                            tmpCONC.Total = tmpCONC.Cap3
                        Else
                            tmpCONC.Total = 0
                        End If
                    End If
                    ' Exemption is reset for every zero-total perception. The whole total counts
                    ' as taxable only when ClaseCon is exactly "NORMAL", with no trim or case
                    ' folding. Any other class gets Gravado 0.
                    tmpCONC.Exento = 0
                    tmpCONC.Gravado = IIf(tmpCONC.ClaseCon = "NORMAL", tmpCONC.Total, 0)
                End If
            Next


        Catch exc As Exception
            MessageBox.Show("fnAplicaPercepciones : " & exc.Message)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Adds the taxable part of one concept (Total minus Exento) to an accumulator chosen by its
    ''' Reglamento number: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3, and any other number changes
    ''' nothing. Example: Total 1000, Exento 300 and Reglamento 86 add 700 to PGR2. Because it uses
    ''' +=, the accumulators build on whatever value they already held, and a second call for the
    ''' same concept adds it again.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmpConc As CLS_CONCEPTO
        Try

            Select Case mCONCEPTO.Reglamento
                Case 80
                    tmpConc = mCONCEPTOS.Item("PGR1")
                    tmpConc.Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    tmpConc = mCONCEPTOS.Item("PGR2")
                    tmpConc.Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    tmpConc = mCONCEPTOS.Item("PGR3")
                    tmpConc.Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select

        Catch exc As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & exc.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sets every deduction concept (TipoConcepto "D") whatever its current total. Unlike
    ''' fnAplicaPercepciones, a captured deduction overwrites any earlier value, including with 0
    ''' when Cap1, Cap2 and Cap3 are all zero. Every deduction ends with Exento and Gravado at 0.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim tmpCONC As CLS_CONCEPTO
        Try

            For Each tmpCONC In mCONCEPTOS
                If tmpCONC.TipoConcepto.Trim.ToUpper = "D" Then
                    If tmpCONC.Capturado Then
                        If Not tmpCONC.Cap1 = 0 Then
                            tmpCONC.Total = tmpCONC.Cap1
                        ElseIf Not tmpCONC.Cap2 = 0 Then
                            tmpCONC.Total = tmpCONC.Cap2
                        ElseIf Not tmpCONC.Cap3 = 0 Then
                            tmpCONC.Total = tmpCONC.Cap3
                        Else
                            tmpCONC.Total = 0
                        End If
                    Else
                        ' A non-captured deduction is recomputed from mSALDOS with the given
                        ' Operacion only when AplicaSaldos is True and the concept tracks a
                        ' balance. Otherwise it keeps the total it already had.
                        If AplicaSaldos Then
                            If tmpCONC.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(tmpCONC, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    tmpCONC.Exento = 0
                    tmpCONC.Gravado = 0
                End If
            Next


        Catch exc As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & exc.Message)
        Finally
        End Try
    End Sub


#Region "Procesamiento Calculo"
    ''' <summary>
    ''' Regular payroll. The steps run in a fixed sequence against the same mCONCEPTOS: day counts,
    ''' perception formulas, captured perceptions, the perception totals, then deductions, tax and
    ''' provisions when PERC is positive, and the final totals in every case.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Cálculos
            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
            p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) 'Aqui dice que es gravado. Contabilidad se me esta separando
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Runs after all the p_ formulas, so only perceptions still at zero take captured
            ' amounts. It runs before c_PERC, so those amounts are included in the perception
            ' total.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Deductions, tax and provisions run only when the perception total is above zero. A
            ' worker with no perceptions goes straight to the final totals, and none of those
            ' concepts are computed for them.
            If mCONCEPTOS("PERC").Total > 0 Then
                ' AplicaSaldos True lets balance-tracked deductions be computed from mSALDOS. This
                ' happens before the d_ formulas below run.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")


                ' Tax table "99" picks the ISPT routine from gPARAMS02.ISPTProyectaPeriodo: 1
                ' calls d_51_ISPT_, 2 calls d_51_ISPT_Proyecta, and 3 calls
                ' d_51_ISPT_ProyectaSUBSMen with "N". Any other value calls no ISPT routine in
                ' this branch. Every other table goes to d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' The ISPT adjustment and credit steps run after whichever ISPT routine was chosen
                ' above, whatever the table.
                d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES) 'OK PARA N
                d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Contabilidad esto no estaba con efecto de balance
                d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ' Employer provisions run only inside the PERC > 0 branch, after all the
                ' deductions.
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


            ' These final totals run outside the branch, so every worker gets a perception total,
            ' a deduction total and net pay. PERC is computed a second time here, after the
            ' deductions, and c_DEDU runs before the net and percentage steps.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch exc As Exception
            MessageBox.Show("CLS_VELNENEX_CV.ProcesarCalculo : " & exc.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Year-end bonus run. Unlike the savings-fund, PTU and special-period runs, it does not check
    ''' CalcularNomina, so it calculates for every worker passed in. It uses d_51x_REGLAMENTO_86_
    ''' instead of the _PTU_ variant used by the regular and PTU runs, and it recomputes PERC after
    ''' the deductions before c_DEDU and the net step.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch exc As Exception
            MessageBox.Show("CLS_VELNENEX_CV.ProcesarCalculoAguinaldo : " & exc.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Savings-fund run, only for workers with CalcularNomina set; for anyone else mCONCEPTOS is
    ''' left as it was. Fund interest and the worker and company refunds come first, then the
    ''' perception totals, two deductions and the final totals. This run has no ISPT step and no
    ''' call to c_DOS_POR_CIENTO_SN_.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch exc As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & exc.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Profit-sharing run. A worker with CalcularNomina set gets PTU days, the PTU, bonus,
    ''' gratification and compensation perceptions, the totals, the regulation-86 PTU step and
    ''' alimony before net pay. In this run c_PGR1 is called before c_PERC and c_EXEN. A worker
    ''' without CalcularNomina goes through c_NO_CALCULADO_INCAPACITADO instead.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31C_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch exc As Exception
            MessageBox.Show("CLS_VELNENEX_CV.ProcesarCalculoPTU : " & exc.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Special-period run for workers with CalcularNomina set: annual bonus, the regulation-86 PTU
    ''' step, the perception totals, the check-payment deduction, the deduction total and net pay.
    ''' Here PERC is computed once, after d_51x.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch exc As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & exc.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Declared without Implements, so it is not reached through I_FORMULARIO. Like the other runs,
    ''' it checks CalcularNomina first.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch exc As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Declared without Implements, so it is not reached through I_FORMULARIO. It has the same
    ''' CalcularNomina check as the contingency run above.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch exc As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & exc.Message)
        End Try
    End Sub

#End Region

End Class
