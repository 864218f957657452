' Thin data-access wrappers that each open a new SqlConnection on gCONFIG.CONN_STRING_SIST, run
' one stored procedure with trimmed arguments and return whatever result set it selects as a
' DataTable filled by SqlDataAdapter. The methods share no state beyond that global connection
' string and, for the worker queries, gUSUARIO.Login, so they can be called in any order and each
' call stands alone. They fall into groups: company and branch catalogs, worker lists, worker
' prorrateo settings, and data schemas (esquemas), where read calls are paired with update and
' delete calls on the same keys. On any exception the method shows a MessageBox naming itself and
' the caller receives Nothing instead of a table.
Imports System.Data.SqlClient

Namespace ESPIRIT
Partial Public Class CLS_CATALOGOS

    ''' <summary>
    ''' Returns the company rows that the procedure yields for one user name. The name is trimmed
    ''' before sending, so " abc " reaches SQL Server as "abc"; a Nothing argument makes Trim throw,
    ''' which lands in the Catch and returns Nothing.
    ''' </summary>
    Public Shared Function GetCatalogoCompaniasAll_Pfl_(ByVal Usuario As String) As DataTable

        ' dt is created before the Try so the Finally can touch it without a null check, while
        ' cnt, cmd and da start as Nothing and only get a value once their constructor runs, which
        ' is why the Finally reaches them through ?.
        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            ' A new connection per call keeps the methods independent of each other; reuse of
            ' physical connections is left to ADO.NET pooling, keyed on this connection string.
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            ' CommandTimeout is in seconds, so 30000 lets the procedure run for up to 8 hours 20
            ' minutes before SqlCommand throws and the Catch below fires.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoCompaniasAll_Pfl_"

            ' The Parameters.Add(name, value) overload infers the SQL type from the .NET value, so
            ' a String goes as NVarChar sized to the trimmed text.
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)

            da = New SqlDataAdapter(cmd)
            ' The connection is already open, so Fill leaves it open as it found it; closing it is
            ' left to the Finally. If the procedure selects nothing, dt comes back with no columns
            ' and no rows.
            da.Fill(dt)

            ' The Finally still runs after this Return has captured the dt reference, so cleanup
            ' happens before the caller sees the table.
            Return dt

        Catch ex As Exception
            ' After the message the function falls out of the Catch with no Return, so its result
            ' is Nothing; every caller has to test for Nothing before reading rows.
            MessageBox.Show("GetCatalogoCompaniasAll_Pfl_ : " + ex.Message)

        Finally
            ' cnt is Nothing only if the SqlConnection constructor itself threw, for example on a
            ' malformed connection string; otherwise Close hands the connection back to the pool.
            cnt?.Close()
            cmd?.Dispose()
            ' DataTable.Dispose comes from MarshalByValueComponent and does not clear rows or
            ' columns, so the table already returned stays readable by the caller.
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as the company catalog, adding a company key and an Opcional text; all three
    ''' strings are trimmed, so any of them being Nothing ends in the Catch and a Nothing result.
    ''' </summary>
    Public Shared Function GetCatalogoSucursalesOpcionalByGrupoPfl(ByVal Usuario As String, CveEmpresa As String, Opcional As String) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoSucursalesOpcionalByGrupo_Pfl_"

            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            ' Opcional is sent as text, not as a flag or number, so the procedure receives exactly
            ' the trimmed string the caller supplied.
            cmd.Parameters.Add("@OPCIONAL", Opcional.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetCatalogoSucursalesOpcionalByGrupoPfl : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Lists workers for a company and branch pair; unlike the catalog methods, the user is not an
    ''' argument.
    ''' </summary>
    Public Shared Function GetTrabajadoresTodosEmpresaSucursalByGrupoPfl(ByVal CveEmpresa As String, ByVal CveSucursal As String) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_GRL_GetTrabajadoresTodosEmpresaSucursalByGrupo_Pfl_"

            ' The user value comes from gUSUARIO.Login rather than from a parameter, so callers
            ' cannot ask on behalf of another user; if Login is Nothing, Trim throws and the
            ' method returns Nothing.
            cmd.Parameters.Add("@USUARIO", (gUSUARIO.Login).Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CVESUCURSAL", CveSucursal.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresTodosEmpresaSucursalByGrupoPfl : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same query family as the method above with an extra Estado filter, passed as trimmed text
    ''' after the company and branch keys.
    ''' </summary>
    Public Shared Function GetTrabajadoresTodosEmpresaSucursalByGrupoEstadoPfl(ByVal CveEmpresa As String, ByVal CveSucursal As String, ByVal Estado As String) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_GRL_GetTrabajadoresTodosEmpresaSucursalByGrupoEstado_Pfl_"

            cmd.Parameters.Add("@USUARIO", (gUSUARIO.Login).Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CVESUCURSAL", CveSucursal.Trim)
            cmd.Parameters.Add("@ESTADO", Estado.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresTodosEmpresaSucursalByGrupoEstadoPfl : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Identical in arguments and flow to GetTrabajadoresTodosEmpresaSucursalByGrupoEstadoPfl; the
    ''' only difference on the client side is the procedure name ending in _PflABC_.
    ''' </summary>
    Public Shared Function GetTrabajadoresTodosEmpresaSucursalByGrupoEstadoPflABC(ByVal CveEmpresa As String, ByVal CveSucursal As String, ByVal Estado As String) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_GRL_GetTrabajadoresTodosEmpresaSucursalByGrupoEstado_PflABC_"

            cmd.Parameters.Add("@USUARIO", (gUSUARIO.Login).Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CVESUCURSAL", CveSucursal.Trim)
            cmd.Parameters.Add("@ESTADO", Estado.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresTodosEmpresaSucursalByGrupoEstadoPflABC : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the prorrateo rows for one company and branch; the two keys are sent under the _PRO
    ''' parameter names, so they are matched as the prorrateo side, not as the worker's origin.
    ''' </summary>
    Public Shared Function GetConfigTrabajadoresProrrateo(ByVal CveEmpresa As String, ByVal CveSucursal As String) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_PRO_GetTrabajadoresProrrateo_"

            cmd.Parameters.Add("@CVEEMP_PRO", CveEmpresa.Trim)
            cmd.Parameters.Add("@CVESUC_PRO", CveSucursal.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetConfigTrabajadoresProrrateo : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Writes one prorrateo entry linking a worker in an origin company and branch to a target
    ''' company and branch with a percentage. Any rows the procedure selects come back in the
    ''' DataTable, so the result doubles as its status.
    ''' </summary>
    Public Shared Function ActualizaConfigTrabajadoresProrrateo(ByVal CveEmpresaOri As String, ByVal CveSucursalOri As String, ByVal CveTrab As String, ByVal CveEmpresaPro As String, ByVal CveSucursalPro As String, ByVal Porc As Double) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_PRO_ActualizaTrabajadoresProrrateo_"

            ' The _ORI pair and the _PRO pair are separate parameters, so swapping CveEmpresaOri
            ' with CveEmpresaPro at the call site still runs without error but targets the other
            ' side.
            cmd.Parameters.Add("@CVEEMP_ORI", CveEmpresaOri.Trim)
            cmd.Parameters.Add("@CVESUC_ORI", CveSucursalOri.Trim)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            cmd.Parameters.Add("@CVEEMP_PRO", CveEmpresaPro.Trim)
            cmd.Parameters.Add("@CVESUC_PRO", CveSucursalPro.Trim)
            ' Porc is a Double, so it is sent as SQL float with no trimming or scaling here; a
            ' caller passing 25.5 sends 25.5 and one passing 0.255 sends 0.255.
            cmd.Parameters.Add("@PORC_PRORRATEO", Porc)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("ActualizaConfigTrabajadoresProrrateo : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    Public Shared Function ActualizaPorcConfigTrabajadoresProrrateo(ByVal CveTrab As String, ByVal CveEmpresaPro As String, ByVal CveSucursalPro As String,
                                                                        ByVal Porc As Double, ByVal id As Integer) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_PRO_ActualizaPorcTrabajadoresProrrateo_"

            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            cmd.Parameters.Add("@CVEEMP_PRO", CveEmpresaPro.Trim)
            cmd.Parameters.Add("@CVESUC_PRO", CveSucursalPro.Trim)
            cmd.Parameters.Add("@PORC_PRORRATEO", Porc)
            ' id is an Integer and goes as SQL int; it is passed as given, with no check that it
            ' belongs to the worker and target keys sent alongside it.
            cmd.Parameters.Add("@ID", id)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("ActualizaPorcConfigTrabajadoresProrrateo : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    Public Shared Function BorraConfigTrabajadoresProrrateo(ByVal CveTrab As String, ByVal CveEmpresaPro As String, ByVal CveSucursalPro As String) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_PRO_BorraTrabajadoresProrrateo_"

            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            cmd.Parameters.Add("@CVEEMP_PRO", CveEmpresaPro.Trim)
            cmd.Parameters.Add("@CVESUC_PRO", CveSucursalPro.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("BorraConfigTrabajadoresProrrateo : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Fetches the employee count for a company and branch; the shape of the returned table, single
    ''' value or several rows, is whatever the procedure selects.
    ''' </summary>
    Public Shared Function GetNumeroEmpleadosEmpresaSucursalByGrupo(ByVal CveEmpresa As String, ByVal CveSucursal As String) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CLS_CATALOGOS_GetNumeroEmpleadosEmpresaSucursalByGrupo_"

            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CVESUCURSAL", CveSucursal.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetNumeroEmpleadosEmpresaSucursalByGrupo : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes a data schema by its integer id; the id goes as SQL int, so a 0 or negative value is
    ''' sent unchanged rather than rejected here.
    ''' </summary>
    Public Shared Function BorraEsquemaReportes(ByVal id As Integer) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_ESQUEMA_BorrarEsquemaDatos_"

            cmd.Parameters.Add("@IDESQUEMA", id)

            da = New SqlDataAdapter(cmd)
            ' Fill is used on a delete as well, so any confirmation row the procedure selects
            ' reaches the caller in dt.
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("BorraEsquemaReportes : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    Public Shared Function ActualizaEsquemaReportes(ByVal id As Integer, ByVal CveEmpresa As String, ByVal Descripcion As String, ByVal Usuario As String, ByVal Estatus As String, ByVal UserTipo As String) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_ESQUEMA_ActualizaEsquema_"

            cmd.Parameters.Add("@IDESQUEMA", id)
            cmd.Parameters.Add("@CLAVE_COMPANIA", CveEmpresa.Trim)
            cmd.Parameters.Add("@DESCRIPCION", Descripcion.Trim)
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@ESTATUS", Estatus.Trim)
            ' Every string argument is trimmed, so a Nothing in any of the five throws in Trim
            ' before the procedure runs and the method returns Nothing.
            cmd.Parameters.Add("@USERTIPO", UserTipo.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("ActualizaEsquemaReportes : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends one Campo and Operacion pair for schema id per call; setting several fields takes one
    ''' call, and one connection, per pair.
    ''' </summary>
    Public Shared Function ActualizaEsquemaReportesDetalles(ByVal id As Integer, ByVal Campo As String, ByVal Operacion As String) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_ESQUEMA_ActualizaEsquemaDet_"

            cmd.Parameters.Add("@IDESQUEMA", id)
            cmd.Parameters.Add("@CAMPO", Campo.Trim)
            cmd.Parameters.Add("@OPERACION", Operacion.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("ActualizaEsquemaReportesDetalles : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Lists the data schemas for a company and user; here the user is a parameter, unlike the
    ''' worker queries that read gUSUARIO.Login.
    ''' </summary>
    Public Shared Function GetEsquemasdeDatos(ByVal CveEmpresa As String, ByVal Usuario As String) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_ESQUEMA_GetEsquemaDatos_"

            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetEsquemasdeDatos : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    Public Shared Function GetEsquemasdeDatosDetalles(ByVal ID As Integer) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_ESQUEMA_GetEsquemaDatosDet_"

            cmd.Parameters.Add("@IDESQUEMA", ID)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetEsquemasdeDatosDetalles : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the per-field properties of a schema; pairs with ActualizaEsquemasPropiedadesCampos
    ''' below, which edits those same properties.
    ''' </summary>
    Public Shared Function GetEsquemasPropiedadesCampos(ByVal IdEsquema As Integer) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_ESQUEMA_GetEsquemaPropiedadesCampos_"

            cmd.Parameters.Add("@IDESQUEMA", IdEsquema)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetEsquemasPropiedadesCampos : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

    Public Shared Function ActualizaEsquemasPropiedadesCampos(ByVal IdEsquema As Integer, ByVal Orden As Integer, ByVal OrdenOri As Integer, ByVal CAlias As String, ByVal FrmTxt As String) As DataTable

        Dim dt As New DataTable
        Dim cnt As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            cnt = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnt.Open()

            cmd = New SqlCommand

            cmd.Connection = cnt
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_ESQUEMA_ActualizaEsquemasPropiedadesCampos_"

            ' The schema id is sent as @ID here, not @IDESQUEMA as in the other schema methods, so
            ' the two names must stay in step with their procedures.
            cmd.Parameters.Add("@ID", IdEsquema)
            cmd.Parameters.Add("@ORDEN", Orden)
            cmd.Parameters.Add("@ORDENORI", OrdenOri)
            ' CAlias and FrmTxt are trimmed, so leading or trailing spaces in an alias or format
            ' text never reach the database.
            cmd.Parameters.Add("@ALIAS", CAlias.Trim)
            cmd.Parameters.Add("@FRMTXT", FrmTxt.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("ActualizaEsquemasPropiedadesCampos : " + ex.Message)

        Finally
            cnt?.Close()
            cmd?.Dispose()
            dt.Dispose()
            da?.Dispose()
            cnt?.Dispose()
        End Try

    End Function

End Class
End Namespace
