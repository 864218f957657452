' Loads one row of payroll and system parameters for the current company and branch, and copies
' each column into this class's private fields. A stored procedure is run on the system connection
' string, the first returned row is read, and the IETU concept list comes from a separate call to
' GetConceptosAplicanIETU. Each column that is null falls back to a fixed default. Errors are
' shown in a message box and not raised, so on failure the fields keep whatever values they held
' before.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports MinetraCore.CTAppGlobal
Imports MinetraCore.CTData
Imports MinetraCore.CTTypes
Imports LORVAVEX.MOD_GLOBAL

Namespace ESPIRIT
Partial Public Class CLS_PARAMETROS

#Region "CONSULTING"

    ''' <summary>
    ''' _CLAVE_COMPANIA and _CLAVE_SUCURSAL must be set before calling, because they are the query
    ''' keys. They are then overwritten with the values the row returns. If no row comes back, every
    ''' field, those two included, stays as it was.
    ''' </summary>
    Public Sub LoadParametrosSistema2()

        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        ' dt is created at declaration, not inside the Try, so the Finally block can dispose it
        ' even when opening the connection throws.
        Dim dt As New DataTable
        Dim dr As DataRow
        Dim dtTar As New DataTable
        Dim dtConceptosIETU As New DataTable

        Try
            ' If the constructor or Open throws, cn may stay Nothing, and the Finally block's
            ' null-conditional calls handle that case.
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            ' CommandTimeout is counted in seconds, so this allows the procedure a very long run
            ' before the call fails.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CLS_PARAMETROS_GetParametros2_"
            ' With this overload, the SQL parameter type is inferred from the runtime type of the
            ' field's current value.
            cmd.Parameters.Add("@CLAVE_COMPANIA", _CLAVE_COMPANIA)
            cmd.Parameters.Add("@CLAVE_SUCURSAL", _CLAVE_SUCURSAL)

            ' The connection is already open, so Fill leaves it open afterwards; closing it is
            ' left to the Finally block.
            adp = New SqlDataAdapter(cmd)
            adp.Fill(dt)
            ' Only the first row is read; any further rows are ignored.
            If dt.Rows.Count > 0 Then
                dr = dt.Rows(0)
                ' Every assignment below follows one pattern: IIf returns Object and the result is
                ' converted to the field's type on assignment. Reading a DBNull column does not
                ' throw, but a column missing from the result set does. That exception jumps to
                ' the Catch, so fields earlier in this list are updated and later ones keep their
                ' old values.
                _CLAVE_COMPANIA = IIf(Not IsDBNull(dr("CLAVE_COMPANIA")), dr("CLAVE_COMPANIA"), "")

                _CLAVE_SUCURSAL = IIf(Not IsDBNull(dr("CLAVE_SUCURSAL")), dr("CLAVE_SUCURSAL"), "")


                ' Numeric settings default to 0 when the column is null.
                _minimo_df = IIf(Not IsDBNull(dr("minimo_df")), dr("minimo_df"), 0)
                _minimo_zona = IIf(Not IsDBNull(dr("minimo_zona")), dr("minimo_zona"), 0)

                'MINIMOS PARA PSEUDO TOPES
                _zona = IIf(Not IsDBNull(dr("zona")), dr("zona"), "")

                _SINDICALIZADOS = IIf(Not IsDBNull(dr("SINDICALIZADOS")), dr("SINDICALIZADOS"), "")
                _cuota_sindical_c = IIf(Not IsDBNull(dr("cuota_sindical_c")), dr("cuota_sindical_c"), 0)
                _cuota_sindical_p = IIf(Not IsDBNull(dr("cuota_sindical_p")), dr("cuota_sindical_p"), 0)
                _inscripcion_sindical = IIf(Not IsDBNull(dr("inscripcion_sindical")), dr("inscripcion_sindical"), 0)
                _seguroVida_sindicato = IIf(Not IsDBNull(dr("seguroVida_sindicato")), dr("seguroVida_sindicato"), 0)
                _seguroVida_confianza = IIf(Not IsDBNull(dr("seguroVida_confianza")), dr("seguroVida_confianza"), 0)

                'VALES DE DESPENSA
                _vales_despensa_Sp = IIf(Not IsDBNull(dr("vales_despensa_Sp")), dr("vales_despensa_Sp"), 0)
                _vales_despensa_Sc = IIf(Not IsDBNull(dr("vales_despensa_Sc")), dr("vales_despensa_Sc"), 0)
                _vales_despensa_Cp = IIf(Not IsDBNull(dr("vales_despensa_Cp")), dr("vales_despensa_Cp"), 0)
                _vales_despensa_Cc = IIf(Not IsDBNull(dr("vales_despensa_Cc")), dr("vales_despensa_Cc"), 0)

                'FONDO DE AHORRO
                _fondo_ahorro_Sp = IIf(Not IsDBNull(dr("fondo_ahorro_Sp")), dr("fondo_ahorro_Sp"), 0)
                _fondo_ahorro_Sc = IIf(Not IsDBNull(dr("fondo_ahorro_Sc")), dr("fondo_ahorro_Sc"), 0)
                _fondo_ahorro_Cp = IIf(Not IsDBNull(dr("fondo_ahorro_Cp")), dr("fondo_ahorro_Cp"), 0)
                _fondo_ahorro_Cc = IIf(Not IsDBNull(dr("fondo_ahorro_Cc")), dr("fondo_ahorro_Cc"), 0)

                'PREMIO PUNTUALIDAD
                _premio_puntual_Sp = IIf(Not IsDBNull(dr("premio_puntual_Sp")), dr("premio_puntual_Sp"), 0)
                _premio_puntual_Sc = IIf(Not IsDBNull(dr("premio_puntual_Sc")), dr("premio_puntual_Sc"), 0)
                _premio_puntual_Cp = IIf(Not IsDBNull(dr("premio_puntual_Cp")), dr("premio_puntual_Cp"), 0)
                _premio_puntual_Cc = IIf(Not IsDBNull(dr("premio_puntual_Cc")), dr("premio_puntual_Cc"), 0)

                'PREMIO ASISTENCIA
                _premio_asistencia_Sp = IIf(Not IsDBNull(dr("premio_asistencia_Sp")), dr("premio_asistencia_Sp"), 0)
                _premio_asistencia_Sc = IIf(Not IsDBNull(dr("premio_asistencia_Sc")), dr("premio_asistencia_Sc"), 0)
                _premio_asistencia_Cp = IIf(Not IsDBNull(dr("premio_asistencia_Cp")), dr("premio_asistencia_Cp"), 0)
                _premio_asistencia_Cc = IIf(Not IsDBNull(dr("premio_asistencia_Cc")), dr("premio_asistencia_Cc"), 0)

                _factor_subcidio = IIf(Not IsDBNull(dr("factor_subcidio")), dr("factor_subcidio"), 0)

                _prima_dominical = IIf(Not IsDBNull(dr("prima_dominical")), dr("prima_dominical"), 0)

                'PRIMA AUTOMATICA
                _primaDom_automatica = IIf(Not IsDBNull(dr("primaDom_automatica")), dr("primaDom_automatica"), 0)

                'NUMERO DE Cuartos Extras
                _cuartos_extras = IIf(Not IsDBNull(dr("cuartos_extras")), dr("cuartos_extras"), 0)

                'DESCUENTOS COMEDOR
                _descuento_comedor = IIf(Not IsDBNull(dr("descuento_comedor")), dr("descuento_comedor"), False)

                'ALIMENTOS 
                _alimentos = IIf(Not IsDBNull(dr("alimentos")), dr("alimentos"), 0)

                ' NO PAGA FONDOLAS Y NOMINA 
                _noPaga_fondo_Depto = IIf(Not IsDBNull(dr("noPaga_fondo_Depto")), dr("noPaga_fondo_Depto"), "")
                _noPaga_fondo_Puesto = IIf(Not IsDBNull(dr("noPaga_fondo_Puesto")), dr("noPaga_fondo_Puesto"), "")


                ' / poliza de seguro INFONAVIT
                _polizaSeguro_infonavit = IIf(Not IsDBNull(dr("polizaSeguro_infonavit")), dr("polizaSeguro_infonavit"), 0)

                'Aplica CONSN
                _Aplica_Consn = IIf(Not IsDBNull(dr("APLICA_CONSN")), dr("APLICA_CONSN"), "NO")


                'Conceptos 2% SN    _valor_2pSn
                _conceptos_2pSn = IIf(Not IsDBNull(dr("conceptos_2pSn")), dr("conceptos_2pSn"), "")
                _2pSn_p = IIf(Not IsDBNull(dr("valor_2pSn")), dr("valor_2pSn"), 0)

                'Conceptos PREVISION
                _conceptos_prevision = IIf(Not IsDBNull(dr("conceptos_prevision")), dr("conceptos_prevision"), "")

                'AplicaPagoConfianza
                _pago_confianza = IIf(Not IsDBNull(dr("pago_confianza")), dr("pago_confianza"), False)

                'AplicaPagoSindical
                _pago_sindical = IIf(Not IsDBNull(dr("pago_sindical")), dr("pago_sindical"), False)

                'Corte Ausentismo
                _tipo_corte_ause = IIf(Not IsDBNull(dr("tipo_corte_aus")), dr("tipo_corte_aus"), "")
                'Corte Vacaciones
                _tipo_corte_vaca = IIf(Not IsDBNull(dr("tipo_corte_vac")), dr("tipo_corte_vac"), "")

                'Corte INCAPACIDADES
                _tipo_corte_incap = IIf(Not IsDBNull(dr("tipo_corte_inca")), dr("tipo_corte_inca"), "")

                _CLAVE_FORMULARIO = IIf(Not IsDBNull(dr("CLAVE_FORMULARIO")), dr("CLAVE_FORMULARIO"), "")

                'Paga Prima Dominical 
                _noPaga_primaDominical_Depto = IIf(Not IsDBNull(dr("noPaga_primaDominical_Depto")), dr("noPaga_primaDominical_Depto"), "")
                _noPaga_primaDominical_Puesto = IIf(Not IsDBNull(dr("noPaga_primaDominical_Puesto")), dr("noPaga_primaDominical_Puesto"), "")
                _noPaga_primaDominical_TT = IIf(Not IsDBNull(dr("noPaga_primaDominical_TT")), dr("noPaga_primaDominical_TT"), "")

                'Conceptos IETU 
                dtConceptosIETU = GetConceptosAplicanIETU()
                ' An empty IETU result leaves the IETU list empty, as a null CONCEPTOS does.
                If dtConceptosIETU.Rows.Count > 0 Then
                    Dim fil As DataRow = dtConceptosIETU.Rows(0)
                    _conceptos_IETU = IIf(Not IsDBNull(fil("CONCEPTOS")), fil("CONCEPTOS"), "")
                Else
                    _conceptos_IETU = ""
                End If
                ' The IETU value comes from the main parameter row, not from the IETU concept
                ' table read just above.
                _valor_IETU = IIf(Not IsDBNull(dr("valor_IETU")), dr("valor_IETU"), 0)

                'Tipo Cambio
                _tipo_cambio = IIf(Not IsDBNull(dr("tipo_cambio")), dr("tipo_cambio"), 0)

                'Tipo prima vacacional 
                _tipo_prima_vacacional = IIf(Not IsDBNull(dr("tipo_prima_vacacional")), dr("tipo_prima_vacacional"), "")


                'DIAS PROYECTA APlica
                _dias_proyecta = IIf(Not IsDBNull(dr("dias_proyecta")), dr("dias_proyecta"), 30.4166)
                ' Unlike the other numeric-looking settings, this default is the string "15", so
                ' the field's type decides how it is converted.
                _diasaplica = IIf(Not IsDBNull(dr("Dias_Aplica")), dr("Dias_Aplica"), "15")
                _tipotrabajador = IIf(Not IsDBNull(dr("Tipo_Trabajador")), dr("Tipo_Trabajador"), "")
                _pagovigencia = IIf(Not IsDBNull(dr("pago_vigencia")), dr("pago_vigencia"), "SI")

                ' A null ispt_proyecta becomes 0.
                _isptproyectaperiodo = IIf(Not IsDBNull(dr("ispt_proyecta")), dr("ispt_proyecta"), 0)

                _PagoComplementoPTU = IIf(Not IsDBNull(dr("Paga_Complemento_PTU")), dr("Paga_Complemento_PTU"), 0)

                _ImporteComplementoPTU = IIf(Not IsDBNull(dr("Importe_Complemento_PTU")), dr("Importe_Complemento_PTU"), 0)

                _trab_p_punt = IIf(Not IsDBNull(dr("trab_p_punt")), dr("trab_p_punt"), "")
                _trab_p_asis = IIf(Not IsDBNull(dr("trab_p_asis")), dr("trab_p_asis"), "")

                _modo_operacion = IIf(Not IsDBNull(dr("modo_operacion")), dr("modo_operacion"), "")
                _SocioActivo = IIf(Not IsDBNull(dr("socio_activo")), dr("socio_activo"), "")

                _SocioPorcentaje = IIf(Not IsDBNull(dr("socio_porcentaje")), dr("socio_porcentaje"), 0)
                ' Both vacation settings default to "SI", so a null column turns the behaviour on,
                ' not off.
                _aplica_vaca_c = IIf(Not IsDBNull(dr("aplica_vacaciones_c")), dr("aplica_vacaciones_c"), "SI")
                _aplica_vaca_s = IIf(Not IsDBNull(dr("aplica_vacaciones_s")), dr("aplica_vacaciones_s"), "SI")

                _ValesFormaPago = IIf(Not IsDBNull(dr("vales_despensa_fpago")), dr("vales_despensa_fpago"), 0)
                _aplica_integridad = IIf(Not IsDBNull(dr("aplica_integridad")), dr("aplica_integridad"), "SI")
                _subsidio_incap = IIf(Not IsDBNull(dr("subsidio_incap")), dr("subsidio_incap"), 0)

                ' A null frequency falls back to the code "PA".
                _frecuencia_primavac = IIf(Not IsDBNull(dr("frecuencia_prima")), dr("frecuencia_prima"), "PA")

                ' The three UMA values are read independently, and each becomes 0 on its own null;
                ' no value is derived from another.
                _uma_diario = IIf(Not IsDBNull(dr("UMA_DIARIO")), dr("UMA_DIARIO"), 0)
                _uma_mensual = IIf(Not IsDBNull(dr("UMA_MENSUAL")), dr("UMA_MENSUAL"), 0)
                _uma_anual = IIf(Not IsDBNull(dr("UMA_ANUAL")), dr("UMA_ANUAL"), 0)

                ' FINI_BAJA defaults to "SI" when null.
                _FiniBaja = IIf(Not IsDBNull(dr("FINI_BAJA")), dr("FINI_BAJA"), "SI")

            End If

        Catch ex As Exception
            ' The exception is not rethrown, so the caller cannot tell a failed load from a
            ' successful one. The message names this method to show where it came from.
            MessageBox.Show("CLS_PARAMETROS.LoadParametrosSistema2 : " &
                                ex.Message)
        Finally
            ' Closing comes before disposal. Each null-conditional call skips an object that was
            ' never created because an earlier step threw.
            cn?.Close()
            cmd?.Dispose()
            dt.Dispose()
            adp?.Dispose()
            cn?.Dispose()

        End Try

    End Sub

#End Region


End Class
End Namespace
