' Wraps a set of stored procedures on the database named by gCONFIG.CONN_STRING_SIST. Each method
' opens its own connection, runs one procedure and fills a DataTable through a SqlDataAdapter.
' Every call sends the instance field _CLAVE_TRABAJADOR, and several also send _CLAVE_COMPANIA, so
' those fields must be set before calling; apart from them the methods share no state and may be
' called in any order. Most return the filled table; three return only its first row or Nothing,
' and one reduces the first row's resultado column to a Boolean. Any exception is shown in a
' MessageBox and not rethrown.
Imports System.Data.SqlClient

Namespace ESPIRIT
Partial Public Class CLS_TRABAJADOR

#Region " Propiedades "


#End Region

#Region " Metodos Asociados "

    ''' <summary>
    ''' Runs sp_GRL_GetCatalogoMaterialTrabajador_ with the operation and company given by the
    ''' caller, where most methods here read the company from _CLAVE_COMPANIA instead. A Nothing
    ''' Operacion or CveEmpresa makes Trim throw inside the Try, so the call ends in the Catch and
    ''' returns Nothing.
    ''' </summary>
    Public Function GetCatalogoMaterialTrabajador(ByVal Operacion As String, ByVal CveEmpresa As String) As DataTable
        Dim catalogo As New DataTable
        ' These are declared as Nothing outside the Try so the Finally block can reach them. The
        ' ?. calls there skip any object the Try never created; for example, when Open fails, cmd
        ' and da are still Nothing.
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            ' A new connection object is built on every call. SqlClient pools physical connections
            ' that share one connection string, so repeated calls reuse them rather than each
            ' opening a new link.
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            ' CommandTimeout is in seconds, so 30000 allows about eight hours and twenty minutes
            ' before the command is abandoned; every method in this file uses the same value.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetCatalogoMaterialTrabajador_"
            ' The worker key is passed untrimmed here, while both string arguments are trimmed.
            ' With CommandType.StoredProcedure the parameters bind by name, so the order of these
            ' Add calls has no effect.
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@OPERACION", Operacion.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)

            ' The adapter takes the command as its SelectCommand, so Fill below runs the stored
            ' procedure on the connection that is already open.
            da = New SqlDataAdapter(cmd)
            ' Fill leaves an already open connection open and adds one DataRow per result row; a
            ' procedure that returns no rows leaves the table without rows.
            da.Fill(catalogo)

            Return catalogo

        Catch ex As Exception
            ' Only the message text is shown. Control then leaves through Finally without reaching
            ' a Return, so the function returns Nothing.
            MessageBox.Show("GetCatalogoMaterialTrabajador : " & ex.Message)
        Finally
            ' Close and then Dispose the connection. The ?. guard covers the case where the
            ' SqlConnection constructor itself threw, such as on a malformed connection string.
            conn?.Close()
            cmd?.Dispose()
            catalogo.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Fetches the rows of sp_GRL_GetTrabajadorMovimientos_ for the current _CLAVE_TRABAJADOR and
    ''' _CLAVE_COMPANIA. Both are trimmed, so a stored key such as "A01 " is sent as "A01".
    ''' </summary>
    Public Function GetMovimientosAfiliatorios() As DataTable
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorMovimientos_"
            ' If either field is Nothing, Trim throws before the command runs, and the method
            ' returns Nothing after showing the error.
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            Return dtbl

        Catch ex As Exception
            MessageBox.Show("GetMovimientosAfiliatorios : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Takes the same inputs and returns the same kind of result as GetMovimientosAfiliatorios, but
    ''' runs sp_GRL_GetTrabajadorMovimientosByReloj_. Callers pick between these variants only by
    ''' the procedure they need.
    ''' </summary>
    Public Function GetMovimientosAfiliatoriosByReloj() As DataTable
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorMovimientosByReloj_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            Return dtbl

        Catch ex As Exception
            MessageBox.Show("GetMovimientosAfiliatoriosByReloj : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' A third variant of the movements query that differs only in the procedure name. The
    ''' parameter set, trimming and error handling match the other two.
    ''' </summary>
    Public Function GetMovimientosAfiliatoriosByCalendario() As DataTable
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorMovimientosByCalendario_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            Return dtbl

        Catch ex As Exception
            MessageBox.Show("GetMovimientosAfiliatoriosByCalendario : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the rows of sp_REL_FechasBloqueaDiasCalendario_ for the trimmed company and worker
    ''' keys held by the instance.
    ''' </summary>
    Public Function GetFechasBloqueoCalendario() As DataTable
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_REL_FechasBloqueaDiasCalendario_"
            ' The company is added before the worker here, the reverse of the movement queries.
            ' Values bind by parameter name, so this order has no effect on the call.
            cmd.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            Return dtbl

        Catch ex As Exception
            MessageBox.Show("GetFechasBloqueoCalendario : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs sp_REL_FechasDiasCorteAnteriores_ with the same two trimmed instance keys and returns
    ''' all of its rows.
    ''' </summary>
    Public Function GetFechasBloqueoAAnteriores() As DataTable
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_REL_FechasDiasCorteAnteriores_" 'se cambio el nombre porque se usa en rrhh tambien
            cmd.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            Return dtbl

        Catch ex As Exception
            MessageBox.Show("GetFechasBloqueoAAnteriores : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' A companion to GetFechasBloqueoAAnteriores that runs sp_REL_FechasDiasCorteCalendario_. Both
    ''' take their inputs only from instance fields, so they need no arguments.
    ''' </summary>
    Public Function GetFechasCorteCalendario() As DataTable
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_REL_FechasDiasCorteCalendario_"
            cmd.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            Return dtbl

        Catch ex As Exception
            MessageBox.Show("GetFechasCorteCalendario : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Looks up rows through sp_GRL_GetTrabajadorUltimoMovimiento_ using the date and type passed
    ''' in, plus the untrimmed _CLAVE_TRABAJADOR. No company key is sent.
    ''' </summary>
    Public Function GetUltimoMovimiento(ByVal Fecha As Date, ByVal Tipo As String) As DataRow
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorUltimoMovimiento_ "
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ' Fecha is sent with a date type inferred from the Date value. Tipo is not trimmed, so
            ' any spaces reach the procedure as given.
            cmd.Parameters.Add("@fecha_f", Fecha)
            cmd.Parameters.Add("@tipo", Tipo)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            ' Only row 0 is returned even if the procedure yields several rows, so the procedure's
            ' ordering decides which row the caller sees. No rows gives Nothing.
            If Not dtbl Is Nothing AndAlso dtbl.Rows.Count > 0 Then
                Return dtbl.Rows.Item(0)
            Else
                Return Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("GetUltimoMovimiento : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Asks sp_GRL_GetExisteMovimientoAfilByFecha_ about one date for the current worker key and
    ''' hands back the first row. Nothing comes back both when there are no rows and after a caught
    ''' exception.
    ''' </summary>
    Public Function GetExisteMovimientoAfilByFecha(ByVal Fecha As Date) As DataRow
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetExisteMovimientoAfilByFecha_ "
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@fecha_f", Fecha)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            If Not dtbl Is Nothing AndAlso dtbl.Rows.Count > 0 Then
                ' The returned row still belongs to dtbl, so the caller reads its values through
                ' the row's column indexer rather than through a table of its own.
                Return dtbl.Rows.Item(0)
            Else
                Return Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("GetExisteMovimientoAfilByFecha : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the first row of sp_GRL_GetSueldoVigenciaMovimiento_ for the instance's worker key
    ''' and the trimmed CveEmpresa and CveNomina arguments, or Nothing when there are no rows.
    ''' </summary>
    Public Function GetVigenciasSueldoDiario(ByVal CveEmpresa As String, ByVal CveNomina As String) As DataRow
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetSueldoVigenciaMovimiento_ "
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CLAVE_NOMINA", CveNomina.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            If Not dtbl Is Nothing AndAlso dtbl.Rows.Count > 0 Then
                Return dtbl.Rows.Item(0)
            Else
                Return Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("GetVigenciasSueldoDiario : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reduces sp_GRL_ValidaSueldosVigenciaMovimiento_ to a Boolean, read from the resultado column
    ''' of the first row the procedure returns, using the same three keys as
    ''' GetVigenciasSueldoDiario.
    ''' </summary>
    Public Function GetValidaSueldosVigenciaMovimiento(ByVal CveEmpresa As String, ByVal CveNomina As String) As Boolean
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        ' Starts as False, and the caller gets False in two cases: when the procedure returns no
        ' rows, and when an exception is caught, because the function then ends without reaching a
        ' Return.
        Dim resultado As Boolean
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_ValidaSueldosVigenciaMovimiento_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CLAVE_NOMINA", CveNomina.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            If Not dtbl Is Nothing AndAlso dtbl.Rows.Count > 0 Then
                ' CBool turns a numeric 1 into True and 0 into False. A DBNull value or a missing
                ' resultado column throws, the exception is caught, and the method returns False.
                resultado = CBool(dtbl.Rows.Item(0)("resultado"))
                Return resultado
            End If
            Return resultado

        Catch ex As Exception
            MessageBox.Show("GetValidaSueldosVigenciaMovimiento : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs sp_GRL_GetTrabajadorAusentismos_ with only the untrimmed worker key and returns every
    ''' row it yields.
    ''' </summary>
    Public Function GetAusentismos() As DataTable
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorAusentismos_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            Return dtbl

        Catch ex As Exception
            MessageBox.Show("GetAusentismos : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Unlike GetAusentismos, this variant trims the worker key and takes the company from the
    ''' CveEmpresa argument rather than from _CLAVE_COMPANIA.
    ''' </summary>
    Public Function GetAusentismosReloj(ByVal CveEmpresa As String) As DataTable
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorAusentismosByReloj_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            Return dtbl

        Catch ex As Exception
            MessageBox.Show("GetAusentismosReloj : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' A single-parameter query on sp_GRL_GetTrabajadorIncapacidades_ that sends the worker key
    ''' exactly as stored.
    ''' </summary>
    Public Function GetIncapacidades() As DataTable
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorIncapacidades_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            Return dtbl

        Catch ex As Exception
            MessageBox.Show("GetIncapacidades : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    Public Function GetVacaciones() As DataTable
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorVacaciones_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            Return dtbl

        Catch ex As Exception
            MessageBox.Show("GetVacaciones : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    Public Function GetVacacionesByPagoDe(ByVal PagoDe As String) As DataTable
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorVacacionesByPago_"
            ' PagoDe is passed as @TIPO without trimming, unlike the string arguments of the other
            ' methods in this file.
            cmd.Parameters.Add("@TIPO", PagoDe)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            Return dtbl

        Catch ex As Exception
            MessageBox.Show("GetVacacionesByPagoDe : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Combines the caller's Antiguedad with three pieces of instance state (the chosen entry date,
    ''' the worker key and _tipo_factor) and returns the rows of
    ''' sp_GRL_GetTrabajadorTiposIntegracionByHistorialPuesto_.
    ''' </summary>
    Public Function GetTrabajadorTiposIntegracionByHistorialPuesto(ByVal Antiguedad As Double) As DataTable
        Dim dt_tipos_integracion As New DataTable

        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            ' _fecha_ingreso is used unless it equals Nothing, which for a Date field means its
            ' default value, and only then is _fecha_alta sent. IIf evaluates both branches and
            ' returns Object, which is why the result goes through CDate. This runs inside the
            ' Try, so a failed conversion is caught like any other error.
            Dim fecha_alta_reingreso As Date = CDate(IIf(_fecha_ingreso <> Nothing, _fecha_ingreso, _fecha_alta))
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorTiposIntegracionByHistorialPuesto_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@fecha_alta_reingreso", fecha_alta_reingreso)
            ' Antiguedad is sent with a float type inferred from the Double, so fractional values
            ' such as 2.5 reach the procedure unrounded.
            cmd.Parameters.Add("@antiguedad", Antiguedad)
            cmd.Parameters.Add("@TIPO_TRABAJADOR", _tipo_factor)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt_tipos_integracion)

            ' On success the caller receives the filled table. On any failure, including the date
            ' conversion above, it receives Nothing after the message box.
            Return dt_tipos_integracion

        Catch ex As Exception
            MessageBox.Show("GetTrabajadorTiposIntegracionByHistorialPuesto " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dt_tipos_integracion.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs sp_GRL_GetTrabajadorTiempoExtra_ with the trimmed worker and company keys from instance
    ''' state, using the same open, fill, return and cleanup sequence as the other table-returning
    ''' methods.
    ''' </summary>
    Public Function GetTiempoExtra() As DataTable
        Dim dtbl As New DataTable
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorTiempoExtra_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dtbl)

            Return dtbl

        Catch ex As Exception
            ' As elsewhere, the error is only displayed, and the caller gets Nothing rather than a
            ' table.
            MessageBox.Show("GetTiempoExtra : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            dtbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

#End Region

End Class
End Namespace
