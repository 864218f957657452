' Wraps stored procedures about workers, contracts, branches and related checks, each behind a
' shared routine that opens its own connection from gCONFIG.CONN_STRING_SIST, runs one procedure
' and hands back a DataTable, a single DataRow, a String, a Boolean or nothing at all. No state is
' shared between calls and no call order is required, because every routine builds and tears down
' its own connection, command and adapter. Exceptions raised inside the Try are not rethrown. The
' Catch shows a message box, and the function then ends without a Return, so the caller gets the
' type's default: Nothing, or False for the Boolean checks.
Imports System.Data
Imports System.Data.SqlClient

Namespace ESPIRIT
Partial Public Class CLS_TRABAJADOR

    ''' <summary>
    ''' Returns the rows of the Pfl procedure for a date window, payroll type, branch filter and
    ''' user. Either date may be left unset and reaches the procedure as NULL. The two filter
    ''' strings go through as given, and only Usuario is trimmed.
    ''' </summary>
    Public Shared Function GetTrabajadoresVigentes3(FechaInicio As Date, FechaFin As Date, TipoNomina As String, FiltroSucursal As String, Usuario As String) As DataTable
        Dim _Tabla As DataTable
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Conexion As SqlConnection

        ' Created before the Try, while the connection, command and adapter stay Nothing until
        ' assigned. That is why only _Tabla is disposed in the Finally without an IsNot Nothing
        ' check.
        _Tabla = New DataTable

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' Open sits inside the Try, so a bad connection string or an unreachable server ends
            ' in the message box and a Nothing result.
            _Conexion.Open()

            _Comando = New SqlCommand
            _Comando.Connection = _Conexion
            ' CommandTimeout is in seconds, so 30000 s is 500 minutes, and Fill below is
            ' synchronous, so the calling thread waits that long before a timeout is raised.
            _Comando.CommandTimeout = 30000
            ' With StoredProcedure, SqlClient binds each parameter by its name, so the order of
            ' the Add calls need not follow the procedure's declaration.
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_GRL_GetTrabajadoresVigentesByFechaCNI_Pfl_"

            ' Comparing a Date to Nothing tests for Date.MinValue, so New Date() becomes
            ' DBNull.Value while any real date passes through. This also keeps year 0001, which
            ' SQL datetime cannot hold, from being sent. IIf returns Object, which suits the
            ' Add(name, value) overload.
            _Comando.Parameters.Add("@fecha_i", IIf(FechaInicio = Nothing, DBNull.Value, FechaInicio))
            _Comando.Parameters.Add("@fecha_f", IIf(FechaFin = Nothing, DBNull.Value, FechaFin))
            ' TipoNomina and FiltroSucursal are not trimmed. If either is Nothing, the parameter
            ' carries no value and SqlClient sends it as a default, leaving the outcome to the
            ' procedure's own default or error.
            _Comando.Parameters.Add("@tiponom", TipoNomina)
            _Comando.Parameters.Add("@filtroSucursal", FiltroSucursal)
            ' Trim runs on Usuario, so a Nothing user raises NullReferenceException before any
            ' query, which the Catch turns into a message and a Nothing result.
            _Comando.Parameters.Add("@USUARIO", Usuario.Trim)

            _Adaptador = New SqlDataAdapter(_Comando)
            ' The connection is already open, so Fill uses it and leaves it open; closing it is
            ' left to the Finally.
            _Adaptador.Fill(_Tabla)

            ' The Finally still runs after this Return. The rows were copied into memory by Fill,
            ' so closing the connection there does not empty them.
            Return _Tabla
        Catch ex As Exception
            ' After the message, control falls past the end of the function, so the caller
            ' receives Nothing and must check for it.
            MessageBox.Show("GetTrabajadoresVigentes : " & ex.Message)
        Finally
            ' Each object is tested against Nothing because a failure at or before Open leaves the
            ' command and adapter unassigned.
            If _Conexion IsNot Nothing Then _Conexion.Close()
            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetTrabajadoresVigentes3, but against the CNI2 Pfl procedure and with a trimmed
    ''' company key as an extra filter. A Nothing CveEmpresa fails in Trim and ends in the message
    ''' box.
    ''' </summary>
    Public Shared Function GetTrabajadoresVigentes4(FechaInicio As Date, FechaFin As Date, TipoNomina As String, FiltroSucursal As String, Usuario As String, CveEmpresa As String) As DataTable
        Dim _Tabla As DataTable
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Conexion As SqlConnection

        _Tabla = New DataTable

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand
            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_GRL_GetTrabajadoresVigentesByFechaCNI2_Pfl_"

            ' Same Date.MinValue-to-NULL mapping as in GetTrabajadoresVigentes3, so an unset Date
            ' becomes NULL on either end of the window.
            _Comando.Parameters.Add("@fecha_i", IIf(FechaInicio = Nothing, DBNull.Value, FechaInicio))
            _Comando.Parameters.Add("@fecha_f", IIf(FechaFin = Nothing, DBNull.Value, FechaFin))
            _Comando.Parameters.Add("@tiponom", TipoNomina)
            _Comando.Parameters.Add("@filtroSucursal", FiltroSucursal)
            _Comando.Parameters.Add("@USUARIO", Usuario.Trim)
            ' Both Usuario and CveEmpresa are trimmed, so surrounding spaces on these keys never
            ' reach the procedure.
            _Comando.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            _Adaptador = New SqlDataAdapter(_Comando)
            _Adaptador.Fill(_Tabla)

            Return _Tabla
        Catch ex As Exception
            ' Reports under the same GetTrabajadoresVigentes label as the previous routine, then
            ' returns Nothing.
            MessageBox.Show("GetTrabajadoresVigentes : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()
            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows of sp_GRL_GetTrabajadoresFiniquitosMasivos_ for a company, branch filter
    ''' and payroll type. Operacion, both dates and Personal are passed through unchanged, so their
    ''' meaning is defined by the procedure.
    ''' </summary>
    Public Shared Function GetTrabajadoresFiniquitosMasivos(CveEmpresa As String, FiltroSuc As String, TipoNomina As String, Operacion As Integer, FecBaj As Date, FecApl As Date, Personal As Integer) As DataTable
        Dim _Tabla As DataTable
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Conexion As SqlConnection

        _Tabla = New DataTable

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand
            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_GRL_GetTrabajadoresFiniquitosMasivos_"

            ' CveEmpresa and FiltroSuc are trimmed, so Nothing in either ends in the Catch.
            ' TipoNomina is sent as given.
            _Comando.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            _Comando.Parameters.Add("@tiponom", TipoNomina)
            _Comando.Parameters.Add("@filtroSucursal", FiltroSuc.Trim)
            _Comando.Parameters.Add("@OPERACION", Operacion)
            ' Unlike the Vigentes routines, these dates get no NULL mapping: a default Date is
            ' sent as the year 0001 value, not as NULL.
            _Comando.Parameters.Add("@F_BAJA", FecBaj)
            _Comando.Parameters.Add("@F_APLICA", FecApl)
            ' Operacion and Personal are Integers, so SqlClient infers an int parameter type from
            ' their values.
            _Comando.Parameters.Add("@PERSONAL", Personal)

            _Adaptador = New SqlDataAdapter(_Comando)
            _Adaptador.Fill(_Tabla)

            ' The caller gets the in-memory table, or Nothing if anything above threw.
            Return _Tabla
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresFiniquitosMasivos : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()
            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs sp_GRL_GetTrabajadoresVigentesByPTU_ and returns whatever rows it yields. The command
    ''' is sent without any parameters.
    ''' </summary>
    Public Shared Function GetTrabajadoresVigentesPTU(FechaInicio As Date, FechaFin As Date) As DataTable
        Dim _Tabla As DataTable
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Conexion As SqlConnection

        _Tabla = New DataTable

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand
            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_GRL_GetTrabajadoresVigentesByPTU_"

            ' Filling a single DataTable keeps only the first result set the procedure returns;
            ' any further sets are skipped.
            _Adaptador = New SqlDataAdapter(_Comando)
            _Adaptador.Fill(_Tabla)

            Return _Tabla
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresVigentes : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()
            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetTrabajadoresVigentesPTU, but against the PTUCNI procedure, narrowed by
    ''' payroll type and branch filter, both sent untrimmed.
    ''' </summary>
    Public Shared Function GetTrabajadoresVigentesPTU2(FechaInicio As Date, FechaFin As Date, TipoNomina As String, FiltroSucursal As String) As DataTable
        Dim _Tabla As DataTable
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Conexion As SqlConnection

        _Tabla = New DataTable

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand
            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_GRL_GetTrabajadoresVigentesByPTUCNI_"

            ' If either string is Nothing, the parameter is sent without a value and the procedure
            ' decides how to treat it.
            _Comando.Parameters.Add("@tiponom", TipoNomina)
            _Comando.Parameters.Add("@filtroSucursal", FiltroSucursal)

            _Adaptador = New SqlDataAdapter(_Comando)
            _Adaptador.Fill(_Tabla)

            Return _Tabla
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresVigentes : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()
            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Extends GetTrabajadoresVigentesPTU2 with a trimmed company key and targets the PTUCNI2
    ''' procedure. A Nothing CveEmpresa ends in the Catch.
    ''' </summary>
    Public Shared Function GetTrabajadoresVigentesPTU3(FechaInicio As Date, FechaFin As Date, TipoNomina As String, FiltroSucursal As String, CveEmpresa As String) As DataTable
        Dim _Tabla As DataTable
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Conexion As SqlConnection

        _Tabla = New DataTable

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand
            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_GRL_GetTrabajadoresVigentesByPTUCNI2_"

            _Comando.Parameters.Add("@tiponom", TipoNomina)
            _Comando.Parameters.Add("@filtroSucursal", FiltroSucursal)
            _Comando.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            _Adaptador = New SqlDataAdapter(_Comando)
            _Adaptador.Fill(_Tabla)

            Return _Tabla
        Catch ex As Exception
            ' Uses the same GetTrabajadoresVigentes label as the other Vigentes and PTU routines.
            MessageBox.Show("GetTrabajadoresVigentes : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()
            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns every row sp_GRL_GetTrabajadoresTodos_ produces, with no filter sent. The whole set
    ''' is loaded into memory in one Fill.
    ''' </summary>
    Public Shared Function GetTrabajadoresTodos() As DataTable
        Dim _Tabla As DataTable
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Conexion As SqlConnection

        _Tabla = New DataTable

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand
            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_GRL_GetTrabajadoresTodos_"

            _Adaptador = New SqlDataAdapter(_Comando)
            _Adaptador.Fill(_Tabla)

            Return _Tabla
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresTodos : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()
            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Looks up the contracts of one worker and returns the first row, or Nothing when the
    ''' procedure returns none. A failure also yields Nothing, so a caller cannot tell an empty
    ''' result from a failed query by the return value alone; the message box is the only sign.
    ''' </summary>
    Public Shared Function GetContratoActivo(ClaveTrabajador As String) As DataRow
        Dim _Tabla As DataTable
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Conexion As SqlConnection

        _Tabla = New DataTable

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand
            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_CON_GetContratosByTrabajador_"

            ' The worker key is sent untrimmed, unlike the keys in most of the later routines.
            _Comando.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            ' @detalle is always sent as False, which SqlClient types as bit.
            _Comando.Parameters.Add("@detalle", False)

            _Adaptador = New SqlDataAdapter(_Comando)
            _Adaptador.Fill(_Tabla)

            ' Only the first row is used and any others are dropped, so which contract comes back
            ' depends on the order the procedure emits rows.
            If _Tabla.Rows.Count > 0 Then
                Return _Tabla.Rows(0)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("GetContratoActivo : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()
            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the EXISTE value from the first row of sp_ValidaSaldoActivoByConcepto_ as text, for
    ''' the trimmed company, worker and concept keys plus FecIng. A Nothing key fails in Trim and
    ''' ends in the Catch.
    ''' </summary>
    Public Shared Function ValidaSaldoActivoByConcepto_(CveEmp As String, CveTra As String, CveCon As String, FecIng As Date) As String
        Dim _Tabla As DataTable
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Conexion As SqlConnection
        ' Starts as Nothing and is set only when at least one row comes back.
        Dim _Existe As String

        _Tabla = New DataTable

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand
            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_ValidaSaldoActivoByConcepto_"

            _Comando.Parameters.Add("@CVEEMP", CveEmp.Trim)
            _Comando.Parameters.Add("@CVETRA", CveTra.Trim)
            _Comando.Parameters.Add("@CVECON", CveCon.Trim)
            _Comando.Parameters.Add("@FECING", FecIng)

            _Adaptador = New SqlDataAdapter(_Comando)
            _Adaptador.Fill(_Tabla)

            ' _Tabla was created before the Try and is never reassigned, so this test always
            ' passes and the row count is what decides.
            If _Tabla IsNot Nothing Then
                If _Tabla.Rows.Count > 0 Then
                    Dim vRow As DataRow = _Tabla.Rows(0)
                    ' Worked cases: EXISTE = 'S' returns 'S', a NULL EXISTE returns 'NO', and no
                    ' row at all leaves _Existe as Nothing. A non-null value is converted to
                    ' String implicitly, so a numeric 1 would come back as '1'.
                    _Existe = IIf(Not IsDBNull(vRow.Item("EXISTE")), vRow.Item("EXISTE"), "NO")
                End If
            End If

            ' The caller must handle three outcomes: the procedure's text, 'NO', or Nothing (no
            ' row or failure).
            Return _Existe
        Catch ex As Exception
            MessageBox.Show("ValidaSaldoActivoByConcepto_ : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()
            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Passes a numeric operation code and a trimmed search text to sp_GRL_GetBuscar_ and returns
    ''' its rows. The shape of the result is defined by the procedure, not here.
    ''' </summary>
    Public Shared Function GetBuscar(Operacion As Integer, Buscar As String) As DataTable
        Dim _Tabla As DataTable
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Conexion As SqlConnection

        _Tabla = New DataTable

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand
            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_GRL_GetBuscar_"

            _Comando.Parameters.Add("@Operacion", Operacion)
            ' Trim removes padding from the search text before it is sent, and a Nothing Buscar
            ' raises in Trim and ends in the Catch.
            _Comando.Parameters.Add("@Buscar", Buscar.Trim)

            _Adaptador = New SqlDataAdapter(_Comando)
            _Adaptador.Fill(_Tabla)

            Return _Tabla
        Catch ex As Exception
            MessageBox.Show("GetBuscar : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()
            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs sp_CargaSucursalesDG_ for a branch key, user and Operacion code. As a Sub it returns
    ''' nothing to the caller, so any effect of the call lives on the server.
    ''' </summary>
    Public Shared Sub CargaSucursalesDG(CveSuc As String, Usuario As String, Operacion As Integer)
        Dim _Conexion As SqlConnection
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Tabla As New DataTable
        Dim _Result As Double = Nothing
        Dim _Cont As Integer = 0
        Dim vRow As DataRow
        Dim _Existe As Boolean

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand

            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_CargaSucursalesDG_"

            ' CveSuc and Usuario are trimmed, so Nothing for either lands in the Catch before the
            ' procedure runs.
            _Comando.Parameters.Add("@CLAVE_SUCURSAL", CveSuc.Trim)
            _Comando.Parameters.Add("@USUARIO", Usuario.Trim)
            _Comando.Parameters.Add("@OPERACION", Operacion)

            _Adaptador = New SqlDataAdapter(_Comando)
            ' Fill is what executes the procedure here. The rows it loads are not read afterwards,
            ' and the table is disposed in the Finally.
            _Adaptador.Fill(_Tabla)
        Catch ex As Exception
            MessageBox.Show("CargaSucursalesDG : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()

            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the EXISTE value from the first row of sp_CAP_ValidaFechaHistorialSDP_, converted to
    ''' Boolean, for trimmed company, worker and Tipo keys plus a date.
    ''' </summary>
    Public Shared Function ValidaFechaHistorialSDP(CveEmp As String, CveTrab As String, Tipo As String, Fecha As Date) As Boolean
        Dim _Conexion As SqlConnection
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Tabla As New DataTable
        Dim _Result As Double = Nothing
        Dim _Cont As Integer = 0
        Dim vRow As DataRow
        ' Defaults to False, which is the result both when no row comes back and when the Catch
        ' runs.
        Dim _Existe As Boolean

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand

            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_CAP_ValidaFechaHistorialSDP_"

            _Comando.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            _Comando.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            _Comando.Parameters.Add("@TIPO", Tipo.Trim)
            _Comando.Parameters.Add("@FECHA", Fecha)

            _Adaptador = New SqlDataAdapter(_Comando)
            _Adaptador.Fill(_Tabla)

            If _Tabla IsNot Nothing Then
                If _Tabla.Rows.Count > 0 Then
                    vRow = _Tabla.Rows(0)
                    ' A NULL EXISTE becomes 0 and therefore False. A bit or numeric value converts
                    ' as usual, so 1 gives True and 0 gives False. Text that Boolean conversion
                    ' cannot read raises an exception that the Catch reports, which again leaves
                    ' False.
                    _Existe = IIf(Not IsDBNull(vRow.Item("EXISTE")), vRow.Item("EXISTE"), 0)
                End If
            End If

            Return _Existe
        Catch ex As Exception
            MessageBox.Show("ValidaFechaHistorialSDP : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()

            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Applies the same EXISTE-to-Boolean reading as ValidaFechaHistorialSDP, keyed only by the
    ''' trimmed worker key. False covers no row, NULL, 0 and failure alike.
    ''' </summary>
    Public Shared Function ValidaExisteTrabajador(CveTrab As String) As Boolean
        Dim _Conexion As SqlConnection
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Tabla As New DataTable
        Dim _Result As Double = Nothing
        Dim _Cont As Integer = 0
        Dim vRow As DataRow
        Dim _Existe As Boolean

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand

            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_CLS_TRABAJADOR_ValidaExisteTrab_"

            _Comando.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)

            _Adaptador = New SqlDataAdapter(_Comando)
            _Adaptador.Fill(_Tabla)

            If _Tabla IsNot Nothing Then
                If _Tabla.Rows.Count > 0 Then
                    vRow = _Tabla.Rows(0)
                    _Existe = IIf(Not IsDBNull(vRow.Item("EXISTE")), vRow.Item("EXISTE"), 0)
                End If
            End If

            Return _Existe
        Catch ex As Exception
            MessageBox.Show("ValidaExisteTrabajador : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()

            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs sp_CLS_TRABAJADORES_BorraNomina_ for a company, worker and payroll type, and returns
    ''' any rows it produces. No transaction is opened on this side, so whatever the procedure
    ''' writes is governed by the procedure itself.
    ''' </summary>
    Public Shared Function BorraTrabajadorKardexNomina(CveEmp As String, TipoNom As String, CveTrab As String) As DataTable
        Dim _Conexion As SqlConnection
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Tabla As New DataTable
        Dim _Result As Double = Nothing
        Dim _Cont As Integer = 0

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand

            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_CLS_TRABAJADORES_BorraNomina_"

            ' The parameters are added in a different order from the signature (company, worker,
            ' payroll type). Binding is by name, so the order carries no meaning.
            _Comando.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            _Comando.Parameters.Add("@CVETRABAJADOR", CveTrab.Trim)
            _Comando.Parameters.Add("@TIPONOMINA", TipoNom.Trim)

            _Adaptador = New SqlDataAdapter(_Comando)
            _Adaptador.Fill(_Tabla)

            Return _Tabla
        Catch ex As Exception
            MessageBox.Show("BorraTrabajadorKardexNomina : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()

            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw result table of sp_CLS_TRABAJADOR_ValidaFechaHistorialDPS_ for the trimmed
    ''' worker, company and Hist values plus a date. No interpretation happens here, so the caller
    ''' reads the outcome from the columns.
    ''' </summary>
    Public Shared Function ValidaFechaHistorialDPS(CveTrab As String, CveEmp As String, Fecha As Date, Hist As String) As DataTable
        Dim _Conexion As SqlConnection
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Tabla As New DataTable
        Dim _Result As Double = Nothing
        Dim _Cont As Integer = 0

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand

            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_CLS_TRABAJADOR_ValidaFechaHistorialDPS_"

            _Comando.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            _Comando.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            ' Fecha gets no NULL mapping, so a default Date is sent as the year 0001 value.
            _Comando.Parameters.Add("@FECHA", Fecha)
            _Comando.Parameters.Add("@HIST", Hist.Trim)

            _Adaptador = New SqlDataAdapter(_Comando)
            _Adaptador.Fill(_Tabla)

            Return _Tabla
        Catch ex As Exception
            MessageBox.Show("ValidaFechaHistorialDPS : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()

            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw rows of sp_CLS_FINIQUITO_ValidaExisteFiniquito_ for one trimmed worker key.
    ''' An empty table means the procedure returned no rows, while Nothing means the call failed.
    ''' </summary>
    Public Shared Function ValidaExisteFiniquito(Clave As String) As DataTable
        Dim _Conexion As SqlConnection
        Dim _Comando As SqlCommand
        Dim _Adaptador As SqlDataAdapter
        Dim _Tabla As New DataTable
        Dim _Result As Double = Nothing
        Dim _Cont As Integer = 0

        Try
            _Conexion = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _Conexion.Open()

            _Comando = New SqlCommand

            _Comando.Connection = _Conexion
            _Comando.CommandTimeout = 30000
            _Comando.CommandType = CommandType.StoredProcedure
            _Comando.CommandText = "sp_CLS_FINIQUITO_ValidaExisteFiniquito_"

            _Comando.Parameters.Add("@CLAVE_TRABAJADOR", Clave.Trim)

            _Adaptador = New SqlDataAdapter(_Comando)
            _Adaptador.Fill(_Tabla)

            ' The table is already filled here, so the connection closing in the Finally does not
            ' affect what the caller receives.
            Return _Tabla
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.ValidaExisteFiniquito  : " & ex.Message)
        Finally
            If _Conexion IsNot Nothing Then _Conexion.Close()

            If _Comando IsNot Nothing Then _Comando.Dispose()
            _Tabla.Dispose()
            If _Adaptador IsNot Nothing Then _Adaptador.Dispose()
            If _Conexion IsNot Nothing Then _Conexion.Dispose()
        End Try
    End Function

End Class
End Namespace
