' Saves one worker's data to SQL Server by calling stored procedures, one method per group of data
' (hiring documents, payroll, IMSS/Infonavit, extras, pension, balances, movements, notes,
' position, department and branch history, physical deletion). Every method follows the same path:
' it opens its own connection from gCONFIG.CONN_STRING_SIST, builds a StoredProcedure command,
' adds named parameters, executes, and always closes and disposes in Finally. The private methods
' take their values from the class's own fields, such as _CLAVE_TRABAJADOR and _CLAVE_COMPANIA, so
' those fields must be loaded before a call. The public methods mostly take their values as
' arguments. Errors are shown in a message box and are not raised again, so the Functions return 0
' when they fail.
Namespace ESPIRIT
Partial Public Class CLS_TRABAJADOR

#Region "UPDATES: FACTORY"

    ''' <summary>
    ''' Sends the hiring-document flags for the worker and company held in _CLAVE_TRABAJADOR and
    ''' _CLAVE_COMPANIA in one procedure call. Each field is passed as it stands, and Add(name,
    ''' value) infers the SQL type from the field's .NET type.
    ''' </summary>
    Private Sub UpdateRequisitosContratacion()
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim RetVal As Integer

        Try
            ' Each method opens a fresh connection and no transaction is started here. Every
            ' procedure call therefore stands alone: if one call in a sequence fails, this code
            ' does not undo the calls that ran before it.
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            cm.Connection = cn
            ' CommandTimeout is measured in seconds, so 30000 allows about 8 hours 20 minutes
            ' (30000 / 3600 ≈ 8.33). A blocked procedure keeps the calling thread, and the UI that
            ' shows the message box, waiting that long.
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_ActualizaRequisitosContratacion_"

            ' With CommandType.StoredProcedure, SqlClient matches parameters to the procedure by
            ' name, not by position. Each string here must match the procedure's parameter name
            ' exactly, but the order of the Add calls does not matter.
            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            cm.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA)
            cm.Parameters.Add("@doc_acta", _doc_acta)
            cm.Parameters.Add("@doc_comprobante", _doc_comprobante)
            cm.Parameters.Add("@doc_credencial", _doc_credencial)
            cm.Parameters.Add("@doc_constancia", _doc_constancia)
            cm.Parameters.Add("@doc_imss", _doc_imss)
            cm.Parameters.Add("@doc_fotos", _doc_fotos)
            cm.Parameters.Add("@doc_curp", _doc_curp)
            cm.Parameters.Add("@doc_rfc", _doc_rfc)
            cm.Parameters.Add("@doc_tarjeta", _doc_tarjeta)
            cm.Parameters.Add("@doc_sinotarjeta", _doc_sinotarjeta)
            cm.Parameters.Add("@doc_croc", _doc_croc)
            cm.Parameters.Add("@doc_sinocroc", _doc_sinocroc)
            cm.Parameters.Add("@doc_antecedentes", _doc_antecedentes)
            cm.Parameters.Add("@doc_sinoantecedentes", _doc_sinoantecedentes)
            cm.Parameters.Add("@doc_cartilla", _doc_cartilla)
            cm.Parameters.Add("@doc_sinocartilla", _doc_sinocartilla)
            cm.Parameters.Add("@doc_licencia", _doc_licencia)
            cm.Parameters.Add("@doc_sinolicencia", _doc_sinolicencia)
            cm.Parameters.Add("@doc_retencion", _doc_retencion)
            cm.Parameters.Add("@doc_laborales", _doc_laborales)
            cm.Parameters.Add("@doc_nogravidez", _doc_nogravidez)
            cm.Parameters.Add("@doc_sinonogravidez", _doc_sinonogravidez)
            cm.Parameters.Add("@doc_induccion", _doc_induccion)
            cm.Parameters.Add("@doc_poliza", _doc_poliza)

            ' RetVal receives the affected-row count but is never read, so this method does not
            ' check whether any row changed.
            RetVal = cm.ExecuteNonQuery

        Catch ex As Exception
            ' After the message, the exception is swallowed and the Sub returns normally. A caller
            ' cannot tell success from failure.
            System.Windows.Forms.MessageBox.Show("UpdateRequisitosContratacion : " & ex.Message)
        Finally
            ' Finally runs on both the success path and the error path, so the connection goes
            ' back to the pool even when the procedure fails.
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes payroll settings (bank account, shift, rest days, payroll key, payment type, regime)
    ''' from the class fields. Unlike most other methods here, it identifies the user by Login
    ''' rather than Iniciales.
    ''' </summary>
    Private Sub UpdateDatosNomina()
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim RetVal As Integer

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_UpdateTrabajadorDatosNomina_"

            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            cm.Parameters.Add("@rfc", _rfc)
            cm.Parameters.Add("@comisiones", _comisiones)
            cm.Parameters.Add("@cuenta_banco", _cta_bancaria)
            cm.Parameters.Add("@CLAVE_TURNO", _CLAVE_TURNO)
            cm.Parameters.Add("@control_interno", _control_interno)
            cm.Parameters.Add("@descanso1", _descanso1)
            cm.Parameters.Add("@descanso2", _descanso2)

            cm.Parameters.Add("@CLAVE_NOMINA", _CLAVE_NOMINA)
            cm.Parameters.Add("@tipo_pago", _tipo_pago)
            cm.Parameters.Add("@ptu", _ptu)
            cm.Parameters.Add("@cuota_sindical", _cuota_sindical)
            ' @USUARIO gets the login here, while the IMSS, extras, pension, balance, movement and
            ' note methods send gUSUARIO.Iniciales instead.
            cm.Parameters.Add("@USUARIO", gUSUARIO.Login)
            cm.Parameters.Add("@BANCO", _clave_banco)
            ' Calling Trim requires _numero_tarjeta and _CLABE to be set. A Nothing value raises
            ' NullReferenceException before the procedure runs, so nothing is written and only the
            ' message box appears.
            cm.Parameters.Add("@numero_tarjeta", _numero_tarjeta.Trim)
            cm.Parameters.Add("@CLABE", _CLABE.Trim)
            cm.Parameters.Add("@REGIMEN", _Regimen)

            RetVal = cm.ExecuteNonQuery

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("UpdateDatosNomina : " & ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes social-security and housing-credit data from the class fields. Unset credit dates are
    ''' sent as NULL rather than as a date value.
    ''' </summary>
    Private Sub UpdateDatosImssInfonavit()
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim RetVal As Integer

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_UpdateTrabajadorDatosImssInfonavit_"

            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)

            cm.Parameters.Add("@afiliacion", _afiliacion)
            cm.Parameters.Add("@curp", _curp)
            cm.Parameters.Add("@afore", _afore)
            cm.Parameters.Add("@aportacion_adicional", _aportacion_voluntaria)
            cm.Parameters.Add("@tipo_contrato", _tipo_contratacion)
            cm.Parameters.Add("@semana_reducida", _semana_reducida)
            cm.Parameters.Add("@folio_credito", _folio_credito)
            ' #12:00:00 AM# is the default value of Date (DateTime.MinValue). If
            ' _fecha_inicio_credito was never set, DBNull goes to the database; any other date is
            ' sent unchanged. IIf evaluates both branches and returns Object, which is harmless
            ' here because both branches are plain values.
            cm.Parameters.Add("@fecha_inicio_credito", IIf(_fecha_inicio_credito = #12:00:00 AM#, System.DBNull.Value, _fecha_inicio_credito))
            cm.Parameters.Add("@valor_credito", _porciento_credito_info)
            cm.Parameters.Add("@valor_bimestral", _porciento_credito_bim)
            cm.Parameters.Add("@fecha_otorgamiento", IIf(_fecha_otorga_info = #12:00:00 AM#, System.DBNull.Value, _fecha_otorga_info))
            cm.Parameters.Add("@unidad_medica", _unidad_medica)
            cm.Parameters.Add("@tipo_credito", _tipo_credito_info)
            cm.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            ' _tipo_jornada must not be Nothing, because Trim is called on it before the command
            ' runs.
            cm.Parameters.Add("@TIPOJORNADA", _tipo_jornada.Trim)

            RetVal = cm.ExecuteNonQuery

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("UpdateDatosImssInfonavit : " & ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes miscellaneous worker data: health card, lockers, emergency contact, blood type, up to
    ''' four beneficiaries with percentages, FM2/FM3 expiry, calculation flags and email. Unset
    ''' dates become NULL, using the same default-Date check as the IMSS method.
    ''' </summary>
    Private Sub UpdateDatosExtras()
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim RetVal As Integer

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_UpdateTrabajadorDatosExtras_"

            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)

            cm.Parameters.Add("@calcular_nomina", _calcular_nomina)
            cm.Parameters.Add("@tarjeta_salud", IIf(_tarjeta_salud = #12:00:00 AM#, System.DBNull.Value, _tarjeta_salud))
            cm.Parameters.Add("@induccion", _induccion)
            cm.Parameters.Add("@locker", _locker)
            cm.Parameters.Add("@referencia", _referencia)
            cm.Parameters.Add("@vencimiento_fm3", IIf(_vencimiento_fm3 = #12:00:00 AM#, System.DBNull.Value, _vencimiento_fm3))
            cm.Parameters.Add("@llamar_accidente", _llamar_accidente)
            cm.Parameters.Add("@telefono_accidente", _telefono_accidente)
            cm.Parameters.Add("@tipo_sangre", _tipo_sangre)
            cm.Parameters.Add("@puntuacion", _puntuacion)

            ' In VB, comparing a String with = Nothing is True for both Nothing and "". Either
            ' case sends "", and only real text is trimmed, which keeps Trim away from a Nothing
            ' reference. For example, "  X  " is sent as "X", and Nothing is sent as "".
            cm.Parameters.Add("@beneficiario1", If(_beneficiario1 = Nothing, "", _beneficiario1.Trim))
            ' The percentages are passed unchanged. This method does not check their range or
            ' whether the four add up to any total.
            cm.Parameters.Add("@porcentaje1", _porcentaje1)
            cm.Parameters.Add("@beneficiario2", If(_beneficiario2 = Nothing, "", _beneficiario2.Trim))
            cm.Parameters.Add("@porcentaje2", _porcentaje2)
            cm.Parameters.Add("@beneficiario3", If(_beneficiario3 = Nothing, "", _beneficiario3.Trim))
            cm.Parameters.Add("@porcentaje3", _porcentaje3)
            cm.Parameters.Add("@beneficiario4", If(_beneficiario4 = Nothing, "", _beneficiario4.Trim))
            cm.Parameters.Add("@porcentaje4", _porcentaje4)
            cm.Parameters.Add("@vencimiento_fm2", IIf(_vencimiento_fm2 = #12:00:00 AM#, System.DBNull.Value, _vencimiento_fm2))
            cm.Parameters.Add("@desplazado", _desplazado)
            cm.Parameters.Add("@OMITECALCULO", _omitecalculo)
            cm.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            cm.Parameters.Add("@VIG_TARJETA", _vig_tarjeta)
            ' Unlike the beneficiary names, _correo_electronico is trimmed without a Nothing
            ' guard, so it must hold at least "" before this call.
            cm.Parameters.Add("@correo_electronico", _correo_electronico.Trim())

            RetVal = cm.ExecuteNonQuery

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("UpdateDatosExtras : " & ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes court-ordered pension data (order number, start and grant dates, value, type,
    ''' treatment). Both dates fall back to NULL when they still hold Date's default value.
    ''' </summary>
    Private Sub UpdateDatosPension()
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim RetVal As Integer

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_UpdateTrabajadorDatosPension_ "

            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)

            cm.Parameters.Add("@oficio_pension", _oficio_pension)
            cm.Parameters.Add("@inicio_pension", IIf(_inicio_pension = #12:00:00 AM#, System.DBNull.Value, _inicio_pension))
            cm.Parameters.Add("@valor_pension", _valor_pension)
            cm.Parameters.Add("@otorga_pension", IIf(_otorga_pension = #12:00:00 AM#, System.DBNull.Value, _otorga_pension))
            cm.Parameters.Add("@tipo_pension", _tipo_pension)
            cm.Parameters.Add("@tratamiento_pension", _tratamiento_pension)

            cm.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)

            RetVal = cm.ExecuteNonQuery

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("UpdateDatosPension : " & ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Sends only the worker key and the user's initials. Which balances are reset, and how, is
    ''' decided entirely inside the procedure.
    ''' </summary>
    Private Sub UpdateReiniciaSaldos()
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim RetVal As Integer

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CLS_TRABAJADOR_UpdateReiniciaSaldos_ "

            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            cm.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)

            RetVal = cm.ExecuteNonQuery

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("UpdateReiniciaSaldos : " & ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Sub

    Private Sub NoConservaSaldos(ByVal CveCon As String)
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim RetVal As Integer

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_NoConservarSaldoActivo_"

            cm.Parameters.Add("@CVEEMP", _CLAVE_COMPANIA.Trim)
            cm.Parameters.Add("@CVETRA", _CLAVE_TRABAJADOR.Trim)
            cm.Parameters.Add("@CVECON", CveCon.Trim)

            RetVal = cm.ExecuteNonQuery

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("UpdateReiniciaSaldos : " & ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Updates one affiliation movement, identified by IdMovimiento. Dates, type and salaries come
    ''' from the arguments; only the worker and company keys are read from fields.
    ''' </summary>
    Public Sub UpdateMovimientoAfiliatorio(ByVal IdMovimiento As Integer, ByVal Fecha As Date, ByVal FechaImss As Date, ByVal Tipo As String, ByVal SalarioDiario As Double, ByVal SalarioVariable As Double, ByVal SalarioIntegrado As Double, ByVal SalarioInfonavit As Double, Optional ByVal TipoBaja As String = "", Optional ByVal Clasificacion As String = "")
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim RetVal As Integer

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_UpdateTrabajadorMovimiento_ "

            cm.Parameters.Add("@ID_MOVIMIENTO", IdMovimiento)
            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR.Trim)
            cm.Parameters.Add("@fecha", Fecha)
            cm.Parameters.Add("@fecha_imss", FechaImss)
            cm.Parameters.Add("@tipo", Tipo)
            ' TipoBaja and Clasificacion default to "", so callers that leave them out send empty
            ' strings, not NULL.
            cm.Parameters.Add("@tipo_baja", TipoBaja)
            cm.Parameters.Add("@clasificacion", Clasificacion)
            cm.Parameters.Add("@salario_diario", SalarioDiario)
            cm.Parameters.Add("@salario_variable", SalarioVariable)
            cm.Parameters.Add("@salario_integrado", SalarioIntegrado)
            cm.Parameters.Add("@salario_infonavit", SalarioInfonavit)
            cm.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            cm.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)

            ' ExecuteScalar returns the first column of the first result row, converted to Integer
            ' here. The value is then discarded, since this is a Sub.
            RetVal = cm.ExecuteScalar()

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("UpdateMovimientoAfiliatorio : " & ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Updates a note by its ID alone; no worker or company key is sent. Nota and Nivel must not be
    ''' Nothing, because both are trimmed before sending.
    ''' </summary>
    Public Sub UpdateNota(ByVal IdNota As Integer, ByVal Nota As String, ByVal Nivel As String)
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim RetVal As Integer

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_UpdateTrabajadorNota_"

            cm.Parameters.Add("@ID_NOTA", IdNota)
            cm.Parameters.Add("@nota", Nota.Trim)
            cm.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            cm.Parameters.Add("@NIVEL", Nivel.Trim)

            RetVal = cm.ExecuteScalar()

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("UpdateNota : " & ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Updates one position-history record and returns the procedure's scalar result as an Integer.
    ''' For example, if the procedure selects 42, the method returns 42. If any step throws, the
    ''' message box appears and the function returns 0, the default Integer for a VB Function that
    ''' ends without Return.
    ''' </summary>
    Public Function UpdateMovimientoHistorialPuesto(IdRegistro As Integer, Fecha As Date, Puesto As String, CveEmpresa As String) As Integer
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim RetVal As Integer

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_UpdateTrabajadorHistorialPuesto_"

            cm.Parameters.Add("@ID_REGISTRO", IdRegistro)
            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ' A Fecha left at Date's default is stored as NULL rather than as that value.
            cm.Parameters.Add("@fecha", IIf(Fecha = #12:00:00 AM#, System.DBNull.Value, Fecha))
            cm.Parameters.Add("@CLAVE_PUESTO", Puesto)
            ' The login is trimmed here, while CLAVE_PUESTO receives Puesto untrimmed.
            cm.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)

            RetVal = cm.ExecuteScalar()

            ' Return inside Try still runs the Finally block before the value reaches the caller,
            ' so the connection is closed on this path too.
            Return RetVal
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("UpdateMovimientoHistorialPuesto : " & ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Function

    Public Function UpdateMovimientoHistorialDepto(IdRegistro As Integer, Fecha As Date, Puesto As String, CveEmpresa As String) As Integer
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim RetVal As Integer

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_UpdateTrabajadorHistorialDepartamento_"

            cm.Parameters.Add("@ID_REGISTRO", IdRegistro)
            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ' A default Fecha is again mapped to NULL.
            cm.Parameters.Add("@fecha", IIf(Fecha = #12:00:00 AM#, System.DBNull.Value, Fecha))
            cm.Parameters.Add("@CLAVE_DEPTO", Puesto)
            cm.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)

            RetVal = cm.ExecuteScalar()

            Return RetVal
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("UpdateMovimientoHistorialDepto : " & ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Function

    Public Function UpdateMovimientoHistorialSucursal(IdRegistro As Integer, Fecha As Date, Puesto As String, CveEmpresa As String) As Integer
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim RetVal As Integer

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_UpdateTrabajadorHistorialSucursal_"

            cm.Parameters.Add("@ID_REGISTRO", IdRegistro)
            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ' A default Fecha becomes NULL, as in the other history methods.
            cm.Parameters.Add("@fecha", IIf(Fecha = #12:00:00 AM#, System.DBNull.Value, Fecha))
            cm.Parameters.Add("@CLAVE_SUCURSAL", Puesto)
            cm.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)

            RetVal = cm.ExecuteScalar()

            Return RetVal
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("UpdateMovimientoHistorialSucursal : " & ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes an HR inventory movement by its ID only. No worker or company key is sent, so the ID
    ''' alone decides which row the procedure removes.
    ''' </summary>
    Public Sub DeleteMovimientoInventarioRH(IdRegistro As Integer)
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim RetVal As Integer

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAP_DeleteMovimientoInventarioRH_"

            cm.Parameters.Add("@ID_MOVIMIENTO", IdRegistro)
            ' The row count in RetVal is not checked. An ID that matches nothing completes
            ' silently, with no message.
            RetVal = cm.ExecuteNonQuery
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("DeleteMovimientoInventarioRH : " & ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Physically deletes the worker held in _CLAVE_TRABAJADOR and _CLAVE_COMPANIA, and returns the
    ''' count reported by ExecuteNonQuery.
    ''' </summary>
    Public Function BorradoFisico() As Integer
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim RetVal As Integer

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_PRO_BorradoFisicoDeTrabajador_"

            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            cm.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA)

            ' ExecuteNonQuery adds up the rows affected by the procedure's insert, update and
            ' delete statements. If it deletes one row from each of three tables, the result is 3.
            ' It returns -1 when the procedure suppresses counts with SET NOCOUNT ON.
            RetVal = cm.ExecuteNonQuery

            ' Callers receive 0 when an exception was caught, so a 0 cannot by itself separate
            ' "nothing deleted" from "failed".
            Return RetVal
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("BorradoFisico : " & ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Function

#End Region

End Class
End Namespace
