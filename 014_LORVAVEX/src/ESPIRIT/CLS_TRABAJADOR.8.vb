' Reads per-worker data from the system database: overtime for a fiscal year, monthly, two-month
' and yearly accumulated totals, notes and personal messages, and branch and department history.
' Every function follows the same path. It opens its own SqlConnection from
' gCONFIG.CONN_STRING_SIST, runs one named stored procedure keyed on the instance field
' _CLAVE_TRABAJADOR (some also take a company key, a period or an operation code), fills a
' DataTable through a SqlDataAdapter and returns it. The only shared state is that worker key and,
' for the overtime query, _CLAVE_COMPANIA, both read at call time. No call depends on another
' having run first. Each function catches its own exceptions, shows them in a message box prefixed
' with a label, and then returns Nothing, so callers must test for Nothing.
Imports System.Data.SqlClient

Namespace ESPIRIT
Partial Public Class CLS_TRABAJADOR

    ''' <summary>
    ''' Runs the overtime procedure for one fiscal year, scoped by both the worker key and the
    ''' company key held on this instance. Both keys are trimmed before they are sent. It is the
    ''' only query here that takes the company from _CLAVE_COMPANIA rather than from an argument.
    ''' </summary>
    Public Function GetTiempoExtraByEjercicio(ByVal Ejercicio As Int32) As DataTable
        ' The table is created before the Try, so the Finally block can reach it even when opening
        ' the connection fails.
        Dim dtResultados As New DataTable

        ' These locals start out as Nothing, and the IsNot Nothing checks in Finally rely on that
        ' when an early step throws before they are assigned.
        Dim oConn As SqlClient.SqlConnection
        Dim cmdProducto As SqlClient.SqlCommand
        Dim daProducto As SqlClient.SqlDataAdapter

        Try
            ' A fresh connection is built and opened for this call alone. The connection string
            ' comes from the shared configuration object, so every query in this class goes to the
            ' same database.
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdProducto = New SqlClient.SqlCommand
            cmdProducto.Connection = oConn
            ' CommandTimeout is measured in seconds, so 30000 lets the procedure run about 8.3
            ' hours (30000 / 3600) before the client stops waiting.
            cmdProducto.CommandTimeout = 30000
            ' With StoredProcedure, CommandText is taken as a procedure name and the parameters
            ' bind by their names, so the order of the Add calls below does not matter.
            cmdProducto.CommandType = CommandType.StoredProcedure
            cmdProducto.CommandText = "sp_GRL_GetTrabajadorTiempoExtraByEjercicio_"
            ' Add with a name and a value infers the SQL type from the .NET value: the trimmed
            ' String keys go as nvarchar, and Ejercicio, an Int32, goes as int.
            cmdProducto.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR.Trim)
            cmdProducto.Parameters.Add("@CLAVE_EMPRESA", Me._CLAVE_COMPANIA.Trim)
            cmdProducto.Parameters.Add("@EJERCICIO", Ejercicio)

            daProducto = New SqlClient.SqlDataAdapter(cmdProducto)
            ' The connection is already open, so Fill uses it and leaves it open. Fill builds the
            ' table's columns from the result set and adds one DataRow per returned row; an empty
            ' result gives a table with columns and no rows, not Nothing.
            daProducto.Fill(dtResultados)
            ' A Return inside Try still runs the Finally block before control leaves the function.
            Return dtResultados
        Catch e As Exception
            ' After the message box the function reaches End Function without a Return, so its
            ' result is Nothing, the default for a reference type.
            MessageBox.Show("GetTiempoExtraByEjercicio : " & e.Message)
        Finally
            ' Close runs before Dispose so the connection goes back to the pool. The null test
            ' covers a throw inside the SqlConnection constructor, before oConn is assigned.
            If oConn IsNot Nothing Then oConn.Close()
            If cmdProducto IsNot Nothing Then cmdProducto.Dispose()
            dtResultados.Dispose()
            If daProducto IsNot Nothing Then daProducto.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

#Region "AcumuladosTrabajador"
    '
    ' Obtiene los acumulados mensuales y anuales de un trabajador en particular
    '
    Public Function GetAcumuladosMensuales(ByVal Anio As Integer) As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdAcumulados As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try

            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdAcumulados = New SqlClient.SqlCommand
            cmdAcumulados.Connection = oConn
            cmdAcumulados.CommandTimeout = 30000
            cmdAcumulados.CommandType = CommandType.StoredProcedure
            ' Fetches this worker's monthly totals for one year. Only the worker and the year are
            ' sent, with no company key.
            cmdAcumulados.CommandText = "sp_GRL_GetTrabajadorAcumuladosMensuales_"
            ' The worker key is sent as stored, without Trim, so any trailing spaces in
            ' _CLAVE_TRABAJADOR reach the procedure unchanged.
            cmdAcumulados.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)
            ' Anio is not validated here; zero, negative or far-off years are passed straight
            ' through as int, and the procedure decides what they match.
            cmdAcumulados.Parameters.Add("@anio", Anio)

            daRegistro = New SqlClient.SqlDataAdapter(cmdAcumulados)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetAcumuladosMensuales : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdAcumulados IsNot Nothing Then cmdAcumulados.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function

    '
    ' Obtiene los acumulados mensuales y anuales de un trabajador en particular
    '
    Public Function GetAcumuladosMensualesPorEmpresa(ByVal Anio As Integer, ByVal CveEmpresa As String, ByVal Operacion As Integer) As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdAcumulados As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try

            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdAcumulados = New SqlClient.SqlCommand
            cmdAcumulados.Connection = oConn
            cmdAcumulados.CommandTimeout = 30000
            cmdAcumulados.CommandType = CommandType.StoredProcedure
            ' Company-scoped counterpart of GetAcumuladosMensuales: the company comes from the
            ' caller, not from _CLAVE_COMPANIA. Operacion is an extra int whose meaning is defined
            ' only inside the procedure.
            cmdAcumulados.CommandText = "sp_GRL_GetTrabajadorAcumuladosMensualesEmpresa_"
            cmdAcumulados.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)
            cmdAcumulados.Parameters.Add("@anio", Anio)
            ' Trim is called on CveEmpresa, so passing Nothing raises NullReferenceException
            ' inside the Try. It is caught and shown, and the function returns Nothing.
            cmdAcumulados.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            ' Operacion is forwarded with no range check, so any value the procedure does not
            ' recognise is left for the procedure to handle.
            cmdAcumulados.Parameters.Add("@OPERACION", Operacion)

            daRegistro = New SqlClient.SqlDataAdapter(cmdAcumulados)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetAcumuladosMensualesPorEmpresa : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdAcumulados IsNot Nothing Then cmdAcumulados.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function

    '
    ' Obtiene los acumulados bimestrales de un trabajador en particular
    '
    Public Function GetAcumuladosBimestrales(ByVal Anio As Integer) As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdAcumulados As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try

            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdAcumulados = New SqlClient.SqlCommand
            cmdAcumulados.Connection = oConn
            cmdAcumulados.CommandTimeout = 30000
            cmdAcumulados.CommandType = CommandType.StoredProcedure
            ' Two-month totals use exactly the same inputs as the monthly query, the worker key
            ' and the year, so the two differ only in the procedure name.
            cmdAcumulados.CommandText = "sp_GRL_GetTrabajadorAcumuladosBimestrales_"
            cmdAcumulados.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)
            cmdAcumulados.Parameters.Add("@anio", Anio)

            daRegistro = New SqlClient.SqlDataAdapter(cmdAcumulados)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetAcumuladosMensuales : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdAcumulados IsNot Nothing Then cmdAcumulados.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function

    '
    ' Obtiene los acumulados bimestrales de un trabajador en particular
    '
    Public Function GetAcumuladosBimestralesPorEmpresa(ByVal Anio As Integer, ByVal CveEmpresa As String, ByVal Operacion As Integer) As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdAcumulados As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try

            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdAcumulados = New SqlClient.SqlCommand
            cmdAcumulados.Connection = oConn
            cmdAcumulados.CommandTimeout = 30000
            cmdAcumulados.CommandType = CommandType.StoredProcedure
            ' Two-month totals limited to one caller-supplied company, with the same three inputs
            ' (year, trimmed company key, operation code) as the monthly and yearly per-company
            ' queries.
            cmdAcumulados.CommandText = "sp_GRL_GetTrabajadorAcumuladosBimestralesEmpresa_"
            cmdAcumulados.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)
            cmdAcumulados.Parameters.Add("@anio", Anio)
            ' The company key is trimmed while the worker key on the line above is not, so only
            ' the company value loses its trailing spaces.
            cmdAcumulados.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmdAcumulados.Parameters.Add("@OPERACION", Operacion)

            daRegistro = New SqlClient.SqlDataAdapter(cmdAcumulados)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetAcumuladosBimestralesPorEmpresa : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdAcumulados IsNot Nothing Then cmdAcumulados.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function

    '
    ' Obtiene acumulado de un trabajador en particular en un mes determinado
    '
    Public Function GetAcumuladosByMes(ByVal Anio As Integer, ByVal Mes As Integer) As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdAcumulados As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdAcumulados = New SqlClient.SqlCommand
            cmdAcumulados.Connection = oConn
            cmdAcumulados.CommandTimeout = 30000
            cmdAcumulados.CommandType = CommandType.StoredProcedure
            ' Reads the totals for a single month of the given year for this worker.
            cmdAcumulados.CommandText = "sp_GRL_GetTrabajadorAcumuladoByMes_"
            cmdAcumulados.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)
            cmdAcumulados.Parameters.Add("@anio", Anio)
            ' Mes is sent as given with no check, so a value outside 1 to 12 is passed on and the
            ' procedure decides the outcome, which may be an empty table.
            cmdAcumulados.Parameters.Add("@mes", Mes)

            daRegistro = New SqlClient.SqlDataAdapter(cmdAcumulados)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetAcumuladosByMes : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdAcumulados IsNot Nothing Then cmdAcumulados.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    '
    ' Obtiene acumulado de un trabajador en particular en un mes determinado
    '
    Public Function GetAcumuladosByBimeste(ByVal Anio As Integer, ByVal Mes As Integer) As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdAcumulados As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdAcumulados = New SqlClient.SqlCommand
            cmdAcumulados.Connection = oConn
            cmdAcumulados.CommandTimeout = 30000
            cmdAcumulados.CommandType = CommandType.StoredProcedure
            ' Although this calls the two-month procedure, the period still goes in a parameter
            ' named @mes as a month number. Mapping that month to its two-month period is left to
            ' the procedure.
            cmdAcumulados.CommandText = "sp_GRL_GetTrabajadorAcumuladoByBimestre_"
            cmdAcumulados.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)
            cmdAcumulados.Parameters.Add("@anio", Anio)
            ' Whatever month the caller passes is sent unchanged, exactly as in
            ' GetAcumuladosByMes; no conversion to a period index happens here.
            cmdAcumulados.Parameters.Add("@mes", Mes)

            daRegistro = New SqlClient.SqlDataAdapter(cmdAcumulados)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetAcumuladosByBimeste : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdAcumulados IsNot Nothing Then cmdAcumulados.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns this worker's yearly totals for the given year. Like the other accumulated-total
    ''' queries, it sends the untrimmed worker key and no company key.
    ''' </summary>
    Public Function GetAcumuladosAnuales(ByVal Anio As Integer) As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdAcumulados As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try

            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdAcumulados = New SqlClient.SqlCommand
            cmdAcumulados.Connection = oConn
            cmdAcumulados.CommandTimeout = 30000
            cmdAcumulados.CommandType = CommandType.StoredProcedure
            ' The procedure receives only @CLAVE_TRABAJADOR and @anio, so any further breakdown in
            ' the result comes from the procedure itself.
            cmdAcumulados.CommandText = "sp_GRL_GetTrabajadorAcumuladosAnuales_"
            cmdAcumulados.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)
            cmdAcumulados.Parameters.Add("@anio", Anio)

            daRegistro = New SqlClient.SqlDataAdapter(cmdAcumulados)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetAcumuladosMensuales : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdAcumulados IsNot Nothing Then cmdAcumulados.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function

    '
    ' Obtiene los acumulados anuales de un trabajador en particular por empresa
    '
    Public Function GetAcumuladosAnualesPorEmpresa(ByVal Anio As Integer, ByVal CveEmpresa As String, ByVal Operacion As Integer) As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdAcumulados As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try

            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdAcumulados = New SqlClient.SqlCommand
            cmdAcumulados.Connection = oConn
            cmdAcumulados.CommandTimeout = 30000
            cmdAcumulados.CommandType = CommandType.StoredProcedure
            ' Yearly counterpart of the per-company monthly and two-month queries. It sends the
            ' same worker key, year, trimmed company key and operation code, so a caller can
            ' switch between the three by name alone.
            cmdAcumulados.CommandText = "sp_GRL_GetTrabajadorAcumuladosAnualesEmpresa_"
            cmdAcumulados.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)
            cmdAcumulados.Parameters.Add("@anio", Anio)
            ' A Nothing CveEmpresa fails here; the exception is caught, shown, and the function
            ' returns Nothing.
            cmdAcumulados.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmdAcumulados.Parameters.Add("@OPERACION", Operacion)

            daRegistro = New SqlClient.SqlDataAdapter(cmdAcumulados)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetAcumuladosMensuales : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdAcumulados IsNot Nothing Then cmdAcumulados.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function

#End Region

#Region "Mensajes"

    ''' <summary>
    ''' Returns this worker's notes within one company named by the caller. Both keys are trimmed,
    ''' so stray spaces on either side do not change which rows match.
    ''' </summary>
    Public Function GetNotas(ByVal CveEmpresa As String) As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdRegistro As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try

            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdRegistro = New SqlClient.SqlCommand
            cmdRegistro.Connection = oConn
            cmdRegistro.CommandTimeout = 30000
            cmdRegistro.CommandType = CommandType.StoredProcedure
            cmdRegistro.CommandText = "sp_GRL_GetTrabajadorNotas_"
            ' The worker key is trimmed here, which the accumulated-total queries do not do, so
            ' the two groups can send different strings for the same worker.
            cmdRegistro.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR.Trim)
            ' CveEmpresa must not be Nothing; otherwise Trim throws, and the caught exception
            ' turns the result into Nothing.
            cmdRegistro.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)

            daRegistro = New SqlClient.SqlDataAdapter(cmdRegistro)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetNotas : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdRegistro IsNot Nothing Then cmdRegistro.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Lists the personal messages for this worker. Only the worker key is sent, so no company or
    ''' date filter is applied by this code.
    ''' </summary>
    Public Function GetMensajesPersonales() As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdRegistro As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try

            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdRegistro = New SqlClient.SqlCommand
            cmdRegistro.Connection = oConn
            cmdRegistro.CommandTimeout = 30000
            cmdRegistro.CommandType = CommandType.StoredProcedure
            cmdRegistro.CommandText = "sp_GRL_GetTrabajadorMensajesPersonales_"
            ' The key goes out untrimmed, matching the accumulated-total queries rather than
            ' GetNotas.
            cmdRegistro.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)

            daRegistro = New SqlClient.SqlDataAdapter(cmdRegistro)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetMensajesPersonales : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdRegistro IsNot Nothing Then cmdRegistro.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The parameterless overload passes Nothing, which for a Date parameter becomes Date's default
    ''' value. The other overload treats that value as "no date" and sends SQL NULL.
    ''' </summary>
    Public Function GetMensajePersonal() As DataRow
        Return GetMensajePersonal(Nothing)
    End Function

    ''' <summary>
    ''' Returns a single DataRow rather than a table: the first row produced by the procedure, or
    ''' Nothing when there are no rows or an exception was caught.
    ''' </summary>
    Public Function GetMensajePersonal(ByVal Fecha As Date) As DataRow
        Dim dtResultados As New DataTable
        Dim oConn As SqlClient.SqlConnection
        Dim cmdRegistro As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try
            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdRegistro = New SqlClient.SqlCommand
            cmdRegistro.Connection = oConn
            cmdRegistro.CommandTimeout = 30000
            cmdRegistro.CommandType = CommandType.StoredProcedure
            cmdRegistro.CommandText = "sp_GRL_GetTrabajadorMensajePersonal_ "
            cmdRegistro.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)
            ' Fecha = Nothing is true only for Date's default value, which is what the
            ' parameterless overload supplies, so that case sends DBNull. IIf evaluates both
            ' branches and returns Object, which lets one Add call carry either DBNull or the
            ' Date.
            cmdRegistro.Parameters.Add("@fecha", IIf(Fecha = Nothing, DBNull.Value, Fecha))

            daRegistro = New SqlClient.SqlDataAdapter(cmdRegistro)
            daRegistro.Fill(dtResultados)
            ' When the procedure returns no rows, the function falls to Return Nothing, so callers
            ' must check the result before reading any column.
            If Not dtResultados Is Nothing AndAlso dtResultados.Rows.Count > 0 Then

                ' Only the first row is handed back; any further rows the procedure returns are
                ' ignored. The row still belongs to dtResultados and keeps that table's columns.
                Return dtResultados.Rows(0)
            End If
            Return Nothing
        Catch e As Exception
            MessageBox.Show("GetMensajePersonal : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdRegistro IsNot Nothing Then cmdRegistro.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function

#End Region

#Region "HistorialCustodiasEmp"

    ''' <summary>
    ''' Returns the branch history for this worker, keyed only on the worker.
    ''' </summary>
    Public Function GetHistorialSucursales() As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdRegistro As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try

            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdRegistro = New SqlClient.SqlCommand
            cmdRegistro.Connection = oConn
            cmdRegistro.CommandTimeout = 30000
            cmdRegistro.CommandType = CommandType.StoredProcedure
            cmdRegistro.CommandText = "sp_GRL_GetTrabajadorHistorialSucursal_"
            ' No company filter is sent, so rows from every company the procedure links to this
            ' worker can appear.
            cmdRegistro.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)

            daRegistro = New SqlClient.SqlDataAdapter(cmdRegistro)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetHistorialSucursales : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdRegistro IsNot Nothing Then cmdRegistro.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' A second branch-history query with the same single input as GetHistorialSucursales. Any
    ''' difference between their rows comes only from the procedure each one calls.
    ''' </summary>
    Public Function GetHistorialSucursalesEmp() As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdRegistro As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try

            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdRegistro = New SqlClient.SqlCommand
            cmdRegistro.Connection = oConn
            cmdRegistro.CommandTimeout = 30000
            cmdRegistro.CommandType = CommandType.StoredProcedure
            cmdRegistro.CommandText = "sp_GRL_GetTrabajadorHistorialSucursalEmp_"
            ' Untrimmed worker key, as in the other single-key history queries in this region.
            cmdRegistro.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)

            daRegistro = New SqlClient.SqlDataAdapter(cmdRegistro)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetHistorialSucursalesEmp : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdRegistro IsNot Nothing Then cmdRegistro.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Branch history narrowed to one company given by the caller. Both keys are trimmed before
    ''' binding, so a key with trailing spaces still matches.
    ''' </summary>
    Public Function GetHistorialSucursalesEmpByEmpresa(CveEmpresa As String) As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdRegistro As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try

            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdRegistro = New SqlClient.SqlCommand
            cmdRegistro.Connection = oConn
            cmdRegistro.CommandTimeout = 30000
            cmdRegistro.CommandType = CommandType.StoredProcedure
            cmdRegistro.CommandText = "sp_GRL_GetTrabajadorHistorialSucursalEmpByEmpresa_"
            cmdRegistro.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR.Trim)
            ' A Nothing CveEmpresa makes Trim throw; the caught exception means the caller
            ' receives Nothing instead of a table.
            cmdRegistro.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)

            daRegistro = New SqlClient.SqlDataAdapter(cmdRegistro)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetHistorialSucursalesEmp : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdRegistro IsNot Nothing Then cmdRegistro.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function
