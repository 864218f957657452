' Runs a worker's calculation as fixed sequences of concept routines over one shared concept
' collection; each ProcesarCalculo entry point (Nomina, Aguinaldo, FondoAhorro, PTU,
' PeriodoEspecial) picks its own sequence. Every step reads and writes Total, Cap1, Cap2, Cap3,
' Exento, Gravado and Capturado on entries keyed by concept code. A step therefore sees whatever
' earlier steps left behind, so the order of calls is the data flow. The usual order is p_
' routines, then c_PERC, c_EXEN and c_PGR1, then d_ routines, then the c_ totals. Each entry point
' catches exceptions and shows them in a message box, so a failing step ends the rest of that
' worker's sequence without reaching the caller.
Partial Public Class CLS_SOLVER : Implements I_FORMULARIO

#Region "EN DESARROLLO"

    'DIVISAS EXTRANJERAS

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, xPERIODO As CLS_PERIODO = mPERIODO, xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, xSUELDO_DIARIO As Double, nDIAS_DEL_MES As Integer
            Dim INGRESOS_EXTRANJERO As Double
            Dim DIVISAS_EXTRANJERAS_sueldos As Double

            nDIAS_DEL_MES = System.DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
            xSUELDO_DIARIO = xCONCEPTOS("50").Total

            'SI TIENE DIVISAS EN EXTRANJERO


            If xCONCEPTOS("01A").Cap1 <> Nothing Or xCONCEPTOS("01A").Cap2 <> Nothing Or xCONCEPTOS("01A").Cap3 <> Nothing Then


                ' The first nonzero of Cap1, then Cap3, sets 01A.Total. Cap1 is multiplied by
                ' gPARAMS02.TipoCambio, while Cap3 is taken as is. Half of that total becomes
                ' INGRESOS_EXTRANJERO: Cap1 100 with TipoCambio 20 gives Total 2000 and
                ' INGRESOS_EXTRANJERO 1000. When only Cap2 is set, neither branch runs and
                ' INGRESOS_EXTRANJERO stays 0.
                If xCONCEPTOS("01A").Cap1 <> 0 Then
                    xCONCEPTOS("01A").Total = xCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                    INGRESOS_EXTRANJERO = xCONCEPTOS("01A").Total / 2
                ElseIf xCONCEPTOS("01A").Cap3 <> 0 Then
                    xCONCEPTOS("01A").Total = xCONCEPTOS("01A").Cap3
                    INGRESOS_EXTRANJERO = xCONCEPTOS("01A").Total / 2
                End If

                ' 61 takes the first nonzero of its own Cap1, Cap2, Cap3. With none captured, it
                ' is derived as INGRESOS_EXTRANJERO minus 65A.Total, so it uses whatever 65A holds
                ' at this moment. Continuing the example, 1000 minus a 65A of 300 gives 700.
                If xCONCEPTOS("61").Cap1 <> 0 Then
                    xCONCEPTOS("61").Total = xCONCEPTOS("61").Cap1
                ElseIf xCONCEPTOS("61").Cap2 <> 0 Then
                    xCONCEPTOS("61").Total = xCONCEPTOS("61").Cap2
                ElseIf xCONCEPTOS("61").Cap3 <> 0 Then
                    xCONCEPTOS("61").Total = xCONCEPTOS("61").Cap3
                Else
                    xCONCEPTOS("61").Total = INGRESOS_EXTRANJERO - xCONCEPTOS("65A").Total
                    ' The derived amount is written back into Cap1 and flagged as captured, so a
                    ' later call finds Cap1 nonzero and reuses 700 instead of deriving it again,
                    ' even if 65A has changed. InsertIncidencia is then called with the worker's
                    ' Clave.
                    xCONCEPTOS("61").Cap1 = xCONCEPTOS("61").Total
                    xCONCEPTOS("61").Capturado = True
                    xCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' 50 follows the same Cap1, Cap2, Cap3 precedence. Only the Cap1 path, or the
                ' fallback copied from 61, subtracts CHEQ.Total. Cap2 and Cap3 are used unchanged
                ' and are neither flagged as captured nor passed to InsertIncidencia.
                If xCONCEPTOS("50").Cap1 <> 0 Then


                    ' Cap1 keeps the amount before CHEQ and is flagged as captured; only the
                    ' Total is reduced, so every call subtracts CHEQ from the same Cap1.
                    xCONCEPTOS("50").Total = xCONCEPTOS("50").Cap1 - xCONCEPTOS("CHEQ").Total
                    xCONCEPTOS("50").Capturado = True
                    xCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)


                ElseIf xCONCEPTOS("50").Cap2 <> 0 Then

                    xCONCEPTOS("50").Total = xCONCEPTOS("50").Cap2

                ElseIf xCONCEPTOS("50").Cap3 <> 0 Then

                    xCONCEPTOS("50").Total = xCONCEPTOS("50").Cap3

                Else

                    ' The fallback seeds 50.Cap1 from the 61 total, so in the example Cap1 becomes
                    ' 700 and Total is 700 minus CHEQ.Total. On the next call the Cap1 branch
                    ' above takes over.
                    xCONCEPTOS("50").Cap1 = xCONCEPTOS("61").Total
                    xCONCEPTOS("50").Total = xCONCEPTOS("50").Cap1 - xCONCEPTOS("CHEQ").Total
                    xCONCEPTOS("50").Capturado = True
                    xCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If


            End If

        Catch ex As Exception
            ' The error is shown and swallowed, and any assignments made before the failure stay
            ' in the collection.
            System.Windows.Forms.MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Walks the concept collection and tests each trimmed Clave with InStr against the
    ''' gPARAMS02.ConceptosIETU text. Any nonzero position counts as a match, and InStr matches
    ''' substrings, so a code is found wherever it appears inside that text.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            For Each xCONCEPTO As CLS_CONCEPTO In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, xCONCEPTO.Clave.Trim) Then

                End If

            Next

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the taxable part of one concept, Total minus Exento, to the accumulator for its
    ''' Reglamento: Regla7981 goes to PGR1, Regla90C to PGR2 and Regla95C to PGR3, and any other
    ''' rule adds nothing. For example, Total 500 with Exento 200 adds 300. The += means nothing
    ''' here resets the accumulators, so a concept passed twice is counted twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'AGRUPAR INGRESOS PARA REGLAMENTO DE IMPUESTOS
            Select Case mCONCEPTO.Reglamento
                Case CRegla.enumRegla.Regla7981
                    With mCONCEPTOS("PGR1") : .Total += (mCONCEPTO.Total - mCONCEPTO.Exento) : End With
                Case CRegla.enumRegla.Regla90C
                    With mCONCEPTOS("PGR2") : .Total += (mCONCEPTO.Total - mCONCEPTO.Exento) : End With
                Case CRegla.enumRegla.Regla95C
                    With mCONCEPTOS("PGR3") : .Total += (mCONCEPTO.Total - mCONCEPTO.Exento) : End With
            End Select
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Settles the totals of each concept whose TipoConcepto is D. A captured concept takes the
    ''' first nonzero of Cap1, Cap2, Cap3, or 0. An uncaptured one goes to fnCALCULaSALDoCONCEPTo,
    ''' with Operacion passed through, only when AplicaSaldos is True and the concept IsManejaSaldo;
    ''' otherwise it keeps the Total it already had.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try


            For Each xCONC As CLS_CONCEPTO In mCONCEPTOS


                ' Trim and ToUpper make the type test ignore padding and case, so " d " also
                ' counts as D.
                If xCONC.TipoConcepto.Trim.ToUpper = "D" Then

                    If xCONC.Capturado = True Then

                        If xCONC.Cap1 <> 0 Then
                            xCONC.Total = xCONC.Cap1
                        ElseIf xCONC.Cap2 <> 0 Then
                            xCONC.Total = xCONC.Cap2
                        ElseIf xCONC.Cap3 <> 0 Then
                            xCONC.Total = xCONC.Cap3
                        Else
                            xCONC.Total = 0
                        End If

                    Else
                        If AplicaSaldos = True Then

                            If xCONC.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(xCONC, mSALDOS, Operacion)
                            End If

                        End If
                    End If

                    ' Exento and Gravado are cleared for every D concept, whichever branch ran
                    ' above.
                    xCONC.Exento = 0
                    xCONC.Gravado = 0
                End If

            Next

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Runs the full regular sequence. The day counts, c_DIAS through c_DINCAP, come before
    ''' p_01_Sueldo and the other p_ routines, so those routines find the day entries already
    ''' written. A worker with CalcularNomina False gets only c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me

                    .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'NUEVO REGLAMENTO
                    'lo nuevo del periodo 02
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Runs after c_PGR1 and before the tax step, with AplicaSaldos True and
                    ' Operacion F. This way every D concept already holds its captured amount or
                    ' saldo result before any d_ routine below runs.
                    Me.fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "F")

                    ' The trimmed Tabla_Ispt selects the tax routine: 99 uses d_51_ISPT_, which
                    ' also receives mANUALES, and any other value uses d_51_ISPT_SegunTabla, which
                    ' does not.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_60_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'FASE 2
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This is the second c_PERC call in this sequence. It comes after the
                    ' deduction and provision steps and before c_DEDU, c_CHEQ and c_TOTA.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' d_REDO_REDONDEO_ and c_DOS_POR_CIENTO_SN_ run last, after c_TOTA, so they
                    ' see whatever the earlier totals steps left in the collection.
                    .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            Else
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception

            ' An exception from any step abandons the remaining steps for this worker, and the
            ' concepts keep the values written up to that point.
            System.Windows.Forms.MessageBox.Show("CLS_SOLVER.ProcesarCalculo : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Proceso para calcular la nomina
    ''' </summary>
    ''' <param name="mTRABAJADOR">TRABAJADOR A CALCULAR LA NOMINA EN TURNO</param>
    ''' <param name="mPERIODO">PERIODO EN EL CUAL SE ESTA CALCULANDO LA NOMINA</param>
    ''' <param name="mCONCEPTOS">CONCEPTOS DE LA EMPRESA DEL TRABAJADOR</param>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Try

            'CALCULA AGUINALDO SI NO ES BAJA
            If mTRABAJADOR.CalcularNomina Then


                With Me

                    ' p_30_AGUINALDO_ is the only income routine in this sequence. There is no
                    ' d_51 tax call, only d_51x_REGLAMENTO_86_, and d_55 is the only other
                    ' deduction routine before the totals.
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'NUEVO REGLAMENTO
                    'lo nuevo del periodo 02
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_PERC runs again after d_51x and d_55, so the final totals follow those
                    ' steps.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            Else
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("CLS_SOLVER.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Proceso para calcular la nomina
    ''' </summary>
    ''' <param name="mTRABAJADOR">TRABAJADOR A CALCULAR LA NOMINA EN TURNO</param>
    ''' <param name="mPERIODO">PERIODO EN EL CUAL SE ESTA CALCULANDO LA NOMINA</param>
    ''' <param name="mCONCEPTOS">CONCEPTOS DE LA EMPRESA DEL TRABAJADOR</param>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try

            ' There is no Else branch here, unlike the Nomina, Aguinaldo and PTU entry points. A
            ' worker with CalcularNomina False is left untouched rather than passed to
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then


                With Me

                    ' The three savings-fund routines receive mSALDOS and mANUALES and run before
                    ' c_PERC, so the first perception total already includes them. No tax routine
                    ' and no c_DOS_POR_CIENTO_SN_ follow in this sequence.
                    .p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'NUEVO REGLAMENTO
                    'lo nuevo del periodo 02
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            End If

        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub


    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me

                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'NUEVO REGLAMENTO
                    'lo nuevo del periodo 02
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' d_51_ISPT_ is called directly, whatever Tabla_Ispt holds, and is followed by
                    ' the PTU variant of d_51x. c_PGR1 is not called in this sequence, and c_PERC
                    ' runs only after the tax step.
                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            Else
                Me.c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try

            ' As with FondoAhorro, a worker with CalcularNomina False gets no processing at all
            ' here.
            If mTRABAJADOR.CalcularNomina Then


                With Me

                    ' c_PERC runs once and first, since no p_ routine runs in this sequence. The
                    ' sequence then stops at c_CHEQ, without c_TOTA or c_DOS_POR_CIENTO_SN_.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            End If

        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try

    End Sub

End Class
