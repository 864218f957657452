' Loads one worker's payroll parameters for a given Ejercicio into this class's fields by running
' a stored procedure and copying the first returned row column by column. Every null column is
' replaced by a fixed fallback: empty strings, zero or False for most, and specific constants for
' a few. Two concept lists come from other calls: GetConceptosAplicanPSN (when APLICA_CONSN is not
' "SI") and GetConceptosAplicanIETU. Errors are not rethrown; they are shown in a message box, and
' the connection, command, adapter and result table are released in the Finally block.
Imports System.Data.SqlClient


Namespace ESPIRIT


Partial Public Class CLS_PARAMETROS

    ''' <summary>
    ''' Callers get no return value or error signal, so success can only be judged from the fields.
    ''' If the query returns no rows, or an exception occurs partway through, fields not yet
    ''' assigned keep the values they had before the call.
    ''' </summary>
    Public Sub LoadParametrosByTrabajadorByEjercicio(ClaveTrabajador As String, Ejercicio As Integer)

        ' Declared outside the Try so the Finally block can still reach them. Each stays Nothing
        ' if the Try fails before it is created.
        Dim _ConnSist As SqlConnection
        Dim _cmdSist As SqlCommand
        Dim _daSist As SqlDataAdapter

        ' The table is created before the Try, so the unconditional _Table.Dispose() in Finally
        ' always has an object to dispose.
        Dim _Table As DataTable = New DataTable
        Dim _TableConceptos As DataTable = New DataTable
        Dim _TableIETU As DataTable = New DataTable

        Dim _Parametros As DataRow


        Try
            ' Both the constructor and Open sit inside the Try, so a bad connection string or an
            ' unreachable server lands in the Catch and shows a message instead of escaping to the
            ' caller.
            _ConnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            _ConnSist.Open()
            _cmdSist = New SqlCommand

            With _cmdSist
                .Connection = _ConnSist
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_PARAMETROS_GetParametrosByTrabajadorByEjercicio_"
                ' The worker key is trimmed before it is sent, so leading or trailing spaces in
                ' the caller's value do not affect the lookup.
                .Parameters.Add("@Clave_Trabajador", ClaveTrabajador.Trim)
                .Parameters.Add("@Ejercicio", Ejercicio)
            End With

            _daSist = New SqlClient.SqlDataAdapter(_cmdSist)
            ' Fill opens nothing here because the connection is already open. It loads every row
            ' the procedure returns, but only the first is read below.
            _daSist.Fill(_Table)

            ' An empty result is not treated as an error: no message is shown and every field
            ' keeps its earlier value.
            If _Table.Rows.Count > 0 Then

                _Parametros = _Table.Rows(0)

                ' Each IIf below tests the column for DBNull and substitutes a default. Text
                ' fields fall back to "", numeric fields are wrapped in CDbl or CInt with a 0
                ' fallback unless a different constant is written, and flag fields go through
                ' CBool.
                _CLAVE_COMPANIA = IIf(IsDBNull(_Parametros("CLAVE_COMPANIA")) = False, _Parametros("CLAVE_COMPANIA"), "")
                _CLAVE_SUCURSAL = IIf(IsDBNull(_Parametros("CLAVE_SUCURSAL")) = False, _Parametros("CLAVE_SUCURSAL"), "")
                _minimo_df = CDbl(IIf(IsDBNull(_Parametros("minimo_df")) = False, _Parametros("minimo_df"), 0))
                _minimo_zona = CDbl(IIf(IsDBNull(_Parametros("minimo_zona")) = False, _Parametros("minimo_zona"), 0))
                _minimo_fronterizo = CDbl(IIf(IsDBNull(_Parametros("minimo_fronterizo")) = False,
                                                          _Parametros("minimo_fronterizo"), 0))
                _SINDICALIZADOS = IIf(IsDBNull(_Parametros("SINDICALIZADOS")) = False, _Parametros("SINDICALIZADOS"),
                                      "")
                _cuota_sindical_c =
                    CDbl(IIf(IsDBNull(_Parametros("cuota_sindical_c")) = False, _Parametros("cuota_sindical_c"), 0))
                _cuota_sindical_p =
                    CDbl(IIf(IsDBNull(_Parametros("cuota_sindical_p")) = False, _Parametros("cuota_sindical_p"), 0))
                _inscripcion_sindical =
                    CDbl(IIf(IsDBNull(_Parametros("inscripcion_sindical")) = False, _Parametros("inscripcion_sindical"),
                             0))
                _seguroVida_sindicato = CDbl(IIf(IsDBNull(_Parametros("seguroVida_sindicato")) = False,
                                                        _Parametros("seguroVida_sindicato"), 0))
                _seguroVida_confianza = CDbl(IIf(IsDBNull(_Parametros("seguroVida_confianza")) = False,
                                                        _Parametros("seguroVida_confianza"), 0))
                _vales_despensa_Sp =
                    CDbl(IIf(IsDBNull(_Parametros("vales_despensa_Sp")) = False, _Parametros("vales_despensa_Sp"), 0))
                _vales_despensa_Sc =
                    CDbl(IIf(IsDBNull(_Parametros("vales_despensa_Sc")) = False, _Parametros("vales_despensa_Sc"), 0))
                _vales_despensa_Cp =
                    CDbl(IIf(IsDBNull(_Parametros("vales_despensa_Cp")) = False, _Parametros("vales_despensa_Cp"), 0))
                _vales_despensa_Cc =
                    CDbl(IIf(IsDBNull(_Parametros("vales_despensa_Cc")) = False, _Parametros("vales_despensa_Cc"), 0))
                _fondo_ahorro_Sp =
                    CDbl(IIf(IsDBNull(_Parametros("fondo_ahorro_Sp")) = False, _Parametros("fondo_ahorro_Sp"), 0))
                _fondo_ahorro_Sc =
                    CDbl(IIf(IsDBNull(_Parametros("fondo_ahorro_Sc")) = False, _Parametros("fondo_ahorro_Sc"), 0))
                _fondo_ahorro_Cp =
                    CDbl(IIf(IsDBNull(_Parametros("fondo_ahorro_Cp")) = False, _Parametros("fondo_ahorro_Cp"), 0))
                _fondo_ahorro_Cc =
                    CDbl(IIf(IsDBNull(_Parametros("fondo_ahorro_Cc")) = False, _Parametros("fondo_ahorro_Cc"), 0))
                _premio_puntual_Sp =
                    CDbl(IIf(IsDBNull(_Parametros("premio_puntual_Sp")) = False, _Parametros("premio_puntual_Sp"), 0))
                _premio_puntual_Sc =
                    CDbl(IIf(IsDBNull(_Parametros("premio_puntual_Sc")) = False, _Parametros("premio_puntual_Sc"), 0))
                _premio_puntual_Cp =
                    CDbl(IIf(IsDBNull(_Parametros("premio_puntual_Cp")) = False, _Parametros("premio_puntual_Cp"), 0))
                _premio_puntual_Cc =
                    CDbl(IIf(IsDBNull(_Parametros("premio_puntual_Cc")) = False, _Parametros("premio_puntual_Cc"), 0))
                _premio_asistencia_Sp =
                    CDbl(IIf(IsDBNull(_Parametros("premio_asistencia_Sp")) = False, _Parametros("premio_asistencia_Sp"),
                             0))
                _premio_asistencia_Sc =
                    CDbl(IIf(IsDBNull(_Parametros("premio_asistencia_Sc")) = False, _Parametros("premio_asistencia_Sc"),
                             0))
                _premio_asistencia_Cp =
                    CDbl(IIf(IsDBNull(_Parametros("premio_asistencia_Cp")) = False, _Parametros("premio_asistencia_Cp"),
                             0))
                _premio_asistencia_Cc =
                    CDbl(IIf(IsDBNull(_Parametros("premio_asistencia_Cc")) = False, _Parametros("premio_asistencia_Cc"),
                             0))
                _factor_subcidio =
                    CDbl(IIf(IsDBNull(_Parametros("factor_subcidio")) = False, _Parametros("factor_subcidio"), 0))
                _prima_dominical =
                    CDbl(IIf(IsDBNull(_Parametros("prima_dominical")) = False, _Parametros("prima_dominical"), 0))
                ' The fallback is the integer 0, which CBool turns into False, the same result as
                ' the explicit False used for descuento_comedor.
                _primaDom_automatica =
                    CBool(IIf(IsDBNull(_Parametros("primaDom_automatica")) = False, _Parametros("primaDom_automatica"),
                              0))
                _cuartos_extras =
                    CDbl(IIf(IsDBNull(_Parametros("cuartos_extras")) = False, _Parametros("cuartos_extras"), 0))
                _descuento_comedor =
                    CBool(
                        IIf(IsDBNull(_Parametros("descuento_comedor")) = False, _Parametros("descuento_comedor"), False))
                _alimentos = CDbl(IIf(IsDBNull(_Parametros("alimentos")) = False, _Parametros("alimentos"), 0))
                _noPaga_fondo_Depto =
                    IIf(IsDBNull(_Parametros("noPaga_fondo_Depto")) = False, _Parametros("noPaga_fondo_Depto"), "")
                _noPaga_fondo_Puesto =
                    IIf(IsDBNull(_Parametros("noPaga_fondo_Puesto")) = False, _Parametros("noPaga_fondo_Puesto"), "")
                _polizaSeguro_infonavit =
                    CDbl(
                        IIf(IsDBNull(_Parametros("polizaSeguro_infonavit")) = False,
                            _Parametros("polizaSeguro_infonavit"), 0))

                ' A null APLICA_CONSN becomes "NO", which sends control to the Else branch. Only a
                ' value that equals "SI" after trimming reads the concept list from this row.
                _Aplica_Consn = IIf(IsDBNull(_Parametros("APLICA_CONSN")) = False, _Parametros("APLICA_CONSN"), "NO")
                If _Aplica_Consn.Trim = "SI" Then
                    _conceptos_2pSn =
                        IIf(IsDBNull(_Parametros("conceptos_2pSn")) = False, _Parametros("conceptos_2pSn"), "")
                Else
                    ' The concept list then comes from a separate query rather than from the
                    ' parameter row, and only the CONCEPTOS column of its first row is used.
                    _TableConceptos = GetConceptosAplicanPSN()
                    ' An empty PSN table leaves the concept list empty, as a null CONCEPTOS does.
                    If _TableConceptos.Rows.Count > 0 Then
                        Dim _ParametrosConcept As DataRow = _TableConceptos.Rows(0)
                        _conceptos_2pSn =
                            IIf(IsDBNull(_ParametrosConcept("CONCEPTOS")) = False, _ParametrosConcept("CONCEPTOS"), "")
                    Else
                        _conceptos_2pSn = ""
                    End If
                End If

                ' This line uses If, not IIf, because If short-circuits. With IIf the division
                ' would still be evaluated when the column is DBNull, and DBNull / 100 would
                ' throw. The stored value is divided by 100, so for example 16 becomes 0.16 in
                ' _2pSn_p.
                _2pSn_p = CDbl(If(IsDBNull(_Parametros("valor_2pSn")) = False, _Parametros("valor_2pSn") / 100, 0))
                _conceptos_prevision =
                    IIf(IsDBNull(_Parametros("conceptos_prevision")) = False, _Parametros("conceptos_prevision"), "")
                _pago_confianza =
                    CBool(IIf(IsDBNull(_Parametros("pago_confianza")) = False, _Parametros("pago_confianza"), False))
                _pago_sindical =
                    CBool(IIf(IsDBNull(_Parametros("pago_sindical")) = False, _Parametros("pago_sindical"), False))
                ' The columns tipo_corte_aus, tipo_corte_vac and tipo_corte_inca map to fields
                ' whose names end ause, vaca and incap. Renaming either side has to keep this
                ' mapping.
                _tipo_corte_ause =
                    IIf(IsDBNull(_Parametros("tipo_corte_aus")) = False, _Parametros("tipo_corte_aus"), "")
                _tipo_corte_vaca =
                    IIf(IsDBNull(_Parametros("tipo_corte_vac")) = False, _Parametros("tipo_corte_vac"), "")
                _tipo_corte_incap =
                    IIf(IsDBNull(_Parametros("tipo_corte_inca")) = False, _Parametros("tipo_corte_inca"), "")
                _CLAVE_FORMULARIO =
                    IIf(IsDBNull(_Parametros("CLAVE_FORMULARIO")) = False, _Parametros("CLAVE_FORMULARIO"), "")

                _noPaga_primaDominical_Depto =
                    IIf(IsDBNull(_Parametros("noPaga_primaDominical_Depto")) = False,
                        _Parametros("noPaga_primaDominical_Depto"), "")
                _noPaga_primaDominical_Puesto =
                    IIf(IsDBNull(_Parametros("noPaga_primaDominical_Puesto")) = False,
                        _Parametros("noPaga_primaDominical_Puesto"), "")
                _noPaga_primaDominical_TT =
                    IIf(IsDBNull(_Parametros("noPaga_primaDominical_TT")) = False, _Parametros("noPaga_primaDominical_TT"),
                        "")

                ' This query runs on every successful load, whatever APLICA_CONSN holds, and it
                ' runs only after all the preceding fields have been assigned.
                _TableIETU = GetConceptosAplicanIETU()
                ' Same rule as the PSN table: an empty result leaves the IETU list empty.
                If _TableIETU.Rows.Count > 0 Then
                    Dim _ParametrosIETU As DataRow = _TableIETU.Rows(0)
                    _conceptos_IETU =
                        IIf(IsDBNull(_ParametrosIETU("CONCEPTOS")) = False, _ParametrosIETU("CONCEPTOS"), "")
                Else
                    _conceptos_IETU = ""
                End If
                _valor_IETU =
                    CDbl(IIf(IsDBNull(_Parametros("valor_IETU")) = False, _Parametros("valor_IETU"), 0))

                _tipo_cambio =
                    CDbl(IIf(IsDBNull(_Parametros("tipo_cambio")) = False, _Parametros("tipo_cambio"), 0))

                _tipo_prima_vacacional =
                    IIf(IsDBNull(_Parametros("tipo_prima_vacacional")) = False, _Parametros("tipo_prima_vacacional"),"")

                ' Unlike most numeric columns, a null here falls back to 30.4166 instead of 0.
                _dias_proyecta =
                     CDbl(IIf(IsDBNull(_Parametros("dias_proyecta")) = False, _Parametros("dias_proyecta"), 30.4166))

                ' The fallback is the string "15", not a number, and pago_vigencia below falls
                ' back to "SI". Code reading these fields receives text in both cases.
                _diasaplica = IIf(IsDBNull(_Parametros("Dias_Aplica")) = False, _Parametros("Dias_Aplica"), "15")
                _tipotrabajador =
                    IIf(IsDBNull(_Parametros("Tipo_Trabajador")) = False, _Parametros("Tipo_Trabajador"), "")
                _pagovigencia = IIf(IsDBNull(_Parametros("pago_vigencia")) = False, _Parametros("pago_vigencia"), "SI")
                ' CInt rounds any fractional value from the column to the nearest integer, and
                ' ties go to the even integer.
                _isptproyectaperiodo =
                    CInt(IIf(IsDBNull(_Parametros("ispt_proyecta")) = False, _Parametros("ispt_proyecta"), 0))
                ' Both PTU complement values come from the same row, and each falls back to 0 on
                ' its own when null.
                _PagoComplementoPTU = CInt(IIf(IsDBNull(_Parametros("Paga_Complemento_PTU")) = False, _Parametros("Paga_Complemento_PTU"), 0))
                _ImporteComplementoPTU = CDbl(IIf(IsDBNull(_Parametros("Importe_Complemento_PTU")) = False, _Parametros("Importe_Complemento_PTU"), 0))

                _trab_p_punt = IIf(IsDBNull(_Parametros("trab_p_punt")) = False, _Parametros("trab_p_punt"), "")
                _trab_p_asis = IIf(IsDBNull(_Parametros("trab_p_asis")) = False, _Parametros("trab_p_asis"), "")


                _modo_operacion =
                    IIf(IsDBNull(_Parametros("modo_operacion")) = False, _Parametros("modo_operacion"), "")
                _SocioActivo =
                    IIf(IsDBNull(_Parametros("socio_activo")) = False, _Parametros("socio_activo"), "")
                _SocioPorcentaje =
                    CDbl(IIf(IsDBNull(_Parametros("socio_porcentaje")) = False, _Parametros("socio_porcentaje"), 0))
                ' A null subsidio_incap becomes 3, not 0.
                _subsidio_incap =
                    CInt(IIf(IsDBNull(_Parametros("subsidio_incap")) = False, _Parametros("subsidio_incap"), 3))

                ' When the UMA columns are null, the three fields take the fixed constants written
                ' here. They are not derived from one another, so changing one fallback does not
                ' change the others.
                _uma_diario =
                    CDbl(IIf(IsDBNull(_Parametros("UMA_DIARIO")) = False, _Parametros("UMA_DIARIO"), 75.49))
                _uma_mensual =
                    CDbl(IIf(IsDBNull(_Parametros("UMA_MENSUAL")) = False, _Parametros("UMA_MENSUAL"), 1887.25))
                _uma_anual =
                    CDbl(IIf(IsDBNull(_Parametros("UMA_ANUAL")) = False, _Parametros("UMA_ANUAL"), 22647))

                ' The PS pair follows the same rule: each has its own literal fallback, used only
                ' when its column is null.
                _ps_mensual =
                     CDbl(IIf(IsDBNull(_Parametros("PS_MENSUAL")) = False, _Parametros("PS_MENSUAL"), 2434.54))
                _ps_anual =
                    CDbl(IIf(IsDBNull(_Parametros("PS_ANUAL")) = False, _Parametros("PS_ANUAL"), 17041.78))

            End If

        Catch ex As Exception
            ' The message carries the trimmed worker key and the exception text. Execution then
            ' continues into Finally, and the method returns normally.
            MessageBox.Show("CLS_PARAMETROS.LoadParametrosByTrabajadorByEjercicio -  Trabajador : " &
                            ClaveTrabajador.Trim & "  Error : " & ex.Message)
        Finally
            ' Finally runs after both success and failure. Each Nothing check covers an object
            ' that was never created because an earlier step threw. The connection is closed here
            ' and disposed last, after the command and the adapter that use it.
            If _ConnSist IsNot Nothing Then _ConnSist.Close()
            If _cmdSist IsNot Nothing Then _cmdSist.Dispose()
            ' Only _Table is disposed among the local tables. It needs no Nothing check because it
            ' was created before the Try.
            _Table.Dispose()
            If _daSist IsNot Nothing Then _daSist.Dispose()
            If _ConnSist IsNot Nothing Then _ConnSist.Dispose()
        End Try

    End Sub

End Class


End Namespace
