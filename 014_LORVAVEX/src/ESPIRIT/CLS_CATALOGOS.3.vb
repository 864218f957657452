' Loads catalog and user-profile data from the system database by calling one stored procedure per
' method. Every method follows the same path. It opens a new connection from
' gCONFIG.CONN_STRING_SIST, builds a stored-procedure command with trimmed parameters, fills a
' DataTable through a SqlDataAdapter, and then closes and disposes in Finally. The Shared
' functions hand the filled table back to the caller. The one instance Sub instead copies the
' first row's profile columns into fields of the class. Errors are shown in a MessageBox and not
' rethrown, so a Shared function that fails returns Nothing, and callers must check for that.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports DevExpress.XtraEditors.Repository
Namespace ESPIRIT
Partial Public Class CLS_CATALOGOS

#Region " CAMPOS SALVADOS"

#Region " UNIVERSAL "

#End Region

#End Region

#Region " RESPALDOS "

#Region " CAT_ESQUEMAS_PROPIEDADES "

    ''' <summary>
    ''' Passes a schema id and a count to sp_ESQUEMA_ActualizaEsquemaBlancos_ and returns whatever
    ''' result set the procedure selects. If the procedure selects nothing, the table comes back
    ''' with no columns and no rows. Being Shared, it needs no instance and touches no fields.
    ''' </summary>
    Public Shared Function ActualizaEsquemasPropiedadesCamposBlancos(ByVal IdEsquema As Integer, ByVal Blancos As Integer) As DataTable
        ' These three are declared without values so that, if the constructor or Open throws, they
        ' are still Nothing and the ?. calls in Finally skip them.
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        ' The table is created outside the Try so Finally can reach it without a null check. It is
        ' the same reference that the Return statement hands back on success.
        Dim dtSist As New DataTable
        Try
            ' Each call opens its own connection, so two callers never share one and no connection
            ' outlives the method.
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' Open is inside the Try, so an unreachable server or a bad connection string ends in
            ' the Catch message instead of reaching the caller.
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                ' CommandTimeout is counted in seconds. 30000 s is 8 hours 20 minutes, so a stuck
                ' procedure holds this thread that long before the timeout raises into the Catch.
                .CommandTimeout = 30000
                ' With StoredProcedure, CommandText is taken as a procedure name, and SqlClient
                ' binds the parameters by their @ names, not by the order they are added.
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_ESQUEMA_ActualizaEsquemaBlancos_"

                ' Both values are integers and are sent as given, with no trimming or range check.
                ' The procedure alone decides what a zero or negative value does.
                .Parameters.Add("@IDESQUEMA", IdEsquema)
                .Parameters.Add("@BLANCOS", Blancos)
            End With

            ' The adapter gets only this command and is used just for Fill, so any change to
            ' stored data happens inside the procedure itself.
            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            ' The connection is already open, so Fill leaves it open for Finally to close. Fill
            ' loads the first result set the procedure returns into dtSist.
            daSist.Fill(dtSist)

            ' A Return inside Try still runs Finally before control leaves, so the cleanup below
            ' also happens on success.
            Return dtSist

        Catch ex As Exception
            ' After the message is shown, execution falls off the end of the function, so the
            ' caller receives Nothing instead of a table.
            MessageBox.Show("ActualizaEsquemasPropiedadesCamposBlancos : " & ex.Message)
        Finally
            ' Close comes before the Dispose calls. The ?. guards cover failures before an object
            ' existed; for example, when Open throws, cmdSist and daSist are still Nothing.
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function

#End Region

#End Region

#Region " CATÁLOGOS SEGURIDAD USUARIOS "

#Region " CONSULTA DE PROPIEDADES POR USUARIO"
    ''' <summary>
    ''' This is an instance Sub. It loads the profile row for one user and stores its key and two
    ''' requirement columns in _Perfil_Clave, _Perfil_ReqAcceso and _Perfil_ReqModifica on this
    ''' object. If the procedure returns no rows, none of the three fields is assigned, so they keep
    ''' whatever values they held before the call.
    ''' </summary>
    Public Sub GetPropiedadesPerfilUsuario(ByVal Usuario As String)
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable

        Try

            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetPropiedadesPerfilUsuario_"

                ' Trim removes surrounding spaces, so "  abc " is sent as "abc". A Nothing user
                ' name makes Trim throw inside the Try, which ends in the Catch message with no
                ' field changed.
                .Parameters.Add("@USUARIO", Usuario.Trim)
            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)
            If dtSist IsNot Nothing Then
                If dtSist.Rows.Count > 0 Then
                    ' Only the first row is read, and any further rows the procedure returns are
                    ' ignored.
                    Dim dr As DataRow = dtSist.Rows(0)

                    ' IIf evaluates both branches before choosing, so dr("clave_perfil") is read
                    ' even when it holds DBNull, and a missing column throws here into the Catch.
                    ' A DBNull value is replaced by an empty string: a row whose clave_perfil is
                    ' DBNull sets _Perfil_Clave to "".
                    _Perfil_Clave = IIf(Not IsDBNull(dr("clave_perfil")), dr("clave_perfil"), "")
                    _Perfil_ReqAcceso = IIf(Not IsDBNull(dr("REQ_ACCESO")), dr("REQ_ACCESO"), "")
                    _Perfil_ReqModifica = IIf(Not IsDBNull(dr("REQ_MODIFICAR")), dr("REQ_MODIFICAR"), "")

                End If
            End If


        Catch ex As Exception
            ' The fields are assigned one at a time, so an error partway keeps the earlier ones.
            ' For example, if REQ_ACCESO is absent, _Perfil_Clave is already updated while the
            ' other two keep their old values.
            MessageBox.Show("GetPropiedadesPerfilUsuario : " & ex.Message)
        Finally
            ' The table is never handed out here, so only the three copied values outlive this
            ' call.
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Sub

#End Region

#End Region

#Region " CATÁLOGOS NOMINA_CONSULTA_PROCESOS "


#Region " CATÁLOGO DE COMPAÑIAS "

    ''' <summary>
    ''' Returns the company rows the procedure lists for the given user, with the user name trimmed
    ''' before it is sent. The caller gets Nothing instead of a table if anything fails.
    ''' </summary>
    Public Shared Function GetCatalogoCompaniasPfl(ByVal Usuario As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoCompanias_Pfl_"

                .Parameters.Add("@USUARIO", Usuario.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCompaniasPfl : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' This is the only method here that adds no parameters. It returns the whole result of
    ''' sp_GetCausaIMSS_, with no user or company passed to the procedure.
    ''' </summary>
    Public Shared Function GetCausaIMSS() As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable


        Try

            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                ' No parameters are added, so if the procedure declares a required one, the call
                ' inside Fill raises and the function returns Nothing after the message.
                .CommandText = "sp_GetCausaIMSS_"
            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCausaIMSS : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function

#End Region


#Region " CATÁLOGO DE SUCURSALES "

    ''' <summary>
    ''' Has the same signature and trimming as GetCatalogoSucursalesPfl below and differs from it
    ''' only in CommandText. Choosing the wrong one of the two still compiles and runs, so check the
    ''' procedure name when calling.
    ''' </summary>
    Public Shared Function GetCatalogoSinCompaniasPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoSinCompanias_Pfl_"

                .Parameters.Add("@USUARIO", Usuario.Trim)
                ' CveEmpresa is trimmed like Usuario, so a Nothing company key also lands in the
                ' Catch and yields Nothing.
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoSinCompaniasPfl : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Returns the branch catalog the procedure yields for one user and company key. The by-group
    ''' and optional variants below add a third trimmed filter to this same pair.
    ''' </summary>
    Public Shared Function GetCatalogoSucursalesPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoSucursales_Pfl_"

                .Parameters.Add("@USUARIO", Usuario.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoSucursalesPfl : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function



    ''' <summary>
    ''' Takes the same user and company arguments as GetCatalogoSucursalesPfl but calls a separate
    ''' procedure whose name ends in UUID. The columns of the result are whatever that procedure
    ''' selects.
    ''' </summary>
    Public Shared Function GetCatalogoSucursalesUUID(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoSucursalesUUID_"

                .Parameters.Add("@USUARIO", Usuario.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoSucursalesUUID : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoSucursalesByGrupoPfl(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal Grupo As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoSucursalesByGrupo_Pfl_"

                .Parameters.Add("@USUARIO", Usuario.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                .Parameters.Add("@GRUPO", Grupo.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoSucursalesByGrupoPfl : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function


    Public Shared Function GetCatalogoSucursalesOpcionalPfl(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal Opcional As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoSucursalesOpcional_Pfl_"

                .Parameters.Add("@USUARIO", Usuario.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                .Parameters.Add("@OPCIONAL", Opcional.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoSucursalesOpcionalPfl : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function
#End Region

#Region " CATÁLOGO DE REGISTROS PATRONALES "

    ''' <summary>
    ''' Calls the RegPatronal branch procedure with the trimmed user and company.
    ''' GetCatalogoRegistrosPatronalesPfl just below takes identical arguments against a different
    ''' procedure, so choose by procedure name, not by signature.
    ''' </summary>
    Public Shared Function GetCatalogoSucursalesRegPatronalPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoSucursalesRegPatronal_Pfl_"

                .Parameters.Add("@USUARIO", Usuario.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoSucursalesRegPatronalPfl : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' This is the same pattern as the function above, pointed at
    ''' sp_CLS_CATALOGOS_GetCatalogoRegistrosPatronales_Pfl_. It returns that procedure's rows, or
    ''' Nothing after the error message.
    ''' </summary>
    Public Shared Function GetCatalogoRegistrosPatronalesPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoRegistrosPatronales_Pfl_"

                .Parameters.Add("@USUARIO", Usuario.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoRegistrosPatronalesPfl : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function

#End Region

#Region " CATÁLOGO DE DEPARTAMENTOS LABORALES "


    ''' <summary>
    ''' Returns the department catalog for a user and company. The AS, ASg, by-cost-center and
    ''' by-group variants below share this shape and differ in their procedure and any third
    ''' parameter.
    ''' </summary>
    Public Shared Function GetCatalogoDepartamentosPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoDepartamentos_Pfl_"

                .Parameters.Add("@USUARIO", Usuario.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoDepartamentosPfl : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Has the same arguments as GetCatalogoDepartamentosPfl and calls the procedure with the AS
    ''' suffix. Only CommandText separates the two.
    ''' </summary>
    Public Shared Function GetCatalogoDepartamentosASPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoDepartamentosAS_Pfl_"

                .Parameters.Add("@USUARIO", Usuario.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoDepartamentosASPfl : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Differs from the AS variant above only by the ASg suffix of its procedure. The signatures
    ''' are identical, so calling the wrong one compiles and runs silently.
    ''' </summary>
    Public Shared Function GetCatalogoDepartamentosASgPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoDepartamentosASg_Pfl_"

                .Parameters.Add("@USUARIO", Usuario.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoDepartamentosASgPfl : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoDepartamentosByCentroCostoPfl(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal CveCentroCosto As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoDepartamentosByCentroCosto_Pfl_"

                .Parameters.Add("@USUARIO", Usuario.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                ' Like the other keys, the cost center is trimmed, so a Nothing value throws here
                ' before any query runs.
                .Parameters.Add("@CVECENTROC", CveCentroCosto.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoDepartamentosByCentroCostoPfl : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function


    Public Shared Function GetCatalogoDepartamentosByGruposPfl(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal Grupo As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoDepartamentosByGrupo_Pfl_"

                .Parameters.Add("@USUARIO", Usuario.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                .Parameters.Add("@GRUPO", Grupo.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoDepartamentosByGruposPfl : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function

#End Region

#Region " CATÁLOGO DE PUESTOS "


    ''' <summary>
    ''' Returns the position catalog for a user and company through the same connection, command,
    ''' fill and cleanup sequence as the functions above.
    ''' </summary>
    Public Shared Function GetCatalogoPuestosPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoPuestos_Pfl_"

                .Parameters.Add("@USUARIO", Usuario.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoPuestosPfl : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Has the same arguments as GetCatalogoPuestosPfl and calls the AS-suffixed procedure. The two
    ''' differ only in CommandText.
    ''' </summary>
    Public Shared Function GetCatalogoPuestosASPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim cnSist As SqlClient.SqlConnection
        Dim cmdSist As SqlClient.SqlCommand
        Dim daSist As SqlClient.SqlDataAdapter
        Dim dtSist As New DataTable
        Try
            cnSist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmdSist = New SqlClient.SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = System.Data.CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoPuestosAS_Pfl_"

                .Parameters.Add("@USUARIO", Usuario.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            End With

            daSist = New SqlClient.SqlDataAdapter(cmdSist)
            ' Reaching this line means Fill succeeded. A catalog with no entries comes back as a
            ' table with columns and zero rows, not as Nothing, so callers can tell an empty
            ' result from a failure.
            daSist.Fill(dtSist)

            Return dtSist

        Catch ex As Exception
            MessageBox.Show("GetCatalogoPuestosASPfl : " & ex.Message)
        Finally
            cnSist?.Close()
            cmdSist?.Dispose()
            dtSist.Dispose()
            daSist?.Dispose()
            cnSist?.Dispose()
        End Try
    End Function


#End Region

#End Region

End Class
End Namespace
