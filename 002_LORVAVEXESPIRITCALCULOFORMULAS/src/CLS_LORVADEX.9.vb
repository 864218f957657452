' Runs the payroll calculation for one worker. Each step is a per-concept routine that writes into
' one shared concepts collection, keyed by concept code, and later steps read totals that earlier
' steps left there, so call order matters. The four I_FORMULARIO entry points cover the regular,
' aguinaldo, fondo ahorro and PTU runs. Each entry point runs percepciones first, then the summing
' routines, then deductions, then final totals. Each method catches its own exceptions and shows
' them in a message box, so a failure ends that method but the caller carries on.
Imports System.Windows.Forms

Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Used when CalcularNomina is False. It copies the worker's day counts into DINCAP, DVAC and
    ''' DAUS, then zeroes exactly one payment concept: CHEQ for card or cheque workers, TOTA for
    ''' everyone else.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The three day counts are written before TipoPago is read. If TipoPago is Nothing,
            ' Trim throws and the message box appears, but these day counts are already stored.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' TipoPago is trimmed and upper-cased before comparing. For example, " tarjeta "
            ' becomes TARJETA and selects CHEQ, while "EFECTIVO" falls to the Else branch and
            ' zeroes TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' InStr returns the 1-based position of the trimmed key within
                ' gPARAMS02.ConceptosIETU, and any nonzero position counts as True. This is a
                ' substring test, so key "01" also matches inside "101".
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills in and classifies percepcion concepts after the p_ routines have run. Only concepts of
    ''' type "P" whose Total is still zero are touched, so any total a p_ routine already set is
    ''' kept as is.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        'APLICA PERCEPCIONES
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The Total = 0 test also limits the Exento/Gravado reset below to these concepts.
                ' A P concept with a nonzero Total on entry keeps whatever Exento and Gravado it
                ' already had.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado Then
                        ' For a captured concept, the first nonzero of Cap1, Cap2, Cap3 wins. For
                        ' example, Cap1 = 0, Cap2 = 150, Cap3 = 90 gives Total 150. If all three
                        ' are zero, Total stays 0.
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
                    ' Exento is reset to zero here because exempt amounts are worked out later by
                    ' c_EXEN_EXENTOS_NOMINA_ and c_EXEN_DEDUCIBLE_.
                    mCONCEPTO.Exento = 0                    'LOS EXENTOS SE CALCULAN HASTA ESTE MOMENTO
                    ' The comparison is exact, with no trim or case folding. ClaseCon "NORMAL"
                    ' with Total 500 gives Gravado 500, while "normal" or any other class gives
                    ' Gravado 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)                    'ASIGNO TOTAL COMO PERCEPCION GRAVADA
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the taxable part of one concept (Total minus Exento) to an accumulator chosen by its
    ''' Reglamento number. Any Reglamento other than 80, 86 or 79 adds nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Worked example: Total 1000, Exento 300, Reglamento 86 adds 700 to PGR2. The
            ' accumulators are only ever increased here, never reset, so calling this twice for
            ' the same concept counts it twice.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    With mCONCEPTOS("PGR1") : .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento) : End With
                Case 86
                    With mCONCEPTOS("PGR2") : .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento) : End With
                Case 79
                    With mCONCEPTOS("PGR3") : .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento) : End With
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Prepares every deduction concept of type "D", whatever its current Total, before the d_
    ''' routines run. Captured concepts take their amount from the Cap fields. Non-captured concepts
    ''' that manage a balance are passed to fnCALCULaSALDoCONCEPTo, but only when AplicaSaldos is
    ''' True.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        'APLICA SALDOS Y CALCULOS DE DESCUENTOS
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        ' The same Cap1, Cap2, Cap3 precedence as for percepciones applies. Here,
                        ' though, all three being zero overwrites Total with 0 even if it held a
                        ' value before.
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
                        If AplicaSaldos Then
                            ' This runs only for concepts that are not captured, so a captured
                            ' amount always takes precedence over the balance calculation.
                            ' fnCALCULaSALDoCONCEPTo receives the concept, the balances collection
                            ' and the Operacion code passed in by the caller.
                            If mCONCEPTO.IsManejaSaldo Then fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deductions are never split into exempt and taxable parts, so both fields are
                    ' zeroed for every D concept, including captured ones.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Calls the stored procedure sp_CAL_Get_No_Prima_ with the worker key and returns the cap1
    ''' column of the first row. When no row comes back, it returns 0, the default value of
    ''' no_primas.
    ''' </summary>
    Function Get_No_Primas_(ByVal clave_trabajador As String)

        Dim no_primas As Double
        Dim dt_result As New DataTable
        Dim dr_result As DataRow
        Dim x_conn As SqlClient.SqlConnection = Nothing
        Dim x_comm As SqlClient.SqlCommand
        Dim x_adap As SqlClient.SqlDataAdapter

        Try
            x_conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            x_conn.Open()

            x_comm = New SqlClient.SqlCommand
            x_comm.Connection = x_conn
            ' CommandTimeout is measured in seconds.
            x_comm.CommandTimeout = 30000
            x_comm.CommandType = CommandType.StoredProcedure
            x_comm.CommandText = "sp_CAL_Get_No_Prima_"
            x_comm.Parameters.Add("@clave_trabajador", clave_trabajador)

            x_adap = New SqlClient.SqlDataAdapter(x_comm)
            x_adap.Fill(dt_result)

            If dt_result.Rows.Count > 0 Then
                ' Only the first row is read. Any further rows returned by the procedure are
                ' ignored.
                no_primas = dt_result.Rows(0).Item("cap1")
            End If
            Get_No_Primas_ = no_primas

        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)
            ' On an exception, the function leaves without assigning its result, so the caller
            ' receives Nothing rather than 0.
            Exit Function
        Finally
            ' Finally runs on both the normal path and the Exit Function path, so the connection
            ' is disposed either way.
            If x_conn IsNot Nothing Then x_conn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' The regular payroll run. Day counts go first, then the individual percepciones. Next,
    ''' fnAplicaPercepciones fills the P concepts still at zero from captured values. The perception
    ''' sums follow, then captured deductions and balances, then tax and the individual deductions,
    ''' then provisions, and finally the totals and payment amount.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            ' When CalcularNomina is not True, none of the routines run. Only the day counts and
            ' the zeroed payment concept are written, via c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    'OBTENER LOS DIAS DE INCAPACIDAD
                    .c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The day-count routines run before any percepcion, so the day concepts are
                    ' already filled when the perception routines execute.
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'APLICA PERCEPCIONES
                    .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_22_COMPENSACION_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_23_COMPENSACION_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_27_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_28_REMONERACION_VARIABLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_34_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_35_MANUNTENCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_42A_FONDO_AHORRO_DIC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_43_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'SUMA DE PERCEPCIONES GRAVADAS Y EXENTAS
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    'SUMA DE LAS PERCEPCIONES
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Runs after fnAplicaPercepciones has reset Exento on the still-empty P
                    ' concepts and set their Gravado, so the exempt and taxable sums start from
                    ' those classified values.
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'APLICA SALDOS Y CALCULOS DE DESCUENTOS
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' The tax method is chosen by Tabla_Ispt after fnAplicaSaldoSyDeducciones has
                    ' run with AplicaSaldos True. Only "99" (spaces trimmed) selects d_51_ISPT_,
                    ' which also receives the annual concepts. Any other value, including an empty
                    ' one, uses d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' The ISPT adjustment and credit routines follow whichever tax routine was
                    ' chosen above, so they see its result in the collection.
                    .d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_51D_Dev_Subs_Para_el_EMpleo_Mes_Anterior_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    .d_54A_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    .d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_59_ALIMENTACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_60_CUOTA_POR_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_60A_MULTA_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_61_PAGO_CON_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    .d_66A_CURSO_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_66B_CURSO_FRANCES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_66C_DESC_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_66D_BAZAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    'APLICA PROVISIONES
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' c_PERC_PERCEPCIONES_ runs a second time here, after all deduction and
                    ' provision routines and immediately before c_DEDU_DEDUCCIONES_ and
                    ' c_CHEQ_NOMINA_ELECTRONICA2_.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' if not calculado 
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The aguinaldo run. It computes p_30_AGUINALDO_ from the annual concepts, adjusts net salary,
    ''' and sums the perceptions. It then applies d_51x_REGLAMENTO_142_ and the annual ISPT
    ''' adjustment, a short list of deductions, and the final totals.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina = True Then
            End If
            ' This block sits outside the CalcularNomina test, so the aguinaldo sequence runs for
            ' every worker whatever that flag holds.
            With Me
                .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Tax here comes from d_51x_REGLAMENTO_142_ followed by d_51D_AjusteAnualIspt, not
                ' from the regular run's d_51_ISPT_ routines.
                .d_51x_REGLAMENTO_142_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_PAGO_CON_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' Perceptions are summed again after the deductions, immediately before
                ' c_DEDU_DEDUCCIONES_ and the payment routine.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The fondo ahorro run: interest and refunds of the worker and company parts, then sums,
    ''' cheque payment, the caja ahorro loan deduction and the final totals. This run does not call
    ''' c_DOS_POR_CIENTO_SN_.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' There is no Else branch, so for a worker with CalcularNomina False this run writes
            ' nothing to the concepts. The regular and PTU runs would instead call
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    .p_42B_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'SUMA DE LAS PERCEPCIONES
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_61_PAGO_CON_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    ' The perception sum is recomputed after the two deductions, before
                    ' c_DEDU_DEDUCCIONES_ and c_CHEQ_NOMINA_ELECTRONICA2_.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The PTU run: annual bonus, variable pay and the PTU percepciones, then sums, tax via
    ''' d_51x_REGLAMENTO_86_PTU_, pension and cheque deductions, and the final totals. Workers not
    ''' flagged for calculation go to c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                With Me
                    .p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_28_REMONERACION_VARIABLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_31C_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Unlike the other runs, c_PGR1_PERCEPCION_GRAVADA_ runs here before
                    ' c_PERC_PERCEPCIONES_ and the exempt sums.
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_61_PAGO_CON_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' c_PERC_PERCEPCIONES_ is not called again before the deduction sum in this
                    ' run, so its single earlier result is what stands.
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                ' if not calculado 
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

End Class
