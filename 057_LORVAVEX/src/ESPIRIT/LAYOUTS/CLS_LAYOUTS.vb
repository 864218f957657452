' Turns stored-procedure results into DataTables for the payroll, SUA, bank, voucher, accounting
' and declaration-catalog layouts, and formats values for fixed-width layout lines. Every data
' method follows the same path. It builds a SqlConnection, opens it, and sets up a StoredProcedure
' command whose parameters come from Parameters.Add(name, value). It then runs the command through
' a SqlDataAdapter or ExecuteNonQuery, and releases its objects in Finally whether the call worked
' or failed. The helper functions at the end only work on strings and never touch the database.
' CortaNombreOPAM relies on CortaCadena to cut a given name down to its first word.
Imports System.Data.SqlClient
Namespace ESPIRIT.LAYOUTS
''' <summary>
''' Data access for the payroll layouts, with no shared state between calls. Every method opens its
''' own connection from gCONFIG.CONN_STRING_SIST, runs one stored procedure and closes the
''' connection, so no transaction ever spans two calls. An error in the procedure call is shown in a
''' message box instead of being thrown. The method then returns its default: Nothing for tables,
''' False for the checks. Callers must test the result before reading rows.
''' </summary>
Public Class CLS_LAYOUTS

#Region "Estandarizacion"

    ''' <summary>
    ''' FDel and FAl are sent as datetime with any time of day. The four keys are trimmed.
    ''' </summary>
    Public Shared Function GetPolizaContPaq(CveEmp As String, TipoNomina As String, CvePer As String, TipoPol As String, FDel As Date, FAl As Date) As DataTable
        Dim tabla As DataTable
        ' cn, cmd and da start as Nothing, and the Finally block tests each one before use. An
        ' exception can leave any of them unassigned: when the constructor or Open throws, neither
        ' cmd nor da has been created yet, and only the Nothing checks keep Finally from throwing
        ' a second exception.
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        ' dt is created before the Try, so it exists on every path through Finally. That is why
        ' its Dispose call needs no Nothing check, unlike the three objects built inside the Try.
        Dim dt As New DataTable
        Try
            ' A new SqlConnection is built on every call. SqlClient pools connections by default,
            ' so the Close in Finally returns the physical connection to the pool instead of
            ' ending it, and repeated calls reuse it.
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' Open runs before any argument is read. A Nothing key makes Trim throw a few lines
            ' later, while the connection is already open. The Catch then shows the
            ' NullReferenceException text, and Finally still closes the connection.
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            ' CommandTimeout is counted in seconds. 30000 s is 500 minutes, about 8 hours 20
            ' minutes, so the calling thread can stay blocked that long before the timeout error
            ' arrives.
            cmd.CommandTimeout = 30000
            ' With CommandType.StoredProcedure, CommandText holds only the procedure name and each
            ' parameter is bound by its name. The order of the Add calls therefore has no effect,
            ' but every name must match a parameter the procedure declares, or the call fails and
            ' lands in the Catch.
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CONTPAQ_CreaPolizaContable_"
            ' Every string argument is trimmed before it is sent, so none of them may be Nothing.
            cmd.Parameters.Add("@CVEEMP", CveEmp.Trim())
            ' Add infers nvarchar from a String and sizes the parameter from the trimmed text, so
            ' no padding or cutting happens on the client. Any truncation to a declared length
            ' happens when the procedure receives the value.
            cmd.Parameters.Add("@TIPONOM", TipoNomina.Trim())
            cmd.Parameters.Add("@CVEPER", CvePer.Trim())
            cmd.Parameters.Add("@TIPOPOL", TipoPol.Trim())
            ' Add(name, value) infers the SQL type from the .NET value. A Date becomes datetime
            ' and keeps any time of day. A Date left at its default value lies below the smallest
            ' datetime, which makes the call fail.
            cmd.Parameters.Add("@FECHADEL", FDel)
            ' FDel and FAl are never compared. A range given backwards reaches the procedure
            ' unchanged, and so does a range of one day with different times.
            cmd.Parameters.Add("@FECHAAL", FAl)
            ' The adapter needs cmd only as its SelectCommand. The connection is already open, so
            ' Fill uses it as it is and leaves it open afterwards. The explicit Close in Finally
            ' is what releases it.
            da = New SqlDataAdapter(cmd)
            ' Fill loads only the first result set the procedure returns, creating one column per
            ' result column and one row per record. A procedure that returns no result set leaves
            ' dt with no columns and no rows, and that empty table is still returned, not Nothing.
            da.Fill(dt)
            ' tabla is assigned only after Fill succeeds. On failure it stays Nothing, and Nothing
            ' is returned.
            tabla = dt
        Catch ex As Exception
            ' Only the Message text reaches the user. The exception type and stack are dropped,
            ' and no exception leaves the method, so an outer handler in the caller never sees the
            ' failure.
            MessageBox.Show("GetPolizaContPaq : " & ex.Message)
        Finally
            ' Close runs first in Finally, so the connection is released on success and failure
            ' alike before the other objects are disposed.
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

#End Region