#End Region

#Region "HistorialDepartamentos"
    ''' <summary>
    ''' Department history for this worker, keyed only on the worker and following the same path as
    ''' the branch-history queries.
    ''' </summary>
    Public Function GetHistorialDepartamentos() As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdRegistro As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try

            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdRegistro = New SqlClient.SqlCommand
            cmdRegistro.Connection = oConn
            cmdRegistro.CommandTimeout = 30000
            cmdRegistro.CommandType = CommandType.StoredProcedure
            cmdRegistro.CommandText = "sp_GRL_GetTrabajadorHistorialDepartamento_"
            ' No company filter is sent, so the procedure alone decides which departments are
            ' included.
            cmdRegistro.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)

            daRegistro = New SqlClient.SqlDataAdapter(cmdRegistro)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetHistorialDepartamentos : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdRegistro IsNot Nothing Then cmdRegistro.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Variant of the department history using the ...Emp procedure with the same single input. The
    ''' difference in the returned rows comes only from the procedure.
    ''' </summary>
    Public Function GetHistorialDepartamentosEmp() As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdRegistro As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try

            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdRegistro = New SqlClient.SqlCommand
            cmdRegistro.Connection = oConn
            cmdRegistro.CommandTimeout = 30000
            cmdRegistro.CommandType = CommandType.StoredProcedure
            cmdRegistro.CommandText = "sp_GRL_GetTrabajadorHistorialDepartamentoEmp_"
            ' The worker key is sent untrimmed, unlike in the per-company department query below.
            cmdRegistro.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR)

            daRegistro = New SqlClient.SqlDataAdapter(cmdRegistro)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            MessageBox.Show("GetHistorialDepartamentosEmp : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdRegistro IsNot Nothing Then cmdRegistro.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Department history limited to one caller-supplied company, with both keys trimmed. It is the
    ''' department counterpart of GetHistorialSucursalesEmpByEmpresa.
    ''' </summary>
    Public Function GetHistorialDepartamentosEmpByEmpresa(CveEmpresa As String) As DataTable
        Dim dtResultados As New DataTable

        Dim oConn As SqlClient.SqlConnection
        Dim cmdRegistro As SqlClient.SqlCommand
        Dim daRegistro As SqlClient.SqlDataAdapter

        Try

            oConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            cmdRegistro = New SqlClient.SqlCommand
            cmdRegistro.Connection = oConn
            cmdRegistro.CommandTimeout = 30000
            cmdRegistro.CommandType = CommandType.StoredProcedure
            cmdRegistro.CommandText = "sp_GRL_GetTrabajadorHistorialDepartamentoEmpByEmpresa_"
            cmdRegistro.Parameters.Add("@CLAVE_TRABAJADOR", Me._CLAVE_TRABAJADOR.Trim)
            ' CveEmpresa must be non-Nothing; otherwise the caught NullReferenceException is shown
            ' and the function returns Nothing.
            cmdRegistro.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)

            daRegistro = New SqlClient.SqlDataAdapter(cmdRegistro)
            daRegistro.Fill(dtResultados)
            Return dtResultados
        Catch e As Exception
            ' The message label matches this function's name, so an error shown to the user can be
            ' traced back to this query.
            MessageBox.Show("GetHistorialDepartamentosEmpByEmpresa : " & e.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmdRegistro IsNot Nothing Then cmdRegistro.Dispose()
            dtResultados.Dispose()
            If daRegistro IsNot Nothing Then daRegistro.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try

    End Function

#End Region

End Class
End Namespace
