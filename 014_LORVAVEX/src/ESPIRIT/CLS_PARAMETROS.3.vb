' Reads one row of payroll projection settings for the current company, branch and fiscal year
' from a stored procedure and copies its columns into the class's private fields, putting a fixed
' default in place of each null column. The company, branch and year fields must be set before the
' call, because they are sent as parameters and then overwritten from the returned row. The IETU
' concept list comes from a separate call to GetConceptosAplicanIETU, made while this method's
' connection is still open. Errors are shown in a message box and not rethrown, so callers get no
' failure signal and fields not yet reached keep their earlier values.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Namespace ESPIRIT
Partial Public Class CLS_PARAMETROS


#Region " Metodos Públicos "

    ''' <summary>
    ''' Llena los objetos del Sistema de Proyeccion
    ''' </summary>
    Public Sub [LoadParametrosSistemaProyeccion]()
        ' These start as Nothing so the Finally block can tell which objects were actually created
        ' before a failure and release only those.
        Dim cn As SqlConnection = Nothing
        Dim cm As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing
        ' The table is created up front, so the Finally block can dispose it without a null check.
        Dim tabla As New DataTable
        Dim dr As DataRow

        Dim dtAplicaFAH As New DataTable() '@110217

        ' Receives the result of GetConceptosAplicanIETU; only its first row's CONCEPTOS column is
        ' used.
        Dim table_prop As New DataTable

        Try
            ' The connection string comes from the shared configuration object, so every load uses
            ' whatever system database it currently points to.
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cm = New SqlCommand
            With cm
                .Connection = cn
                ' CommandTimeout is in seconds, so 30000 allows the procedure to run for about 8.3
                ' hours before the call fails.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_PARAMETROS_GetParametrosProyeccion_"
                ' The current field values are sent as they stand; if company, branch or year were
                ' never set, the procedure receives whatever those fields hold.
                .Parameters.Add("@CLAVE_COMPANIA", _CLAVE_COMPANIA)
                .Parameters.Add("@CLAVE_SUCURSAL", _CLAVE_SUCURSAL)
                .Parameters.Add("@EJERCICIO", _Ejercicio)
            End With

            ' The connection is already open, so Fill leaves it open afterwards instead of closing
            ' it.
            da = New SqlDataAdapter(cm)
            da.Fill(tabla)
            ' With no matching row, nothing is assigned and the method ends quietly, leaving every
            ' field at its previous value.
            If tabla.Rows.Count > 0 Then

                ' Only the first row counts; any further rows returned by the procedure are
                ' ignored.
                dr = tabla.Rows(0)

                ' IIf evaluates both arguments before choosing, which is harmless here because a
                ' null column reads as DBNull.Value rather than throwing. A column missing from
                ' the result does throw, and the Catch then stops the load partway.
                _CLAVE_COMPANIA = IIf(Not IsDBNull(dr("CLAVE_COMPANIA")), dr("CLAVE_COMPANIA"), "")
                _CLAVE_SUCURSAL = IIf(Not IsDBNull(dr("CLAVE_SUCURSAL")), dr("CLAVE_SUCURSAL"), "")
                ' Numeric settings default to 0 when null, so a null amount or percentage behaves
                ' like no amount at all.
                _minimo_df = IIf(Not IsDBNull(dr("minimo_df")), dr("minimo_df"), 0)
                _minimo_zona = IIf(Not IsDBNull(dr("minimo_zona")), dr("minimo_zona"), 0)
                _zona = IIf(Not IsDBNull(dr("zona")), dr("zona"), "")

                _SINDICALIZADOS = IIf(Not IsDBNull(dr("SINDICALIZADOS")), dr("SINDICALIZADOS"), "")
                _cuota_sindical_c = IIf(Not IsDBNull(dr("cuota_sindical_c")), dr("cuota_sindical_c"), 0)
                _cuota_sindical_p = IIf(Not IsDBNull(dr("cuota_sindical_p")), dr("cuota_sindical_p"), 0)
                _inscripcion_sindical = IIf(Not IsDBNull(dr("inscripcion_sindical")), dr("inscripcion_sindical"), 0)

                _seguroVida_sindicato = IIf(Not IsDBNull(dr("seguroVida_sindicato")), dr("seguroVida_sindicato"), 0)
                _seguroVida_confianza = IIf(Not IsDBNull(dr("seguroVida_confianza")), dr("seguroVida_confianza"), 0)
                _vales_despensa_Sp = IIf(Not IsDBNull(dr("vales_despensa_Sp")), dr("vales_despensa_Sp"), 0)
                _vales_despensa_Sc = IIf(Not IsDBNull(dr("vales_despensa_Sc")), dr("vales_despensa_Sc"), 0)
                _vales_despensa_Cp = IIf(Not IsDBNull(dr("vales_despensa_Cp")), dr("vales_despensa_Cp"), 0)
                _vales_despensa_Cc = IIf(Not IsDBNull(dr("vales_despensa_Cc")), dr("vales_despensa_Cc"), 0)

                _fondo_ahorro_Sp = IIf(Not IsDBNull(dr("fondo_ahorro_Sp")), dr("fondo_ahorro_Sp"), 0)
                _fondo_ahorro_Sc = IIf(Not IsDBNull(dr("fondo_ahorro_Sc")), dr("fondo_ahorro_Sc"), 0)
                _fondo_ahorro_Cp = IIf(Not IsDBNull(dr("fondo_ahorro_Cp")), dr("fondo_ahorro_Cp"), 0)
                _fondo_ahorro_Cc = IIf(Not IsDBNull(dr("fondo_ahorro_Cc")), dr("fondo_ahorro_Cc"), 0)

                _premio_puntual_Sp = IIf(Not IsDBNull(dr("premio_puntual_Sp")), dr("premio_puntual_Sp"), 0)
                _premio_puntual_Sc = IIf(Not IsDBNull(dr("premio_puntual_Sc")), dr("premio_puntual_Sc"), 0)
                _premio_puntual_Cp = IIf(Not IsDBNull(dr("premio_puntual_Cp")), dr("premio_puntual_Cp"), 0)
                _premio_puntual_Cc = IIf(Not IsDBNull(dr("premio_puntual_Cc")), dr("premio_puntual_Cc"), 0)

                _premio_asistencia_Sp = IIf(Not IsDBNull(dr("premio_asistencia_Sp")), dr("premio_asistencia_Sp"), 0)
                _premio_asistencia_Sc = IIf(Not IsDBNull(dr("premio_asistencia_Sc")), dr("premio_asistencia_Sc"), 0)
                _premio_asistencia_Cp = IIf(Not IsDBNull(dr("premio_asistencia_Cp")), dr("premio_asistencia_Cp"), 0)
                _premio_asistencia_Cc = IIf(Not IsDBNull(dr("premio_asistencia_Cc")), dr("premio_asistencia_Cc"), 0)

                _factor_subcidio = IIf(Not IsDBNull(dr("factor_subcidio")), dr("factor_subcidio"), 0)
                _prima_dominical = IIf(Not IsDBNull(dr("prima_dominical")), dr("prima_dominical"), 0)

                _primaDom_automatica = IIf(Not IsDBNull(dr("primaDom_automatica")), dr("primaDom_automatica"), 0)
                _cuartos_extras = IIf(Not IsDBNull(dr("cuartos_extras")), dr("cuartos_extras"), 0)
                ' The true/false flags (descuento_comedor, pago_confianza, pago_sindical) default
                ' to False, not to an empty string.
                _descuento_comedor = IIf(Not IsDBNull(dr("descuento_comedor")), dr("descuento_comedor"), False)
                _alimentos = IIf(Not IsDBNull(dr("alimentos")), dr("alimentos"), 0)
                _noPaga_fondo_Depto = IIf(Not IsDBNull(dr("noPaga_fondo_Depto")), dr("noPaga_fondo_Depto"), "")
                _noPaga_fondo_Puesto = IIf(Not IsDBNull(dr("noPaga_fondo_Puesto")), dr("noPaga_fondo_Puesto"), "")
                _polizaSeguro_infonavit = IIf(Not IsDBNull(dr("polizaSeguro_infonavit")), dr("polizaSeguro_infonavit"), 0)
                ' Yes/no settings are text; APLICA_CONSN defaults to "NO", while later flags such
                ' as pago_vigencia and the vacation and integrity flags default to "SI".
                _Aplica_Consn = IIf(Not IsDBNull(dr("APLICA_CONSN")), dr("APLICA_CONSN"), "NO")
                _conceptos_2pSn = IIf(Not IsDBNull(dr("conceptos_2pSn")), dr("conceptos_2pSn"), "")
                ' The column name differs from the field name here (valor_2pSn feeds _2pSn_p), so
                ' renaming either side needs care.
                _2pSn_p = IIf(Not IsDBNull(dr("valor_2pSn")), dr("valor_2pSn"), 0)
                _conceptos_prevision = IIf(Not IsDBNull(dr("conceptos_prevision")), dr("conceptos_prevision"), "")
                _pago_confianza = IIf(Not IsDBNull(dr("pago_confianza")), dr("pago_confianza"), False)
                _pago_sindical = IIf(Not IsDBNull(dr("pago_sindical")), dr("pago_sindical"), False)

                ' The column names are shortened differently from the fields (tipo_corte_aus feeds
                ' _tipo_corte_ause, and so on), so match them by position, not by spelling.
                _tipo_corte_ause = IIf(Not IsDBNull(dr("tipo_corte_aus")), dr("tipo_corte_aus"), "")
                _tipo_corte_vaca = IIf(Not IsDBNull(dr("tipo_corte_vac")), dr("tipo_corte_vac"), "")
                _tipo_corte_incap = IIf(Not IsDBNull(dr("tipo_corte_inca")), dr("tipo_corte_inca"), "")
                _CLAVE_FORMULARIO = IIf(Not IsDBNull(dr("CLAVE_FORMULARIO")), dr("CLAVE_FORMULARIO"), "")
                _noPaga_primaDominical_Depto = IIf(Not IsDBNull(dr("noPaga_primaDominical_Depto")), dr("noPaga_primaDominical_Depto"), "")
                _noPaga_primaDominical_Puesto = IIf(Not IsDBNull(dr("noPaga_primaDominical_Puesto")), dr("noPaga_primaDominical_Puesto"), "")
                _noPaga_primaDominical_TT = IIf(Not IsDBNull(dr("noPaga_primaDominical_TT")), dr("noPaga_primaDominical_TT"), "")

                '---------------
                table_prop = GetConceptosAplicanIETU()
                ' The IETU concept list is read from the separate IETU result, not from the
                ' projection row, so it can be filled even if the projection row lacks that
                ' column.
                Dim dr2 As DataRow
                ' An empty IETU result leaves the IETU list empty, as a null CONCEPTOS does.
                If table_prop.Rows.Count > 0 Then
                    dr2 = table_prop.Rows(0)
                    _conceptos_IETU = IIf(Not IsDBNull(dr2("CONCEPTOS")), dr2("CONCEPTOS"), "")
                Else
                    _conceptos_IETU = ""
                End If
                ' The IETU value still comes from the main projection row, not from the IETU
                ' result.
                _valor_IETU = IIf(Not IsDBNull(dr("valor_IETU")), dr("valor_IETU"), 0)
                '---------------


                _tipo_cambio = IIf(Not IsDBNull(dr("tipo_cambio")), dr("tipo_cambio"), 0)
                _tipo_prima_vacacional = IIf(Not IsDBNull(dr("tipo_prima_vacacional")), dr("tipo_prima_vacacional"), "")
                _dias_proyecta = IIf(Not IsDBNull(dr("dias_proyecta")), dr("dias_proyecta"), 30.4166)
                ' Dias_Aplica defaults to the text "15", not the number 15, so code reading this
                ' field must accept a string.
                _diasaplica = IIf(Not IsDBNull(dr("Dias_Aplica")), dr("Dias_Aplica"), "15")
                _tipotrabajador = IIf(Not IsDBNull(dr("Tipo_Trabajador")), dr("Tipo_Trabajador"), "")
                _pagovigencia = IIf(Not IsDBNull(dr("pago_vigencia")), dr("pago_vigencia"), "SI")
                ' The column ispt_proyecta feeds _isptproyectaperiodo; the names do not match one
                ' to one.
                _isptproyectaperiodo = IIf(Not IsDBNull(dr("ispt_proyecta")), dr("ispt_proyecta"), 0) '//@251010
                _PagoComplementoPTU = IIf(Not IsDBNull(dr("Paga_Complemento_PTU")), dr("Paga_Complemento_PTU"), 0)
                _ImporteComplementoPTU = IIf(Not IsDBNull(dr("Importe_Complemento_PTU")), dr("Importe_Complemento_PTU"), 0)
                _trab_p_punt = IIf(Not IsDBNull(dr("trab_p_punt")), dr("trab_p_punt"), "")
                _trab_p_asis = IIf(Not IsDBNull(dr("trab_p_asis")), dr("trab_p_asis"), "")
                '--@110217
                _modo_operacion = IIf(Not IsDBNull(dr("modo_operacion")), dr("modo_operacion"), "")
                _SocioActivo = IIf(Not IsDBNull(dr("socio_activo")), dr("socio_activo"), "") '//@110222
                _SocioPorcentaje = IIf(Not IsDBNull(dr("socio_porcentaje")), dr("socio_porcentaje"), 0) '//@110222
                _aplica_vaca_c = IIf(Not IsDBNull(dr("aplica_vacaciones_c")), dr("aplica_vacaciones_c"), "SI")
                _aplica_vaca_s = IIf(Not IsDBNull(dr("aplica_vacaciones_s")), dr("aplica_vacaciones_s"), "SI")

                _ValesFormaPago = IIf(Not IsDBNull(dr("vales_despensa_fpago")), dr("vales_despensa_fpago"), 0)

                _aplica_integridad = IIf(Not IsDBNull(dr("aplica_integridad")), dr("aplica_integridad"), "SI")

                _subsidio_incap = IIf(Not IsDBNull(dr("subsidio_incap")), dr("subsidio_incap"), 0) '//@190322

                ' frecuencia_prima defaults to "PA" when null.
                _frecuencia_primavac = IIf(Not IsDBNull(dr("frecuencia_prima")), dr("frecuencia_prima"), "PA") '//@190412

                _uma_diario = IIf(Not IsDBNull(dr("UMA_DIARIO")), dr("UMA_DIARIO"), 0) '//@210301
                _uma_mensual = IIf(Not IsDBNull(dr("UMA_MENSUAL")), dr("UMA_MENSUAL"), 0) '//@210301
                _uma_anual = IIf(Not IsDBNull(dr("UMA_ANUAL")), dr("UMA_ANUAL"), 0) '//@210301
                _SalMin = IIf(Not IsDBNull(dr("SALARIO_MINIMO")), dr("SALARIO_MINIMO"), 0) '//@210810
                ' TIPO_PERSONAL defaults to "Activo", so a null value selects that group rather
                ' than leaving the field empty.
                _Personal = IIf(Not IsDBNull(dr("TIPO_PERSONAL")), dr("TIPO_PERSONAL"), "Activo") '//@210810
                _DiasPago = IIf(Not IsDBNull(dr("DIAS_PAGO")), dr("DIAS_PAGO"), 0)
                _AumentoSueldo = IIf(Not IsDBNull(dr("AUMENTO_SALARIO")), dr("AUMENTO_SALARIO"), 0)

                _AplicaStaffing = IIf(Not IsDBNull(dr("APLICA_STAFFING")), dr("APLICA_STAFFING"), "NO") '//@220225 Proyeccion Nomina
                _ValorStaffing = IIf(Not IsDBNull(dr("VALOR_STAFFING")), dr("VALOR_STAFFING"), 0) '//@220225 Proyeccion Nomina
                ' TIPO_NOMINA defaults to "*", unlike the other text settings, which default to ""
                ' or a word.
                _TipoNomina = IIf(Not IsDBNull(dr("TIPO_NOMINA")), dr("TIPO_NOMINA"), "*") '//@220214 Proyeccion Nomina

                _AplicaUMA = IIf(Not IsDBNull(dr("APLICA_UMA")), dr("APLICA_UMA"), "NO")
                _AumentoUMA = IIf(Not IsDBNull(dr("AUMENTO_UMA")), dr("AUMENTO_UMA"), 0)
                _TipoContrato = IIf(Not IsDBNull(dr("TIPO_CONTRATO")), dr("TIPO_CONTRATO"), "Todos")

            End If

        Catch ex As Exception
            ' The message carries the method name before the exception text; the exception is not
            ' rethrown, so execution continues in the caller.
            Call MessageBox.Show("LoadParametrosSistemaProyeccion : " & ex.Message)
        Finally
            ' The connection is closed first and disposed last; each step checks for Nothing
            ' because the failure may have happened before that object existed.
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            ' The result table is disposed on every path, including after a failure, since it was
            ' created before the Try.
            tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Sub

#End Region

End Class
End Namespace
