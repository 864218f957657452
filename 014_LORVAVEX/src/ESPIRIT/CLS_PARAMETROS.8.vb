' Saves and loads payroll settings through SQL Server stored procedures, and each call opens its
' own connection and closes it in a Finally block. The two shared functions take no input and
' return a procedure's result set as a DataTable. The instance subs send this object's fields as
' named parameters to an insert procedure, so every field a sub reads must be filled before it is
' called. The three settings inserts grow in a chain: InsertParamtros2 sends the InsertParamtros
' list plus more, and InsertParamtrosProyeccion sends most of InsertParamtros2 plus projection
' values. No transaction spans calls, so each insert commits or fails on its own, and every error
' ends in a message box rather than an exception for the caller.
Imports System.Data.SqlClient
Namespace ESPIRIT
Partial Public Class CLS_PARAMETROS

    ''variables prof

    ''AGS

    'Agregado 06/09/2018 ( IETU y Tipo de Cambio )

    'Agregado 12/10/2018 ( Prima Vacacional )

    'Agregado 12/02/2019 (Proyeccion de Factores)
    'Agregado 12/02/2019 (Proyeccion de Factores)
    'Agregado 27/11/2019 (Proyeccion de Factores)
    'Agregado 19/02/2020 (Proyeccion de pago vigencia de imss)

    ' PARAMETROS (BITACORA DE USUARIOS )

    ''' <summary>
    ''' Returns the procedure's rows as one table. On any failure the error is shown in a message
    ''' box and the function ends without a Return, so the caller gets Nothing instead of an
    ''' exception.
    ''' </summary>
    Public Shared Function GetConceptosAplicanPSN() As DataTable
        ' The table exists before the Try so Fill can add to it. When the procedure returns no
        ' rows, Fill still creates the result set's columns, and the caller gets a table with zero
        ' rows rather than Nothing.
        Dim dt As New DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter

        Try

            ' Each call builds a fresh connection from the global setting. With default SqlClient
            ' pooling, the Close in Finally hands the physical connection back to the pool instead
            ' of ending it.
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlClient.SqlCommand
            cmd.Connection = cnn
            ' CommandTimeout counts seconds, so 30000 lets a call run about 8 hours 20 minutes
            ' before SqlClient cancels it.
            cmd.CommandTimeout = 30000
            ' StoredProcedure makes CommandText a procedure name rather than SQL text. No
            ' parameters are added, so the procedure must declare none without defaults or SQL
            ' Server rejects the call.
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetConceptosAplicanPSN_"

            da = New SqlClient.SqlDataAdapter(cmd)
            ' The connection is already open, so Fill leaves it open after reading, and only the
            ' Finally block closes it. Fill(DataTable) loads only the first result set if the
            ' procedure returns several.
            da.Fill(dt)
            ' Finally still runs before the caller receives dt. The filled table is disconnected,
            ' so closing the connection does not empty it.
            Return dt
        Catch ex As Exception
            ' The prefix names the class and method so the message shows which of the two
            ' near-identical readers failed.
            MessageBox.Show("CLS_PARAMETROS.GetConceptosAplicanPSN : " & ex.Message)
        Finally
            ' Either object can still be Nothing here. cmd is Nothing if the connection could not
            ' be created or opened, and cnn is Nothing if its constructor threw. Close runs before
            ' the command's Dispose, and the connection is disposed last.
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same shape as GetConceptosAplicanPSN: if anything fails it shows a message box and returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetConceptosAplicanIETU() As DataTable
        ' Follows the same steps as GetConceptosAplicanPSN and differs only in the procedure name
        ' and message text, so a change to the timeout, connection or cleanup must be made in
        ' both.
        Dim dt As New DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter

        Try

            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlClient.SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            ' As in GetConceptosAplicanPSN, the procedure receives no parameters.
            cmd.CommandText = "sp_CLS_CATALOGOS_GetConceptosAplicanIETU_"

            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_PARAMETROS.GetConceptosAplicanIETU : " & ex.Message)
        Finally
            ' Finally also runs after the Catch has shown its message, so the connection is closed
            ' on both success and failure.
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Saves the base set of settings. Errors, including a failed Open, are shown in a message box
    ''' and swallowed, so the caller cannot tell whether the row was written.
    ''' </summary>
    Public Sub InsertParamtros()
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        ' intAffected takes ExecuteNonQuery's row count. That count is -1 if the procedure sets
        ' NOCOUNT ON, so it cannot be read as proof that a row was written.
        Dim intAffected As Integer

        Try

            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlClient.SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            ' With a stored procedure, SqlClient binds parameters by name, so the order of the Add
            ' calls below does not matter. Each name must be one the procedure declares, or SQL
            ' Server rejects the whole call.
            cmd.CommandText = "sp_CLS_PARAMETROS_InsertParametros_"
            ' Parameters.Add(String, Object) infers each SQL type from the value's .NET type:
            ' Double becomes float, Boolean becomes bit, String becomes nvarchar and Integer
            ' becomes int.
            cmd.Parameters.Add("@CLAVE_COMPANIA", _CLAVE_COMPANIA)
            ' The company and branch keys come from this object, not from the global session, so
            ' the caller must set them for the company and branch being saved. All three settings
            ' inserts send them first.
            cmd.Parameters.Add("@CLAVE_SUCURSAL", _CLAVE_SUCURSAL)
            cmd.Parameters.Add("@SINDICALIZADOS", _SINDICALIZADOS)
            cmd.Parameters.Add("@cuota_sindical_c", _cuota_sindical_c)
            cmd.Parameters.Add("@cuota_sindical_p", _cuota_sindical_p)
            cmd.Parameters.Add("@inscripcion_sindical", _inscripcion_sindical)
            cmd.Parameters.Add("@seguroVida_sindicato", _seguroVida_sindicato)
            cmd.Parameters.Add("@seguroVida_confianza", _seguroVida_confianza)
            cmd.Parameters.Add("@vales_despensa_Sp", _vales_despensa_Sp)
            cmd.Parameters.Add("@vales_despensa_Sc", _vales_despensa_Sc)
            cmd.Parameters.Add("@vales_despensa_Cp", _vales_despensa_Cp)
            cmd.Parameters.Add("@vales_despensa_Cc", _vales_despensa_Cc)
            cmd.Parameters.Add("@fondo_ahorro_Sp", _fondo_ahorro_Sp)
            cmd.Parameters.Add("@fondo_ahorro_Sc", _fondo_ahorro_Sc)
            cmd.Parameters.Add("@fondo_ahorro_Cp", _fondo_ahorro_Cp)
            cmd.Parameters.Add("@fondo_ahorro_Cc", _fondo_ahorro_Cc)
            cmd.Parameters.Add("@premio_puntual_Sp", _premio_puntual_Sp)
            cmd.Parameters.Add("@premio_puntual_Sc", _premio_puntual_Sc)
            cmd.Parameters.Add("@premio_puntual_Cp", _premio_puntual_Cp)
            cmd.Parameters.Add("@premio_puntual_Cc", _premio_puntual_Cc)
            cmd.Parameters.Add("@premio_asistencia_Sp", _premio_asistencia_Sp)
            cmd.Parameters.Add("@premio_asistencia_Sc", _premio_asistencia_Sc)
            cmd.Parameters.Add("@premio_asistencia_Cp", _premio_asistencia_Cp)
            cmd.Parameters.Add("@premio_asistencia_Cc", _premio_asistencia_Cc)
            cmd.Parameters.Add("@factor_subcidio", _factor_subcidio)
            cmd.Parameters.Add("@prima_dominical", _prima_dominical)
            cmd.Parameters.Add("@primaDom_automatica", _primaDom_automatica)
            cmd.Parameters.Add("@cuartos_extras", _cuartos_extras)
            cmd.Parameters.Add("@descuento_comedor", _descuento_comedor)
            cmd.Parameters.Add("@alimentos", _alimentos)
            cmd.Parameters.Add("@noPaga_fondo_Depto", _noPaga_fondo_Depto)
            cmd.Parameters.Add("@noPaga_fondo_Puesto", _noPaga_fondo_Puesto)
            cmd.Parameters.Add("@polizaSeguro_infonavit", _polizaSeguro_infonavit)
            cmd.Parameters.Add("@conceptos_2pSn", _conceptos_2pSn)
            ' The parameter name differs from the field: _2pSn_p goes out as @valor_2pSn.
            cmd.Parameters.Add("@valor_2pSn", _2pSn_p)
            cmd.Parameters.Add("@conceptos_prevision", _conceptos_prevision)
            ' The saving user comes from the global session at call time, not from a field of this
            ' object.
            cmd.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            ' IIf returns Object, so the Boolean is first turned into a boxed Integer. True sends
            ' 1 and False sends 0, and the parameter goes out as int rather than bit.
            cmd.Parameters.Add("@pago_confianza", IIf(_pago_confianza, 1, 0))
            cmd.Parameters.Add("@tipo_corte_ause", _tipo_corte_ause)
            cmd.Parameters.Add("@tipo_corte_vaca", _tipo_corte_vaca)
            cmd.Parameters.Add("@tipo_corte_incap", _tipo_corte_incap)
            cmd.Parameters.Add("@CLAVE_FORMULARIO", _CLAVE_FORMULARIO)
            cmd.Parameters.Add("@noPaga_primaDominical_Depto", _noPaga_primaDominical_Depto)
            cmd.Parameters.Add("@noPaga_primaDominical_Puesto", _noPaga_primaDominical_Puesto)
            cmd.Parameters.Add("@noPaga_primaDominical_TT", _noPaga_primaDominical_TT)
            cmd.Parameters.Add("@conceptos_IETU", _conceptos_IETU)
            cmd.Parameters.Add("@valor_IETU", _valor_IETU)
            cmd.Parameters.Add("@tipo_cambio", _tipo_cambio)
            cmd.Parameters.Add("@tipo_prima_vacacional", _tipo_prima_vacacional)

            cmd.Parameters.Add("@dias_proyecta", _dias_proyecta)

            'Agregado 12/02/2019 (Proyeccion de Factores)
            cmd.Parameters.Add("@dias_aplica", _diasaplica)
            'Agregado 27/11/2019 (Proyeccion de Factores)
            cmd.Parameters.Add("@tipo_trabajador", _tipotrabajador)
            'Agregado 19/02/2020 (Proyeccion de pago vigencia de imss)
            cmd.Parameters.Add("@pago_vigencia", _pagovigencia)
            ' Another name mismatch: _isptproyectaperiodo is sent as @ispt_proyecta, so a rename
            ' on either side must keep this pairing.
            cmd.Parameters.Add("@ispt_proyecta", _isptproyectaperiodo)
            ' The procedure runs in autocommit mode. A SQL error raises a SqlException that the
            ' Catch turns into a message.
            intAffected = cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertParamtros : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Sends everything InsertParamtros does, plus the PTU complement, period bonus, operating
    ''' mode, socio, vacation, voucher payment, integrity, incapacity subsidy and _FiniBaja
    ''' settings. Failures are shown and swallowed as in InsertParamtros.
    ''' </summary>
    Public Sub InsertParamtros2()
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim intAffected As Integer

        Try

            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlClient.SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            ' A separate procedure from InsertParamtros. The leading parameters repeat that
            ' method's list, so a setting added there must also be added here and in
            ' InsertParamtrosProyeccion wherever their procedures expect it.
            cmd.CommandText = "sp_CLS_PARAMETROS_InsertParametros2_"
            cmd.Parameters.Add("@CLAVE_COMPANIA", _CLAVE_COMPANIA)
            cmd.Parameters.Add("@CLAVE_SUCURSAL", _CLAVE_SUCURSAL)
            cmd.Parameters.Add("@SINDICALIZADOS", _SINDICALIZADOS)
            cmd.Parameters.Add("@cuota_sindical_c", _cuota_sindical_c)
            cmd.Parameters.Add("@cuota_sindical_p", _cuota_sindical_p)
            cmd.Parameters.Add("@inscripcion_sindical", _inscripcion_sindical)
            cmd.Parameters.Add("@seguroVida_sindicato", _seguroVida_sindicato)
            cmd.Parameters.Add("@seguroVida_confianza", _seguroVida_confianza)
            cmd.Parameters.Add("@vales_despensa_Sp", _vales_despensa_Sp)
            cmd.Parameters.Add("@vales_despensa_Sc", _vales_despensa_Sc)
            cmd.Parameters.Add("@vales_despensa_Cp", _vales_despensa_Cp)
            cmd.Parameters.Add("@vales_despensa_Cc", _vales_despensa_Cc)
            cmd.Parameters.Add("@fondo_ahorro_Sp", _fondo_ahorro_Sp)
            cmd.Parameters.Add("@fondo_ahorro_Sc", _fondo_ahorro_Sc)
            cmd.Parameters.Add("@fondo_ahorro_Cp", _fondo_ahorro_Cp)
            cmd.Parameters.Add("@fondo_ahorro_Cc", _fondo_ahorro_Cc)
            cmd.Parameters.Add("@premio_puntual_Sp", _premio_puntual_Sp)
            cmd.Parameters.Add("@premio_puntual_Sc", _premio_puntual_Sc)
            cmd.Parameters.Add("@premio_puntual_Cp", _premio_puntual_Cp)
            cmd.Parameters.Add("@premio_puntual_Cc", _premio_puntual_Cc)
            cmd.Parameters.Add("@premio_asistencia_Sp", _premio_asistencia_Sp)
            cmd.Parameters.Add("@premio_asistencia_Sc", _premio_asistencia_Sc)
            cmd.Parameters.Add("@premio_asistencia_Cp", _premio_asistencia_Cp)
            cmd.Parameters.Add("@premio_asistencia_Cc", _premio_asistencia_Cc)
            cmd.Parameters.Add("@factor_subcidio", _factor_subcidio)
            cmd.Parameters.Add("@prima_dominical", _prima_dominical)
            cmd.Parameters.Add("@primaDom_automatica", _primaDom_automatica)
            cmd.Parameters.Add("@cuartos_extras", _cuartos_extras)
            cmd.Parameters.Add("@descuento_comedor", _descuento_comedor)
            cmd.Parameters.Add("@alimentos", _alimentos)
            cmd.Parameters.Add("@noPaga_fondo_Depto", _noPaga_fondo_Depto)
            cmd.Parameters.Add("@noPaga_fondo_Puesto", _noPaga_fondo_Puesto)
            cmd.Parameters.Add("@polizaSeguro_infonavit", _polizaSeguro_infonavit)
            cmd.Parameters.Add("@conceptos_2pSn", _conceptos_2pSn)
            cmd.Parameters.Add("@valor_2pSn", _2pSn_p)
            cmd.Parameters.Add("@conceptos_prevision", _conceptos_prevision)
            cmd.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            cmd.Parameters.Add("@pago_confianza", IIf(_pago_confianza, 1, 0))
            cmd.Parameters.Add("@tipo_corte_ause", _tipo_corte_ause)
            cmd.Parameters.Add("@tipo_corte_vaca", _tipo_corte_vaca)
            cmd.Parameters.Add("@tipo_corte_incap", _tipo_corte_incap)
            cmd.Parameters.Add("@CLAVE_FORMULARIO", _CLAVE_FORMULARIO)
            cmd.Parameters.Add("@noPaga_primaDominical_Depto", _noPaga_primaDominical_Depto)
            cmd.Parameters.Add("@noPaga_primaDominical_Puesto", _noPaga_primaDominical_Puesto)
            cmd.Parameters.Add("@noPaga_primaDominical_TT", _noPaga_primaDominical_TT)
            cmd.Parameters.Add("@conceptos_IETU", _conceptos_IETU)
            cmd.Parameters.Add("@valor_IETU", _valor_IETU)
            cmd.Parameters.Add("@tipo_cambio", _tipo_cambio)
            cmd.Parameters.Add("@tipo_prima_vacacional", _tipo_prima_vacacional)
            cmd.Parameters.Add("@dias_proyecta", _dias_proyecta)
            'Agregado 12/02/2019 (Proyeccion de Factores)
            cmd.Parameters.Add("@dias_aplica", _diasaplica)
            'Agregado 27/11/2019 (Proyeccion de Factores)
            cmd.Parameters.Add("@tipo_trabajador", _tipotrabajador)
            'Agregado 19/02/2020 (Proyeccion de pago vigencia de imss)
            cmd.Parameters.Add("@pago_vigencia", _pagovigencia)
            cmd.Parameters.Add("@ispt_proyecta", _isptproyectaperiodo)
            cmd.Parameters.Add("@paga_complemento_ptu", _PagoComplementoPTU)
            cmd.Parameters.Add("@importe_complemento_ptu", _ImporteComplementoPTU)
            ' PARAMETROS DE PERIODOS
            cmd.Parameters.Add("@trab_p_punt", _trab_p_punt.Trim())
            cmd.Parameters.Add("@trab_p_asis", _trab_p_asis.Trim())
            cmd.Parameters.Add("@modo_operacion", _modo_operacion.Trim())
            cmd.Parameters.Add("@socio_Activo", _SocioActivo.Trim())
            cmd.Parameters.Add("@socio_porcentaje", _SocioPorcentaje)
            cmd.Parameters.Add("@pago_sindical", _pago_sindical)
            cmd.Parameters.Add("@aplica_vaca_c", _aplica_vaca_c.Trim())
            cmd.Parameters.Add("@aplica_vaca_s", _aplica_vaca_s.Trim())
            cmd.Parameters.Add("@valesformapago", _ValesFormaPago)
            cmd.Parameters.Add("@aplica_integridad", _aplica_integridad.Trim())
            cmd.Parameters.Add("@subsidio_incap", _subsidio_incap)
            ' _frecuencia_primavac goes out as @frecuencia_prima.
            cmd.Parameters.Add("@frecuencia_prima", _frecuencia_primavac.Trim)
            ' Trim written without parentheses is the same call as Trim(). The Nothing rule above
            ' applies to these fields too.
            cmd.Parameters.Add("@Aplica_Consn", _Aplica_Consn.Trim)
            ' Only InsertParamtros2 sends @FiniBaja. InsertParamtrosProyeccion stops at
            ' @Aplica_Consn and never reads _FiniBaja.
            cmd.Parameters.Add("@FiniBaja", _FiniBaja.Trim)
            ' A single autocommit call, as in InsertParamtros, with the same swallowed failure
            ' path.
            intAffected = cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertParamtros2 : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Sends the InsertParamtros2 set without _FiniBaja. It adds the year, minimum wage, salary
    ''' raise, pay days, staffing, payroll type, UMA and contract type. Failures are shown and
    ''' swallowed.
    ''' </summary>
    Public Sub InsertParamtrosProyeccion()
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim intAffected As Integer

        Try

            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlClient.SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            ' Shares InsertParamtros2's parameter list up to @Aplica_Consn, then appends the year
            ' and projection values at the end. It goes to its own procedure, so the two lists
            ' must be kept in step by hand.
            cmd.CommandText = "sp_CLS_PARAMETROS_InsertParametrosProyeccion_"
            cmd.Parameters.Add("@CLAVE_COMPANIA", _CLAVE_COMPANIA)
            cmd.Parameters.Add("@CLAVE_SUCURSAL", _CLAVE_SUCURSAL)
            cmd.Parameters.Add("@SINDICALIZADOS", _SINDICALIZADOS)
            cmd.Parameters.Add("@cuota_sindical_c", _cuota_sindical_c)
            cmd.Parameters.Add("@cuota_sindical_p", _cuota_sindical_p)
            cmd.Parameters.Add("@inscripcion_sindical", _inscripcion_sindical)
            cmd.Parameters.Add("@seguroVida_sindicato", _seguroVida_sindicato)
            cmd.Parameters.Add("@seguroVida_confianza", _seguroVida_confianza)
            cmd.Parameters.Add("@vales_despensa_Sp", _vales_despensa_Sp)
            cmd.Parameters.Add("@vales_despensa_Sc", _vales_despensa_Sc)
            cmd.Parameters.Add("@vales_despensa_Cp", _vales_despensa_Cp)
            cmd.Parameters.Add("@vales_despensa_Cc", _vales_despensa_Cc)
            cmd.Parameters.Add("@fondo_ahorro_Sp", _fondo_ahorro_Sp)
            cmd.Parameters.Add("@fondo_ahorro_Sc", _fondo_ahorro_Sc)
            cmd.Parameters.Add("@fondo_ahorro_Cp", _fondo_ahorro_Cp)
            cmd.Parameters.Add("@fondo_ahorro_Cc", _fondo_ahorro_Cc)
            cmd.Parameters.Add("@premio_puntual_Sp", _premio_puntual_Sp)
            cmd.Parameters.Add("@premio_puntual_Sc", _premio_puntual_Sc)
            cmd.Parameters.Add("@premio_puntual_Cp", _premio_puntual_Cp)
            cmd.Parameters.Add("@premio_puntual_Cc", _premio_puntual_Cc)
            cmd.Parameters.Add("@premio_asistencia_Sp", _premio_asistencia_Sp)
            cmd.Parameters.Add("@premio_asistencia_Sc", _premio_asistencia_Sc)
            cmd.Parameters.Add("@premio_asistencia_Cp", _premio_asistencia_Cp)
            cmd.Parameters.Add("@premio_asistencia_Cc", _premio_asistencia_Cc)
            cmd.Parameters.Add("@factor_subcidio", _factor_subcidio)
            cmd.Parameters.Add("@prima_dominical", _prima_dominical)
            cmd.Parameters.Add("@primaDom_automatica", _primaDom_automatica)
            cmd.Parameters.Add("@cuartos_extras", _cuartos_extras)
            cmd.Parameters.Add("@descuento_comedor", _descuento_comedor)
            cmd.Parameters.Add("@alimentos", _alimentos)
            cmd.Parameters.Add("@noPaga_fondo_Depto", _noPaga_fondo_Depto)
            cmd.Parameters.Add("@noPaga_fondo_Puesto", _noPaga_fondo_Puesto)
            cmd.Parameters.Add("@polizaSeguro_infonavit", _polizaSeguro_infonavit)
            cmd.Parameters.Add("@conceptos_2pSn", _conceptos_2pSn)
            cmd.Parameters.Add("@valor_2pSn", _2pSn_p)
            cmd.Parameters.Add("@conceptos_prevision", _conceptos_prevision)
            cmd.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            cmd.Parameters.Add("@pago_confianza", IIf(_pago_confianza, 1, 0))
            cmd.Parameters.Add("@tipo_corte_ause", _tipo_corte_ause)
            cmd.Parameters.Add("@tipo_corte_vaca", _tipo_corte_vaca)
            cmd.Parameters.Add("@tipo_corte_incap", _tipo_corte_incap)
            cmd.Parameters.Add("@CLAVE_FORMULARIO", _CLAVE_FORMULARIO)
            cmd.Parameters.Add("@noPaga_primaDominical_Depto", _noPaga_primaDominical_Depto)
            cmd.Parameters.Add("@noPaga_primaDominical_Puesto", _noPaga_primaDominical_Puesto)
            cmd.Parameters.Add("@noPaga_primaDominical_TT", _noPaga_primaDominical_TT)
            cmd.Parameters.Add("@conceptos_IETU", _conceptos_IETU)
            cmd.Parameters.Add("@valor_IETU", _valor_IETU)
            cmd.Parameters.Add("@tipo_cambio", _tipo_cambio)
            cmd.Parameters.Add("@tipo_prima_vacacional", _tipo_prima_vacacional)
            cmd.Parameters.Add("@dias_proyecta", _dias_proyecta)
            'Agregado 12/02/2019 (Proyeccion de Factores)
            cmd.Parameters.Add("@dias_aplica", _diasaplica)
            'Agregado 27/11/2019 (Proyeccion de Factores)
            cmd.Parameters.Add("@tipo_trabajador", _tipotrabajador)
            'Agregado 19/02/2020 (Proyeccion de pago vigencia de imss)
            cmd.Parameters.Add("@pago_vigencia", _pagovigencia)
            cmd.Parameters.Add("@ispt_proyecta", _isptproyectaperiodo)
            cmd.Parameters.Add("@paga_complemento_ptu", _PagoComplementoPTU)
            cmd.Parameters.Add("@importe_complemento_ptu", _ImporteComplementoPTU)
            ' PARAMETROS DE PERIODOS
            cmd.Parameters.Add("@trab_p_punt", _trab_p_punt.Trim())
            cmd.Parameters.Add("@trab_p_asis", _trab_p_asis.Trim())
            cmd.Parameters.Add("@modo_operacion", _modo_operacion.Trim())
            cmd.Parameters.Add("@socio_Activo", _SocioActivo.Trim())
            cmd.Parameters.Add("@socio_porcentaje", _SocioPorcentaje)
            cmd.Parameters.Add("@pago_sindical", _pago_sindical)
            cmd.Parameters.Add("@aplica_vaca_c", _aplica_vaca_c.Trim())
            cmd.Parameters.Add("@aplica_vaca_s", _aplica_vaca_s.Trim())
            cmd.Parameters.Add("@valesformapago", _ValesFormaPago)
            cmd.Parameters.Add("@aplica_integridad", _aplica_integridad.Trim())
            cmd.Parameters.Add("@subsidio_incap", _subsidio_incap)
            cmd.Parameters.Add("@frecuencia_prima", _frecuencia_primavac.Trim)
            cmd.Parameters.Add("@Aplica_Consn", _Aplica_Consn.Trim)
            ' The Strings in this block are trimmed, so _Personal, _AplicaStaffing, _TipoNomina,
            ' _AplicaUMA and _TipoContrato must be set before the call.
            cmd.Parameters.Add("@EJERCICIO", _Ejercicio)
            ' The numeric projection fields are sent without conversion, so their SQL types follow
            ' their .NET types as described in InsertParamtros.
            cmd.Parameters.Add("@SALMIN", _SalMin)
            cmd.Parameters.Add("@PERSONAL", _Personal.Trim())
            cmd.Parameters.Add("@AUMENTO_SUELDO", _AumentoSueldo)
            cmd.Parameters.Add("@DIAS_PAGO", _DiasPago)
            cmd.Parameters.Add("@APLICASTAFFING", _AplicaStaffing.Trim())
            cmd.Parameters.Add("@VALORSTAFFING", _ValorStaffing)
            cmd.Parameters.Add("@TIPONOMINA", _TipoNomina.Trim())
            cmd.Parameters.Add("@APLICAUMA", _AplicaUMA.Trim())
            cmd.Parameters.Add("@AUMENTO_UMA", _AumentoUMA)
            cmd.Parameters.Add("@TIPO_CONTRATO", _TipoContrato.Trim())
            ' Runs once in autocommit mode. If it fails, the Catch shows the message and nothing
            ' is retried.
            intAffected = cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertParamtrosProyeccion : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes one audit-log row from the _bita_ fields. As in the other inserts, a failure only
    ''' shows a message box.
    ''' </summary>
    Public Sub InsertBitacoraUsuarios()
        ' Unlike the settings inserts, this method sends no company, branch or global user values.
        ' The user recorded is whatever _bita_usuario holds.
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim intAffected As Integer

        Try

            ' This connection string comes from a different setting than the
            ' gCONFIG.CONN_STRING_SIST used by the other methods, and it is trimmed first. The log
            ' can therefore sit in a different database from the settings.
            cnn = New SqlClient.SqlConnection(PROCNASA.GLOBAL.CONFIG.SystemConnectionString.Trim)
            ' Opens with the trimmed string. A bad or unreachable setting is caught like any other
            ' error, and no log row is written.
            cnn.Open()

            cmd = New SqlClient.SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_PARAMETROS_InsertBitacoraUsuarios_"
            ' _bita_fecha is passed untrimmed, so its SQL type follows its own .NET type. The
            ' other five values are trimmed first, and any of them left as Nothing throws before
            ' the procedure runs.
            cmd.Parameters.Add("@FECHA", _bita_fecha)
            ' The time is sent as separate text rather than being combined with @FECHA, so the
            ' procedure receives the date and the time as two values.
            cmd.Parameters.Add("@HORA", _bita_hora.Trim)
            cmd.Parameters.Add("@USUARIO", _bita_usuario.Trim)
            cmd.Parameters.Add("@EJECUTA", _bita_ejecuta.Trim)
            cmd.Parameters.Add("@DESCRIPCION", _bita_descripcion.Trim)
            cmd.Parameters.Add("@NOMBRE_PC", _bita_nombrepc.Trim)

            ' This insert commits on its own connection, apart from any write made to the settings
            ' database by the other methods.
            intAffected = cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertBitacoraUsuarios : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try

    End Sub


End Class
End Namespace
