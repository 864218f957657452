' Reads a single row of system settings from a stored procedure and copies its columns into the
' private fields of the partial class CLS_PARAMETROS, so other code reads the settings from memory
' instead of the database. LoadParametrosSistema uses only the first row returned and replaces
' each null column with a fixed default. It also fills two concept lists from the class's
' GetConceptosAplicanPSN and GetConceptosAplicanIETU calls. If the procedure returns no rows, the
' fields keep the values they already held. Errors go to a message box instead of to the caller.
Imports System.Data.SqlClient

Namespace ESPIRIT
Partial Public Class CLS_PARAMETROS
#Region "PROPIEDADES DE LA CLASE PARAMETROS"
    'PROPIEDADES DE LA TABLA

#End Region

#Region "METODOS DE LA CLASE PARAMETROS"
    ''' <summary>
    ''' Run this before any code that reads these fields. Calling it again overwrites them from the
    ''' current database row. The connection is opened here for the main settings query and is still
    ''' open while the two concept helpers run.
    ''' </summary>
    Public Sub LoadParametrosSistema()
        Dim idConn As SqlConnection
        Dim idCmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim drp As DataRow
        Dim dtConceptos2PSN As New DataTable
        Dim dtConceptos As New DataTable
        Dim drc As DataRow
        Try
            idConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            idConn.Open()
            idCmd = New SqlCommand
            idCmd.Connection = idConn
            ' CommandTimeout is in seconds, so 30000 lets the procedure run for about eight hours
            ' and twenty minutes before the command fails.
            idCmd.CommandTimeout = 30000
            idCmd.CommandType = CommandType.StoredProcedure
            idCmd.CommandText = "sp_CLS_PARAMETROS_GetParametros_"
            da = New SqlDataAdapter(idCmd)
            ' The connection is already open, so Fill uses it as it is and leaves it open
            ' afterwards. The Finally block closes it.
            da.Fill(dt)
            ' Only row 0 is read and any extra rows are ignored. An empty result skips every
            ' assignment without raising an error.
            If dt.Rows.Count > 0 Then
                drp = dt.Rows(0)
                ' IIf evaluates both branches, so each column must exist in the result even when
                ' its value is null. A missing column throws into the Catch, and every field after
                ' that line keeps its old value. Defaults follow the kind of column: empty string
                ' for text, 0 for amounts, False for flags. IIf returns Object, so each value is
                ' converted to the field's type when it is assigned.
                _CLAVE_COMPANIA = IIf(Not IsDBNull(drp("CLAVE_COMPANIA")), drp("CLAVE_COMPANIA"), "")
                _CLAVE_SUCURSAL = IIf(Not IsDBNull(drp("CLAVE_SUCURSAL")), drp("CLAVE_SUCURSAL"), "")
                _minimo_df = IIf(Not IsDBNull(drp("minimo_df")), drp("minimo_df"), "")
                _SINDICALIZADOS = IIf(Not IsDBNull(drp("SINDICALIZADOS")), drp("SINDICALIZADOS"), "")
                _cuota_sindical_c = IIf(Not IsDBNull(drp("cuota_sindical_c")), drp("cuota_sindical_c"), 0)
                _cuota_sindical_p = IIf(Not IsDBNull(drp("cuota_sindical_p")), drp("cuota_sindical_p"), 0)
                _inscripcion_sindical = IIf(Not IsDBNull(drp("inscripcion_sindical")), drp("inscripcion_sindical"), 0)
                _seguroVida_sindicato = IIf(Not IsDBNull(drp("seguroVida_sindicato")), drp("seguroVida_sindicato"), 0)
                _seguroVida_confianza = IIf(Not IsDBNull(drp("seguroVida_confianza")), drp("seguroVida_confianza"), 0)
                _vales_despensa_Sp = IIf(Not IsDBNull(drp("vales_despensa_Sp")), drp("vales_despensa_Sp"), 0)
                _vales_despensa_Sc = IIf(Not IsDBNull(drp("vales_despensa_Sc")), drp("vales_despensa_Sc"), 0)
                _vales_despensa_Cp = IIf(Not IsDBNull(drp("vales_despensa_Cp")), drp("vales_despensa_Cp"), 0)
                _vales_despensa_Cc = IIf(Not IsDBNull(drp("vales_despensa_Cc")), drp("vales_despensa_Cc"), 0)
                _fondo_ahorro_Sp = IIf(Not IsDBNull(drp("fondo_ahorro_Sp")), drp("fondo_ahorro_Sp"), 0)
                _fondo_ahorro_Sc = IIf(Not IsDBNull(drp("fondo_ahorro_Sc")), drp("fondo_ahorro_Sc"), 0)
                _fondo_ahorro_Cp = IIf(Not IsDBNull(drp("fondo_ahorro_Cp")), drp("fondo_ahorro_Cp"), 0)
                _fondo_ahorro_Cc = IIf(Not IsDBNull(drp("fondo_ahorro_Cc")), drp("fondo_ahorro_Cc"), 0)
                _premio_puntual_Sp = IIf(Not IsDBNull(drp("premio_puntual_Sp")), drp("premio_puntual_Sp"), 0)
                _premio_puntual_Sc = IIf(Not IsDBNull(drp("premio_puntual_Sc")), drp("premio_puntual_Sc"), 0)
                _premio_puntual_Cp = IIf(Not IsDBNull(drp("premio_puntual_Cp")), drp("premio_puntual_Cp"), 0)
                _premio_puntual_Cc = IIf(Not IsDBNull(drp("premio_puntual_Cc")), drp("premio_puntual_Cc"), 0)
                _premio_asistencia_Sp = IIf(Not IsDBNull(drp("premio_asistencia_Sp")), drp("premio_asistencia_Sp"), 0)
                _premio_asistencia_Sc = IIf(Not IsDBNull(drp("premio_asistencia_Sc")), drp("premio_asistencia_Sc"), 0)
                _premio_asistencia_Cp = IIf(Not IsDBNull(drp("premio_asistencia_Cp")), drp("premio_asistencia_Cp"), 0)
                _premio_asistencia_Cc = IIf(Not IsDBNull(drp("premio_asistencia_Cc")), drp("premio_asistencia_Cc"), 0)
                _factor_subcidio = IIf(Not IsDBNull(drp("factor_subcidio")), drp("factor_subcidio"), 0)
                _prima_dominical = IIf(Not IsDBNull(drp("prima_dominical")), drp("prima_dominical"), 0)
                _primaDom_automatica = IIf(Not IsDBNull(drp("primaDom_automatica")), drp("primaDom_automatica"), 0)
                _cuartos_extras = IIf(Not IsDBNull(drp("cuartos_extras")), drp("cuartos_extras"), 0)
                _descuento_comedor = IIf(Not IsDBNull(drp("descuento_comedor")), drp("descuento_comedor"), False)
                _alimentos = IIf(Not IsDBNull(drp("alimentos")), drp("alimentos"), 0)
                _noPaga_fondo_Depto = IIf(Not IsDBNull(drp("noPaga_fondo_Depto")), drp("noPaga_fondo_Depto"), "")
                _noPaga_fondo_Puesto = IIf(Not IsDBNull(drp("noPaga_fondo_Puesto")), drp("noPaga_fondo_Puesto"), "")
                _polizaSeguro_infonavit = IIf(Not IsDBNull(drp("polizaSeguro_infonavit")), drp("polizaSeguro_infonavit"), 0)


                ' These concepts come from the CONCEPTOS column of a separate query, not from the
                ' settings row. Because the call sits between the field assignments, a failure
                ' here also stops valor_2pSn and every field after it from loading.
                dtConceptos2PSN = GetConceptosAplicanPSN()
                ' An empty 2PSN result leaves the concept list empty, as a null CONCEPTOS does.
                If dtConceptos2PSN.Rows.Count > 0 Then
                    drc = dtConceptos2PSN.Rows(0)
                    _conceptos_2pSn = IIf(Not IsDBNull(drc("CONCEPTOS")), drc("CONCEPTOS"), "")
                Else
                    _conceptos_2pSn = ""
                End If
                ' Field names do not always match column names. Here valor_2pSn goes into _2pSn_p.
                ' Below, tipo_corte_aus, tipo_corte_vac and tipo_corte_inca go into
                ' _tipo_corte_ause, _tipo_corte_vaca and _tipo_corte_incap.
                _2pSn_p = IIf(Not IsDBNull(drp("valor_2pSn")), drp("valor_2pSn"), 0)
                _conceptos_prevision = IIf(Not IsDBNull(drp("conceptos_prevision")), drp("conceptos_prevision"), "")
                _pago_confianza = IIf(Not IsDBNull(drp("pago_confianza")), drp("pago_confianza"), False)
                _tipo_corte_ause = IIf(Not IsDBNull(drp("tipo_corte_aus")), drp("tipo_corte_aus"), "")
                _tipo_corte_vaca = IIf(Not IsDBNull(drp("tipo_corte_vac")), drp("tipo_corte_vac"), "")
                _tipo_corte_incap = IIf(Not IsDBNull(drp("tipo_corte_inca")), drp("tipo_corte_inca"), "")
                _CLAVE_FORMULARIO = IIf(Not IsDBNull(drp("CLAVE_FORMULARIO")), drp("CLAVE_FORMULARIO"), "")
                _noPaga_primaDominical_Depto = IIf(Not IsDBNull(drp("noPaga_primaDominical_Depto")), drp("noPaga_primaDominical_Depto"), "")
                _noPaga_primaDominical_Puesto = IIf(Not IsDBNull(drp("noPaga_primaDominical_Puesto")), drp("noPaga_primaDominical_Puesto"), "")
                _noPaga_primaDominical_TT = IIf(Not IsDBNull(drp("noPaga_primaDominical_TT")), drp("noPaga_primaDominical_TT"), "")

                dtConceptos = GetConceptosAplicanIETU()
                ' Same rule as the 2PSN concepts: an empty result leaves the IETU list empty.
                If dtConceptos.Rows.Count > 0 Then
                    drc = dtConceptos.Rows(0)
                    _conceptos_IETU = IIf(Not IsDBNull(drc("CONCEPTOS")), drc("CONCEPTOS"), "")
                Else
                    _conceptos_IETU = ""
                End If
                _valor_IETU = IIf(Not IsDBNull(drp("valor_IETU")), drp("valor_IETU"), 0)
                _tipo_cambio = IIf(Not IsDBNull(drp("tipo_cambio")), drp("tipo_cambio"), 0)
                _tipo_prima_vacacional = IIf(Not IsDBNull(drp("tipo_prima_vacacional")), drp("tipo_prima_vacacional"), "")
                ' These defaults are not blank like the others: a null dias_proyecta gives
                ' 30.4166, a null Dias_Aplica gives the string "15", and a null pago_vigencia
                ' gives "SI".
                _dias_proyecta = IIf(Not IsDBNull(drp("dias_proyecta")), drp("dias_proyecta"), 30.4166)
                _diasaplica = IIf(Not IsDBNull(drp("Dias_Aplica")), drp("Dias_Aplica"), "15")
                _tipotrabajador = IIf(Not IsDBNull(drp("Tipo_Trabajador")), drp("Tipo_Trabajador"), "")
                _pagovigencia = IIf(Not IsDBNull(drp("pago_vigencia")), drp("pago_vigencia"), "SI")
                ' The ispt_proyecta column is stored in _isptproyectaperiodo.
                _isptproyectaperiodo = IIf(Not IsDBNull(drp("ispt_proyecta")), drp("ispt_proyecta"), 0)
                _subsidio_incap = IIf(Not IsDBNull(drp("subsidio_incap")), drp("subsidio_incap"), 0)

                ' Each UMA value falls back to 0 on its own. Nothing checks that the daily,
                ' monthly and yearly figures agree with each other.
                _uma_diario = IIf(Not IsDBNull(drp("UMA_DIARIO")), drp("UMA_DIARIO"), 0)
                _uma_mensual = IIf(Not IsDBNull(drp("UMA_MENSUAL")), drp("UMA_MENSUAL"), 0)
                _uma_anual = IIf(Not IsDBNull(drp("UMA_ANUAL")), drp("UMA_ANUAL"), 0)
            End If
        Catch ex As Exception
            ' The exception is not rethrown, so the method returns normally after the message.
            ' Fields assigned before the failing line hold the new values and the rest hold the
            ' old ones.
            MessageBox.Show("CLS_PARAMETROS.LoadParametrosSistema : " & ex.Message)
        Finally
            ' Either variable can still be Nothing here: idConn if the connection constructor
            ' failed, and idCmd if Open failed first. Hence the checks. The connection is closed
            ' before the command and adapter are disposed. dt was created at its declaration, so
            ' it can always be disposed.
            If idConn IsNot Nothing Then idConn.Close()
            If idCmd IsNot Nothing Then idCmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If idConn IsNot Nothing Then idConn.Dispose()
        End Try
    End Sub

#End Region
End Class
End Namespace
