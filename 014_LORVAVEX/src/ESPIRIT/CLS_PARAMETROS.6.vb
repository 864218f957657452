' Loads one worker's payroll parameters in effect on a given date into this partial class's
' private fields. A stored procedure returns a row, and each column is copied into a field, with a
' default used when the column is DBNull. Two helper lookups, GetConceptosAplicanPSN and
' GetConceptosAplicanIETU, are called part-way through to fill the concept lists. Any exception is
' reported in a message box and not rethrown. The Finally block releases the connection, command
' and adapter.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Namespace ESPIRIT
Partial Public Class CLS_PARAMETROS


#Region "Factores"

#End Region

#Region " Metodos "
    ''' <summary>
    ''' The fields change only when the procedure returns at least one row; with zero rows every
    ''' field keeps whatever value it held before the call. When several rows come back, only the
    ''' first is read.
    ''' </summary>
    Public Sub LoadParametrosByTrabajadorByFecha(ByVal ClaveTrabajador As String, ByVal Fecha As Date)
        ' These three are declared without New so the Finally block can test them for Nothing. If
        ' the constructor or Open throws, the later objects are never created.
        Dim cnnConnection As SqlConnection
        Dim cmdCommand As SqlCommand
        Dim daAdapter As SqlDataAdapter
        ' Receives the procedure's result. The two tables below are replaced by the helper
        ' results, so their initial empty instances are never read.
        Dim ds_Parametros As New DataTable()
        Dim ds_ConceptosPSN As New DataTable()
        Dim ds_ConceptosIETU As New DataTable()

        Try
            cnnConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnConnection.Open()

            cmdCommand = New SqlCommand

            cmdCommand.Connection = cnnConnection
            ' CommandTimeout is in seconds, so 30000 allows roughly 8 hours 20 minutes (30000 /
            ' 3600 ≈ 8.33) before the call is abandoned.
            cmdCommand.CommandTimeout = 30000
            cmdCommand.CommandType = CommandType.StoredProcedure
            cmdCommand.CommandText = "sp_CLS_PARAMETROS_GetParametrosByTrabajadorByFecha_"
            ' The key is trimmed so surrounding spaces in the caller's value do not affect the
            ' match. The Add(String, Object) overload infers the SQL type from each value.
            cmdCommand.Parameters.Add("@Clave_Trabajador", ClaveTrabajador.Trim)
            cmdCommand.Parameters.Add("@Fecha", Fecha)

            daAdapter = New SqlDataAdapter(cmdCommand)

            ' The connection is already open, so Fill leaves it open, and it is closed in Finally.
            daAdapter.Fill(ds_Parametros)

            If ds_Parametros.Rows.Count > 0 Then
                With ds_Parametros.Rows(0)
                    ' IIf evaluates both branches, but reading an existing column that holds
                    ' DBNull returns DBNull rather than throwing. The result is an Object
                    ' converted implicitly to the field's type. A misspelled or absent column name
                    ' throws, jumps to Catch and leaves the fields before it updated and those
                    ' after it unchanged.
                    _CLAVE_COMPANIA = IIf(Not IsDBNull(.Item("CLAVE_COMPANIA")), .Item("CLAVE_COMPANIA"), "")
                    _CLAVE_SUCURSAL = IIf(Not IsDBNull(.Item("CLAVE_SUCURSAL")), .Item("CLAVE_SUCURSAL"), "")
                    ' Numeric settings fall back to 0 when the column is null. With zero, the
                    ' amounts derived from these fields come out empty rather than failing.
                    _minimo_df = IIf(Not IsDBNull(.Item("minimo_df")), .Item("minimo_df"), 0)
                    _minimo_zona = IIf(Not IsDBNull(.Item("minimo_zona")), .Item("minimo_zona"), 0)
                    _SINDICALIZADOS = IIf(Not IsDBNull(.Item("SINDICALIZADOS")), .Item("SINDICALIZADOS"), "")
                    _cuota_sindical_c = IIf(Not IsDBNull(.Item("cuota_sindical_c")), .Item("cuota_sindical_c"), 0)
                    _cuota_sindical_p = IIf(Not IsDBNull(.Item("cuota_sindical_p")), .Item("cuota_sindical_p"), 0)
                    _inscripcion_sindical = IIf(Not IsDBNull(.Item("inscripcion_sindical")), .Item("inscripcion_sindical"), 0)
                    _seguroVida_sindicato = IIf(Not IsDBNull(.Item("seguroVida_sindicato")), .Item("seguroVida_sindicato"), 0)
                    _seguroVida_confianza = IIf(Not IsDBNull(.Item("seguroVida_confianza")), .Item("seguroVida_confianza"), 0)
                    _vales_despensa_Sp = IIf(Not IsDBNull(.Item("vales_despensa_Sp")), .Item("vales_despensa_Sp"), 0)
                    _vales_despensa_Sc = IIf(Not IsDBNull(.Item("vales_despensa_Sc")), .Item("vales_despensa_Sc"), 0)
                    _vales_despensa_Cp = IIf(Not IsDBNull(.Item("vales_despensa_Cp")), .Item("vales_despensa_Cp"), 0)
                    _vales_despensa_Cc = IIf(Not IsDBNull(.Item("vales_despensa_Cc")), .Item("vales_despensa_Cc"), 0)
                    _fondo_ahorro_Sp = IIf(Not IsDBNull(.Item("fondo_ahorro_Sp")), .Item("fondo_ahorro_Sp"), 0)
                    _fondo_ahorro_Sc = IIf(Not IsDBNull(.Item("fondo_ahorro_Sc")), .Item("fondo_ahorro_Sc"), 0)
                    _fondo_ahorro_Cp = IIf(Not IsDBNull(.Item("fondo_ahorro_Cp")), .Item("fondo_ahorro_Cp"), 0)
                    _fondo_ahorro_Cc = IIf(Not IsDBNull(.Item("fondo_ahorro_Cc")), .Item("fondo_ahorro_Cc"), 0)
                    _premio_puntual_Sp = IIf(Not IsDBNull(.Item("premio_puntual_Sp")), .Item("premio_puntual_Sp"), 0)
                    _premio_puntual_Sc = IIf(Not IsDBNull(.Item("premio_puntual_Sc")), .Item("premio_puntual_Sc"), 0)
                    _premio_puntual_Cp = IIf(Not IsDBNull(.Item("premio_puntual_Cp")), .Item("premio_puntual_Cp"), 0)
                    _premio_puntual_Cc = IIf(Not IsDBNull(.Item("premio_puntual_Cc")), .Item("premio_puntual_Cc"), 0)
                    _premio_asistencia_Sp = IIf(Not IsDBNull(.Item("premio_asistencia_Sp")), .Item("premio_asistencia_Sp"), 0)
                    _premio_asistencia_Sc = IIf(Not IsDBNull(.Item("premio_asistencia_Sc")), .Item("premio_asistencia_Sc"), 0)
                    _premio_asistencia_Cp = IIf(Not IsDBNull(.Item("premio_asistencia_Cp")), .Item("premio_asistencia_Cp"), 0)
                    _premio_asistencia_Cc = IIf(Not IsDBNull(.Item("premio_asistencia_Cc")), .Item("premio_asistencia_Cc"), 0)
                    _factor_subcidio = IIf(Not IsDBNull(.Item("factor_subcidio")), .Item("factor_subcidio"), 0)
                    _prima_dominical = IIf(Not IsDBNull(.Item("prima_dominical")), .Item("prima_dominical"), 0)
                    _primaDom_automatica = IIf(Not IsDBNull(.Item("primaDom_automatica")), .Item("primaDom_automatica"), 0)
                    _cuartos_extras = IIf(Not IsDBNull(.Item("cuartos_extras")), .Item("cuartos_extras"), 0)
                    ' Unlike the numeric fields, this flag and the two pago_ flags below default
                    ' to False.
                    _descuento_comedor = IIf(Not IsDBNull(.Item("descuento_comedor")), .Item("descuento_comedor"), False)
                    _alimentos = IIf(Not IsDBNull(.Item("alimentos")), .Item("alimentos"), 0)
                    ' The noPaga_ lists default to an empty string, the same default as the other
                    ' text fields.
                    _noPaga_fondo_Depto = IIf(Not IsDBNull(.Item("noPaga_fondo_Depto")), .Item("noPaga_fondo_Depto"), "")
                    _noPaga_fondo_Puesto = IIf(Not IsDBNull(.Item("noPaga_fondo_Puesto")), .Item("noPaga_fondo_Puesto"), "")
                    _polizaSeguro_infonavit = IIf(Not IsDBNull(.Item("polizaSeguro_infonavit")), .Item("polizaSeguro_infonavit"), 0)

                    ' The helper is called while the outer With still targets the parameters row.
                    ' The inner With at the next lines temporarily makes .Item refer to the
                    ' concept row.
                    ds_ConceptosPSN = GetConceptosAplicanPSN()

                    ' An empty PSN table leaves the concept list empty.
                    If ds_ConceptosPSN.Rows.Count > 0 Then
                        With ds_ConceptosPSN.Rows(0)
                            _conceptos_2pSn = IIf(Not IsDBNull(.Item("CONCEPTOS")), .Item("CONCEPTOS"), "")
                        End With
                    Else
                        _conceptos_2pSn = ""
                    End If
                    ' valor_2pSn is read from the parameters row. It is stored as a percentage
                    ' and kept as a fraction, so 3 becomes 0.03.
                    _2pSn_p = If(Not IsDBNull(ds_Parametros.Rows(0).Item("valor_2pSn")), ds_Parametros.Rows(0).Item("valor_2pSn") / 100, 0)

                    ' The inner With has ended here, so .Item again reads the parameters row.
                    _conceptos_prevision = IIf(Not IsDBNull(.Item("conceptos_prevision")), .Item("conceptos_prevision"), "")
                    _pago_confianza = IIf(Not IsDBNull(.Item("pago_confianza")), .Item("pago_confianza"), False)
                    _pago_sindical = IIf(Not IsDBNull(.Item("pago_sindical")), .Item("pago_sindical"), False)
                    _tipo_corte_ause = IIf(Not IsDBNull(.Item("tipo_corte_aus")), .Item("tipo_corte_aus"), "")
                    _tipo_corte_vaca = IIf(Not IsDBNull(.Item("tipo_corte_vac")), .Item("tipo_corte_vac"), "")
                    _tipo_corte_incap = IIf(Not IsDBNull(.Item("tipo_corte_inca")), .Item("tipo_corte_inca"), "")
                    _CLAVE_FORMULARIO = IIf(Not IsDBNull(.Item("CLAVE_FORMULARIO")), .Item("CLAVE_FORMULARIO"), "")
                    _noPaga_primaDominical_Depto = IIf(Not IsDBNull(.Item("noPaga_primaDominical_Depto")), .Item("noPaga_primaDominical_Depto"), "")
                    _noPaga_primaDominical_Puesto = IIf(Not IsDBNull(.Item("noPaga_primaDominical_Puesto")), .Item("noPaga_primaDominical_Puesto"), "")
                    _noPaga_primaDominical_TT = IIf(Not IsDBNull(.Item("noPaga_primaDominical_TT")), .Item("noPaga_primaDominical_TT"), "")

                    ' This second helper runs only after the fields above have been assigned. An
                    ' exception here leaves those fields updated and the ones below unchanged.
                    ds_ConceptosIETU = GetConceptosAplicanIETU()

                    ' Same as the PSN lookup: an empty IETU table leaves the concept list empty.
                    If ds_ConceptosIETU.Rows.Count > 0 Then
                        With ds_ConceptosIETU.Rows(0)
                            _conceptos_IETU = IIf(Not IsDBNull(.Item("CONCEPTOS")), .Item("CONCEPTOS"), "")
                        End With
                    Else
                        _conceptos_IETU = ""
                    End If
                    ' From here on the row is named explicitly as ds_Parametros.Rows(0). It is the
                    ' same row the outer With targets, so the values match what .Item would
                    ' return.
                    _valor_IETU = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("valor_IETU")), ds_Parametros.Rows(0).Item("valor_IETU"), 0)

                    _tipo_cambio = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("tipo_cambio")), ds_Parametros.Rows(0).Item("tipo_cambio"), 0)
                    _tipo_prima_vacacional = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("tipo_prima_vacacional")), ds_Parametros.Rows(0).Item("tipo_prima_vacacional"), "")
                    ' These three settings have non-zero defaults, unlike the fields above:
                    ' 30.4166 for dias_proyecta, the string "15" for Dias_Aplica and "SI" for
                    ' pago_vigencia.
                    _dias_proyecta = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("dias_proyecta")), ds_Parametros.Rows(0).Item("dias_proyecta"), 30.4166)
                    _diasaplica = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("Dias_Aplica")), ds_Parametros.Rows(0).Item("Dias_Aplica"), "15")
                    _tipotrabajador = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("Tipo_Trabajador")), ds_Parametros.Rows(0).Item("Tipo_Trabajador"), "")
                    _pagovigencia = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("pago_vigencia")), ds_Parametros.Rows(0).Item("pago_vigencia"), "SI")
                    _isptproyectaperiodo = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("ispt_proyecta")), ds_Parametros.Rows(0).Item("ispt_proyecta"), 0)
                    _PagoComplementoPTU = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("Paga_Complemento_PTU")), ds_Parametros.Rows(0).Item("Paga_Complemento_PTU"), 0)
                    _ImporteComplementoPTU = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("Importe_Complemento_PTU")), ds_Parametros.Rows(0).Item("Importe_Complemento_PTU"), 0)
                    _trab_p_punt = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("trab_p_punt")), ds_Parametros.Rows(0).Item("trab_p_punt"), "")
                    _trab_p_asis = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("trab_p_asis")), ds_Parametros.Rows(0).Item("trab_p_asis"), "")
                    _modo_operacion = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("modo_operacion")), ds_Parametros.Rows(0).Item("modo_operacion"), "")
                    _SocioActivo = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("socio_activo")), ds_Parametros.Rows(0).Item("socio_activo"), "")
                    _SocioPorcentaje = IIf(Not IsDBNull(ds_Parametros.Rows(0).Item("socio_porcentaje")), ds_Parametros.Rows(0).Item("socio_porcentaje"), 0)

                End With
            End If

        Catch ex As Exception

            ' The trimmed worker key is included so the failing worker can be identified.
            ' Execution then continues to Finally, and the method returns normally.
            MessageBox.Show("CLS_PARAMETROS.LoadParametrosByTrabajadorByFecha -  Trabajador : " & ClaveTrabajador.Trim & "  Error : " & ex.Message)
        Finally

            ' Close runs before Dispose. Calling Close on a connection that never opened is
            ' permitted, so only the Nothing check is needed.
            If cnnConnection IsNot Nothing Then cnnConnection.Close()

            If cmdCommand IsNot Nothing Then cmdCommand.Dispose()
            ' The fields already hold copies of the row's values, so disposing the table does not
            ' clear them.
            ds_Parametros.Dispose()
            If daAdapter IsNot Nothing Then daAdapter.Dispose()

            ' Dispose comes after Close, which has already returned the connection to the pool.
            If cnnConnection IsNot Nothing Then cnnConnection.Dispose()

        End Try

    End Sub

#End Region

End Class

End Namespace
