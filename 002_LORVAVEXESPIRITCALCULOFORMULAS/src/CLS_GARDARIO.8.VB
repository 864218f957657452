Option Strict Off
Option Explicit On

Imports CONEXION.DATOS
Imports LORVAVEX.ESPIRIT.PERSONAL_DATOS
Imports LORVAVEX.ESPIRIT.MOD_NOMINA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports CONTROL_USUARIO.CLS_USUARIO
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES


Partial Public Class CLS_GARDARIO
    Implements I_FORMULARIO

    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mGravo1, mGravo2, mGravo3 As Double

            mGravo1 = 0
            mGravo2 = 0
            mGravo3 = 0

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case enumReglamentoImpuesto.enumMenosCTCOTIZADO
                        mGravo1 = mGravo1 + mCONCEPTO.Gravado
                    Case enumReglamentoImpuesto.enumMasPTU
                        mGravo2 = mGravo2 + mCONCEPTO.Gravado
                    Case enumReglamentoImpuesto.enumNoHaceNada
                        mGravo3 = mGravo3 + mCONCEPTO.Gravado
                End Select
            Next

            mCONCEPTOS.Item("PGR1").Total = mGravo1
            mCONCEPTOS.Item("PGR2").Total = mGravo2
            mCONCEPTOS.Item("PGR3").Total = mGravo3

        Catch error_Renamed As Exception
            System.Windows.Forms.MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & error_Renamed.Message)

        End Try
    End Function

    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCadena As String
            mCONCEPTOS.Item("2%SN").Total = 0

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                mCadena = mCONCEPTO.Clave.Trim() & ","
                If InStr(gPARAMS02.Conceptos2pSn, mCadena) And mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("2%SN").Total = mCONCEPTOS.Item("2%SN").Total + (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                End If
            Next

        Catch error_Renamed As Exception
            System.Windows.Forms.MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & error_Renamed.Message)

        End Try
    End Function

    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch error_Renamed As Exception
            System.Windows.Forms.MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & error_Renamed.Message)

        End Try
    End Function

    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim mNum_Dias_Mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mImporteN1 As Double = mCONCEPTOS.Item("50").Total
                        Dim mImporteN0 As Double
                        If mCONCEPTOS.Item("01A").Cap1 <> 0 Or mCONCEPTOS.Item("01A").Cap2 <> 0 Or mCONCEPTOS.Item("01A").Cap3 <> 0 Then

                            If mCONCEPTOS.Item("01A").Cap1 <> 0 Then
                                mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                                mImporteN0 = mCONCEPTOS.Item("01A").Total / 2
                            ElseIf mCONCEPTOS.Item("01A").Cap3 <> 0 Then
                                mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap3
                                mImporteN0 = mCONCEPTOS.Item("01A").Total / 2
                            End If

                            If mCONCEPTOS.Item("61").Cap1 <> 0 Then
                                mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap1
                            ElseIf mCONCEPTOS.Item("61").Cap2 <> 0 Then
                                mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap2
                            ElseIf mCONCEPTOS.Item("61").Cap3 <> 0 Then
                                mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap3
                            Else
                                mCONCEPTOS.Item("61").Total = mImporteN0 - mCONCEPTOS.Item("65A").Total
                                mCONCEPTOS.Item("61").Cap1 = mCONCEPTOS.Item("61").Total
                                mCONCEPTOS.Item("61").Capturado = True
                                'INCIDENCIAS DEL CONCEPTO
                                mCONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                            If mCONCEPTOS.Item("50").Cap1 <> 0 Then
                                mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1
                                mCONCEPTOS.Item("50").Capturado = True
                                'INCIDENCIAS DEL CONCEPTO
                                mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf mCONCEPTOS.Item("50").Cap2 <> 0 Then
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap2
                            ElseIf mCONCEPTOS.Item("50").Cap3 <> 0 Then
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap3
                            Else
                                mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("61").Total - mCONCEPTOS.Item("CHEQ").Total

                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1
                                mCONCEPTOS.Item("50").Capturado = True
                                'INCIDENCIAS DEL CONCEPTO
                                mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                        End If

                    End With
                End With
            End With

            Exit Function

        Catch error_Renamed As Exception
            System.Windows.Forms.MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & error_Renamed.Message)
        End Try

    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mALGO As Boolean
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                mALGO = InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim())
                If mALGO = True Then

                End If
            Next

        Catch error_Renamed As Exception
            System.Windows.Forms.MessageBox.Show("c_IETU() : " & error_Renamed.Message)
        End Try

    End Function

    '  REGLAMENTO ISPT 86
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case enumReglamentoImpuesto.enumMenosCTCOTIZADO
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case enumReglamentoImpuesto.enumMasPTU
                    mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case enumReglamentoImpuesto.enumNoHaceNada
                    mCONCEPTOS.Item("PGR3").Total = mCONCEPTOS.Item("PGR3").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select

        Catch error_Renamed As Exception
            System.Windows.Forms.MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & error_Renamed.Message)
        End Try

    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper() = "D" Then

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
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0

                End If
            Next
        Catch error_Renamed As Exception
            System.Windows.Forms.MessageBox.Show("fnAplicaSaldoSyDeducciones : " & error_Renamed.Message)

        End Try

    End Sub

    Private Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim xMes, xDia As Integer
        xMes = FechaIngreso.Month
        xDia = FechaIngreso.Day

        Dim mFecha As String
        If xMes = 2 And xDia = 29 AndAlso DateTime.IsLeapYear(DateTime.Now.Year) = False Then
            mFecha = CType((xDia - 1), String) & "/" & CType(xMes, String) & "/" & DateTime.Now.Year.ToString
        Else
            mFecha = CType(xDia, String) & "/" & CType(xMes, String) & "/" & DateTime.Now.Year.ToString
        End If

        Dim Dias As Integer
        Dim mDate As DateTime = Convert.ToDateTime(mFecha)

        Dias = DateDiff(DateInterval.Day, mDate, DateTime.Now)
        If Dias > 0 Then
            Return mDate
        Else
            If xMes = 2 And xDia = 29 AndAlso DateTime.IsLeapYear(DateTime.Now.Year - 1) = False Then
                mFecha = CType((xDia - 1), String) & "/" & CType(xMes, String) & "/" & CType((DateTime.Now.Year - 1), String)
            Else
                mFecha = CType(xDia, String) & "/" & CType(xMes, String) & "/" & CType((DateTime.Now.Year - 1), String)
            End If
            Return (Convert.ToDateTime(mFecha))
        End If

    End Function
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

                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                        .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                        .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

                    End If

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                        .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                        .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                        .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If


                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                        .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch error_Renamed As Exception
            System.Windows.Forms.MessageBox.Show("CLS_GARDARIO.ProcesarCalculo : " & error_Renamed.Message)

        End Try
    End Sub

    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then

                With Me
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch error_Renamed As Exception
            System.Windows.Forms.MessageBox.Show("CLS_GARDARIO.ProcesarCalculoAguinaldo : " & error_Renamed.Message)
        End Try
    End Sub

End Class
