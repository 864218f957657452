' Runs a set of stored procedures on the system database and returns each one's first result set
' as a DataTable, with one shared function per procedure. Every function follows the same
' sequence: create a SqlConnection from gCONFIG.CONN_STRING_SIST, open it, build a
' stored-procedure command, attach any parameters, fill a new table through a SqlDataAdapter, and
' release the objects in Finally. No state is shared between calls, because each function opens
' and closes its own connection, so they can be called in any order. Errors raised while opening,
' executing or filling are shown in a message box and not rethrown, so the caller then receives
' Nothing and must check for it.
Imports System.Data.SqlClient
Namespace ESPIRIT.REPRH
Partial Public Class CLS_CATALOGOS

    ''' <summary>
    ''' Takes no parameters, so the procedure decides which rows make up the full concepts catalog.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosCompleto() As DataTable

        Dim Tabla As New DataTable

        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try


            ' A new connection is built on every call from the shared configuration string, so
            ' changing gCONFIG.CONN_STRING_SIST redirects every function in this class.
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            ' CommandTimeout is measured in seconds, so long-running report procedures get far
            ' more time than the default of 30 seconds.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_R_CatalogoConceptosCompleto_"

            da = New SqlDataAdapter(cmd)
            ' Fill keeps the connection open because it was already opened above; it loads only
            ' the first result set the procedure returns into Tabla.
            da.Fill(Tabla)

            Return Tabla

        Catch ex As Exception
            ' The exception is handled here and not rethrown, so execution falls through Finally
            ' and the function ends without a Return, which yields Nothing.
            MessageBox.Show("GetTrabajadoresActivos : " & ex.Message)
        Finally
            cn.Close()
            ' The command and adapter are checked for Nothing because an exception in cn.Open
            ' leaves them unassigned.
            If cmd IsNot Nothing Then cmd.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends the worker key without trimming, unlike the later functions, so surrounding spaces
    ''' reach the procedure unchanged.
    ''' </summary>
    Public Shared Function GetContratosByTrabajador(ClaveTrabajador As String) As DataTable

        Dim Tabla As New DataTable

        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try


            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CON_GetContratosByTrabajador_"
            ' Parameters.Add with a name and a value infers the SQL type from the .NET value, so a
            ' String becomes an NVarChar parameter here.
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            ' @detalle is always sent as True, which is inferred as a bit parameter, so callers
            ' cannot ask for any other value through this function.
            cmd.Parameters.Add("@detalle", True)

            da = New SqlDataAdapter(cmd)
            da.Fill(Tabla)

            Return Tabla

        Catch ex As Exception
            MessageBox.Show("GetCatalogoContratosByTrabajador : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Year, bimester and date go to the procedure exactly as given; no range check is made here,
    ''' so a bimestre of 0 or 7 still reaches the server.
    ''' </summary>
    Public Shared Function GetConceptosVariabilidad(anio As Integer, bimestre As Integer, fecha As DateTime) As DataTable

        Dim Tabla As New DataTable

        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try


            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_VAR_ReporteVariabilidadBimestral_"
            cmd.Parameters.Add("@anio", anio)
            cmd.Parameters.Add("@bimestre", bimestre)
            ' A DateTime value is inferred as a DateTime parameter, so the time part of fecha is
            ' sent along with the date.
            cmd.Parameters.Add("@fecha_aplica", fecha)

            da = New SqlDataAdapter(cmd)
            da.Fill(Tabla)

            Return Tabla

        Catch ex As Exception
            MessageBox.Show("GetConceptosVariabilidad : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Takes a period key and passes it to the procedure without trimming.
    ''' </summary>
    Public Shared Function GetConceptosByPeriodo(CLAVE_PERIODO As String) As DataTable

        Dim Tabla As New DataTable

        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            ' Shares the table-filling pattern with GetConceptosPeriodoActual, but it runs a
            ' different procedure that takes an explicit period key.
            cmd.CommandText = "sp_VAR_ReporteVariabilidadPeriodoAnt_"
            cmd.Parameters.Add("@CLAVE_PERIODO", CLAVE_PERIODO)

            da = New SqlDataAdapter(cmd)
            da.Fill(Tabla)

            Return Tabla

        Catch ex As Exception
            MessageBox.Show("GetConceptosByPeriodo : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Takes no period argument, so the procedure alone decides which period counts as current.
    ''' </summary>
    Public Shared Function GetConceptosPeriodoActual() As DataTable

        Dim Tabla As New DataTable

        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_VAR_ReporteVariabilidadPeriodoAct_"

            da = New SqlDataAdapter(cmd)
            da.Fill(Tabla)

            Return Tabla

        Catch ex As Exception
            MessageBox.Show("GetConceptosPeriodoActual : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the absence-type catalog exactly as the procedure produces it; no filtering or
    ''' sorting is done on the client.
    ''' </summary>
    Public Shared Function GetCatalogoTipoAusentismos() As DataTable

        Dim Tabla As New DataTable

        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try


            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_CatalogoAusentismos_"

            da = New SqlDataAdapter(cmd)
            da.Fill(Tabla)

            Return Tabla

        Catch ex As Exception
            MessageBox.Show("GetCatalogoTipoAusentismos : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the catalog of worker fields exactly as the procedure produces it.
    ''' </summary>
    Public Shared Function GetCatalogoCamposTrabajador() As DataTable

        Dim Tabla As New DataTable

        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try


            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_RPT_CatalogoCamposTrabajador_"

            da = New SqlDataAdapter(cmd)
            da.Fill(Tabla)

            Return Tabla

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCamposTrabajador : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Each string argument except Operacion is trimmed before it is sent. Passing Nothing for any
    ''' of them throws inside Trim, which the Catch block handles, so the call returns Nothing.
    ''' </summary>
    Public Shared Function GetTrabajadoresByPeriodo(Clave_Periodo As String, Filtro As String, Filtro2 As String, Operacion As String, Estado As Integer, FecI As Date, FecF As Date, ClaveEmpresa As String) As DataTable

        Dim Tabla As New DataTable

        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try


            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_GetTrabajadoresByPeriodo_"
            ' Trim removes leading and trailing spaces, so a key of "  P01 " is sent as "P01".
            cmd.Parameters.Add("@CLAVE_PERIODO", Clave_Periodo.Trim)
            cmd.Parameters.Add("@FILTRO", Filtro.Trim)
            cmd.Parameters.Add("@FILTRO2", Filtro2.Trim)
            ' Operacion is passed as given, without Trim, so any padding reaches
            ' @OPERACION_ORIGEN.
            cmd.Parameters.Add("@OPERACION_ORIGEN", Operacion)
            ' Estado is an Integer, so @FIN_ACTIVO is inferred as an Int parameter.
            cmd.Parameters.Add("@FIN_ACTIVO", Estado)
            ' Both dates are sent as DateTime parameters, and no check is made here that FecI
            ' comes before FecF.
            cmd.Parameters.Add("@FECHA_I", FecI)
            cmd.Parameters.Add("@FECHA_F", FecF)
            cmd.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(Tabla)

            Return Tabla

        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresByPeriodo : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Filters workers by company, date range and a free-text filter. The company and filter
    ''' strings are trimmed, and the dates are passed through unchanged.
    ''' </summary>
    Public Shared Function GetTrabajadoresByAusentismos(Empresa As String, FecI As Date, FecF As Date, Filtro As String) As DataTable

        Dim Tabla As New DataTable

        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try


            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_GetTrabajadoresByAusentismos_"
            ' This procedure names the company parameter @CVEEMPRESA, while
            ' GetTrabajadoresByPeriodo and GetRHClaveTrabajadores use @CLAVE_EMPRESA, so each name
            ' must match its own procedure.
            cmd.Parameters.Add("@CVEEMPRESA", Empresa.Trim)
            cmd.Parameters.Add("@FECHA_I", FecI)
            cmd.Parameters.Add("@FECHA_F", FecF)
            cmd.Parameters.Add("@FILTRO", Filtro.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(Tabla)

            Return Tabla

        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresByAusentismos : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' All six string arguments are trimmed, so none of them may be Nothing. A Nothing value fails
    ''' in Trim before the command runs, and the call then returns Nothing after the message box.
    ''' </summary>
    Public Shared Function GetRHClaveTrabajadores(Empresa As String, FiltroSucursal As String, FiltroTipo As String, FiltroAgrupado As String, FiltroActivo As String, FiltroNomina As String) As DataTable

        Dim Tabla As New DataTable

        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try


            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_RH_GetClaveTrabajadores_"
            cmd.Parameters.Add("@CLAVE_EMPRESA", Empresa.Trim)
            cmd.Parameters.Add("@FILTROSUCURSAL", FiltroSucursal.Trim)
            cmd.Parameters.Add("@FILTROTIPO", FiltroTipo.Trim)
            cmd.Parameters.Add("@FILTROAGRUPADO", FiltroAgrupado.Trim)
            cmd.Parameters.Add("@FILTROACTIVO", FiltroActivo.Trim)
            ' The six filters go to the procedure as NVarChar values, and how an empty filter is
            ' treated is decided there, not here.
            cmd.Parameters.Add("@FILTRONOMINA", FiltroNomina.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(Tabla)

            Return Tabla

        Catch ex As Exception
            MessageBox.Show("GetRHClaveTrabajadores : " & ex.Message)
        Finally
            cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

End Class
End Namespace
