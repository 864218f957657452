' Loads catalog and worker lists from the system database, with each public shared function
' calling one stored procedure and returning its result set as a DataTable. Every function takes
' the same path: it opens a new SqlConnection from gCONFIG.CONN_STRING_SIST, builds a
' stored-procedure SqlCommand with any input parameters, fills a fresh DataTable through a
' SqlDataAdapter, and returns that table. The functions share no state except the connection
' string, so they can be called in any order, and each one opens and closes its own connection. On
' any exception the message is shown in a MessageBox with a label in front, and the function
' reaches End Function without a Return, so the caller gets Nothing.
Imports System.Data.SqlClient

Namespace ZALBENO.REPRH
Partial Public Class CLS_CATALOGOS


    ''' <summary>
    ''' Runs sp_GRL_CatalogoEscolaridad_ with no parameters and returns its rows. Callers must check
    ''' for Nothing, because the Catch path shows a message box instead of rethrowing.
    ''' </summary>
    Public Shared Function GetCatalogoEscolaridad() As DataTable

        ' These three locals start as Nothing and are assigned only inside Try. The Finally block
        ' depends on that through the ?. operator when an earlier step throws before they are
        ' created.
        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        ' The table is created before Try, so it always exists when Finally runs. That is why its
        ' Dispose call is the only one without ?..
        Dim dtSist As New DataTable

        Try

            ' Each call gets its own connection from the shared connection string, so nothing is
            ' kept open between calls.
            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' Open is called before the adapter runs. Because Fill finds the connection already
            ' open, it leaves it open, so the Finally block is the only place that closes it.
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            ' CommandTimeout is measured in seconds. 30000 lets a call run about 8.3 hours (30000
            ' / 3600) before the client stops waiting, and every function in this class uses the
            ' same value.
            cmdSist.CommandTimeout = 30000
            ' With StoredProcedure, CommandText holds only the procedure name. Any parameters are
            ' sent separately by name, not spliced into SQL text.
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_CatalogoEscolaridad_"

            dasist = New SqlDataAdapter(cmdSist)
            ' Fill builds the columns from the result schema and adds one row per record. A
            ' procedure that returns no records gives a table with columns and zero rows, not
            ' Nothing.
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            ' After the message box, control passes through Finally and falls off the end of the
            ' function. The result is Nothing, and no exception reaches the caller.
            MessageBox.Show("GetCatalogoEscolaridad : " & ex.Message)
        Finally
            ' Finally runs on both the Return path and the Catch path, and on the Return path the
            ' table reference has already been taken as the result. The connection is closed
            ' before the objects are disposed. The ?. checks skip objects that were never created;
            ' for example, if Open fails, cmdSist and dasist are still Nothing.
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs sp_GRL_CatalogoCompanias_ with no parameters, using the same connect, fill, return and
    ''' cleanup sequence as GetCatalogoEscolaridad.
    ''' </summary>
    Public Shared Function GetCatologoCompanias() As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_CatalogoCompanias_"

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatologoCompanias : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the full result of sp_GRL_CatalogoSucursales_ without filtering. On error it returns
    ''' Nothing after the message box.
    ''' </summary>
    Public Shared Function GetCatalogoSucursales() As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_CatalogoSucursales_"

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoSucursales : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the rows of sp_GRL_CatalogoDepartamentos_ with no parameters. Any filtering is left
    ''' to the caller or to the procedure.
    ''' </summary>
    Public Shared Function GetCatalogoDepartamentos() As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_CatalogoDepartamentos_"

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoDepartamentos : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Calls sp_GRL_CatalogoDeptosPorSucursal_ without any branch key, so each call returns
    ''' whatever that procedure yields for its default inputs.
    ''' </summary>
    Public Shared Function GetCatalogoDeptosSucursal() As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_CatalogoDeptosPorSucursal_"

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoDeptosSucursal : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    Public Shared Function GetCatDeptosCCostos(ByVal ClaveEmp As String) As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_CAT_GetDeptosCCostos_"
            ' Trim strips leading and trailing spaces, so " 01 " is sent as "01". If ClaveEmp is
            ' Nothing, Trim throws a NullReferenceException here, which the Catch turns into a
            ' message box and a Nothing result. Parameters.Add with a name and a value infers the
            ' SQL type from the .NET value, here a string.
            cmdSist.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatDeptosCCostos : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends three keys to sp_CAT_GetPuestos_. All three are required, because each one is trimmed
    ''' before it is added.
    ''' </summary>
    Public Shared Function GetCatPuestos(ByVal ClaveEmp As String, ByVal ClaveDepto As String, ByVal ClavePuesto As String) As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_CAT_GetPuestos_"
            ' Each key is trimmed, so any one of them being Nothing ends the call in the Catch.
            ' The procedure matches parameters by name, so the order of these Add calls does not
            ' affect binding.
            cmdSist.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            cmdSist.Parameters.Add("@CLAVE_DEPTO", ClaveDepto.Trim)
            cmdSist.Parameters.Add("@CLAVE_PUESTO", ClavePuesto.Trim)

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatPuestos : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The unfiltered counterpart of GetCatPuestos: it calls sp_GRL_CatalogoPuestos_ with no
    ''' parameters.
    ''' </summary>
    Public Shared Function GetCatalogoPuestos() As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_CatalogoPuestos_"

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoPuestos : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Calls sp_CAT_GetTipoFacPuestos_ with the trimmed company key as its only filter. Trimming
    ''' and null handling match GetCatDeptosCCostos.
    ''' </summary>
    Public Shared Function GetCatTipoFactor(ByVal ClaveEmp As String) As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_CAT_GetTipoFacPuestos_"
            ' A key such as "  A1" reaches the procedure as "A1", so keys that differ only by
            ' surrounding spaces give the same result.
            cmdSist.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatTipoFactor : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns all rows of sp_GRL_CatalogoCentrosCosto_ with no parameters. Errors produce a
    ''' message box and a Nothing result.
    ''' </summary>
    Public Shared Function GetCatalogoCentrosCosto() As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_CatalogoCentrosCosto_"

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCentrosCosto : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the rows of sp_GRL_CatalogoTipoDocumentos_ through the same parameterless pattern.
    ''' </summary>
    Public Shared Function GetCatalogoTipoDocumentos() As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_CatalogoTipoDocumentos_"

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoTipoDocumentos : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Calls sp_GRL_CatalogoCiaRegsPats_ with no parameters and returns its full result set.
    ''' </summary>
    Public Shared Function GetCatalogoEmpresaRegistrosPatronales() As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_CatalogoCiaRegsPats_"

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoRegistroPatronal : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the rows of sp_GRL_CatalogoTiposTrabajador_ with no parameters.
    ''' </summary>
    Public Shared Function GetCatalogoTipoTrabajador() As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_CatalogoTiposTrabajador_"

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoTipoTrabajador : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the rows of sp_GRL_CatalogoTiposNomina_ with no parameters. This is the last of the
    ''' parameterless catalog calls before the date-range queries.
    ''' </summary>
    Public Shared Function GetCatalogoTiposNomina() As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_CatalogoTiposNomina_"

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposNomina : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Takes a company key, a single string of branch keys and a date range, and passes them to
    ''' sp_GRL_GetTrabajadoresConAvisoVencimiento_. Unlike the key-based functions above, nothing is
    ''' trimmed here.
    ''' </summary>
    Public Shared Function GetCatalogoTrabajadoresConAvisoVencimiento(ByVal CLAVE_COMPANIA As String, ByVal CLAVES_SUCURSALES As String, ByVal fecha_inicial As DateTime, fecha_final As DateTime) As DataTable
        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_GetTrabajadoresConAvisoVencimiento_"
            ' The company key and the branch-key string are added exactly as received. Surrounding
            ' spaces or separators inside CLAVES_SUCURSALES reach the procedure unchanged.
            cmdSist.Parameters.Add("@CLAVE_EMPRESA", CLAVE_COMPANIA)
            cmdSist.Parameters.Add("@CLAVE_SUCURSALES", CLAVES_SUCURSALES)
            ' The DateTime values are inferred as SQL date-time parameters and keep their
            ' time-of-day part. Callers should pass the exact boundary instants they intend.
            cmdSist.Parameters.Add("@fecha_i", fecha_inicial)
            cmdSist.Parameters.Add("@fecha_f", fecha_final)
            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoTrabajadoresConAvisoVencimiento : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Has the same four inputs and parameter names as GetCatalogoTrabajadoresConAvisoVencimiento,
    ''' but runs sp_GRL_GetTrabajadoresConAltaEntreRangodeFechas_.
    ''' </summary>
    Public Shared Function GetCatalogoTrabajadoresConAltasEntreFechas(ByVal CLAVE_COMPANIA As String, ByVal CLAVES_SUCURSALES As String, ByVal fecha_inicial As DateTime, fecha_final As DateTime) As DataTable
        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_GetTrabajadoresConAltaEntreRangodeFechas_"
            ' The parameters are bound by name, so this procedure must declare @CLAVE_EMPRESA,
            ' @CLAVE_SUCURSALES, @fecha_i and @fecha_f just as the previous one does.
            cmdSist.Parameters.Add("@CLAVE_EMPRESA", CLAVE_COMPANIA)
            cmdSist.Parameters.Add("@CLAVE_SUCURSALES", CLAVES_SUCURSALES)
            cmdSist.Parameters.Add("@fecha_i", fecha_inicial)
            cmdSist.Parameters.Add("@fecha_f", fecha_final)
            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoTrabajadoresConAvisoVencimiento : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Calls sp_GRL_GetTrabajadoresVigentes_ with no parameters and returns every row it produces.
    ''' </summary>
    Public Shared Function GetTrabajadoresActivos() As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000

            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_GetTrabajadoresVigentes_"

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivos : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the rows of sp_GRL_GetTrabajadoresNoActivos_ with no parameters.
    ''' </summary>
    Public Shared Function GetTrabajadoresNoActivos() As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_GetTrabajadoresNoActivos_"

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresNoActivos : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the rows of sp_GRL_GetTrabajadoresTodos_ with no parameters.
    ''' </summary>
    Public Shared Function GetTrabajadoresTodos() As DataTable

        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000
            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_GRL_GetTrabajadoresTodos_"

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresTodos : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Calls sp_R_CatalogoConceptos_ with no parameters, using the same open, fill, return and
    ''' cleanup sequence as the catalog functions above.
    ''' </summary>
    Public Shared Function GetCatalogoConceptos() As DataTable
        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000

            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_R_CatalogoConceptos_"

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivos : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

    Public Shared Function GetCatalogoConceptosPDC(ByVal tipo As String) As DataTable
        Dim connSist As SqlConnection
        Dim cmdSist As SqlCommand
        Dim dasist As SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            connSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connSist.Open()

            cmdSist = New SqlCommand
            cmdSist.Connection = connSist
            cmdSist.CommandTimeout = 30000

            cmdSist.CommandType = CommandType.StoredProcedure
            cmdSist.CommandText = "sp_R_CatalogoConceptosPDC_"
            ' Unlike ClaveEmp in the earlier functions, tipo is not trimmed, so "P " and "P" reach
            ' the procedure as different values. Because Trim is not called, a Nothing tipo does
            ' not throw at this line.
            cmdSist.Parameters.Add("@TIPO", tipo)

            dasist = New SqlDataAdapter(cmdSist)
            dasist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivos : " & ex.Message)
        Finally
            connSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            dasist?.Dispose()
            connSist?.Dispose()
        End Try

    End Function

End Class
End Namespace