#Region "Fase de SubContratacion"
    ''' <summary>
    ''' Reads the EXISTE column of the first row that sp_CONTPAQ_ExistePeriodo_ returns for the
    ''' trimmed CvePer. A failed call, an empty result, a missing column or a NULL in EXISTE all
    ''' land in the Catch. The method then returns False, the same answer as for a period that does
    ''' not exist.
    ''' </summary>
    Public Shared Function ValidaExistePeriodoPolizaContpaq(CvePer As String) As Boolean
        ' isExiste starts as False and changes only when EXISTE has been read and converted. Every
        ' failure path therefore returns that initial False.
        Dim isExiste As Boolean
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim datarow As DataRow
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CONTPAQ_ExistePeriodo_"
            ' Only the trimmed period key is sent, with no company or payroll type. Two periods
            ' that share a key in different companies cannot be told apart by this call.
            cmd.Parameters.Add("@CVEPER", CvePer.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            datarow = dt.Rows(0)
            ' The value goes through Visual Basic's implicit Boolean conversion: a bit of 1 or any
            ' nonzero number gives True, and zero gives False.
            Dim Existe As Boolean = datarow("EXISTE")
            isExiste = Existe
        Catch ex As Exception
            MessageBox.Show("ValidaExistePeriodoPolizaContpaq : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return isExiste
    End Function
    ''' <summary>
    ''' Follows the same first-row rule as ValidaExistePeriodoPolizaContpaq but sends no parameters.
    ''' False is returned both when the procedure reports no errors and when the check itself fails.
    ''' </summary>
    Public Shared Function ValidaExistenErroresContpaq() As Boolean
        Dim isExiste As Boolean
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim datarow As DataRow
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CONTPAQ_ExistenErrores_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            ' Rows(0) throws on an empty result. That exception is caught and turns into a message
            ' box plus a False result.
            datarow = dt.Rows(0)
            Dim Existe As Boolean = datarow("EXISTE")
            isExiste = Existe
        Catch ex As Exception
            MessageBox.Show("ValidaExistenErroresContpaq : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return isExiste
    End Function
#End Region

#Region "Modulo Reporte de Empleados para Empresas Comisionistas"
    ''' <summary>
    ''' Returns the rows of sp_rpt_GetPeriodosByTipoNomina_ for the trimmed TipoNomina. A Nothing
    ''' TipoNomina fails at Trim, after the connection has opened, and the result is Nothing after
    ''' the message box.
    ''' </summary>
    Public Shared Function GetPeriodosByTipoNomina(TipoNomina As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_GetPeriodosByTipoNomina_"
            ' The parameter here is @TIPO_NOMINA, while GetPolizaContPaq sends @TIPONOM. Each name
            ' must match its own procedure, so renaming one of them here without changing the
            ' procedure breaks only that call.
            cmd.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetPeriodosByTipoNomina : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' Works like GetPeriodosByTipoNomina, narrowed by the trimmed company key.
    ''' </summary>
    Public Shared Function GetPeriodosByTipoNominaEmpresa(TipoNomina As String, CveEmpresa As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_rpt_GetPeriodosByTipoNominaEmpresa_"
            cmd.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim())
            ' The company key is the only addition over GetPeriodosByTipoNomina, and both send the
            ' same trimmed text as @TIPO_NOMINA. A Nothing CveEmpresa throws at Trim, and the call
            ' never runs.
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetPeriodosByTipoNominaEmpresa : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function
#End Region

#Region "MODULO ALTAS Y BAJAS"

    ''' <summary>
    ''' Reads sp_LAY_Tramitanet_ for one company, branch, movement type and date range. Nothing here
    ''' checks that FechaInicio comes before FechaFin, and both dates keep any time of day they
    ''' carry.
    ''' </summary>
    Public Shared Function GetDataTramitanet_(ClaveCompania As String, ClaveSucursal As String, TipoMovimiento As String, FechaInicio As Date, FechaFin As Date) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_Tramitanet_ "
            ' Unlike most methods here, these arguments are sent without Trim, so surrounding
            ' spaces reach the procedure. A Nothing argument leaves the parameter without a value,
            ' and SqlClient does not send such a parameter. NULL goes out only for DBNull.Value.
            cmd.Parameters.Add("@CLAVE_COMPANIA", ClaveCompania)
            cmd.Parameters.Add("@CLAVE_SUCURSAL", ClaveSucursal)
            cmd.Parameters.Add("@tipo_movimiento", TipoMovimiento)
            cmd.Parameters.Add("@fecha_i", FechaInicio)
            cmd.Parameters.Add("@fecha_f", FechaFin)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataTramitanet : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' IncGEN is text, sent trimmed, not a Boolean.
    ''' </summary>
    Public Shared Function GetDataLevicom_(ClaveCompania As String, RegistroPatronal As String, TipoMovimiento As String, FechaInicio As Date, FechaFin As Date, IncGEN As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_Levicom_"
            cmd.Parameters.Add("@CLAVE_COMPANIA", ClaveCompania.Trim())
            ' RegistroPatronal takes the place of the branch key that GetDataTramitanet_ sends.
            ' Unlike that method, every text here is trimmed, so a Nothing argument fails locally
            ' before the procedure is reached.
            cmd.Parameters.Add("@registro_patronal", RegistroPatronal.Trim())
            cmd.Parameters.Add("@tipo_movimiento", TipoMovimiento.Trim())
            cmd.Parameters.Add("@fecha_i", FechaInicio)
            cmd.Parameters.Add("@fecha_f", FechaFin)
            cmd.Parameters.Add("@incGEN", IncGEN.Trim())


            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataLevicom  : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function
    ''' <summary>
    ''' The procedure runs through Fill, so any change it makes takes effect even when it returns no
    ''' rows. No transaction is opened here, so each call stands on its own.
    ''' </summary>
    Public Shared Function AfectaGeneraIDSE(ClaveCompania As String, ClaveTrabajador As String, FechaMov As Date, TipoMovimiento As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_AfectaGeneraIDSE_"
            ' Each call carries a single ClaveTrabajador, so handling several workers takes one
            ' call, and one connection, per worker. A failure part way through a batch leaves the
            ' earlier calls' effects in place.
            cmd.Parameters.Add("@CLAVE_COMPANIA", ClaveCompania.Trim())
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim())
            cmd.Parameters.Add("@FECHA", FechaMov)
            cmd.Parameters.Add("@TIPOMOV", TipoMovimiento.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("AfectaGeneraIDSE : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function
    ''' <summary>
    ''' Both keys are trimmed; Operacion is passed as text.
    ''' </summary>
    Public Shared Function SelTrabGeneraIDSE(ClaveTrabajador As String, Operacion As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_SelTrabGeneraIDSE_"
            ' ClaveTrabajador alone identifies the worker here. No company key is sent, unlike
            ' AfectaGeneraIDSE, which sends both the company and the worker keys.
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim())
            cmd.Parameters.Add("@OPERACION", Operacion.Trim())

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("SelTrabGeneraIDSE : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

#End Region

#Region "Bancos"

#Region "BBVA"

    ''' <summary>
    ''' Sends no parameters, so the rows depend only on what the procedure reads from the database.
    ''' </summary>
    Public Shared Function GetDataBancos_() As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            ' This procedure uses the sp_R_ prefix instead of the sp_LAY_ prefix that most layout
            ' reads in this class call.
            cmd.CommandText = "sp_R_NominaElectronica_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataBancos_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            ' From this method on, the adapter is disposed before the table, the reverse of the
            ' order above. The two objects are independent of each other, so the order has no
            ' effect on the result.
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' TipoDeposito is sent as an int parameter.
    ''' </summary>
    Public Shared Function GetDataBancosPrepago_(TipoDeposito As Integer) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_R_NominaElectronicaPrepago_"
            cmd.Parameters.Add("@TipoDeposito", TipoDeposito)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataBancosPrepago_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

#Region "Procesos SUA"

    ''' <summary>
    ''' Sends its four arguments untrimmed, so surrounding spaces in CLAVE_COMPANIA or
    ''' RegistroPatronal reach sp_LAY_AltaTrabsSUA_ as they are. A Nothing key does not throw here,
    ''' since no Trim is called on it.
    ''' </summary>
    Public Shared Function GetDataAltaTrab_(CLAVE_COMPANIA As String, RegistroPatronal As String, FechaIni As Date, FechaFin As Date) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_AltaTrabsSUA_"
            cmd.Parameters.Add("@CLAVE_COMPANIA", CLAVE_COMPANIA)
            cmd.Parameters.Add("@registro_patronal", RegistroPatronal)
            ' GetDataAltaTrab_, GetMasterData_, GetDataMovimientosSua_, GetDataIncapSua_,
            ' GetDataAusenSua_, GetDataCredInfoSua_ and GetDataDatosAfiliaSua_ all send
            ' @CLAVE_COMPANIA, @registro_patronal, @FECHA_I and @FECHA_F, built the same way. A
            ' change to one of these names must be made in each of these methods to keep them
            ' consistent.
            cmd.Parameters.Add("@FECHA_I", FechaIni)
            cmd.Parameters.Add("@FECHA_F", FechaFin)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataAltaTrab_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    Public Shared Function GetMasterData_(CLAVE_COMPANIA As String, RegistroPatronal As String, FechaIni As Date, FechaFin As Date, Genera As Date) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_GetDataMaster_"
            cmd.Parameters.Add("@CLAVE_COMPANIA", CLAVE_COMPANIA)
            cmd.Parameters.Add("@registro_patronal", RegistroPatronal)
            cmd.Parameters.Add("@FECHA_I", FechaIni)
            cmd.Parameters.Add("@FECHA_F", FechaFin)
            cmd.Parameters.Add("@FECHA_APLICA", Genera)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataAltaTrab_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' Uses the same four untrimmed SUA parameters as GetDataAltaTrab_ and reads
    ''' sp_LAY_MovimientosSUA_.
    ''' </summary>
    Public Shared Function GetDataMovimientosSua_(CLAVE_COMPANIA As String, RegistroPatronal As String, FechaIni As Date, FechaFin As Date) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_MovimientosSUA_"
            cmd.Parameters.Add("@CLAVE_COMPANIA", CLAVE_COMPANIA)
            cmd.Parameters.Add("@registro_patronal", RegistroPatronal)
            cmd.Parameters.Add("@FECHA_I", FechaIni)
            cmd.Parameters.Add("@FECHA_F", FechaFin)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataMovimientosSua_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' StoreProc decides which of two procedures runs. The returned table has whatever columns the
    ''' chosen procedure produces, so code that reads columns by name depends on the value passed
    ''' here.
    ''' </summary>
    Public Shared Function GetDataIncapSua_(CLAVE_COMPANIA As String, RegistroPatronal As String, FechaIni As Date, FechaFin As Date, StoreProc As Integer) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            ' StoreProc 1 selects sp_LAY_IncapacidadSUA_. Every other value, including 0, selects
            ' the Aux procedure. Both procedures get the same four parameters.
            If StoreProc = 1 Then
                cmd.CommandText = "sp_LAY_IncapacidadSUA_"
            Else
                cmd.CommandText = "sp_LAY_IncapacidadSUA_Aux"

            End If

            cmd.Parameters.Add("@CLAVE_COMPANIA", CLAVE_COMPANIA)
            cmd.Parameters.Add("@registro_patronal", RegistroPatronal)
            cmd.Parameters.Add("@FECHA_I", FechaIni)
            cmd.Parameters.Add("@FECHA_F", FechaFin)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataIncapSua_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    Public Shared Function GetDataAusenSua_(CLAVE_COMPANIA As String, RegistroPatronal As String, FechaIni As Date, FechaFin As Date, StoreProc As Integer) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            ' StoreProc 1 selects sp_LAY_AusentismosSUA_. Every other value selects the Aux
            ' procedure, and both get the same parameters.
            If StoreProc = 1 Then
                cmd.CommandText = "sp_LAY_AusentismosSUA_"
            Else
                cmd.CommandText = "sp_LAY_AusentismosSUA_Aux"

            End If
            ' The parameters are added once, after the If, so both procedures always receive the
            ' same set. A parameter that only one of them accepts would have to be added inside
            ' its branch instead.
            cmd.Parameters.Add("@CLAVE_COMPANIA", CLAVE_COMPANIA)
            cmd.Parameters.Add("@registro_patronal", RegistroPatronal)
            cmd.Parameters.Add("@FECHA_I", FechaIni)
            cmd.Parameters.Add("@FECHA_F", FechaFin)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataAusenSua_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' Reads sp_LAY_CreditoInfonavitSUA_ with the four common SUA parameters, untrimmed. A Nothing
    ''' key reaches SqlClient as a parameter with no value instead of failing locally at Trim.
    ''' </summary>
    Public Shared Function GetDataCredInfoSua_(CLAVE_COMPANIA As String, RegistroPatronal As String, FechaIni As Date, FechaFin As Date) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_CreditoInfonavitSUA_"
            cmd.Parameters.Add("@CLAVE_COMPANIA", CLAVE_COMPANIA)
            cmd.Parameters.Add("@registro_patronal", RegistroPatronal)
            cmd.Parameters.Add("@FECHA_I", FechaIni)
            cmd.Parameters.Add("@FECHA_F", FechaFin)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataCredInfoSua_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' Reads sp_LAY_DatosAfiliatoriosSUA_ with the same four untrimmed SUA parameters and the same
    ''' date handling as the rest of the SUA group.
    ''' </summary>
    Public Shared Function GetDataDatosAfiliaSua_(CLAVE_COMPANIA As String, RegistroPatronal As String, FechaIni As Date, FechaFin As Date) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_DatosAfiliatoriosSUA_"
            cmd.Parameters.Add("@CLAVE_COMPANIA", CLAVE_COMPANIA)
            cmd.Parameters.Add("@registro_patronal", RegistroPatronal)
            cmd.Parameters.Add("@FECHA_I", FechaIni)
            cmd.Parameters.Add("@FECHA_F", FechaFin)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataDatosAfiliaSua_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

#End Region

    Public Shared Function GetDataAltasSerfin_(CLAVE_COMPANIA As String, CLAVES_SUCURSALES As String, FechaIni As Date, FechaFin As Date, TipoNomina As String, TipoFactor As Integer) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_AltasSerfin_"
            cmd.Parameters.Add("@CLAVE_EMPRESA", CLAVE_COMPANIA)
            ' CLAVES_SUCURSALES is a single string, so any list of branches travels as one text
            ' value. Nothing here splits, checks or trims it.
            cmd.Parameters.Add("@CLAVE_SUCURSALES", CLAVES_SUCURSALES)
            cmd.Parameters.Add("@fecha_i", FechaIni)
            cmd.Parameters.Add("@fecha_f", FechaFin)
            cmd.Parameters.Add("@tipo_nomina", TipoNomina)
            ' TipoFactor is an Integer, so Add infers an int parameter. The text arguments around
            ' it go out untrimmed, so a Nothing TipoNomina does not throw here.
            cmd.Parameters.Add("@tipo_factor", TipoFactor)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataAltasSerfin_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

#End Region

#Region "BANCOMER"

    ''' <summary>
    ''' Takes no arguments, so sp_LAY_Bancomer_ chooses its rows from database state alone. Two
    ''' calls return different rows only if the data changed in between.
    ''' </summary>
    Public Shared Function GetDataBancomer_() As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_Bancomer_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetPagoBancomer_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' Has the same parameterless shape as GetDataBancomer_ but calls sp_LAY_BancomerPre_.
    ''' </summary>
    Public Shared Function GetDataBancomerPre_() As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_BancomerPre_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetPagoBancomerPre_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' Origen is the only numeric parameter. The text keys are trimmed, and FecI to FecF form the
    ''' date range.
    ''' </summary>
    Public Shared Function GetDataBancomerDep_(CveProducto As String, CveEmpresa As String, CveTipoNomina As String, Operacion As String, Origen As Integer, FecI As Date, FecF As Date) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_BancomerDep_"
            cmd.Parameters.Add("@CVEPRODUCTO", CveProducto.Trim())
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            cmd.Parameters.Add("@CVETIPONOMINA", CveTipoNomina.Trim())
            cmd.Parameters.Add("@OPERACION", Operacion.Trim())
            cmd.Parameters.Add("@ORIGEN", Origen)
            cmd.Parameters.Add("@FECHAI", FecI)
            ' FecI and FecF are sent as they are, with their time of day. A range given backwards
            ' is not detected here.
            cmd.Parameters.Add("@FECHAF", FecF)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetPagoBancomerDep_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' REINGRESOS is text and is sent untrimmed, while the product and company keys are trimmed.
    ''' </summary>
    Public Shared Function GetDataBancomerAltas_(REINGRESOS As String, FechaIni As Date, FechaFin As Date, CveProducto As String, CveEmpresa As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_BancomerAltas_"
            ' REINGRESOS is not trimmed, so a Nothing value does not throw and goes out as a
            ' parameter without a value. A Nothing CveProducto or CveEmpresa, by contrast, throws
            ' at Trim and ends the call in the Catch.
            cmd.Parameters.Add("@REINGRESOS", REINGRESOS)
            cmd.Parameters.Add("@FECINI", FechaIni)
            cmd.Parameters.Add("@FECFIN", FechaFin)
            cmd.Parameters.Add("@CVEPRODUCTO", CveProducto.Trim())
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetPagoBancomerAltas_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    Public Shared Function GetDataBancomerAltas2_(REINGRESOS As String, FechaIni As Date, FechaFin As Date, CveProducto As String, CveEmpresa As String, Servicio As Integer) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_BancomerAltas2_"
            cmd.Parameters.Add("@REINGRESOS", REINGRESOS)
            cmd.Parameters.Add("@FECINI", FechaIni)
            cmd.Parameters.Add("@FECFIN", FechaFin)
            cmd.Parameters.Add("@CVEPRODUCTO", CveProducto.Trim())
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            cmd.Parameters.Add("@SERVICIO", Servicio)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataBancomerAltas2_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

#End Region

#Region "SIVALE"

    ''' <summary>
    ''' Every text argument is trimmed, including REINGRESOS and LugarEnt, so none may be Nothing.
    ''' </summary>
    Public Shared Function GetTrabajadoresSIVALEAltas_(CveEmpresa As String, FilSuc As String, REINGRESOS As String, FechaIni As Date, FechaFin As Date, LugarEnt As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_SIVALE_Altas_"
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim())
            ' FilSuc travels as one text value in @FILTRO_SUCURSALES. Trim removes only the outer
            ' spaces, and nothing here splits or validates the list.
            cmd.Parameters.Add("@FILTRO_SUCURSALES", FilSuc.Trim())
            cmd.Parameters.Add("@INC_REINGRESOS", REINGRESOS.Trim())
            cmd.Parameters.Add("@FECHA_INI", FechaIni)
            cmd.Parameters.Add("@FECHA_FIN", FechaFin)
            cmd.Parameters.Add("@LUGARENT", LugarEnt.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresSIVALEAltas_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function
    ''' <summary>
    ''' Sends the trimmed company key and branch filter, as in the SIVALE altas call, plus NumCte
    ''' and CvePer, to sp_LAY_ValesDespensa_EFECTIVALES_. A Nothing in any of the four strings fails
    ''' at Trim.
    ''' </summary>
    Public Shared Function GetValesEfectivales_(CveEmpresa As String, FilSuc As String, NumCte As String, CvePer As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_ValesDespensa_EFECTIVALES_"
            cmd.Parameters.Add("@cveempresa", CveEmpresa.Trim())
            cmd.Parameters.Add("@filtrosucursales", FilSuc.Trim())
            ' CvePer is added before NumCte, the reverse of the argument order. This is harmless
            ' because each value is bound to its own parameter name.
            cmd.Parameters.Add("@cveperiodo", CvePer.Trim())
            cmd.Parameters.Add("@numcte", NumCte.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresSIVALEAltas_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

#End Region

#Region "OPAM"


    Public Shared Function GetDataOPAMValesAltas_(REINGRESOS As String, FechaIni As Date, FechaFin As Date, NumCli As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_OPAMValesAltas_"
            cmd.Parameters.Add("@REINGRESOS", REINGRESOS)
            cmd.Parameters.Add("@FECINI", FechaIni)
            cmd.Parameters.Add("@FECFIN", FechaFin)
            cmd.Parameters.Add("@NUMCLI", NumCli)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataOPAMValesAltas_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' Sends only NumCli, untrimmed, to sp_LAY_OPAMValesDep_. No date range is involved, unlike the
    ''' OPAM altas read.
    ''' </summary>
    Public Shared Function GetDataOPAMValesDep_(NumCli As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_OPAMValesDep_"
            cmd.Parameters.Add("@NUMCLI", NumCli)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataOPAMValesAltas_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function


#End Region

#Region "ACCOR"

    ''' <summary>
    ''' Ten arguments map one to one onto ten parameters. All eight strings are trimmed, so a
    ''' Nothing in any of them throws at Trim and the procedure never runs. The date and ValesEn
    ''' pass through unchanged.
    ''' </summary>
    Public Shared Function GetDataACCORvalesDep_(inicio As String, num_sucursal As String, producto As String, num_grupo As String, num_cliente As String, nom_cliente As String, fecha As Date, CveEmpresa As String, TipoNomina As String, ValesEn As Integer) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_ACCOR_"
            cmd.Parameters.Add("@INICIO", inicio.Trim())
            cmd.Parameters.Add("@NUM_SUCURSAL", num_sucursal.Trim())
            cmd.Parameters.Add("@PRODUCTO", producto.Trim())
            cmd.Parameters.Add("@NUM_GRUPO", num_grupo.Trim())
            cmd.Parameters.Add("@NUM_CLIENTE", num_cliente.Trim())
            cmd.Parameters.Add("@NOM_CLIENTE", nom_cliente.Trim())
            cmd.Parameters.Add("@FECHA", fecha)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            ' TipoNomina is sent under the name @CVENOMINA. The mapping is set by this Add call,
            ' not by the argument name.
            cmd.Parameters.Add("@CVENOMINA", TipoNomina.Trim())
            ' ValesEn is an Integer and goes out as an int. It is the only numeric parameter in
            ' this call.
            cmd.Parameters.Add("@VALESEN", ValesEn)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataACCORvalesDep_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

#End Region

#Region "SAP"

    Public Shared Function GetCCPRG_SAP_(PERIODO As String, fecha As Date) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_Nomina_Hoteleria_CCPRG_"
            cmd.Parameters.Add("@PERIODO", PERIODO)
            cmd.Parameters.Add("@FechaContabilizacion", fecha)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetCCPRG_SAP_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

#End Region

#Region "ACTINVER"
    ''' <summary>
    ''' Mixes trimmed and untrimmed text. The first six string arguments go out exactly as passed,
    ''' while Periodo and CveEmp are trimmed, so only those two fail locally on Nothing.
    ''' </summary>
    Public Shared Function GetDataACTINVER_FAhorro_(ClaveEmpresa As String, banco As String, plaza As String, email As String, clabe As String, cad As String, Periodo As String, FechaInicio As Date, FechaFinal As Date, CveEmp As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_ACTINVER_CargaInicial_"
            cmd.Parameters.Add("@ClaveEmpresa", ClaveEmpresa)
            cmd.Parameters.Add("@Banco", banco)
            cmd.Parameters.Add("@plaza", plaza)
            cmd.Parameters.Add("@email", email)
            cmd.Parameters.Add("@clabe", clabe)
            cmd.Parameters.Add("@CAD", cad)
            cmd.Parameters.Add("@PERIODO", Periodo.Trim())
            cmd.Parameters.Add("@FECHA_I", FechaInicio)
            cmd.Parameters.Add("@FECHA_F", FechaFinal)
            ' ClaveEmpresa and CveEmp are separate arguments, sent as @ClaveEmpresa and @CVEEMP.
            ' This method does not relate them to each other, so the caller must supply both.
            cmd.Parameters.Add("@CVEEMP", CveEmp.Trim())


            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataACTINVER_FAhorro_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' Has the same shape as GetDataACTINVER_FAhorro_, with TipoNom in place of the date range.
    ''' </summary>
    Public Shared Function GetDataACTINVER_Dispersion_(ClaveEmpresa As String, banco As String, plaza As String, email As String, clabe As String, cad As String, Periodo As String, TipoNom As String, CveEmp As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_ACTINVER_Dispersion_"
            ' The first six texts go out untrimmed, as in GetDataACTINVER_FAhorro_. TipoNom joins
            ' Periodo and CveEmp among the trimmed values, so a Nothing TipoNom throws at Trim.
            cmd.Parameters.Add("@ClaveEmpresa", ClaveEmpresa)
            cmd.Parameters.Add("@Banco", banco)
            cmd.Parameters.Add("@plaza", plaza)
            cmd.Parameters.Add("@email", email)
            cmd.Parameters.Add("@clabe", clabe)
            cmd.Parameters.Add("@CAD", cad)
            cmd.Parameters.Add("@PERIODO", Periodo.Trim())
            cmd.Parameters.Add("@TIPONOM", TipoNom.Trim())
            cmd.Parameters.Add("@CVEEMP", CveEmp.Trim())

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataACTINVER_Dispersion_ : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function


#End Region

#Region "ScotiaBank"

    ''' <summary>
    ''' Takes no arguments and reads sp_LAY_ScotiaBank_, like the other parameterless layout reads.
    ''' The result depends only on the data the procedure finds.
    ''' </summary>
    Public Shared Function GetDataScotiaBank_() As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_ScotiaBank_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetPagoScotiaBank_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

#End Region

#Region "Vales Despensa(FINSA)"

    ''' <summary>
    ''' Takes no arguments, so two calls can differ only through changes in the data that
    ''' sp_LAY_ValesDespensa_ reads.
    ''' </summary>
    Public Shared Function GetDataValesDespensa_() As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_ValesDespensa_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataValesDespensa_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' The arguments arrive as tiponomina, periodo, cveempresa and filtroSuc, but the company key
    ''' is added first. Because every value is bound by name, the order of the Add calls has no
    ''' effect.
    ''' </summary>
    Public Shared Function GetDataValesDespensaSIVALE_(tiponomina As String, periodo As String, cveempresa As String, filtroSuc As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_ValesDespensa_SIVALE_"
            cmd.Parameters.Add("@cveempresa", cveempresa.Trim())
            cmd.Parameters.Add("@tiponomina", tiponomina.Trim())
            cmd.Parameters.Add("@cveperiodo", periodo.Trim())
            cmd.Parameters.Add("@filtrosucursales", filtroSuc.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataValesDespensa_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' Mes is sent as untrimmed text alongside the date range.
    ''' </summary>
    Public Shared Function GetDataValesDespensa_B_(FechaIni As Date, FechaFin As Date, Mes As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_ValesDespensa_B_"
            ' The dates come before Mes in the Add calls. Nothing here checks that Mes falls
            ' inside the FechaIni to FechaFin range.
            cmd.Parameters.Add("@fecha_i", FechaIni)
            cmd.Parameters.Add("@fecha_f", FechaFin)
            cmd.Parameters.Add("@mes", Mes)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataValesDespensa_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function
#End Region

#Region "Layout Banamex"

    ''' <summary>
    ''' A parameterless read of sp_LAY_Banamex_. It follows the same open, fill and release sequence
    ''' as the other reads.
    ''' </summary>
    Public Shared Function GetDataBanamex_() As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_Banamex_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataBanamex_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' TipoNomina is trimmed, so it must not be Nothing.
    ''' </summary>
    Public Shared Function GetDataSantanderPrepago_(TipoNomina As String) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_SantanderPrepago_"
            cmd.Parameters.Add("@TIPONOMINA", TipoNomina.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataSantanderPrepago_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

#End Region

#Region "Conversión a Nomina con dispersión Banamex"

    ''' <summary>
    ''' A parameterless read of sp_LAY_BanamexC_. It has the same shape as GetDataBanamex_, with
    ''' only the procedure name changed.
    ''' </summary>
    Public Shared Function GetDataBanamexC_() As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_BanamexC_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataBanamex_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

#End Region

#Region "Estructura de Nomina - Sin Caja, para seguimiento"

    ''' <summary>
    ''' A parameterless read of sp_LAY_BanamexD_. A failure returns Nothing after the message box,
    ''' like every read here.
    ''' </summary>
    Public Shared Function GetDataBanamexD_() As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_BanamexD_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetDataBanamexD_ : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

#End Region

#End Region

#Region "INNSIST"

#Region "EMPRESAS"

    'CDMM
    Public Shared Function GetLayoutInnsist_CDMM_(TIPO_PERIODO As String, PERIODO As String, REPORTEDE As String, CveEmpresa As String, FiltroSuc As String, tnom As String, fecdel As Date, fecal As Date) As DataTable
        ' All six text arguments are trimmed, so a Nothing in any of them throws at Trim inside
        ' the Try, and the method returns Nothing after the message box.
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_Innsist_CDMM_"
            cmd.Parameters.Add("@tipo_periodo", TIPO_PERIODO.Trim())
            cmd.Parameters.Add("@periodo", PERIODO.Trim())
            cmd.Parameters.Add("@reportede", REPORTEDE.Trim())
            cmd.Parameters.Add("@cveempresa", CveEmpresa.Trim())
            cmd.Parameters.Add("@filtrosuc", FiltroSuc.Trim())
            ' tnom goes out as @TipNom, and the two dates as @FecDel and @FecAl with their time of
            ' day. PERIODO and the date range are both sent, and nothing here checks that they
            ' agree.
            cmd.Parameters.Add("@TipNom", tnom.Trim())
            cmd.Parameters.Add("@FecDel", fecdel)
            cmd.Parameters.Add("@FecAl", fecal)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetLayoutInnsist_CDMM_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    'REEF
    Public Shared Function GetLayoutInnsist_REEF_(TIPO_PERIODO As String, PERIODO As String, REPORTEDE As String, CveEmpresa As String, FiltroSuc As String, tnom As String, fecdel As Date, fecal As Date) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_Innsist_REEF_"
            ' Trim runs on each text in the order of the Add calls, so the first Nothing argument
            ' reached ends the call, and its NullReferenceException message is what the box shows.
            cmd.Parameters.Add("@tipo_periodo", TIPO_PERIODO.Trim())
            cmd.Parameters.Add("@periodo", PERIODO.Trim())
            cmd.Parameters.Add("@reportede", REPORTEDE.Trim())
            cmd.Parameters.Add("@cveempresa", CveEmpresa.Trim())
            cmd.Parameters.Add("@filtrosuc", FiltroSuc.Trim())
            cmd.Parameters.Add("@TipNom", tnom.Trim())
            cmd.Parameters.Add("@FecDel", fecdel)
            cmd.Parameters.Add("@FecAl", fecal)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetLayoutInnsist_REEF_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

    ''' <summary>
    ''' The three Innsist methods take the same eight arguments and send the same parameters; only
    ''' the procedure name differs.
    ''' </summary>
    Public Shared Function GetLayoutInnsist_(TIPO_PERIODO As String, PERIODO As String, REPORTEDE As String, CveEmpresa As String, FiltroSuc As String, tnom As String, fecdel As Date, fecal As Date) As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_Innsist_"
            cmd.Parameters.Add("@tipo_periodo", TIPO_PERIODO.Trim())
            cmd.Parameters.Add("@periodo", PERIODO.Trim())
            cmd.Parameters.Add("@reportede", REPORTEDE.Trim())
            cmd.Parameters.Add("@cveempresa", CveEmpresa.Trim())
            cmd.Parameters.Add("@filtrosuc", FiltroSuc.Trim())
            cmd.Parameters.Add("@TipNom", tnom.Trim())
            cmd.Parameters.Add("@FecDel", fecdel)
            cmd.Parameters.Add("@FecAl", fecal)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetLayoutInnsist_ :" & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function

#End Region

#End Region

#Region "INSERT DELETE declaraciones de conceptos"
    ''' <summary>
    ''' Returns the full catalog of declaration rows; no filter is sent.
    ''' </summary>
    Public Shared Function GetCatalogoDeclaracionRenglones() As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_CatalogoDeclaracionRenglones_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoDeclaracionRenglones : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function
    ''' <summary>
    ''' Returns the full configuration catalog; no filter is sent.
    ''' </summary>
    Public Shared Function GetCatalogoDeclaracionConfiguracion() As DataTable
        Dim tabla As DataTable
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_CatalogoDeclaracionConfiguracion_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            tabla = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoDeclaracionConfiguracion : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return tabla
    End Function
    ''' <summary>
    ''' The insert runs with ExecuteNonQuery on its own connection. No transaction links several
    ''' calls, so a series of inserts that fails part way leaves the earlier rows in place.
    ''' </summary>
    Public Shared Function InsertDeclaracionRenglon(Renglon As Integer, Descripcion As String)
        Dim result As Object
        Dim Existe As Integer
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_InsertDeclaracionRenglon_"
            cmd.Parameters.Add("@renglon", Renglon)
            ' Descripcion is sent untrimmed and typed as nvarchar from its value. A Nothing value
            ' leaves the parameter without a value instead of failing locally.
            cmd.Parameters.Add("@descripcion", Descripcion)
            ' ExecuteNonQuery runs the procedure without reading any result set, so any rows the
            ' procedure selects are discarded.
            Existe = cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("InsertDeclaracionRenglon : " & ex.Message)
        Finally
            ' The write methods create no adapter or table, so Finally releases only the
            ' connection and the command.
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return result
    End Function
    ''' <summary>
    ''' ClaveConcepto and GravadoExento are sent untrimmed, as passed.
    ''' </summary>
    Public Shared Function InsertDeclaracionConfiguracion(Renglon As Integer, ClaveConcepto As String, GravadoExento As String)
        Dim result As Object
        Dim Existe As Integer
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_InsertDeclaracionConfiguracion_"
            cmd.Parameters.Add("@renglon", Renglon)
            cmd.Parameters.Add("@CLAVE_CONCEPTO", ClaveConcepto)
            cmd.Parameters.Add("@gravado_exento", GravadoExento)
            Existe = cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("InsertDeclaracionConfiguracion : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return result
    End Function
    Public Shared Function DeleteDeclaracionRenglon(ID_Renglon As Integer)
        Dim result As Object
        Dim Existe As Integer
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_DeleteDeclaracionRenglon_"
            cmd.Parameters.Add("@ID_RENGLON", ID_Renglon)
            Existe = cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("DeleteDeclaracionRenglon : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return result
    End Function
    Public Shared Function DeleteDeclaracionConfiguracion(ID_Configuracion As Integer)
        Dim result As Object
        Dim Existe As Integer
        Dim cn As System.Data.SqlClient.SqlConnection
        Dim cmd As SqlCommand
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_LAY_DeleteDeclaracionConfiguracion_"
            cmd.Parameters.Add("@ID_CONFIGURACION", ID_Configuracion)
            Existe = cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("DeleteDeclaracionConfiguracion : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
        Return result
    End Function
#End Region

#Region "FUNCIONES"

    ''' <summary>
    ''' Returns the part of Valor before the first occurrence of Caracter. For example, "AB CD EF"
    ''' cut at " " gives "AB". If there is no match, the whole of Valor comes back. A Nothing Valor
    ''' has length 0, so the loop never runs.
    ''' </summary>
    Public Shared Function CortaCadena(Valor As String, Caracter As String) As String
        Dim i As Integer
        Dim caracteractual As String
        Dim salida As String = ""
        Dim copiar As Boolean = True
        Dim longitud As Integer
        longitud = Len(Valor)
        ' Mid counts from 1, so the loop runs from 1 to Len(Valor). It always runs to the end,
        ' even after copying has stopped, and the later steps do nothing.
        For i = 1 To longitud
            caracteractual = Mid(Valor, i, 1)
            ' Each Mid call yields a single character. So only a one-character Caracter can ever
            ' match; a longer Caracter returns Valor unchanged.
            If caracteractual <> Caracter And copiar Then
                salida = salida & caracteractual
            Else
                ' Once copiar turns False it never turns back. Everything after the first match is
                ' dropped, including later text that does not match.
                copiar = False
            End If
        Next
        CortaCadena = salida
    End Function

    ''' <summary>
    ''' Pads the text form of Numero with zeros up to Longitud characters. Lado 0 puts the zeros in
    ''' front; any other Lado puts them after. For example, 42 at width 5 gives "00042" with Lado 0
    ''' and "42000" otherwise, and 12.5 at width 6 gives "0012.5". Text already as long as Longitud,
    ''' or longer, is returned whole and never cut.
    ''' </summary>
    Public Shared Function InsertaCerosEnNumero(Numero As Double, Longitud As Integer, Lado As Integer) As String
        Dim I As Integer
        Dim Salida As String
        Dim NumeroDigitos As Integer
        Salida = ""
        If Lado = 0 Then
            ' CStr follows the current culture and writes a whole Double without a decimal point,
            ' so 42.0 counts as 2 characters.
            NumeroDigitos = Longitud - Len(CStr(Numero))
            ' When the number text already has Longitud characters or more, NumeroDigitos is zero
            ' or negative, and For I = 0 To NumeroDigitos - 1 runs no times. That is how longer
            ' output comes back uncut.
            For I = 0 To NumeroDigitos - 1
                Salida = Salida & "0"
            Next
            ' Concatenating a Double converts it the same way as CStr, so the digits appended
            ' match the length counted above. A negative number keeps its sign inside the padding:
            ' -5 at width 4 with Lado 0 gives "00-5".
            Salida = Salida & Numero
        Else
            ' The count is the same as in the left branch. Only the side on which the zeros are
            ' placed differs.
            NumeroDigitos = Longitud - Len(CStr(Numero))
            For I = 0 To NumeroDigitos - 1
                Salida = Salida & "0"
            Next
            Salida = Numero & Salida
        End If
        InsertaCerosEnNumero = Salida
    End Function

    ''' <summary>
    ''' Works like InsertaCerosEnNumero, but first forces at least two decimals. 12 becomes "12.00"
    ''' and 12.5 becomes "12.50"; at Longitud 8 with Lado 0 these give "00012.00" and "00012.50".
    ''' More than two decimals are kept as they are, without rounding, so 12.345 stays "12.345".
    ''' </summary>
    Public Shared Function InsertaCerosEnNumero2(Numero As Double, Longitud As Integer, Lado As Integer) As String
        Dim I As Integer
        Dim Salida As String
        Dim NumeroDigitos As Integer
        Dim Valor As String
        Dim Decimal1 As String
        Salida = ""
        ' Assigning the Double to a String converts it with the current culture, as CStr would, so
        ' 12 becomes "12" and 12.5 becomes "12.5".
        Valor = Numero
        ' The test looks only for '.', so it relies on the current culture writing '.' as the
        ' decimal separator.
        If InStr(Valor, ".") = 0 Then
            ' Under a culture that writes a comma as the decimal separator, 12.5 becomes "12,5".
            ' That text contains no '.', so it is returned as "12,5.00".
            Valor = Valor & ".00"
        End If
        ' Decimal1 holds at most the two characters after the point. When only one digit follows,
        ' a single "0" brings it to two.
        Decimal1 = Mid(Valor, InStr(Valor, ".") + 1, 2)
        ' Just after ".00" has been appended, Decimal1 is "00". This step therefore adds a zero
        ' only when a single digit follows the point, as in "12.5".
        If Len(Decimal1) < 2 Then
            Valor = Valor & "0"
        End If
        If Lado = 0 Then
            ' The width is measured after the decimals are added. The ".00" and the point count
            ' toward Longitud.
            NumeroDigitos = Longitud - Len(Valor)
            For I = 0 To NumeroDigitos - 1
                Salida = Salida & "0"
            Next
            Salida = Salida & Valor
        Else
            NumeroDigitos = Longitud - Len(Valor)
            For I = 0 To NumeroDigitos - 1
                Salida = Salida & "0"
            Next
            ' With Lado other than 0, the zeros follow the decimals: 12 at width 8 becomes "12.00"
            ' plus three zeros, "12.00000".
            Salida = Valor & Salida
        End If
        InsertaCerosEnNumero2 = Salida
    End Function

    ''' <summary>
    ''' Uses the same padding rule as InsertaCerosEnNumero, but fills with Caracter instead of "0".
    ''' For example, 42 at width 5 with Lado 0 and "*" gives "***42". Output longer than Longitud is
    ''' never cut.
    ''' </summary>
    Public Shared Function InsertaCaracterEnNumero(Numero As Double, Longitud As Integer, Lado As Integer, Caracter As String) As String
        Dim I As Integer
        Dim Salida As String
        Dim NumeroDigitos As Integer
        Salida = ""
        ' Only the first character of Caracter is used, so "AB" fills with "A".
        Caracter = Mid(Caracter, 1, 1)
        If Lado = 0 Then
            ' The count uses the length of CStr(Numero), including any point or sign. For example,
            ' 12.5 at width 6 with "*" and Lado 0 gives "**12.5".
            NumeroDigitos = Longitud - Len(CStr(Numero))
            For I = 0 To NumeroDigitos - 1
                Salida = Salida & Caracter
            Next
            ' Appending Numero converts it the same way as the CStr call in the count. The fill
            ' and the number text therefore add up to exactly Longitud whenever the number text is
            ' shorter.
            Salida = Salida & Numero
        Else
            NumeroDigitos = Longitud - Len(CStr(Numero))
            For I = 0 To NumeroDigitos - 1
                Salida = Salida & Caracter
            Next
            ' Lado other than 0 puts the fill after the number: 42 at width 5 with "*" gives
            ' "42***".
            Salida = Numero & Salida
        End If
        InsertaCaracterEnNumero = Salida
    End Function

    ''' <summary>
    ''' Pads a string to Longitud with the first character of Caracter, in front when Lado is 0 and
    ''' after it otherwise. "7" at 3 with "0" and Lado 0 gives "007"; "ABC" at 6 with " " and Lado 1
    ''' gives "ABC   ". A Valor longer than Longitud is returned uncut. A Nothing Valor counts as
    ''' length 0 and yields only fill characters.
    ''' </summary>
    Public Shared Function InsertaCerosEnCaracter(Valor As String, Longitud As Integer, Lado As Integer, Caracter As String) As String
        Dim I As Integer
        Dim Salida As String
        Dim NumeroDigitos As Integer
        Salida = ""
        ' Keeping Caracter to one character makes each loop step add exactly one character. That
        ' is what makes the padded length equal Longitud.
        Caracter = Mid(Caracter, 1, 1)
        If Lado = 0 Then
            ' Len counts every character of Valor, spaces included, and Valor is not trimmed. So "
            ' 7" at width 3 with "0" and Lado 0 gains only one fill character and gives "0 7".
            NumeroDigitos = Longitud - Len(Valor)
            For I = 0 To NumeroDigitos - 1
                Salida = Salida & Caracter
            Next
            Salida = Salida & Valor
        Else
            NumeroDigitos = Longitud - Len(Valor)
            For I = 0 To NumeroDigitos - 1
                Salida = Salida & Caracter
            Next
            Salida = Valor & Salida
        End If
        InsertaCerosEnCaracter = Salida
    End Function

    ''' <summary>
    ''' Fits Nom, Apa and Ama, joined by single spaces, into LenCaracteres characters, then returns
    ''' the one part chosen by Opcion. Each part is trimmed, so none of the three may be Nothing.
    ''' The parameters are ByVal, so the caller's strings are never changed.
    ''' </summary>
    Public Shared Function CortaNombreOPAM(Nom As String, Apa As String, Ama As String, LenCaracteres As Integer, Opcion As Integer) As String
        Dim valor As String
        Dim Dif As Integer
        ' The length test counts the two joining spaces. Parts of 5, 3 and 3 characters make a
        ' name of 13.
        valor = Nom.Trim & " " & Apa.Trim & " " & Ama.Trim
        If Len(valor) > LenCaracteres Then
            ' The first reduction keeps only the text of Nom before its first space. With
            ' LenCaracteres 10, "AB CD EFG HIJ" is 13 long. Nom becomes "AB", the name "AB EFG
            ' HIJ" is 10 long, and Apa and Ama are not touched.
            Nom = CortaCadena(Nom.Trim, " ")
            valor = Nom.Trim & " " & Apa.Trim & " " & Ama.Trim
            ' The second check measures the name again after Nom has been shortened. Only if it is
            ' still too long are the surnames cut, and Nom is never cut beyond its first word.
            If Len(valor) > LenCaracteres Then
                ' Dif is the number of characters that must go. For example, "ANA", "LOPEZ" and
                ' "RUIZ" at width 12 join to 14 characters, and Nom has no space to cut at, so Dif
                ' is 2.
                Dif = Len(valor) - LenCaracteres
                ' The test is strictly greater, so Ama is shortened only when at least one of its
                ' characters survives. With Dif 2, "RUIZ" becomes "RU", and 3 + 5 + 2 plus two
                ' spaces makes 12. At width 10, Dif is 4 and equals Ama's length, so the else
                ' branch runs instead.
                If Len(Ama.Trim) > Dif Then
                    Ama = Mid(Ama.Trim, 1, Len(Ama.Trim) - Dif)
                Else
                    ' When Ama is no longer than Dif, it is dropped whole and the rest of the
                    ' shortfall comes from Apa. At width 8, Dif is 6; "RUIZ" removes 4, and
                    ' "LOPEZ" loses 2 to become "LOP". At width 10 the remaining Dif is 0, so Apa
                    ' keeps all its letters.
                    Dif = Dif - Len(Ama.Trim)
                    Ama = ""
                    ' Mid raises an error on a negative length, so Math.Max keeps the length at
                    ' zero or above. If Apa is shorter than the remaining Dif, it becomes empty,
                    ' and the three parts can still exceed LenCaracteres because Nom is never cut
                    ' further.
                    Apa = Mid(Apa.Trim, 1, Math.Max(0, Len(Apa.Trim) - Dif))
                End If
            End If
        End If
        ' Opcion 1, 2 and 3 return Nom, Apa and Ama; any other value leaves the result Nothing.
        ' When the full name already fits, the chosen part is returned exactly as passed, without
        ' trimming.
        If Opcion = 1 Then
            ' Nom here holds the value after any CortaCadena cut. With Opcion 1, the caller may
            ' get only the first word of the name it passed in.
            CortaNombreOPAM = Nom
        End If
        If Opcion = 2 Then
            CortaNombreOPAM = Apa
        End If
        If Opcion = 3 Then
            CortaNombreOPAM = Ama
        End If
    End Function

#End Region

End Class
End Namespace
