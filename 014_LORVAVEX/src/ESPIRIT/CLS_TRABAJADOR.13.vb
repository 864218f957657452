' Stores and checks records for one worker, identified by the instance's _CLAVE_TRABAJADOR, by
' calling stored procedures on the connection string in gCONFIG.CONN_STRING_SIST. Every method
' follows the same path: it opens its own connection, builds a stored-procedure command, binds the
' worker key, its arguments or instance fields and the current user from gUSUARIO, runs the
' command, and closes everything in Finally. No connection or transaction is shared between calls,
' so each call commits on its own. Errors are shown in a message box and not rethrown, so callers
' see 0 or False instead of an exception. Methods that read instance fields need those fields
' filled before the call.
Imports System.Data.SqlClient

Namespace ESPIRIT
Partial Public Class CLS_TRABAJADOR

#Region "ATRIBUTOS"
    'PROPIEDADES - ATRIBUTOS
    'datos personales





#End Region

#Region "METODOS"

    ''' <summary>
    ''' Records overtime, rest days and holidays for this worker in one period and week, and returns
    ''' the Integer the procedure selects. Returns 0 if anything fails.
    ''' </summary>
    Public Function InsertTiempoExtra(ByVal Periodo As String, ByVal Fecha As DateTime, ByVal Semana As Integer, ByVal Horas As Double, ByVal Descansos As Double, ByVal Festivos As Double) As Integer
        Dim conn As SqlConnection
        Dim command As SqlCommand

        Try
            ' A fresh connection is opened per call and released in Finally, so calls do not
            ' depend on each other's connection state.
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            command = New SqlCommand
            command.Connection = conn
            ' CommandTimeout is in seconds, so this value allows very long-running procedures
            ' before SqlClient gives up.
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CAP_InsertTrabajadorTiempoExtra_"

            ' The worker key comes from the instance, not from an argument, so the object must
            ' already hold the right worker before this is called.
            command.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            command.Parameters.Add("@CLAVE_PERIODO", Periodo)
            command.Parameters.Add("@fecha", Fecha)
            command.Parameters.Add("@semana", Semana)
            command.Parameters.Add("@tiempo_extra", Horas)
            command.Parameters.Add("@descansos", Descansos)
            command.Parameters.Add("@festivos", Festivos)


            ' Initials identify the user here. Some methods below send gUSUARIO.Login instead, so
            ' check which one a procedure expects before changing either.
            command.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)

            ' ExecuteScalar returns the first column of the first row. A missing row gives
            ' Nothing, which converts to 0. A DBNull value fails the Integer conversion and lands
            ' in the Catch.
            Dim i As Integer = command.ExecuteScalar()

            Return i

        Catch ex As Exception
            ' The exception is swallowed after the message, so the function reaches its end and
            ' returns the Integer default 0.
            MessageBox.Show("InsertTiempoExtra : " & ex.Message)
        Finally
            ' Runs whether or not Open or ExecuteScalar failed. The Nothing checks cover a failure
            ' before the connection or command was created.
            If conn IsNot Nothing Then conn.Close()
            If command IsNot Nothing Then command.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same flow as InsertTiempoExtra, but uses a company-specific procedure that also takes a
    ''' fixed-extra amount, an extras count and the company key. On failure it shows a message and
    ''' returns 0.
    ''' </summary>
    Public Function InsertTiempoExtraEmpresa(ByVal Periodo As String, ByVal Fecha As DateTime, ByVal Semana As Integer, ByVal Horas As Double, ByVal Descansos As Double, ByVal Festivos As Double, ByVal ExtraFijo As Double, ByVal CtosExtras As Double, ByVal CveEmpresa As String) As Integer
        Dim conn As SqlConnection
        Dim command As SqlCommand

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            command = New SqlCommand
            command.Connection = conn
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CAP_InsertTrabajadorTiempoExtraEmpresa_"

            command.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            command.Parameters.Add("@CLAVE_PERIODO", Periodo)
            command.Parameters.Add("@fecha", Fecha)
            command.Parameters.Add("@semana", Semana)
            command.Parameters.Add("@tiempo_extra", Horas)
            command.Parameters.Add("@descansos", Descansos)
            command.Parameters.Add("@festivos", Festivos)
            ' These two values exist only in the company variant. Callers switching from
            ' InsertTiempoExtra must supply them.
            command.Parameters.Add("@extrafijo", ExtraFijo)
            command.Parameters.Add("@ctosextra", CtosExtras)

            command.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            ' Trim strips padding from the company key. A Nothing CveEmpresa throws here, and the
            ' Catch reports it, so the method returns 0.
            command.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            Dim i As Integer = command.ExecuteScalar()

            Return i

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.InsertTiempoExtra : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If command IsNot Nothing Then command.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Asks the procedure whether a matching overtime record exists for this worker, period, week,
    ''' date and company, and returns its EXISTE flag. The amounts arrive as Integer here, unlike
    ''' the Double amounts of the insert methods, so fractional hours are lost before they reach
    ''' this call.
    ''' </summary>
    Public Function ValidaTiempoExtra(ByVal Periodo As String, ByVal Semana As Integer, ByVal CveEmpresa As String, ByVal Fecha As DateTime, ByVal HrsExt As Integer, ByVal Descanso As Integer, ByVal Festivos As Integer, ByVal ExtFijo As Integer, ByVal CtoExt As Integer) As Boolean
        Dim conn As SqlConnection
        Dim command As SqlCommand
        ' The table is created before the Try, so the Nothing check below always passes. An empty
        ' result is caught by the Rows.Count test.
        Dim dt As DataTable = New DataTable
        Dim Ctrl As Boolean
        Dim dr As DataRow


        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            command = New SqlCommand
            command.Connection = conn
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CAP_ValidaTiempoExtra_"

            command.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            command.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            command.Parameters.Add("@CLAVE_PERIODO", Periodo)
            command.Parameters.Add("@Fecha", Fecha)
            command.Parameters.Add("@semana", Semana)
            command.Parameters.Add("@HrsExt", HrsExt)
            command.Parameters.Add("@Descanso", Descanso)
            command.Parameters.Add("@Festivos", Festivos)
            command.Parameters.Add("@ExtFijo", ExtFijo)
            command.Parameters.Add("@CtoExt", CtoExt)


            ' The connection is already open, so Fill runs on it and does not close it. The
            ' Finally block still releases it.
            Dim da As SqlDataAdapter = New SqlDataAdapter(command)
            da.Fill(dt)

            ' Ctrl stays at its default False when the procedure returns no rows, so "no row" and
            ' "EXISTE = 0" give the same answer.
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    dr = dt.Rows(0)

                    ' IIf evaluates both branches, then converts the chosen value to Boolean on
                    ' assignment. For example, EXISTE = 1 gives True, EXISTE = 0 gives False, and
                    ' a NULL EXISTE becomes 0 and gives False.
                    Ctrl = IIf(IsDBNull(dr.Item("EXISTE")) = False, dr.Item("EXISTE"), 0)

                End If
            End If

            ' Assigned inside the Try. On an exception the function name keeps its default, so the
            ' method returns False after the message box.
            ValidaTiempoExtra = Ctrl

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.ValidaTiempoExtra : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If command IsNot Nothing Then command.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Saves a dated note for this worker under a company and level, and returns the Integer the
    ''' procedure selects. Returns 0 on failure.
    ''' </summary>
    Public Function InsertNota(ByVal Fecha As DateTime, ByVal Nota As String, ByVal Empresa As String, ByVal Nivel As String) As Integer
        Dim conn As SqlConnection
        Dim command As SqlCommand

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            command = New SqlCommand
            command.Connection = conn
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CAP_InsertTrabajadorNota_"

            ' Every string here is trimmed, the worker key included. Any of them being Nothing
            ' throws in Trim and ends in the Catch, so the method returns 0.
            command.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR.Trim)
            command.Parameters.Add("@fecha", Fecha)
            command.Parameters.Add("@nota", Nota.Trim)
            command.Parameters.Add("@USUARIO", gUSUARIO.Iniciales.Trim)
            command.Parameters.Add("@CLAVE_EMPRESA", Empresa.Trim)
            command.Parameters.Add("@NIVEL", Nivel.Trim)

            Dim i As Integer = command.ExecuteScalar()
            Return i

        Catch ex As Exception
            MessageBox.Show("InsertNota : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If command IsNot Nothing Then command.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Stores a personal message for this worker, valid from FechaInicial to FechaFinal, with a
    ''' subject, body, status flag and company. Returns the procedure's scalar, or 0 on failure.
    ''' </summary>
    Public Function InsertaMensajePersonal(ByVal FechaInicial As DateTime, FechaFinal As DateTime, ByVal Asunto As String, ByVal Mensaje As String, ByVal Estatus As Boolean, ByVal Empresa As String) As Integer
        Dim conn As SqlConnection
        Dim command As SqlCommand

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            command = New SqlCommand
            command.Connection = conn
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CAP_InsertTrabajadorMensajePersonal_"

            command.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ' Both dates are sent exactly as given. Nothing here checks that the start date comes
            ' before the end date, so any such rule lies in the procedure.
            command.Parameters.Add("@fecha_i", FechaInicial)
            command.Parameters.Add("@fecha_f", FechaFinal)
            command.Parameters.Add("@asunto", Asunto)
            command.Parameters.Add("@mensaje", Mensaje)
            ' The Boolean is bound as a bit-typed parameter, inferred from the value.
            command.Parameters.Add("@estatus", Estatus)
            command.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            command.Parameters.Add("@CLAVE_EMPRESA", Empresa.Trim)

            Dim i As Integer = command.ExecuteScalar()
            Return i

        Catch ex As Exception
            MessageBox.Show("InsertaMensajePersonal : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If command IsNot Nothing Then command.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Private: adds a branch-change entry to this worker's history and returns the procedure's
    ''' scalar, or 0 on failure. Only code inside this class can call it.
    ''' </summary>
    Private Function InsertMovimientoHistorialSucursal(ByVal Fecha As DateTime, ByVal Sucursal As String, ByVal Tipo As String, ByVal Empresa As String, ByVal Reemplaza As Boolean, ByVal RCA As String) As Integer
        Dim conn As SqlConnection
        Dim command As SqlCommand

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            command = New SqlCommand
            command.Connection = conn
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CAP_InsertTrabajadorHistorialSucursal_"

            command.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ' Comparing a DateTime with Nothing tests for the default DateTime.MinValue. An unset
            ' date is therefore sent as SQL NULL instead of a value SQL Server's datetime type
            ' cannot hold.
            command.Parameters.Add("@fecha", IIf(Fecha = Nothing, DBNull.Value, Fecha))
            command.Parameters.Add("@CLAVE_SUCURSAL", Sucursal)
            command.Parameters.Add("@tipo", Tipo)
            ' Unlike the department, position and shift history methods, this one records the
            ' user's Login (trimmed), not their initials.
            command.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            command.Parameters.Add("@CLAVE_EMPRESA", Empresa.Trim)
            ' The flag and RCA are passed through unchanged apart from trimming RCA. Their
            ' handling is entirely up to the procedure.
            command.Parameters.Add("@REMPLAZA", Reemplaza)
            command.Parameters.Add("@RCA", RCA.Trim)

            Dim i As Integer = command.ExecuteScalar()
            Return i

        Catch ex As Exception
            MessageBox.Show("InsertMovimientoHistorialSucursal : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If command IsNot Nothing Then command.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Private: adds a department-change entry to this worker's history. It follows the branch
    ''' version step for step, but records the user's initials. Returns the procedure's scalar, or 0
    ''' on failure.
    ''' </summary>
    Private Function InsertMovimientoHistorialDepartamento(ByVal Fecha As DateTime, ByVal Departamento As String, ByVal Tipo As String, ByVal Empresa As String, ByVal remplaza As Boolean, ByVal RCA As String) As Integer
        Dim conn As SqlConnection
        Dim command As SqlCommand

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            command = New SqlCommand
            command.Connection = conn
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CAP_InsertTrabajadorHistorialDepartamento_"

            command.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ' Same MinValue-to-NULL mapping as the branch history, so callers may leave Fecha
            ' unset.
            command.Parameters.Add("@fecha", IIf(Fecha = Nothing, DBNull.Value, Fecha))
            command.Parameters.Add("@CLAVE_DEPTO", Departamento)
            command.Parameters.Add("@tipo", Tipo)
            command.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            command.Parameters.Add("@CLAVE_EMPRESA", Empresa.Trim)
            command.Parameters.Add("@REMPLAZA", remplaza)
            command.Parameters.Add("@RCA", RCA.Trim)

            Dim i As Integer = command.ExecuteScalar()
            Return i

        Catch ex As Exception
            MessageBox.Show("InsertMovimientoHistorialDepartamento : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If command IsNot Nothing Then command.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Public: adds a position-change entry, including the reason for the change, to this worker's
    ''' history. Returns the procedure's scalar, or 0 on failure.
    ''' </summary>
    Public Function InsertMovimientoHistorialPuesto(ByVal Fecha As DateTime, ByVal Puesto As String, ByVal Tipo As String, ByVal CausaCambio As String, ByVal Empresa As String, ByVal remplaza As Boolean, ByVal RCA As String) As Integer
        Dim conn As SqlConnection
        Dim command As SqlCommand

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            command = New SqlCommand
            command.Connection = conn
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CAP_InsertTrabajadorHistorialPuesto_"

            command.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            command.Parameters.Add("@fecha", IIf(Fecha = Nothing, DBNull.Value, Fecha))
            command.Parameters.Add("@CLAVE_PUESTO", Puesto)
            command.Parameters.Add("@tipo", Tipo)
            ' CausaCambio is sent untrimmed, while Empresa and RCA are trimmed. A Nothing Empresa
            ' or RCA raises in Trim and returns 0.
            command.Parameters.Add("@causa_cambio", CausaCambio)
            command.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            command.Parameters.Add("@CLAVE_EMPRESA", Empresa.Trim)
            command.Parameters.Add("@REMPLAZA", remplaza)
            command.Parameters.Add("@RCA", RCA.Trim)

            Dim i As Integer = command.ExecuteScalar()
            Return i

        Catch ex As Exception
            MessageBox.Show("InsertMovimientoHistorialPuesto : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If command IsNot Nothing Then command.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Adds a shift-change entry with only a date and shift key. No company or flag parameters are
    ''' sent, unlike the other history inserts.
    ''' </summary>
    Public Function InsertMovimientoHistorialTurno(ByVal Fecha As DateTime, ByVal Turno As String) As Integer
        Dim conn As SqlConnection
        Dim command As SqlCommand

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            command = New SqlCommand
            command.Connection = conn
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CAP_InsertTrabajadorHistorialTurno_"

            command.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ' An unset Fecha again becomes SQL NULL through the MinValue comparison.
            command.Parameters.Add("@fecha", IIf(Fecha = Nothing, DBNull.Value, Fecha))
            command.Parameters.Add("@CLAVE_TURNO", Turno)
            command.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)

            Dim i As Integer = command.ExecuteScalar()
            Return i

        Catch ex As Exception
            MessageBox.Show("InsertMovimientoHistorialTurno : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If command IsNot Nothing Then command.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends every hiring-document field of this instance to an update procedure and returns the
    ''' row count it reports, boxed as Object. Takes no arguments, so all fields must be loaded or
    ''' set first.
    ''' </summary>
    Public Function InsertRequisitosContratacion() As Object

        ' r is declared outside the Try so the final Return can reach it. If anything fails before
        ' ExecuteNonQuery, it stays 0.
        Dim r As Integer
        Dim conn As SqlConnection
        Dim command As SqlCommand

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            command = New SqlCommand
            command.Connection = conn
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CAP_ActualizaRequisitosContratacion_"

            command.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ' The company parameter is taken from _CLAVE_COMPANIA, the same field
            ' UpdateDatosGenerales sends as the company key.
            command.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA)
            command.Parameters.Add("@doc_acta", _doc_acta)
            command.Parameters.Add("@doc_comprobante", _doc_comprobante)
            command.Parameters.Add("@doc_credencial", _doc_credencial)
            command.Parameters.Add("@doc_constancia", _doc_constancia)
            command.Parameters.Add("@doc_imss", _doc_imss)
            command.Parameters.Add("@doc_fotos", _doc_fotos)
            command.Parameters.Add("@doc_curp", _doc_curp)
            command.Parameters.Add("@doc_rfc", _doc_rfc)
            command.Parameters.Add("@doc_tarjeta", _doc_tarjeta)
            command.Parameters.Add("@doc_sinotarjeta", _doc_sinotarjeta)
            command.Parameters.Add("@doc_croc", _doc_croc)
            command.Parameters.Add("@doc_sinocroc", _doc_sinocroc)
            command.Parameters.Add("@doc_antecedentes", _doc_antecedentes)
            command.Parameters.Add("@doc_sinoantecedentes", _doc_sinoantecedentes)
            command.Parameters.Add("@doc_cartilla", _doc_cartilla)
            command.Parameters.Add("@doc_sinocartilla", _doc_sinocartilla)
            command.Parameters.Add("@doc_licencia", _doc_licencia)
            command.Parameters.Add("@doc_sinolicencia", _doc_sinolicencia)
            command.Parameters.Add("@doc_retencion", _doc_retencion)
            command.Parameters.Add("@doc_laborales", _doc_laborales)
            command.Parameters.Add("@doc_nogravidez", _doc_nogravidez)
            command.Parameters.Add("@doc_sinonogravidez", _doc_sinonogravidez)
            command.Parameters.Add("@doc_induccion", _doc_induccion)
            command.Parameters.Add("@doc_poliza", _doc_poliza)

            ' ExecuteNonQuery returns the rows the procedure reports as affected. A procedure that
            ' turns row counts off reports -1 instead.
            r = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertRequisitosContratacion : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If command IsNot Nothing Then command.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try

        ' The return sits after the Try, so the count or 0 is returned on both success and
        ' failure.
        Return r
    End Function

    ''' <summary>
    ''' Private: writes this instance's general employment data back to the database. The result of
    ''' ExecuteNonQuery is not passed on, so callers cannot tell whether the update touched any row.
    ''' </summary>
    Private Sub UpdateDatosGenerales()
        Dim rowsAffected As Integer
        Dim conn As SqlConnection
        Dim command As SqlCommand

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            command = New SqlCommand
            command.Connection = conn
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CAP_UpdateTrabajadorDatosGenerales_"

            command.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            command.Parameters.Add("@nombre", _nombre)
            command.Parameters.Add("@paterno", _paterno)
            command.Parameters.Add("@materno", _materno)
            command.Parameters.Add("@CLAVE_COMPANIA", _CLAVE_COMPANIA)
            command.Parameters.Add("@CLAVE_SUCURSAL", _CLAVE_SUCURSAL)
            command.Parameters.Add("@CLAVE_CENTRO", _CLAVE_CENTRO)
            command.Parameters.Add("@CLAVE_DEPTO", _CLAVE_DEPTO)
            command.Parameters.Add("@CLAVE_PUESTO", _CLAVE_PUESTO)
            ' The names differ: the @CLAVE_FACTOR parameter is filled from _tipo_factor, and
            ' @factor from _factor_integracion.
            command.Parameters.Add("@CLAVE_FACTOR", _tipo_factor)
            command.Parameters.Add("@factor", _factor_integracion)
            command.Parameters.Add("@sueldo_diario", _sueldo_diario)
            command.Parameters.Add("@sueldo_integrado", _sueldo_integrado)
            command.Parameters.Add("@sueldo_variable", _sueldo_variable)
            command.Parameters.Add("@sueldo_infonavit", _sueldo_infonavit)
            command.Parameters.Add("@tipo_trabajador", _tipo_trabajador)
            ' Only the hire date gets the MinValue-to-NULL mapping. _fecha_alta is sent as it
            ' stands, so an unset value there reaches the procedure as MinValue.
            command.Parameters.Add("@fecha_ingreso", IIf(_fecha_ingreso = Nothing, DBNull.Value, _fecha_ingreso))
            command.Parameters.Add("@fecha_alta", _fecha_alta)
            command.Parameters.Add("@vigente", _activo)
            command.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            command.Parameters.Add("@antiguedad", _antiguedad)
            command.Parameters.Add("@sueldo_mensual", _sueldo_mensual)
            ' Trim means _req_personal must not be Nothing, otherwise the update is abandoned with
            ' a message box.
            command.Parameters.Add("@req_personal", _req_personal.Trim)

            rowsAffected = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("UpdateDatosGenerales : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If command IsNot Nothing Then command.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Private: writes this instance's address, family, birth and schooling data back to the
    ''' database. Like UpdateDatosGenerales, it reports failures only through a message box.
    ''' </summary>
    Private Sub UpdateDatosRH()
        Dim rowsAffected As Integer
        Dim conn As SqlConnection
        Dim command As SqlCommand

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            command = New SqlCommand
            command.Connection = conn
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CAP_UpdateTrabajadorDatosRH_"

            command.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            command.Parameters.Add("@calle", _calle)
            command.Parameters.Add("@numero", _numero)
            command.Parameters.Add("@colonia", _colonia)
            command.Parameters.Add("@cp", _cp)
            command.Parameters.Add("@telefono1", _telefono1)
            command.Parameters.Add("@telefono2", _telefono2)
            command.Parameters.Add("@telefono3", _telefono3)
            command.Parameters.Add("@poblacion", _poblacion)
            command.Parameters.Add("@padre", _padre)
            command.Parameters.Add("@madre", _madre)
            command.Parameters.Add("@sexo", _sexo)
            command.Parameters.Add("@estado_civil", _estado_civil)
            command.Parameters.Add("@fecha_nacimiento", _fecha_nacimiento)
            command.Parameters.Add("@nacionalidad", _nacionalidad)
            ' For a String, "= Nothing" is true for both Nothing and an empty string, so either
            ' case is sent as an empty string.
            command.Parameters.Add("@escolaridad", IIf(_escolaridad = Nothing, "", _escolaridad))
            command.Parameters.Add("@carrera", IIf(_carrera = Nothing, "", _carrera))
            command.Parameters.Add("@estado", IIf(_estado = Nothing, "", _estado))
            command.Parameters.Add("@lugar_nacimiento", IIf(_lugar_nacimiento = Nothing, "", _lugar_nacimiento))
            ' The RH update records the user's Login, matching the branch history rather than the
            ' other updates.
            command.Parameters.Add("@USUARIO", gUSUARIO.Login)
            ' _localidad and _cveinstituto are trimmed without a Nothing guard. If either is
            ' unset, the whole update fails in the Catch.
            command.Parameters.Add("@localidad", _localidad.Trim)
            command.Parameters.Add("@estadonivel", _EstadoNivel)
            command.Parameters.Add("@cveinstituto", _cveinstituto.Trim)

            rowsAffected = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("UpdateDatosRH : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If command IsNot Nothing Then command.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Sub

#End Region

End Class
End Namespace
