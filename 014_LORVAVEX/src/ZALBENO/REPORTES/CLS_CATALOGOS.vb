' Reads rows from SQL Server stored procedures, with one public shared function per procedure.
' Each function opens its own SqlConnection from gCONFIG.CONN_STRING_SIST and builds a SqlCommand
' of type StoredProcedure. It adds any caller values as named parameters, then lets a
' SqlDataAdapter copy the procedure's first result set into a new DataTable that it returns. The
' functions share no state besides that connection string, so they can be called in any order, and
' each call opens and closes a connection of its own. Errors are shown to the user in a MessageBox
' instead of being rethrown.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Namespace ZALBENO.REPORTES
    ''' <summary>
    ''' Contains only Shared functions and no fields, so callers use it without creating an
    ''' instance. Every function follows the same open, execute, fill, close sequence, which the
    ''' first function documents step by step. Every procedure name passed as CommandText ends in an
    ''' underscore; that character is part of the name SQL Server looks up and must be kept.
    ''' </summary>
    Public Class CLS_CATALOGOS

        ''' <summary>
        ''' Fills a table from sp_GRL_GetTrabajadoresResguardo_ for one company and payroll type
        ''' over the Fechai to Fechaf range. All five string arguments are trimmed before they are
        ''' sent, so none may be Nothing: Trim on Nothing raises a NullReferenceException inside the
        ''' Try. How RangoTotal and the two filter strings are interpreted is decided by the
        ''' procedure, not here.
        ''' </summary>
        Public Shared Function GetTrabajadoresResguardo(ByVal ClaveEmp As String, ByVal TipoNom As String, _
            ByVal Fechai As DateTime, ByVal Fechaf As DateTime, ByVal RangoTotal As String, ByVal FiltroSucursal As String, ByVal FiltroAgrupacion As String) As DataTable

            ' Only an alias. Once Fill has run it points at the same table object as _DtTmp_, and
            ' that object is what the caller receives.
            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            ' The table the adapter fills. It starts with no columns, and Fill adds them from the
            ' result set's schema, so the returned columns always mirror what the procedure
            ' selects.
            Dim _DtTmp_ As New DataTable

            Try
                ' The connection string comes from the shared gCONFIG setting, so every function
                ' in this class talks to the same database, and changing that setting redirects
                ' all of them together.
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                ' Opened explicitly before Fill. A DataAdapter only closes connections it opened
                ' itself, so this one stays open after Fill until the Finally block closes it.
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                ' With CommandType.StoredProcedure the CommandText is a procedure name, not SQL
                ' text. Parameters are then bound by name rather than by position, so their order
                ' in the code does not matter, but each name must match one the procedure
                ' declares, or SQL Server rejects the call and the Catch runs.
                _SqlComm_.CommandType = CommandType.StoredProcedure
                _SqlComm_.CommandText = "sp_GRL_GetTrabajadoresResguardo_"
                ' Add with a name and a value infers the SQL type from the value, so a String goes
                ' as NVarChar. Trim removes leading and trailing blanks, so a padded key such as "
                ' 01 " is sent as "01".
                _SqlComm_.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
                _SqlComm_.Parameters.Add("@TIPO_NOMINA", TipoNom.Trim)
                ' Both bounds are sent as DateTime values with their time of day intact. A time
                ' portion on either bound reaches the procedure unchanged.
                _SqlComm_.Parameters.Add("@FECHA_I", Fechai)
                _SqlComm_.Parameters.Add("@FECHA_F", Fechaf)
                _SqlComm_.Parameters.Add("@RANGO_TOTAL", RangoTotal.Trim)
                ' FiltroSucursal feeds @FILTRO_GENERAL and FiltroAgrupacion feeds @FILTRO_AGRUPAR.
                ' The argument names and the parameter names differ, so keep these two pairings if
                ' either side is renamed.
                _SqlComm_.Parameters.Add("@FILTRO_GENERAL", FiltroSucursal.Trim)
                _SqlComm_.Parameters.Add("@FILTRO_AGRUPAR", FiltroAgrupacion.Trim)

                ' The command becomes the adapter's SelectCommand. Fill runs it and loads only the
                ' first result set, one DataRow per record. An empty result leaves a table with
                ' columns but zero rows.
                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                ' Returning from inside the Try still runs the Finally block before control
                ' reaches the caller.
                Return _DataTable_Ciclos

            Catch ex As Exception
                ' Any exception raised inside the Try lands here. The user sees a modal box with
                ' the class and function name followed by the exception text. No Return follows,
                ' so whenever the Finally block completes after a failure, the caller receives
                ' Nothing and should test the result before binding it.
                MessageBox.Show("CLS_CATALOGOS.GetTrabajadoresResguardo : " + ex.Message)

            Finally
                ' Runs on success and on failure alike. Close releases the connection, which with
                ' SqlClient's default pooling goes back to the pool, before the command, table,
                ' adapter and connection are disposed.
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Fetches rows from sp_CAT_GetCentroCosto_ filtered by a company key and a cost-center
        ''' key. Unlike GetTrabajadoresResguardo, this function does not trim either key.
        ''' </summary>
        Public Shared Function GetCatCentroCosto(ByVal ClaveEmp As String, ByVal ClaveCCosto As String) As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                _SqlComm_.CommandText = "sp_CAT_GetCentroCosto_"
                ' Both keys are sent exactly as passed. " A1" and "A1" are different values to the
                ' procedure, so callers must strip padding themselves if the procedure compares
                ' keys exactly.
                _SqlComm_.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp)
                _SqlComm_.Parameters.Add("@CLAVE_CCOSTO", ClaveCCosto)

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("CLS_CATALOGOS.GetCatCentroCosto : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Fetches rows from sp_CAT_GetEmpresas_ for the single key Clave. The key is sent
        ''' untrimmed.
        ''' </summary>
        Public Shared Function GetCatEmpresas(ByVal Clave As String) As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                _SqlComm_.CommandText = "sp_CAT_GetEmpresas_"
                ' This procedure takes its key as @CLAVE_COMPANIA, while the other keyed
                ' procedures here use @CLAVE_EMPRESA. Keep each procedure's own parameter name
                ' when copying code between functions.
                _SqlComm_.Parameters.Add("@CLAVE_COMPANIA", Clave)

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("CLS_CATALOGOS.GetCatEmpresas : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Runs sp_GetCatalogoSupervisores_ with an empty Parameters collection, so its rows depend
        ''' only on the database contents at call time. It is the same for every caller.
        ''' </summary>
        Public Shared Function GetSupervisoresCatalogo() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' This procedure name has no GRL or CAT segment, unlike most others in the class.
                ' The string must match the database object exactly, including the trailing
                ' underscore.
                _SqlComm_.CommandText = "sp_GetCatalogoSupervisores_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                ' This message prefix carries the function name without the class name. Searching
                ' for it finds this catch block.
                MessageBox.Show("GetSupervisoresCatalogo : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Returns the first result set of sp_GRL_CatalogoEstados_. The procedure is called without
        ''' parameters, so the whole list it produces comes back in one table.
        ''' </summary>
        Public Shared Function GetCatalogoEstados() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' A procedure that declares parameters without defaults would fail here, because
                ' this command adds none. That failure ends in the Catch with its message box.
                _SqlComm_.CommandText = "sp_GRL_CatalogoEstados_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatalogoEstados : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Returns the first result set of sp_GRL_CatalogoEscolaridad_ with no filtering on the
        ''' client side. The function does not sort, dedupe or reshape rows; any ordering comes from
        ''' the procedure.
        ''' </summary>
        Public Shared Function GetCatalogoEscolaridad() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' Only this procedure name distinguishes the function from the other parameterless
                ' catalog readers around it.
                _SqlComm_.CommandText = "sp_GRL_CatalogoEscolaridad_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatalogoEscolaridad : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Parameterless company reader. It calls sp_GRL_CatalogoCompanias_, a different procedure
        ''' from the keyed sp_CAT_GetEmpresas_ used by GetCatEmpresas, so the two may return
        ''' different columns.
        ''' </summary>
        Public Shared Function GetCatologoCompanias() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' No company key is sent here. Callers that need one company's rows use
                ' GetCatEmpresas or filter the returned table themselves.
                _SqlComm_.CommandText = "sp_GRL_CatalogoCompanias_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatologoCompanias : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Returns the first result set of sp_GRL_CatalogoSucursales_ without parameters. The same
        ''' procedure result is shared by every caller because nothing about the caller is passed
        ''' in.
        ''' </summary>
        Public Shared Function GetCatalogoSucursales() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' The procedure name is the only varying input in this function. Renaming the
                ' procedure in the database requires changing this string too.
                _SqlComm_.CommandText = "sp_GRL_CatalogoSucursales_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatalogoSucursales : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Returns the first result set of sp_GRL_CatalogoDepartamentos_, with no parameters and no
        ''' client-side filtering.
        ''' </summary>
        Public Shared Function GetCatalogoDepartamentos() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' Compare with GetCatalogoDeptosSucursal below: both are parameterless, but each
                ' calls its own procedure.
                _SqlComm_.CommandText = "sp_GRL_CatalogoDepartamentos_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatalogoDepartamentos : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Despite the branch wording, no branch key is passed. The command calls
        ''' sp_GRL_CatalogoDeptosPorSucursal_ with no parameters, so any grouping by branch is
        ''' whatever that procedure's single result already contains.
        ''' </summary>
        Public Shared Function GetCatalogoDeptosSucursal() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' The procedure name spells out PorSucursal while the function name abbreviates
                ' it. Search by this string, not by the function name, when tracing the database
                ' side.
                _SqlComm_.CommandText = "sp_GRL_CatalogoDeptosPorSucursal_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatalogoDeptosSucursal : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Returns the first result set of sp_GRL_CatalogoPuestos_, called without parameters.
        ''' </summary>
        Public Shared Function GetCatalogoPuestos() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' As with the other catalog readers, Fill loads only the first result set; extra
                ' SELECTs in this procedure would be ignored.
                _SqlComm_.CommandText = "sp_GRL_CatalogoPuestos_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatalogoPuestos : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Parameterless counterpart to GetCatCentroCosto. It calls sp_GRL_CatalogoCentrosCosto_
        ''' instead of the keyed sp_CAT_GetCentroCosto_, so no company or cost-center filter is
        ''' applied by this function.
        ''' </summary>
        Public Shared Function GetCatalogoCentrosCosto() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' Because no keys are sent, every caller receives the same rows regardless of the
                ' company it is working in.
                _SqlComm_.CommandText = "sp_GRL_CatalogoCentrosCosto_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatalogoCentrosCosto : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Returns the first result set of sp_GRL_CatalogoTipoDocumentos_, called without
        ''' parameters.
        ''' </summary>
        Public Shared Function GetCatalogoTipoDocumentos() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' Column names in the returned table come from this procedure's SELECT list, so
                ' code that reads columns by name depends on that list staying stable.
                _SqlComm_.CommandText = "sp_GRL_CatalogoTipoDocumentos_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatalogoTipoDocumentos : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Returns the first result set of sp_GRL_CatalogoCiaRegsPats_. The procedure name is
        ''' abbreviated differently from the function name, and the command takes no parameters.
        ''' </summary>
        Public Shared Function GetCatalogoEmpresaRegistrosPatronales() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' The abbreviated name is the real database object name and must be kept exactly
                ' as written.
                _SqlComm_.CommandText = "sp_GRL_CatalogoCiaRegsPats_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                ' This message prefix uses a label that differs from the function name. Search for
                ' this exact text when matching a reported message to this function.
                MessageBox.Show("GetCatalogoRegistroPatronal : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Returns the first result set of sp_GRL_CatalogoTiposTrabajador_, called without
        ''' parameters.
        ''' </summary>
        Public Shared Function GetCatalogoTipoTrabajador() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' The procedure name uses the plural Tipos while the function name uses the
                ' singular; only the string here is sent to the server.
                _SqlComm_.CommandText = "sp_GRL_CatalogoTiposTrabajador_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatalogoTipoTrabajador : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function

        ''' <summary>
        ''' Returns the first result set of sp_GRL_CatalogoTiposNomina_, with no parameters.
        ''' </summary>
        Public Shared Function GetCatalogoTiposNomina() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' A payroll-type key chosen from this list can be passed as TipoNom or TipoNomina
                ' to GetTrabajadoresResguardo, GetPeriodosByTipoNomina and GetPeriodoActualSiNo,
                ' which all bind it to @TIPO_NOMINA.
                _SqlComm_.CommandText = "sp_GRL_CatalogoTiposNomina_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatalogoTiposNomina : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Runs sp_GRL_GetTrabajadoresConAvisoVencimiento_ for one company, a branch-key string and
        ''' a date range. Nothing is trimmed, and the dates are sent with their time of day.
        ''' </summary>
        Public Shared Function GetCatalogoTrabajadoresConAvisoVencimiento(ByVal CLAVE_COMPANIA As String, ByVal CLAVES_SUCURSALES As String, _
                                                                         ByVal fecha_inicial As Date, ByVal fecha_final As Date) As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                _SqlComm_.CommandText = "sp_GRL_GetTrabajadoresConAvisoVencimiento_"
                ' CLAVE_COMPANIA is bound to @CLAVE_EMPRESA, so the argument and parameter names
                ' differ. The procedure only ever sees the parameter name.
                _SqlComm_.Parameters.Add("@CLAVE_EMPRESA", CLAVE_COMPANIA)
                ' CLAVES_SUCURSALES is one string, not a list. Any separator format for several
                ' branch keys must be the one the procedure parses.
                _SqlComm_.Parameters.Add("@CLAVE_SUCURSALES", CLAVES_SUCURSALES)
                ' These date parameter names are lowercase, unlike @FECHA_I and @FECHA_F in
                ' GetTrabajadoresResguardo. Each must match its own procedure's declaration.
                _SqlComm_.Parameters.Add("@fecha_i", fecha_inicial)
                _SqlComm_.Parameters.Add("@fecha_f", fecha_final)

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatalogoTrabajadoresConAvisoVencimiento : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Same inputs and parameter names as the function above, but it calls
        ''' sp_GRL_GetTrabajadoresConAltaEntreRangodeFechas_. Only the procedure name separates the
        ''' two, so copying one into the other means changing only CommandText.
        ''' </summary>
        Public Shared Function GetCatalogoTrabajadoresConAltasEntreFechas(ByVal CLAVE_COMPANIA As String, ByVal CLAVES_SUCURSALES As String, _
                                                                         ByVal fecha_inicial As Date, ByVal fecha_final As Date) As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' The procedure receives the same four parameters as the one above: company,
                ' branch-key string, and lowercase @fecha_i and @fecha_f.
                _SqlComm_.CommandText = "sp_GRL_GetTrabajadoresConAltaEntreRangodeFechas_"
                _SqlComm_.Parameters.Add("@CLAVE_EMPRESA", CLAVE_COMPANIA)
                _SqlComm_.Parameters.Add("@CLAVE_SUCURSALES", CLAVES_SUCURSALES)
                _SqlComm_.Parameters.Add("@fecha_i", fecha_inicial)
                _SqlComm_.Parameters.Add("@fecha_f", fecha_final)

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                ' This message prefix names the function above rather than this one. When matching
                ' a reported message, check both functions.
                MessageBox.Show("GetCatalogoTrabajadoresConAvisoVencimiento : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Returns the first result set of sp_GRL_GetTrabajadoresVigentes_. The procedure name says
        ''' Vigentes while the function says Activos, and no company or branch filter is passed.
        ''' </summary>
        Public Shared Function GetTrabajadoresActivos() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                _SqlComm_.CommandText = "sp_GRL_GetTrabajadoresVigentes_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetTrabajadoresActivos : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function

        ''' <summary>
        ''' Returns the first result set of sp_GRL_GetTrabajadoresNoActivos_, called without
        ''' parameters.
        ''' </summary>
        Public Shared Function GetTrabajadoresNoActivos() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                _SqlComm_.CommandText = "sp_GRL_GetTrabajadoresNoActivos_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetTrabajadoresNoActivos : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Returns the first result set of sp_GRL_GetTrabajadoresTodos_, with no filter sent from
        ''' the client.
        ''' </summary>
        Public Shared Function GetTrabajadoresTodos() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' With no parameters, the size of this table grows with the data. Every row the
                ' procedure returns is loaded into memory by Fill.
                _SqlComm_.CommandText = "sp_GRL_GetTrabajadoresTodos_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetTrabajadoresTodos : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Returns the first result set of sp_R_CatalogoConceptos_, with no parameters. It is one
        ''' of three concept readers; the PDC one adds a type argument and the Completo one calls a
        ''' third procedure.
        ''' </summary>
        Public Shared Function GetCatalogoConceptos() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' The sp_R_ prefix differs from the sp_GRL_ procedures above, but the call pattern
                ' is identical.
                _SqlComm_.CommandText = "sp_R_CatalogoConceptos_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                ' This message prefix names GetTrabajadoresActivos, as do the prefixes in the next
                ' two functions. Look at the procedure name to tell which function raised a
                ' message.
                MessageBox.Show("GetTrabajadoresActivos : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Runs sp_R_CatalogoConceptosPDC_ with one type argument. Unlike the other keyed functions
        ''' that trim, this one sends tipo as given.
        ''' </summary>
        Public Shared Function GetCatalogoConceptosPDC(ByVal tipo As String) As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                _SqlComm_.CommandText = "sp_R_CatalogoConceptosPDC_"
                ' tipo is sent untrimmed, so a value such as "P " keeps its trailing blank when it
                ' reaches @TIPO.
                _SqlComm_.Parameters.Add("@TIPO", tipo)
                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetTrabajadoresActivos : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Returns the first result set of sp_R_CatalogoConceptosCompleto_, with no parameters.
        ''' </summary>
        Public Shared Function GetCatalogoConceptosCompleto() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' This is the only difference from GetCatalogoConceptos: the procedure name.
                _SqlComm_.CommandText = "sp_R_CatalogoConceptosCompleto_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetTrabajadoresActivos : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Runs sp_CON_GetContratosByTrabajador_ for one worker key. It always requests the
        ''' detailed form through a fixed flag.
        ''' </summary>
        Public Shared Function GetContratosByTrabajador(ByVal ClaveTrabajador As String) As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                _SqlComm_.CommandText = "sp_CON_GetContratosByTrabajador_"
                ' The worker key is sent untrimmed as @CLAVE_TRABAJADOR.
                _SqlComm_.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                ' The Boolean True is inferred as a bit parameter with value 1. Callers cannot
                ' turn the detail flag off through this function.
                _SqlComm_.Parameters.Add("@detalle", True)

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatalogoContratosByTrabajador : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Runs sp_VAR_ReporteVariabilidadBimestral_ with a year, a two-month period number and an
        ''' application date. The two Integer arguments go as int parameters and the date as
        ''' DateTime.
        ''' </summary>
        Public Shared Function GetConceptosVariabilidad(ByVal anio As Integer, ByVal bimestre As Integer, ByVal fecha As DateTime) As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                _SqlComm_.CommandText = "sp_VAR_ReporteVariabilidadBimestral_"
                ' No range check is done here, so a bimester outside what the procedure accepts is
                ' still sent, and the procedure decides what it returns.
                _SqlComm_.Parameters.Add("@anio", anio)
                _SqlComm_.Parameters.Add("@bimestre", bimestre)
                ' The method argument fecha binds to @fecha_aplica, and its time of day is sent as
                ' well.
                _SqlComm_.Parameters.Add("@fecha_aplica", fecha)

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetConceptosVariabilidad : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Runs sp_VAR_ReporteVariabilidadPeriodoAnt_ for one period key. Together with
        ''' GetConceptosVariabilidad and GetConceptosPeriodoActual it forms the group of functions
        ''' calling sp_VAR_ procedures.
        ''' </summary>
        Public Shared Function GetConceptosByPeriodo(ByVal CLAVE_PERIODO As String) As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                _SqlComm_.CommandText = "sp_VAR_ReporteVariabilidadPeriodoAnt_"
                ' The period key is sent untrimmed, unlike in GetPeriodoActualSiNo, which trims
                ' its period before binding @CVE_PERIODO.
                _SqlComm_.Parameters.Add("@CLAVE_PERIODO", CLAVE_PERIODO)

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetConceptosByPeriodo : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Runs sp_VAR_ReporteVariabilidadPeriodoAct_ with no parameters. It takes no period
        ''' argument and passes none to the procedure.
        ''' </summary>
        Public Shared Function GetConceptosPeriodoActual() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' This procedure name ends in Act, while the one in GetConceptosByPeriodo ends in
                ' Ant; the two differ by those letters.
                _SqlComm_.CommandText = "sp_VAR_ReporteVariabilidadPeriodoAct_"


                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetConceptosPeriodoActual : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function

        ''' <summary>
        ''' Returns the first result set of sp_GRL_CatalogoAusentismos_. The procedure name drops
        ''' the Tipo found in the function name, and no parameters are sent.
        ''' </summary>
        Public Shared Function GetCatalogoTipoAusentismos() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' Only this string ties the function to the database; no parameters or options are
                ' set beyond the command type.
                _SqlComm_.CommandText = "sp_GRL_CatalogoAusentismos_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatalogoTipoAusentismos : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Returns the first result set of sp_RPT_CatalogoCamposTrabajador_, with no parameters.
        ''' </summary>
        Public Shared Function GetCatalogoCamposTrabajador() As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                ' Callers that build column lists from this table depend on its rows, so changes
                ' in the procedure's output affect them directly.
                _SqlComm_.CommandText = "sp_RPT_CatalogoCamposTrabajador_"

                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetCatalogoCamposTrabajador : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Runs sp_rpt_GetPeriodosByTipoNomina_ for one payroll type. The type is trimmed first, so
        ''' it must not be Nothing.
        ''' </summary>
        Public Shared Function GetPeriodosByTipoNomina(ByVal TipoNomina As String) As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                _SqlComm_.CommandText = "sp_rpt_GetPeriodosByTipoNomina_"
                ' Trimming means " Q" and "Q" select the same rows. GetPeriodoActualSiNo trims its
                ' payroll-type key the same way before binding @TIPO_NOMINA.
                _SqlComm_.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                MessageBox.Show("GetPeriodosByTipoNomina : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function
        ''' <summary>
        ''' Runs sp_rpt_GetPeriodoActualSiNo_ for one payroll type and one period key, both trimmed.
        ''' The result is a DataTable like every other function here, so callers read its rows and
        ''' columns to get the answer.
        ''' </summary>
        Public Shared Function GetPeriodoActualSiNo(ByVal TipoNomina As String, ByVal Periodo As String) As DataTable

            Dim _DataTable_Ciclos As System.Data.DataTable = Nothing
            Dim _SqlConn_ As SqlClient.SqlConnection = Nothing
            Dim _SqlComm_ As SqlClient.SqlCommand = Nothing
            Dim _DtAdp_ As SqlClient.SqlDataAdapter = Nothing
            Dim _DtTmp_ As New DataTable

            Try
                _SqlConn_ = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                _SqlConn_.Open()

                _SqlComm_ = New SqlClient.SqlCommand

                _SqlComm_.Connection = _SqlConn_
                _SqlComm_.CommandType = CommandType.StoredProcedure
                _SqlComm_.CommandText = "sp_rpt_GetPeriodoActualSiNo_"
                ' Both arguments are trimmed. A period key taken from a GetPeriodosByTipoNomina
                ' row with trailing blanks is sent here without them.
                _SqlComm_.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
                _SqlComm_.Parameters.Add("@CVE_PERIODO", Periodo.Trim)
                _DtAdp_ = New SqlClient.SqlDataAdapter(_SqlComm_)
                _DtAdp_.Fill(_DtTmp_)
                _DataTable_Ciclos = _DtTmp_
                Return _DataTable_Ciclos

            Catch ex As Exception
                ' A failure shows this message and leaves the caller with no table to read, so
                ' code reading its first row must handle a missing result.
                MessageBox.Show("GetPeriodoActualSiNo : " + ex.Message)

            Finally
                _SqlConn_.Close()
                _SqlComm_.Dispose()
                _DtTmp_.Dispose()
                _DtAdp_.Dispose()
                _SqlConn_.Dispose()

            End Try
        End Function

    End Class
End Namespace
