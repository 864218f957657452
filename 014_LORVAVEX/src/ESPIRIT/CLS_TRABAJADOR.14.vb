' Deletes single records tied to a worker and reads worker lists by calling stored procedures on
' the system database. Each method opens its own connection from gCONFIG.CONN_STRING_SIST and
' closes it before control leaves. The instance Delete methods take a record id, and sometimes a
' date; some of them also send the object's _CLAVE_TRABAJADOR, and most send the current user's
' initials. The Shared methods need no instance: they send trimmed company, branch, worker or Tipo
' keys, most of them with the trimmed gUSUARIO login, and fill a DataTable through a
' SqlDataAdapter. No method rethrows. A failure shows a MessageBox prefixed with the method name,
' and the caller's code then goes on running.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Namespace ESPIRIT
Partial Public Class CLS_TRABAJADOR

#Region " variables "
#End Region


    ''' <summary>
    ''' Removes one movement row by sending four values to the delete procedure: the id, the worker
    ''' key held by this instance, the date and the user's initials. The affected-row count goes
    ''' into Filas and is not passed back, so the caller cannot see whether any row matched.
    ''' </summary>
    Public Sub DeleteMovimientoAfiliatorio(IdMovimiento As Double, Fecha As Date)
        Dim Filas As Integer
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            ' CommandTimeout is measured in seconds, so this call may wait up to 30000 seconds
            ' before ADO.NET aborts it. Every method in this class uses the same value.
            LoCommand.CommandTimeout = 30000
            ' For a stored procedure call, SqlClient binds parameters by name. The names added
            ' below must therefore match the procedure's declared parameters, while the order of
            ' the Add calls does not matter.
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_CAP_DeleteTrabajadorMovimiento_"
            ' Add(name, value) infers the SQL type from the .NET value. The Double id is sent as a
            ' float, and Fecha is sent as a datetime that keeps its time part.
            LoCommand.Parameters.Add("@ID_MOVIMIENTO", IdMovimiento)
            ' The worker key comes from the instance field and not from a parameter, so the object
            ' must already hold the intended worker before this call.
            LoCommand.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            LoCommand.Parameters.Add("@fecha", Fecha)
            ' The delete calls identify the user by gUSUARIO.Iniciales. The list queries further
            ' down send gUSUARIO.Login instead.
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            ' ExecuteNonQuery returns the number of rows the server reports as affected. That
            ' number stays local to this method.
            Filas = LoCommand.ExecuteNonQuery
        Catch ex As Exception
            ' Every exception is handled here, including one raised by Open. After the message box
            ' closes, the method returns normally and the caller has no exception to react to.
            MessageBox.Show("DeleteMovimientoAfiliatorio : " & ex.Message)
        Finally
            ' The Finally block runs on both the success path and the error path. Closing and then
            ' disposing the connection releases it each time.
            LoConexion.Close()
            ' This null check covers a failure that happens before the command exists, such as one
            ' thrown by Open.
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            LoConexion.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as DeleteMovimientoAfiliatorio for a row keyed by IdRegistro. Because
    ''' IdRegistro is an Integer, it is sent as an int rather than a float.
    ''' </summary>
    Public Sub DeleteMovimientoHistorialPuesto(IdRegistro As Integer, Fecha As Date)
        Dim Filas As Integer
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_CAP_DeleteTrabajadorHistorialPuesto_"
            LoCommand.Parameters.Add("@ID_REGISTRO", IdRegistro)
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            LoCommand.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ' In VB, Date and DateTime are the same type, so this method and the next two all send
            ' the full date and time unchanged.
            LoCommand.Parameters.Add("@fecha", Fecha)
            Filas = LoCommand.ExecuteNonQuery
        Catch ex As Exception
            MessageBox.Show("DeleteMovimientoHistorialPuesto : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            LoConexion.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Differs from DeleteMovimientoHistorialPuesto only in the procedure it names. The four
    ''' parameters, their names and their sources are identical.
    ''' </summary>
    Public Sub DeleteMovimientoHistorialDepto(IdRegistro As Integer, Fecha As DateTime)
        Dim Filas As Integer
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_CAP_DeleteTrabajadorHistorialDepartamento_"
            LoCommand.Parameters.Add("@ID_REGISTRO", IdRegistro)
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            LoCommand.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            LoCommand.Parameters.Add("@fecha", Fecha)
            Filas = LoCommand.ExecuteNonQuery
        Catch ex As Exception
            MessageBox.Show("DeleteMovimientoHistorialDepto : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            LoConexion.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same four parameters as the two methods above, aimed at a third procedure. The instance
    ''' worker key and the unchanged Fecha travel together with IdRegistro.
    ''' </summary>
    Public Sub DeleteMovimientoHistorialSucursal(IdRegistro As Integer, Fecha As DateTime)
        Dim Filas As Integer
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_CAP_DeleteTrabajadorHistorialSucursal_"
            LoCommand.Parameters.Add("@ID_REGISTRO", IdRegistro)
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            LoCommand.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            LoCommand.Parameters.Add("@fecha", Fecha)
            Filas = LoCommand.ExecuteNonQuery
        Catch ex As Exception
            MessageBox.Show("DeleteMovimientoHistorialSucursal : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            LoConexion.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the three history deletes above, this one sends only the record id and the user's
    ''' initials. Neither the instance worker key nor a date reaches the procedure, so IdRegistro
    ''' alone picks the row.
    ''' </summary>
    Public Sub DeleteMovimientoHistorialTurno(IdRegistro As Integer)
        Dim Filas As Integer
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_CAP_DeleteTrabajadorHistorialTurno_"
            LoCommand.Parameters.Add("@ID_REGISTRO", IdRegistro)
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            Filas = LoCommand.ExecuteNonQuery
        Catch ex As Exception
            MessageBox.Show("DeleteMovimientoHistorialTurno : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            LoConexion.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Removes one row by IdAusentismo and the user's initials. The worker key is not sent, so this
    ''' works on any instance regardless of _CLAVE_TRABAJADOR.
    ''' </summary>
    Public Sub DeleteAusentismo(IdAusentismo As Double)
        Dim Filas As Integer
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_CAP_DeleteTrabajadorAusentismo_ "
            LoCommand.Parameters.Add("@ID_AUSENTISMO", IdAusentismo)
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            Filas = LoCommand.ExecuteNonQuery
        Catch ex As Exception
            MessageBox.Show("DeleteAusentismo : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            LoConexion.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by day rather than by id. The procedure receives this instance's worker key, a date
    ''' and the user's initials, and whatever rows it matches for that worker and day are affected.
    ''' </summary>
    Public Sub DeleteAusentismoByFecha(Fecha As Date)
        Dim Filas As Integer
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_CLS_TRABAJADOR_DeleteTrabajadorAusentismoByFecha_"
            LoCommand.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            ' Fecha.Date drops the time of day, so a value of 14:30 on some day is sent as
            ' midnight of that same day. The other deletes pass their date unchanged.
            LoCommand.Parameters.Add("@fecha", Fecha.Date)
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            Filas = LoCommand.ExecuteNonQuery
        Catch ex As Exception
            ' This message adds the class name before the method name, unlike the messages in the
            ' other methods.
            MessageBox.Show("CLS_TRABAJADOR.DeleteAusentismoByFecha : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            LoConexion.Dispose()
        End Try
    End Sub

    Public Sub DeleteVacaciones(IdVacaciones As Double)
        Dim Filas As Integer
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_CAP_DeleteTrabajadorVacaciones_ "
            LoCommand.Parameters.Add("@ID_VACACION", IdVacaciones)
            Filas = LoCommand.ExecuteNonQuery
        Catch ex As Exception
            MessageBox.Show("DeleteVacaciones : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            LoConexion.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by IdTiempoExtra and the user's initials only. DeleteNota and DeleteMensajePersonal
    ''' below follow the same two-parameter shape, and none of the three reads _CLAVE_TRABAJADOR.
    ''' </summary>
    Public Sub DeleteTiempoExtra(IdTiempoExtra As Double)
        Dim Filas As Integer
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_CAP_DeleteTrabajadorTiempoExtra_ "
            LoCommand.Parameters.Add("@ID_EXTRA", IdTiempoExtra)
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            Filas = LoCommand.ExecuteNonQuery
        Catch ex As Exception
            MessageBox.Show("DeleteTiempoExtra : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            LoConexion.Dispose()
        End Try
    End Sub

    Public Sub DeleteNota(IdNota As Double)
        Dim Filas As Integer
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_CAP_DeleteTrabajadorNota_ "
            LoCommand.Parameters.Add("@ID_NOTA", IdNota)
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            Filas = LoCommand.ExecuteNonQuery
        Catch ex As Exception
            MessageBox.Show("DeleteNota : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            LoConexion.Dispose()
        End Try
    End Sub

    Public Sub DeleteMensajePersonal(IdMensaje As Double)
        Dim Filas As Integer
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_CAP_DeleteTrabajadorMensajePersonal_ "
            LoCommand.Parameters.Add("@ID_MENSAJE", IdMensaje)
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            Filas = LoCommand.ExecuteNonQuery
        Catch ex As Exception
            MessageBox.Show("DeleteMensajePersonal : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            LoConexion.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the procedure's rows filtered only by the current user's trimmed login, with no
    ''' company or worker key. Because the method is Shared, it can be called without a
    ''' CLS_TRABAJADOR instance.
    ''' </summary>
    Shared Function GetTrabajadoresTodosPfl() As DataTable
        ' The table is created before the Try block, so the Finally block can reach it even when
        ' the connection never opens.
        Dim lotable As New DataTable
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Dim LoAdapter As SqlDataAdapter
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_GRL_GetTrabajadoresTodos_Pfl_"
            ' Trim removes surrounding spaces, so a login of " abc " is sent as "abc".
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            ' The adapter uses the connection that was already opened above. Fill leaves an
            ' already-open connection open, so closing it is left to the Finally block.
            LoAdapter = New SqlDataAdapter(LoCommand)
            ' Fill builds the columns from the result schema and adds one DataRow per result row.
            ' An empty result gives a table that has columns but zero rows.
            LoAdapter.Fill(lotable)
            ' The Finally block runs after this Return value is evaluated and before control goes
            ' back to the caller.
            Return lotable
        Catch ex As Exception
            ' After the message, the function reaches End Function without a Return and yields
            ' Nothing. Callers that bind the result need to handle Nothing.
            MessageBox.Show("GetTrabajadoresTodosPfl : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            lotable.Dispose()
            If LoAdapter IsNot Nothing Then LoAdapter.Dispose()
            LoConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Narrows the list to one company by sending the trimmed CveEmpresa along with the login. If
    ''' CveEmpresa is Nothing, Trim throws inside the Try block, the message is shown, and the
    ''' function returns Nothing.
    ''' </summary>
    Shared Function GetTrabajadoresTodosEmpresaPfl(CveEmpresa As String) As DataTable
        Dim lotable As New DataTable
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Dim LoAdapter As SqlDataAdapter
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_GRL_GetTrabajadoresTodosEmpresa_Pfl_"
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            LoCommand.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            LoAdapter = New SqlDataAdapter(LoCommand)
            LoAdapter.Fill(lotable)
            Return lotable
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresTodosEmpresaPfl : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            lotable.Dispose()
            If LoAdapter IsNot Nothing Then LoAdapter.Dispose()
            LoConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Queries one worker within one company for the current login, sending three trimmed keys. The
    ''' table holds however many rows the procedure returns for them, which may be none.
    ''' </summary>
    Shared Function GetTrabajadorContEmpresaPfl(CveEmpresa As String, CveTrab As String) As DataTable
        Dim lotable As New DataTable
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Dim LoAdapter As SqlDataAdapter
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_GRL_GetTrabajadorContEmpresaPfl_"
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            LoCommand.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            ' The worker key is named @CVETRABAJADOR here but @CVETRAB in
            ' GetTrabajadoresTodosEmpresaPflByTrabajador. Each name has to match its own
            ' procedure.
            LoCommand.Parameters.Add("@CVETRABAJADOR", CveTrab.Trim)
            LoAdapter = New SqlDataAdapter(LoCommand)
            LoAdapter.Fill(lotable)
            Return lotable
        Catch ex As Exception
            MessageBox.Show("GetTrabajadorContEmpresaPfl : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            lotable.Dispose()
            If LoAdapter IsNot Nothing Then LoAdapter.Dispose()
            LoConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lists rows from the unlock procedure by company and Tipo. Unlike most of the queries here,
    ''' it sends no user login.
    ''' </summary>
    Shared Function GetTrabajadoresDesbloqueo(CveEmpresa As String, Tipo As String) As DataTable
        Dim lotable As New DataTable
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Dim LoAdapter As SqlDataAdapter
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_GetTrabajadoresDesbloqueo_"
            ' The company key goes as @CLAVE_EMPRESA in the two unlock methods and as @CVEEMPRESA
            ' in the other queries.
            LoCommand.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            LoCommand.Parameters.Add("@TIPO", Tipo.Trim)
            LoAdapter = New SqlDataAdapter(LoCommand)
            LoAdapter.Fill(lotable)
            Return lotable
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresDesbloqueo : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            lotable.Dispose()
            If LoAdapter IsNot Nothing Then LoAdapter.Dispose()
            LoConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the unlock procedure for one company, one worker and one Tipo, all trimmed before
    ''' sending. The table that Fill loads stays local to this method.
    ''' </summary>
    Shared Function DesbloqueoRegistro(CveEmpresa As String, CveTrab As String, Tipo As String)
        Dim lotable As New DataTable
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Dim LoAdapter As SqlDataAdapter
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_DesbloqueoRegistro_"
            ' The same @CLAVE_EMPRESA and @TIPO names as GetTrabajadoresDesbloqueo are used, plus
            ' @CLAVE_TRABAJADOR taken from the CveTrab argument rather than from any instance
            ' field.
            LoCommand.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            LoCommand.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            LoCommand.Parameters.Add("@TIPO", Tipo.Trim)
            LoAdapter = New SqlDataAdapter(LoCommand)
            LoAdapter.Fill(lotable)
        Catch ex As Exception
            MessageBox.Show("DesbloqueoRegistro : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            lotable.Dispose()
            If LoAdapter IsNot Nothing Then LoAdapter.Dispose()
            LoConexion.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Lists a company's workers using only the trimmed company key. No login is sent, so the
    ''' current user is not part of this call.
    ''' </summary>
    Shared Function GetTrabajadoresTodosEmpresaByEmpresa(CveEmpresa As String) As DataTable
        Dim lotable As New DataTable
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Dim LoAdapter As SqlDataAdapter
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_GRL_GetTrabajadoresTodosEmpresaByEmpresa_"
            LoCommand.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            LoAdapter = New SqlDataAdapter(LoCommand)
            LoAdapter.Fill(lotable)
            Return lotable
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresTodosEmpresaByEmpresa : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            lotable.Dispose()
            If LoAdapter IsNot Nothing Then LoAdapter.Dispose()
            LoConexion.Dispose()
        End Try
    End Function

    Shared Function GetTrabajadoresTodosEmpresaPflByTrabajador(CveEmpresa As String, CveTrabajador As String) As DataTable
        Dim lotable As New DataTable
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Dim LoAdapter As SqlDataAdapter
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_GRL_GetTrabajadoresTodosEmpresaByTrabajador_Pfl_"
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            LoCommand.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            LoCommand.Parameters.Add("@CVETRAB", CveTrabajador.Trim)
            LoAdapter = New SqlDataAdapter(LoCommand)
            LoAdapter.Fill(lotable)
            Return lotable
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresTodosEmpresaPflByTrabajador : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            lotable.Dispose()
            If LoAdapter IsNot Nothing Then LoAdapter.Dispose()
            LoConexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Filters by company and branch for the current login. Both keys are trimmed, so " 01" and
    ''' "01" send the same value.
    ''' </summary>
    Shared Function GetTrabajadoresTodosEmpresaSucursalPfl(CveEmpresa As String, CveSucursal As String) As DataTable
        Dim lotable As New DataTable
        Dim LoConexion As SqlConnection
        Dim LoCommand As SqlCommand
        Dim LoAdapter As SqlDataAdapter
        Try
            LoConexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            LoConexion.Open()
            LoCommand = New SqlCommand
            LoCommand.Connection = LoConexion
            LoCommand.CommandTimeout = 30000
            LoCommand.CommandType = CommandType.StoredProcedure
            LoCommand.CommandText = "sp_GRL_GetTrabajadoresTodosEmpresaSucursal_Pfl_"
            LoCommand.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            LoCommand.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            ' A Nothing CveSucursal throws in Trim before the adapter is built. In that case the
            ' error message appears and the function returns Nothing instead of a table.
            LoCommand.Parameters.Add("@CVESUCURSAL", CveSucursal.Trim)
            LoAdapter = New SqlDataAdapter(LoCommand)
            LoAdapter.Fill(lotable)
            Return lotable
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresTodosEmpresaSucursalPfl : " & ex.Message)
        Finally
            LoConexion.Close()
            If LoCommand IsNot Nothing Then LoCommand.Dispose()
            lotable.Dispose()
            If LoAdapter IsNot Nothing Then LoAdapter.Dispose()
            LoConexion.Dispose()
        End Try
    End Function


End Class
End Namespace
