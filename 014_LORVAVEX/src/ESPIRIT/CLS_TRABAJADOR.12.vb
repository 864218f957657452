' Saves a worker's record and related events to SQL Server by calling one stored procedure per
' operation. The four private Insert methods send sections of the worker held in the class's own
' fields: payroll, social-security and housing credit, extra personal data, and pension. The
' public methods take most of their data as arguments and add movements, absences, vacations, a
' photo or requirement documents, mostly keyed by the _CLAVE_TRABAJADOR field. Every method opens
' its own connection from gCONFIG.CONN_STRING_SIST, runs a single command and closes it in
' Finally, so no connection or transaction is shared between calls. Errors are not rethrown: each
' method shows a message box prefixed with its own name and then returns normally.
Imports System.Data.SqlClient
Imports System.IO

Namespace ESPIRIT
Partial Public Class CLS_TRABAJADOR

    ''' <summary>
    ''' Sends the payroll section of the current worker, read entirely from class fields, so
    ''' _CLAVE_TRABAJADOR and the other fields must be filled before the call. As a Sub it reports
    ''' failure only through the message box, and the affected-row count stored in Ok is not passed
    ''' back to the caller.
    ''' </summary>
    Private Sub InsertDatosNomina()

        Dim Ok As Integer
        Dim ConnText As SqlClient.SqlConnection
        Dim ComText As SqlClient.SqlCommand

        Try

            ConnText = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ConnText.Open()
            ComText = New SqlClient.SqlCommand
            ComText.Connection = ConnText
            ' CommandTimeout is measured in seconds, so long procedures can run far past the
            ' 30-second SqlCommand default before timing out.
            ComText.CommandTimeout = 30000
            ComText.CommandType = CommandType.StoredProcedure
            ComText.CommandText = "sp_CAP_InsertTrabajadorDatosNomina_"
            ComText.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ComText.Parameters.Add("@rfc", _rfc)
            ComText.Parameters.Add("@comisiones", _comisiones)
            ComText.Parameters.Add("@cuenta_banco", _cta_bancaria)
            ComText.Parameters.Add("@CLAVE_TURNO", _CLAVE_TURNO)
            ComText.Parameters.Add("@control_interno", _control_interno)
            ComText.Parameters.Add("@descanso1", _descanso1)
            ComText.Parameters.Add("@descanso2", _descanso2)
            ComText.Parameters.Add("@CLAVE_NOMINA", _CLAVE_NOMINA)
            ComText.Parameters.Add("@tipo_pago", _tipo_pago)
            ComText.Parameters.Add("@ptu", _ptu)
            ComText.Parameters.Add("@cuota_sindical", _cuota_sindical)
            ' This procedure and ActualizaMovimientoPensiones send the user's Login as @USUARIO;
            ' every other procedure here that takes @USUARIO receives Iniciales instead.
            ComText.Parameters.Add("@USUARIO", gUSUARIO.Login)
            ComText.Parameters.Add("@BANCO", _clave_banco)
            ' Trim needs both card fields to be non-Nothing. If either is Nothing, the exception
            ' is raised while parameters are still being added, so the procedure never runs and
            ' only the message box appears.
            ComText.Parameters.Add("@numero_tarjeta", _numero_tarjeta.Trim)
            ComText.Parameters.Add("@CLABE", _CLABE.Trim)
            ComText.Parameters.Add("@REGIMEN", _Regimen)
            Ok = ComText.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("InsertDatosNomina : " & ex.Message)
        Finally
            ' Each reference is tested because a failure in the constructor or in Open leaves the
            ' later variables Nothing. Closing before disposing releases the connection the same
            ' way on success and on failure.
            If ConnText IsNot Nothing Then ConnText.Close()
            If ComText IsNot Nothing Then ComText.Dispose()
            If ConnText IsNot Nothing Then ConnText.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Sends the social-security and housing-credit section of the current worker from class
    ''' fields, using the same connection and error pattern as InsertDatosNomina.
    ''' </summary>
    Private Sub InsertDatosImssInfonavit()

        Dim Ok As Integer
        Dim ConnText As SqlClient.SqlConnection
        Dim ComText As SqlClient.SqlCommand

        Try

            ConnText = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ConnText.Open()
            ComText = New SqlClient.SqlCommand
            ComText.Connection = ConnText
            ComText.CommandTimeout = 30000
            ComText.CommandType = CommandType.StoredProcedure
            ComText.CommandText = "sp_CAP_InsertTrabajadorDatosImssInfonavit_"
            ComText.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ComText.Parameters.Add("@afiliacion", _afiliacion)
            ComText.Parameters.Add("@curp", _curp)
            ComText.Parameters.Add("@afore", _afore)
            ComText.Parameters.Add("@aportacion_adicional", _aportacion_voluntaria)
            ComText.Parameters.Add("@tipo_contrato", _tipo_contratacion)
            ComText.Parameters.Add("@semana_reducida", _semana_reducida)
            ComText.Parameters.Add("@folio_credito", _folio_credito)
            ' #12:00:00 AM# is the default Date value, so an unset credit start date reaches the
            ' procedure as NULL rather than as that default date. IIf returns Object, so the
            ' parameter holds either DBNull or a boxed Date.
            ComText.Parameters.Add("@fecha_inicio_credito", IIf(_fecha_inicio_credito = #12:00:00 AM#, DBNull.Value, _fecha_inicio_credito))
            ComText.Parameters.Add("@valor_credito", _porciento_credito_info)
            ComText.Parameters.Add("@valor_bimestral", _porciento_credito_bim)
            ComText.Parameters.Add("@fecha_otorgamiento", IIf(_fecha_otorga_info = #12:00:00 AM#, DBNull.Value, _fecha_otorga_info))
            ComText.Parameters.Add("@unidad_medica", _unidad_medica)
            ComText.Parameters.Add("@tipo_credito", _tipo_credito_info)
            ComText.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            ' _tipo_jornada must be non-Nothing for Trim. The other fields in this method are sent
            ' as they are.
            ComText.Parameters.Add("@TIPOJORNADA", _tipo_jornada.Trim)
            Ok = ComText.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("InsertDatosImssInfonavit : " & ex.Message)
        Finally
            If ConnText IsNot Nothing Then ConnText.Close()
            If ComText IsNot Nothing Then ComText.Dispose()
            If ConnText IsNot Nothing Then ConnText.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Sends the remaining personal and administrative fields of the worker, including up to four
    ''' beneficiaries with their percentages, and the company key taken from _CLAVE_COMPANIA.
    ''' </summary>
    Private Sub InsertDatosExtras()
        Dim Ok As Integer
        Dim ConnText As SqlClient.SqlConnection
        Dim ComText As SqlClient.SqlCommand

        Try

            ConnText = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ConnText.Open()
            ComText = New SqlClient.SqlCommand
            ComText.Connection = ConnText
            ComText.CommandTimeout = 30000
            ComText.CommandType = CommandType.StoredProcedure
            ComText.CommandText = "sp_CAP_InsertTrabajadorDatosExtras_"
            ComText.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ComText.Parameters.Add("@calcular_nomina", _calcular_nomina)
            ' The same default-date rule applies to all three dates in this method,
            ' _tarjeta_salud, _vencimiento_fm3 and _vencimiento_fm2: an unset one is sent as NULL.
            ComText.Parameters.Add("@tarjeta_salud", IIf(_tarjeta_salud = #12:00:00 AM#, DBNull.Value, _tarjeta_salud))
            ComText.Parameters.Add("@induccion", _induccion)
            ComText.Parameters.Add("@locker", _locker)
            ComText.Parameters.Add("@referencia", _referencia)
            ComText.Parameters.Add("@vencimiento_fm3", IIf(_vencimiento_fm3 = #12:00:00 AM#, DBNull.Value, _vencimiento_fm3))
            ComText.Parameters.Add("@llamar_accidente", _llamar_accidente)
            ComText.Parameters.Add("@telefono_accidente", _telefono_accidente)
            ComText.Parameters.Add("@tipo_sangre", _tipo_sangre)
            ComText.Parameters.Add("@puntuacion", _puntuacion)
            ' In VB, a String compared with = Nothing is true for both Nothing and "", so either
            ' becomes "" and only a non-empty name is trimmed. This keeps Trim from being called
            ' on Nothing; for example, "  abc " is sent as "abc".
            ComText.Parameters.Add("@beneficiario1", If(_beneficiario1 = Nothing, "", _beneficiario1.Trim))
            ComText.Parameters.Add("@porcentaje1", _porcentaje1)
            ComText.Parameters.Add("@beneficiario2", If(_beneficiario2 = Nothing, "", _beneficiario2.Trim))
            ComText.Parameters.Add("@porcentaje2", _porcentaje2)
            ComText.Parameters.Add("@beneficiario3", If(_beneficiario3 = Nothing, "", _beneficiario3.Trim))
            ComText.Parameters.Add("@porcentaje3", _porcentaje3)
            ComText.Parameters.Add("@beneficiario4", If(_beneficiario4 = Nothing, "", _beneficiario4.Trim))
            ComText.Parameters.Add("@porcentaje4", _porcentaje4)
            ComText.Parameters.Add("@vencimiento_fm2", IIf(_vencimiento_fm2 = #12:00:00 AM#, DBNull.Value, _vencimiento_fm2))
            ComText.Parameters.Add("@desplazado", _desplazado)
            ComText.Parameters.Add("@OMITECALCULO", _omitecalculo)
            ComText.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            ComText.Parameters.Add("@VIG_TARJETA", _vig_tarjeta)
            ' Unlike the beneficiary names, the company key and the e-mail are trimmed without a
            ' Nothing guard, so both must be set.
            ComText.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)
            ComText.Parameters.Add("@correo_electronico", _correo_electronico.Trim)
            Ok = ComText.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("InsertDatosExtras : " & ex.Message)
        Finally
            If ConnText IsNot Nothing Then ConnText.Close()
            If ComText IsNot Nothing Then ComText.Dispose()
            If ConnText IsNot Nothing Then ConnText.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Sends the pension section of the current worker from class fields. Both pension dates follow
    ''' the same default-date-to-NULL rule as the other sections.
    ''' </summary>
    Private Sub InsertDatosPension()

        Dim Ok As Integer
        Dim ConnText As SqlClient.SqlConnection
        Dim ComText As SqlClient.SqlCommand

        Try

            ConnText = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ConnText.Open()
            ComText = New SqlClient.SqlCommand
            ComText.Connection = ConnText
            ComText.CommandTimeout = 30000
            ComText.CommandType = CommandType.StoredProcedure
            ComText.CommandText = "sp_CAP_InsertTrabajadorDatosPension_ "
            ComText.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ComText.Parameters.Add("@oficio_pension", _oficio_pension)
            ComText.Parameters.Add("@inicio_pension", IIf(_inicio_pension = #12:00:00 AM#, DBNull.Value, _inicio_pension))
            ComText.Parameters.Add("@valor_pension", _valor_pension)
            ComText.Parameters.Add("@otorga_pension", IIf(_otorga_pension = #12:00:00 AM#, DBNull.Value, _otorga_pension))
            ComText.Parameters.Add("@tipo_pension", _tipo_pension)
            ComText.Parameters.Add("@tratamiento_pension", _tratamiento_pension)
            ComText.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            Ok = ComText.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("InsertDatosPension : " & ex.Message)
        Finally
            If ConnText IsNot Nothing Then ConnText.Close()
            If ComText IsNot Nothing Then ComText.Dispose()
            If ConnText IsNot Nothing Then ConnText.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Uploads an image file as the worker's photo and then deletes the file from disk. A missing
    ''' file skips both the read and the database call, and the file is removed in Finally, so it is
    ''' deleted even when the upload fails.
    ''' </summary>
    Public Function InsertFotografia(ByVal FileName As String) As Integer

        Dim FileStream As Stream
        Dim FileData() As Byte
        Dim ReadData As Integer

        Dim ConnText As SqlClient.SqlConnection
        Dim ComText As SqlClient.SqlCommand

        Try

            If File.Exists(FileName) Then

                FileStream = New System.IO.FileStream(FileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                ' VB array bounds are inclusive, so ReDim to Length - 1 gives exactly Length
                ' bytes. For example, a 2048-byte file gives indices 0 to 2047.
                ReDim FileData(FileStream.Length - 1)
                ReadData = FileStream.Read(FileData, 0, FileData.Length)
                ' The stream is closed before the database work so the Kill in Finally can delete
                ' the file.
                FileStream.Close()

                ConnText = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                ConnText.Open()
                ComText = New SqlClient.SqlCommand
                ComText.Connection = ConnText
                ComText.CommandTimeout = 30000
                ComText.CommandType = CommandType.StoredProcedure
                ComText.CommandText = "sp_CAP_InsertTrabajadorFotografia_ "
                ComText.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
                ' The photo bytes go through an explicitly Image-typed parameter, while the worker
                ' key uses the Add(name, value) overload, which infers its type from the value.
                Dim Parm As New SqlClient.SqlParameter("@foto", SqlDbType.Image)
                Parm.Value = FileData
                ComText.Parameters.Add(Parm)

                ReadData = ComText.ExecuteNonQuery

            End If

        Catch ex As Exception
            MessageBox.Show("InsertFotografia : " & ex.Message)

        Finally
            If ConnText IsNot Nothing Then ConnText.Close()
            If ComText IsNot Nothing Then ComText.Dispose()
            If ConnText IsNot Nothing Then ConnText.Dispose()
            ' Kill runs whenever the file still exists, which makes this method the owner of the
            ' file's lifetime. Callers should pass a copy they no longer need.
            If File.Exists(FileName) Then Kill(FileName)
        End Try

        Return InsertFotografia

    End Function

    ''' <summary>
    ''' Stores a requirement document for the worker and company given as arguments rather than
    ''' taken from fields. It sends both the trimmed path and the file bytes under NumCampo. Unlike
    ''' InsertFotografia, this method leaves the file on disk.
    ''' </summary>
    Public Function InsertDocumentoRequisitos(ByVal NumCampo As Integer, ByVal CveTrab As String, ByVal CveEmpresa As String, ByVal FileName As String) As Integer

        Dim FileStream As Stream
        Dim FileData() As Byte
        Dim ReadData As Integer

        Dim ConnText As SqlClient.SqlConnection
        Dim ComText As SqlClient.SqlCommand

        Try

            If File.Exists(FileName) Then

                FileStream = New System.IO.FileStream(FileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                ' Same inclusive-bound sizing as in InsertFotografia, so the whole file is held in
                ' memory before it is sent.
                ReDim FileData(FileStream.Length - 1)
                ReadData = FileStream.Read(FileData, 0, FileData.Length)
                FileStream.Close()

                ConnText = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                ConnText.Open()
                ComText = New SqlClient.SqlCommand
                ComText.Connection = ConnText
                ComText.CommandTimeout = 30000
                ComText.CommandType = CommandType.StoredProcedure
                ComText.CommandText = "sp_CAP_InsertTrabajadorDocumentoRequisito_"
                ComText.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
                ComText.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
                ComText.Parameters.Add("@ruta", FileName.Trim)
                ComText.Parameters.Add("@numcampo", NumCampo)
                Dim Parm As New SqlClient.SqlParameter("@documento", SqlDbType.Image)
                Parm.Value = FileData
                ComText.Parameters.Add(Parm)
                ' ExecuteScalar returns the first column of the first row, converted implicitly to
                ' Integer; a procedure that returns no row gives Nothing, which converts to 0.
                ReadData = ComText.ExecuteScalar

            End If

        Catch ex As Exception
            MessageBox.Show("InsertDocumentoRequisitos : " & ex.Message)

        Finally
            If ConnText IsNot Nothing Then ConnText.Close()
            If ComText IsNot Nothing Then ComText.Dispose()
            If ConnText IsNot Nothing Then ConnText.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Calls the delete procedure with the same trimmed worker key, trimmed company key and
    ''' NumCampo that InsertDocumentoRequisitos sends, but without a path or any bytes. The
    ''' FileStream, FileData and ReadData declarations are not used here apart from ReadData, which
    ''' takes the scalar result.
    ''' </summary>
    Public Function BorraDocumentoRequisitos(ByVal NumCampo As Integer, ByVal CveTrab As String, ByVal CveEmpresa As String) As Integer

        Dim FileStream As Stream
        Dim FileData() As Byte
        Dim ReadData As Integer

        Dim ConnText As SqlClient.SqlConnection
        Dim ComText As SqlClient.SqlCommand

        Try

            ConnText = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ConnText.Open()
            ComText = New SqlClient.SqlCommand
            ComText.Connection = ConnText
            ComText.CommandTimeout = 30000
            ComText.CommandType = CommandType.StoredProcedure
            ComText.CommandText = "sp_CAP_BorraTrabajadorDocumentoRequisito_"
            ComText.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            ComText.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            ComText.Parameters.Add("@numcampo", NumCampo)
            ReadData = ComText.ExecuteScalar

        Catch ex As Exception
            MessageBox.Show("BorraDocumentoRequisitos : " & ex.Message)

        Finally
            If ConnText IsNot Nothing Then ConnText.Close()
            If ComText IsNot Nothing Then ComText.Dispose()
            If ConnText IsNot Nothing Then ConnText.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Records an affiliation movement for the worker in _CLAVE_TRABAJADOR with the company, dates
    ''' and four salary figures given. It returns the scalar the procedure produces. If TipoBaja and
    ''' Clasificacion are omitted, they are sent as empty strings, not NULL. On any exception the
    ''' message box is shown and the function ends without a Return, so the caller receives 0.
    ''' </summary>
    Public Function InsertMovimientoAfiliatorio(ByVal Empresa As String, ByVal Fecha As Date, ByVal FechaImss As Date, ByVal Tipo As String, ByVal SalarioDiario As Double, ByVal SalarioVariable As Double, ByVal SalarioIntegrado As Double, ByVal SalarioInfonavit As Double, ByVal CveCausaCambio As String, Optional ByVal TipoBaja As String = "", Optional ByVal Clasificacion As String = "") As Integer

        Dim ConnMov As SqlClient.SqlConnection
        Dim ComMov As SqlClient.SqlCommand

        Dim MovID As Integer

        Try

            ConnMov = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ConnMov.Open()
            ComMov = New SqlClient.SqlCommand
            ComMov.Connection = ConnMov
            ComMov.CommandTimeout = 30000
            ComMov.CommandType = CommandType.StoredProcedure
            ComMov.CommandText = "sp_CAP_InsertTrabajadorMovimiento_"
            ComMov.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ComMov.Parameters.Add("@fecha", Fecha)
            ComMov.Parameters.Add("@fecha_imss", FechaImss)
            ComMov.Parameters.Add("@tipo", Tipo)
            ComMov.Parameters.Add("@tipo_baja", TipoBaja)
            ComMov.Parameters.Add("@clasificacion", Clasificacion)
            ComMov.Parameters.Add("@salario_diario", SalarioDiario)
            ComMov.Parameters.Add("@salario_variable", SalarioVariable)
            ComMov.Parameters.Add("@salario_integrado", SalarioIntegrado)
            ComMov.Parameters.Add("@salario_infonavit", SalarioInfonavit)
            ComMov.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            ' CveCausaCambio and Empresa are trimmed, so both must be non-Nothing; otherwise the
            ' call fails before the procedure runs and returns 0.
            ComMov.Parameters.Add("@causacambio", CveCausaCambio.Trim)
            ComMov.Parameters.Add("@CLAVE_EMPRESA", Empresa.Trim)
            MovID = ComMov.ExecuteScalar

            ' Returning from inside Try still runs Finally, so the connection is closed before the
            ' value reaches the caller.
            Return MovID

        Catch ex As Exception
            MessageBox.Show("InsertMovimientoAfiliatorio : " & ex.Message)
        Finally
            If ConnMov IsNot Nothing Then ConnMov.Close()
            If ComMov IsNot Nothing Then ComMov.Dispose()
            If ConnMov IsNot Nothing Then ConnMov.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs the housing-credit movement procedure for the worker in _CLAVE_TRABAJADOR and the
    ''' company in _CLAVE_COMPANIA, passing Operacion and id through unchanged apart from the trim.
    ''' The dates are sent as given, so a default Date is not converted to NULL here as it is in the
    ''' Insert sections. It returns the procedure's scalar, or 0 after a failure.
    ''' </summary>
    Public Function ActualizaMovimientoInfonavit(ByVal Operacion As String, ByVal id As Integer, ByVal NumCred As String, ByVal FechaOtor As Date, ByVal FechaInicio As Date, ByVal TipoCred As Integer, ByVal FechaMov As Date, ByVal TipoMov As Integer, ByVal Valor As Double) As Integer

        Dim ConnMov As SqlClient.SqlConnection
        Dim ComMov As SqlClient.SqlCommand

        Dim MovID As Integer

        Try

            ConnMov = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ConnMov.Open()
            ComMov = New SqlClient.SqlCommand
            ComMov.Connection = ConnMov
            ComMov.CommandTimeout = 30000
            ComMov.CommandType = CommandType.StoredProcedure
            ComMov.CommandText = "sp_GRL_ActualizaMovimientosInfonavit_"
            ' Operacion, NumCred and _CLAVE_COMPANIA are trimmed and must therefore be
            ' non-Nothing.
            ComMov.Parameters.Add("@OPERACION", Operacion.Trim)
            ComMov.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ComMov.Parameters.Add("@ID", id)
            ComMov.Parameters.Add("@NUM_CRED", NumCred.Trim)
            ComMov.Parameters.Add("@FEC_OTOR", FechaOtor)
            ComMov.Parameters.Add("@FEC_INICIO", FechaInicio)
            ComMov.Parameters.Add("@TIP_CRED", TipoCred)
            ComMov.Parameters.Add("@FEC_MOV", FechaMov)
            ComMov.Parameters.Add("@TIP_MOV", TipoMov)
            ComMov.Parameters.Add("@VALOR", Valor)
            ComMov.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            ComMov.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)
            MovID = ComMov.ExecuteScalar

            Return MovID

        Catch ex As Exception
            MessageBox.Show("ActualizaMovimientoInfonavit : " & ex.Message)
        Finally
            If ConnMov IsNot Nothing Then ConnMov.Close()
            If ComMov IsNot Nothing Then ComMov.Dispose()
            If ConnMov IsNot Nothing Then ConnMov.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same shape as ActualizaMovimientoInfonavit but for pension movements. It adds Tipo,
    ''' Tratamiento and an untrimmed Beneficiario, and it sends the trimmed Login instead of
    ''' Iniciales as the user.
    ''' </summary>
    Public Function ActualizaMovimientoPensiones(ByVal Operacion As String, ByVal id As Integer, ByVal NumOfi As String, ByVal FechaOtor As Date, ByVal FechaInicio As Date, ByVal Tipo As Integer, ByVal Tratamiento As Integer, ByVal Valor As Double, ByVal Beneficiario As String) As Integer

        Dim ConnMov As SqlClient.SqlConnection
        Dim ComMov As SqlClient.SqlCommand

        Dim MovID As Integer

        Try

            ConnMov = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ConnMov.Open()
            ComMov = New SqlClient.SqlCommand
            ComMov.Connection = ConnMov
            ComMov.CommandTimeout = 30000
            ComMov.CommandType = CommandType.StoredProcedure
            ComMov.CommandText = "sp_GRL_ActualizaMovimientosPensionesAli_"
            ComMov.Parameters.Add("@OPERACION", Operacion.Trim)
            ComMov.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ComMov.Parameters.Add("@ID", id)
            ComMov.Parameters.Add("@NUM_OFI", NumOfi.Trim)
            ComMov.Parameters.Add("@FEC_OTOR", FechaOtor)
            ComMov.Parameters.Add("@FEC_INICIO", FechaInicio)
            ComMov.Parameters.Add("@TIPO", Tipo)
            ComMov.Parameters.Add("@TRATAMIENTO", Tratamiento)
            ComMov.Parameters.Add("@VALOR", Valor)
            ComMov.Parameters.Add("@BENEFICIARIO", Beneficiario)
            ComMov.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            ComMov.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)
            ' The scalar result is converted to Integer and returned; after an exception the
            ' function falls through and yields 0.
            MovID = ComMov.ExecuteScalar

            Return MovID

        Catch ex As Exception
            MessageBox.Show("ActualizaMovimientoPensiones : " & ex.Message)
        Finally
            If ConnMov IsNot Nothing Then ConnMov.Close()
            If ComMov IsNot Nothing Then ComMov.Dispose()
            If ConnMov IsNot Nothing Then ConnMov.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Records one absence of type Tipo on Fecha for the worker in _CLAVE_TRABAJADOR and the
    ''' company given by Empresa. It returns the procedure's scalar, or 0 if anything fails.
    ''' </summary>
    Public Function InsertAusentismo(ByVal Fecha As Date, ByVal Tipo As String, ByVal Empresa As String) As Integer

        Dim ConnMov As SqlClient.SqlConnection
        Dim ComMov As SqlClient.SqlCommand

        Dim MovID As Integer

        Try

            ConnMov = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ConnMov.Open()
            ComMov = New SqlClient.SqlCommand
            ComMov.Connection = ConnMov
            ComMov.CommandTimeout = 30000
            ComMov.CommandType = CommandType.StoredProcedure
            ComMov.CommandText = "sp_CAP_InsertTrabajadorAusentismo_"
            ComMov.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ComMov.Parameters.Add("@fecha", Fecha)
            ComMov.Parameters.Add("@CLAVE_AUSENTISMO", Tipo)
            ComMov.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            ComMov.Parameters.Add("@CLAVE_EMPRESA", Empresa.Trim)
            MovID = ComMov.ExecuteScalar

            Return MovID

        Catch ex As Exception
            MessageBox.Show("InsertAusentismo : " & ex.Message)
        Finally
            If ConnMov IsNot Nothing Then ConnMov.Close()
            If ComMov IsNot Nothing Then ComMov.Dispose()
            If ConnMov IsNot Nothing Then ConnMov.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Records a vacation period for the worker. The end date is derived locally, and the hire date
    ''' comes from class fields; everything else is taken from the arguments. It returns the
    ''' procedure's scalar, or 0 after a failure. Anticipadas, Periodo, CancelaDias, PagoDe and
    ''' CveEmpresa are trimmed and must be non-Nothing.
    ''' </summary>
    Public Function InsertVacaciones(ByVal FechaInicio As Date, ByVal Duracion As Integer, ByVal D1 As Integer, ByVal D2 As Integer, ByVal Antiguedad As Double, ByVal CveEmpresa As String, ByVal Anticipadas As String, ByVal Periodo As String, ByVal SaldoDias As Double, ByVal CancelaDias As String, ByVal PagoDe As String) As Integer

        Dim FechaFin As Date
        Dim FechaAlta As Date
        Dim Ok As Integer
        Dim ConnText As SqlClient.SqlConnection
        Dim ComText As SqlClient.SqlCommand

        Try
            ' The end date is inclusive: it is the start plus Duracion - 1 days. For example, a
            ' start on day 10 with Duracion 5 ends on day 14, and Duracion 1 ends on the start day
            ' itself.
            FechaFin = DateAdd(DateInterval.Day, Duracion - 1, FechaInicio)
            ' Comparing a Date with Nothing tests it against the default Date. So _fecha_ingreso
            ' is used when it has been set, and _fecha_alta is used otherwise.
            FechaAlta = IIf(_fecha_ingreso <> Nothing, _fecha_ingreso, _fecha_alta)

            ConnText = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ConnText.Open()
            ComText = New SqlClient.SqlCommand
            ComText.Connection = ConnText
            ComText.CommandTimeout = 30000
            ComText.CommandType = CommandType.StoredProcedure
            ComText.CommandText = "sp_CAP_InsertTrabajadorVacaciones_"
            ComText.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ComText.Parameters.Add("@fecha_i", FechaInicio)
            ComText.Parameters.Add("@duracion", Duracion)
            ComText.Parameters.Add("@fecha_f", FechaFin)
            ComText.Parameters.Add("@D1", D1)
            ComText.Parameters.Add("@D2", D2)
            ComText.Parameters.Add("@fecha_alta_ingreso", FechaAlta)
            ComText.Parameters.Add("@antiguedad", Antiguedad)
            ' The factor key is not an argument; it comes from the _tipo_factor field, so it must
            ' be loaded on this instance first.
            ComText.Parameters.Add("@CLAVE_FACTOR", _tipo_factor)
            ComText.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            ComText.Parameters.Add("@ANTICIPADAS", Anticipadas.Trim)
            ComText.Parameters.Add("@PERIODO", Periodo.Trim)
            ComText.Parameters.Add("@saldo_dias", SaldoDias)
            ComText.Parameters.Add("@cancelar_dias", CancelaDias.Trim)
            ComText.Parameters.Add("@PagoDe", PagoDe.Trim)

            ' ExecuteScalar's first value is converted implicitly to Integer before it is
            ' returned, and no row converts to 0.
            Ok = ComText.ExecuteScalar

            Return Ok

        Catch ex As Exception
            MessageBox.Show("InsertVacaciones : " & ex.Message)
        Finally
            If ConnText IsNot Nothing Then ConnText.Close()
            If ComText IsNot Nothing Then ComText.Dispose()
            If ConnText IsNot Nothing Then ConnText.Dispose()
        End Try

    End Function

End Class
End Namespace
