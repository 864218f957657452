' Loads one worker's payroll parameters for a company through a stored procedure and copies the
' first returned row into the class's private fields, putting a default in place of each null
' column. The PSN concept list comes from the worker row only when APLICA_CONSN is "SI"; otherwise
' it comes from GetConceptosAplicanPSN. The IETU concept list always comes from
' GetConceptosAplicanIETU. Errors are shown in a message box rather than raised, so the caller
' cannot tell a failed load from a good one, and any field not yet assigned keeps the value it
' held before the call.
Imports MinetraLogic
Imports System.Data.SqlClient
Imports MinetraPresentation
Imports LORVAVEX.ESPIRIT.PROCNASA

Namespace ESPIRIT
Partial Public Class CLS_PARAMETROS


    'FUNCION QUE CARGA EN VARIABLES GLOBLAES LOS PARAMTERSO DEL SISTEMA DEFINIDOS POR EL AUXILIAR DE NOMINA
    Public Sub LoadParametrosByTrabajador(ByVal ClaveTrabajador As String, ByVal ClaveEmpresa As String)
        ' These start as Nothing so the Finally block can tell which objects were created before a
        ' failure and release only those.
        Dim cn As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim adapter As SqlDataAdapter = Nothing
        ' Although named ds, this is a DataTable, so Fill loads only the procedure's first result
        ' set, and only its first row is read below.
        Dim ds As New DataTable
        Dim ds_conceptos As New DataTable
        Dim dsIETU As New DataTable
        Dim row As DataRow
        Dim row_c As DataRow

        Try
            ' A failure to open the connection is caught below like any other error, and every
            ' field keeps its old value.
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            command = New SqlCommand
            command.Connection = cn
            ' CommandTimeout is in seconds, so 30000 lets the procedure run for roughly eight
            ' hours before it fails.
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CLS_PARAMETROS_GetParametrosByTrabajador_"
            ' Both keys are trimmed so that padded values from fixed-width columns or text boxes
            ' still match in the procedure.
            command.Parameters.Add("@Clave_Trabajador", ClaveTrabajador.Trim)
            command.Parameters.Add("@Clave_empresa", ClaveEmpresa.Trim)
            adapter = New SqlDataAdapter(command)
            ' The connection is already open, so Fill leaves it open, and it stays open until the
            ' Finally block closes it.
            adapter.Fill(ds)

            ' With zero rows nothing is assigned and no message is shown, so the fields silently
            ' keep the values from any earlier load.
            If ds.Rows.Count > 0 Then
                row = ds.Rows(0)
                ' IIf evaluates both branches, so the column is read even when it is null, which
                ' does not throw. The Object result is converted to the field's type on
                ' assignment. A column missing from the result raises an error, which jumps to the
                ' Catch and leaves every later field unassigned.
                _CLAVE_COMPANIA = IIf(Not IsDBNull(row("CLAVE_COMPANIA")), row("CLAVE_COMPANIA"), "")
                _CLAVE_SUCURSAL = IIf(Not IsDBNull(row("CLAVE_SUCURSAL")), row("CLAVE_SUCURSAL"), "")
                _minimo_df = IIf(Not IsDBNull(row("minimo_df")), row("minimo_df"), 0)
                _minimo_zona = IIf(Not IsDBNull(row("minimo_zona")), row("minimo_zona"), 0)
                _minimo_fronterizo = IIf(Not IsDBNull(row("minimo_fronterizo")), row("minimo_fronterizo"), 0)
                _SINDICALIZADOS = IIf(Not IsDBNull(row("SINDICALIZADOS")), row("SINDICALIZADOS"), "")
                _cuota_sindical_c = IIf(Not IsDBNull(row("cuota_sindical_c")), row("cuota_sindical_c"), 0)
                _cuota_sindical_p = IIf(Not IsDBNull(row("cuota_sindical_p")), row("cuota_sindical_p"), 0)
                _inscripcion_sindical = IIf(Not IsDBNull(row("inscripcion_sindical")), row("inscripcion_sindical"), 0)
                _seguroVida_sindicato = IIf(Not IsDBNull(row("seguroVida_sindicato")), row("seguroVida_sindicato"), 0)
                _seguroVida_confianza = IIf(Not IsDBNull(row("seguroVida_confianza")), row("seguroVida_confianza"), 0)
                _vales_despensa_Sp = IIf(Not IsDBNull(row("vales_despensa_Sp")), row("vales_despensa_Sp"), 0)
                _vales_despensa_Sc = IIf(Not IsDBNull(row("vales_despensa_Sc")), row("vales_despensa_Sc"), 0)
                _vales_despensa_Cp = IIf(Not IsDBNull(row("vales_despensa_Cp")), row("vales_despensa_Cp"), 0)
                _vales_despensa_Cc = IIf(Not IsDBNull(row("vales_despensa_Cc")), row("vales_despensa_Cc"), 0)
                _fondo_ahorro_Sp = IIf(Not IsDBNull(row("fondo_ahorro_Sp")), row("fondo_ahorro_Sp"), 0)
                _fondo_ahorro_Sc = IIf(Not IsDBNull(row("fondo_ahorro_Sc")), row("fondo_ahorro_Sc"), 0)
                _fondo_ahorro_Cp = IIf(Not IsDBNull(row("fondo_ahorro_Cp")), row("fondo_ahorro_Cp"), 0)
                _fondo_ahorro_Cc = IIf(Not IsDBNull(row("fondo_ahorro_Cc")), row("fondo_ahorro_Cc"), 0)
                _premio_puntual_Sp = IIf(Not IsDBNull(row("premio_puntual_Sp")), row("premio_puntual_Sp"), 0)
                _premio_puntual_Sc = IIf(Not IsDBNull(row("premio_puntual_Sc")), row("premio_puntual_Sc"), 0)
                _premio_puntual_Cp = IIf(Not IsDBNull(row("premio_puntual_Cp")), row("premio_puntual_Cp"), 0)
                _premio_puntual_Cc = IIf(Not IsDBNull(row("premio_puntual_Cc")), row("premio_puntual_Cc"), 0)
                _premio_asistencia_Sp = IIf(Not IsDBNull(row("premio_asistencia_Sp")), row("premio_asistencia_Sp"), 0)
                _premio_asistencia_Sc = IIf(Not IsDBNull(row("premio_asistencia_Sc")), row("premio_asistencia_Sc"), 0)
                _premio_asistencia_Cp = IIf(Not IsDBNull(row("premio_asistencia_Cp")), row("premio_asistencia_Cp"), 0)
                _premio_asistencia_Cc = IIf(Not IsDBNull(row("premio_asistencia_Cc")), row("premio_asistencia_Cc"), 0)
                _factor_subcidio = IIf(Not IsDBNull(row("factor_subcidio")), row("factor_subcidio"), 0)
                _prima_dominical = IIf(Not IsDBNull(row("prima_dominical")), row("prima_dominical"), 0)
                _primaDom_automatica = IIf(Not IsDBNull(row("primaDom_automatica")), row("primaDom_automatica"), 0)
                _cuartos_extras = IIf(Not IsDBNull(row("cuartos_extras")), row("cuartos_extras"), 0)
                ' Flag-type columns such as this one fall back to False rather than 0 when null.
                _descuento_comedor = IIf(Not IsDBNull(row("descuento_comedor")), row("descuento_comedor"), False)
                _alimentos = IIf(Not IsDBNull(row("alimentos")), row("alimentos"), 0)
                _noPaga_fondo_Depto = IIf(Not IsDBNull(row("noPaga_fondo_Depto")), row("noPaga_fondo_Depto"), "")
                _noPaga_fondo_Puesto = IIf(Not IsDBNull(row("noPaga_fondo_Puesto")), row("noPaga_fondo_Puesto"), "")
                _polizaSeguro_infonavit = IIf(Not IsDBNull(row("polizaSeguro_infonavit")), row("polizaSeguro_infonavit"), 0)
                ' A null column counts as "NO". The comparison below is case-sensitive after
                ' trimming, so only an exact "SI" uses the worker row's own concept list.
                _Aplica_Consn = IIf(Not IsDBNull(row("APLICA_CONSN")), row("APLICA_CONSN"), "NO")
                If (_Aplica_Consn.Trim = "SI") Then
                    _conceptos_2pSn = IIf(Not IsDBNull(row("conceptos_2pSn")), row("conceptos_2pSn"), "")
                Else
                    ' Any value other than "SI" replaces the row's list with the one returned by
                    ' GetConceptosAplicanPSN.
                    ds_conceptos = GetConceptosAplicanPSN()

                    ' An empty shared list leaves the concept list empty, as a null CONCEPTOS does.
                    If ds_conceptos.Rows.Count > 0 Then
                        row_c = ds_conceptos.Rows(0)
                        _conceptos_2pSn = IIf(Not IsDBNull(row_c("CONCEPTOS")), row_c("CONCEPTOS"), "")
                    Else
                        _conceptos_2pSn = ""
                    End If
                End If

                ' This line uses the short-circuiting If rather than IIf, because IIf would also
                ' run the division on a DBNull value and throw. A stored 15 becomes 0.15, and null
                ' becomes 0.
                _2pSn_p = If(Not IsDBNull(row("valor_2pSn")), row("valor_2pSn") / 100, 0)
                _conceptos_prevision = IIf(Not IsDBNull(row("conceptos_prevision")), row("conceptos_prevision"), "")
                _pago_confianza = IIf(Not IsDBNull(row("pago_confianza")), row("pago_confianza"), False)
                _pago_sindical = IIf(Not IsDBNull(row("pago_sindical")), row("pago_sindical"), False)
                _tipo_corte_ause = IIf(Not IsDBNull(row("tipo_corte_aus")), row("tipo_corte_aus"), "")
                _tipo_corte_vaca = IIf(Not IsDBNull(row("tipo_corte_vac")), row("tipo_corte_vac"), "")
                _tipo_corte_incap = IIf(Not IsDBNull(row("tipo_corte_inca")), row("tipo_corte_inca"), "")
                _CLAVE_FORMULARIO = IIf(Not IsDBNull(row("CLAVE_FORMULARIO")), row("CLAVE_FORMULARIO"), "")
                _noPaga_primaDominical_Depto = IIf(Not IsDBNull(row("noPaga_primaDominical_Depto")), row("noPaga_primaDominical_Depto"), "")
                _noPaga_primaDominical_Puesto = IIf(Not IsDBNull(row("noPaga_primaDominical_Puesto")), row("noPaga_primaDominical_Puesto"), "")
                _noPaga_primaDominical_TT = IIf(Not IsDBNull(row("noPaga_primaDominical_TT")), row("noPaga_primaDominical_TT"), "")
                ' Unlike the PSN list, the IETU list never comes from the worker row; it is always
                ' taken from this helper's first row.
                dsIETU = GetConceptosAplicanIETU()

                ' An empty IETU result leaves the IETU list empty, as for the concept list above.
                If dsIETU.Rows.Count > 0 Then
                    row_c = dsIETU.Rows(0)
                    _conceptos_IETU = IIf(Not IsDBNull(row_c("CONCEPTOS")), row_c("CONCEPTOS"), "")
                Else
                    _conceptos_IETU = ""
                End If
                _valor_IETU = IIf(Not IsDBNull(row("valor_IETU")), row("valor_IETU"), 0)
                _tipo_cambio = IIf(Not IsDBNull(row("tipo_cambio")), row("tipo_cambio"), 0)
                _tipo_prima_vacacional = IIf(Not IsDBNull(row("tipo_prima_vacacional")), row("tipo_prima_vacacional"), "")
                ' A null column gives 30.4166 rather than 0, so later code that uses this value
                ' still gets a nonzero day count.
                _dias_proyecta = IIf(Not IsDBNull(row("dias_proyecta")), row("dias_proyecta"), 30.4166)
                ' The default here is the string "15", not a number, so the field is filled as
                ' text whichever branch is taken.
                _diasaplica = IIf(Not IsDBNull(row("Dias_Aplica")), row("Dias_Aplica"), "15")
                _tipotrabajador = IIf(Not IsDBNull(row("Tipo_Trabajador")), row("Tipo_Trabajador"), "")
                ' A null column counts as "SI", the opposite of the "NO" default used for
                ' APLICA_CONSN.
                _pagovigencia = IIf(Not IsDBNull(row("pago_vigencia")), row("pago_vigencia"), "SI")
                _isptproyectaperiodo = IIf(Not IsDBNull(row("ispt_proyecta")), row("ispt_proyecta"), 0)
                _PagoComplementoPTU = IIf(Not IsDBNull(row("Paga_Complemento_PTU")), row("Paga_Complemento_PTU"), 0)
                _ImporteComplementoPTU = IIf(Not IsDBNull(row("Importe_Complemento_PTU")), row("Importe_Complemento_PTU"), 0)
                _trab_p_punt = IIf(Not IsDBNull(row("trab_p_punt")), row("trab_p_punt"), "")
                _trab_p_asis = IIf(Not IsDBNull(row("trab_p_asis")), row("trab_p_asis"), "")
                _modo_operacion = IIf(Not IsDBNull(row("modo_operacion")), row("modo_operacion"), "")
                _SocioActivo = IIf(Not IsDBNull(row("socio_activo")), row("socio_activo"), "")
                _SocioPorcentaje = IIf(Not IsDBNull(row("socio_porcentaje")), row("socio_porcentaje"), 0)
                ' When the column is null the frequency falls back to the code "PA".
                _frecuencia_primavac = IIf(Not IsDBNull(row("FRECUENCIA_PRIMA")), row("FRECUENCIA_PRIMA"), "PA")
                _subsidio_incap = IIf(Not IsDBNull(row("subsidio_incap")), row("subsidio_incap"), 0)
                _uma_diario = IIf(Not IsDBNull(row("UMA_DIARIO")), row("UMA_DIARIO"), 0)
                _uma_mensual = IIf(Not IsDBNull(row("UMA_MENSUAL")), row("UMA_MENSUAL"), 0)
                _uma_anual = IIf(Not IsDBNull(row("UMA_ANUAL")), row("UMA_ANUAL"), 0)
                ' Unlike the UMA values above, which fall back to 0, these two fall back to the
                ' fixed amounts 2434.54 and 17041.78 when their columns are null.
                _ps_mensual = IIf(Not IsDBNull(row("PS_MENSUAL")), row("PS_MENSUAL"), 2434.54)
                _ps_anual = IIf(Not IsDBNull(row("PS_ANUAL")), row("PS_ANUAL"), 17041.78)
            End If
        Catch ex As Exception
            ' The message names the company and the worker so the failing record can be found.
            ' Execution then goes on to the Finally block, and the Sub returns normally.
            MessageBox.Show("CLS_PARAMETROS.LoadParametrosByTrabajador -  Empresa : " & ClaveEmpresa.Trim & "   Trabajador : " & ClaveTrabajador.Trim & "  Error : " & ex.Message)
        Finally
            ' Close runs before Dispose. Closing a connection that never opened does no harm, so
            ' this also covers an Open failure.
            If cn IsNot Nothing Then cn.Close()
            If command IsNot Nothing Then command.Dispose()
            ' The fields hold values already read out of the row, so disposing the table here does
            ' not change them.
            ds.Dispose()
            If adapter IsNot Nothing Then adapter.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Sub


End Class

End Namespace
