' Wraps a series of SQL Server stored procedures, one per method, each opening its own connection
' from gCONFIG.CONN_STRING_SIST, binding its values as named parameters, running the procedure and
' handing back the result set as a DataTable or an Integer. Shared methods take every value as an
' argument. The instance methods UpdateRelojKardexTrabajadorABC, ActualizaTiposAusen,
' ActualizaMotivosCambio and ActualizaTiposBaja read this object's underscore-prefixed fields
' instead, so those fields must be set before the call. No connection or command is kept between
' calls, so the methods need no particular call order. Each method catches its own exceptions,
' shows them in a MessageBox and then yields the function's default value: Nothing for tables, 0
' for integers.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CAPTURAS.MOD_GLOBAL

Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL

    ''' <summary>
    ''' Returns the rows of sp_CLS_CATALOGOS_GetCatalogoConceptosReferenciaSAT_ for one Tipo. Tipo
    ''' is trimmed first, so " A " and "A" reach the procedure as the same value. A Nothing Tipo
    ''' makes Trim throw inside the Try, which shows the message and returns Nothing.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosReferenciasSAT(ByVal Tipo As String) As DataTable
        Dim dt As New DataTable
        ' cn, cmd and da start as Nothing so the Finally block can tell which ones were created
        ' before an exception cut the Try short. For example, if the connection string is
        ' rejected, cmd and da are still Nothing and are skipped.
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Try
            ' A new connection is made on every call. With SqlClient pooling, the Close and
            ' Dispose in Finally return it to the pool rather than ending the session.
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            ' CommandTimeout is measured in seconds, so 30000 lets one call run for about 8 hours
            ' 20 minutes before SqlClient cancels it. Every method below uses the same value.
            cmd.CommandTimeout = 30000
            ' With CommandType.StoredProcedure, CommandText holds only the procedure name, and
            ' parameters are matched to the procedure by name, not by position.
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoConceptosReferenciaSAT_"
            ' Parameters.Add(name, value) infers the SQL type from the runtime type of the value,
            ' here String.
            cmd.Parameters.Add("@TIPO", Tipo.Trim)
            ' Because the connection is already open, Fill leaves it open, builds the columns from
            ' the result's schema and adds one DataRow per returned row.
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            ' The message is prefixed with the class and method name so the dialog shows where it
            ' came from. No Return runs on this path, so the caller gets Nothing.
            MessageBox.Show("CLS_GENERAL.GetCatalogoConceptosReferenciasSAT : " & ex.Message)
        Finally
            ' Runs on both the success and the failure path. Each object except dt is checked for
            ' Nothing because an exception can happen before it is assigned; dt is created at its
            ' declaration.
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes no arguments and returns the whole result of
    ''' sp_CLS_DECLARACION_GetCatalogoRenglonesMELRETIX_, using the same open, fill and cleanup
    ''' sequence as the method above.
    ''' </summary>
    Public Shared Function GetCatalogoRenglonesMELRETIX() As DataTable
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_CLS_DECLARACION_GetCatalogoRenglonesMELRETIX_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatalogoRenglonesMELRETIX : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Parameterless call that returns whatever sp_CAT_GetSucursalesMasivos_ selects. A Nothing
    ''' result means the error message box has already been shown.
    ''' </summary>
    Public Shared Function GetSucursalesMasivos() As DataTable
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_CAT_GetSucursalesMasivos_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetSucursalesMasivos : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends eleven values to sp_GetTrabajadoresMovsMasivos_ and returns its result set. Every
    ''' String argument is trimmed and so must not be Nothing. The Integer and Date arguments pass
    ''' unchanged, so BAJ_FECHA and REIN_FECHA keep their time of day, unlike the date sent by
    ''' ActualizaCatSalarioMinimo.
    ''' </summary>
    Public Shared Function GetTrabajadoresMovsMasivos(ByVal CveEmpresa As String, ByVal Operacion As Integer, ByVal SUCURSAL_ORI As String, ByVal BAJ_PERSONAL As Integer, ByVal Antiguedad As String, ByVal BAJ_FECHA As Date, ByVal REIN_FECHA As Date, ByVal REIN_SUCURSAL As String, ByVal usuario As String, ByVal regPatOri As String, ByVal regPatDes As String) As DataTable
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_GetTrabajadoresMovsMasivos_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            ' Operacion is an Integer here but a String in ActualizaTrabajadoresMovsMasivos. The
            ' two procedures therefore receive it as int and as nvarchar respectively.
            cmd.Parameters.Add("@OPERACION", Operacion)
            cmd.Parameters.Add("@SUCURSAL_ORI", SUCURSAL_ORI.Trim)
            cmd.Parameters.Add("@BAJ_PERSONAL", BAJ_PERSONAL)
            cmd.Parameters.Add("@ANTIGUEDAD", Antiguedad.Trim)
            cmd.Parameters.Add("@BAJ_FECHA", BAJ_FECHA)
            cmd.Parameters.Add("@REIN_FECHA", REIN_FECHA)
            cmd.Parameters.Add("@REIN_SUCURSAL", REIN_SUCURSAL.Trim)
            cmd.Parameters.Add("@USUARIO", usuario.Trim)
            cmd.Parameters.Add("@REGPATORI", regPatOri.Trim)
            cmd.Parameters.Add("@REGPATDES", regPatDes.Trim)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetTrabajadoresMovsMasivos : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends four trimmed keys to sp_ActualizaTrabajadoresMovsMasivos_ through Fill. Any rows the
    ''' procedure selects are returned; if it selects none, the table is empty and has no columns.
    ''' </summary>
    Public Shared Function ActualizaTrabajadoresMovsMasivos(ByVal Operacion As String, ByVal cTrab As String, ByVal Tipo As String, ByVal Clasi As String) As DataTable
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_ActualizaTrabajadoresMovsMasivos_"
            cmd.Parameters.Add("@OPERACION", Operacion.Trim)
            cmd.Parameters.Add("@CVE_TRAB", cTrab.Trim)
            cmd.Parameters.Add("@CVE_TIPO", Tipo.Trim)
            cmd.Parameters.Add("@CVE_CLAS", Clasi.Trim)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaTrabajadoresMovsMasivos : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Asks sp_RELOJ_GetNumeroSemana_ for the week number of Fecha and reads only the SEMANA column
    ''' of the first row; any further rows are ignored.
    ''' </summary>
    Public Shared Function GetNumeroDeSemana(ByVal Fecha As Date) As Integer
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_RELOJ_GetNumeroSemana_"
            cmd.Parameters.Add("@FECHA", Fecha)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            ' If the procedure returns no rows, Rows(0) throws, and a DBNull SEMANA makes CInt
            ' throw; either way the Catch shows the message and the function yields 0. If SEMANA
            ' arrives as a decimal such as 12.5, CInt rounds half to even, giving 12.
            Dim Res As Integer = CInt(dt.Rows(0).Item("SEMANA"))
            Return Res
        Catch ex As Exception
            MessageBox.Show("GetNumeroDeSemana : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Instance method whose fourteen parameter values all come from this object's fields, so the
    ''' caller must load every field read below before calling. It returns 0 after the procedure
    ''' runs; the Catch path also yields 0, the Integer default.
    ''' </summary>
    Public Function UpdateRelojKardexTrabajadorABC() As Integer
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_REL_UpdateRelojKardexTrabajadorABC_"
            ' A trimmed field that is Nothing throws NullReferenceException here, which ends in
            ' the Catch before the procedure is called.
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CveTrabajador.Trim)
            cmd.Parameters.Add("@CLAVE_TURNO", _ClaveTurno.Trim)
            cmd.Parameters.Add("@CLAVE_JEFE", _ClaveJefe.Trim)
            cmd.Parameters.Add("@descanso1", _Descanso1.Trim)
            cmd.Parameters.Add("@descanso2", _Descanso2.Trim)
            ' The fields from _PermitirChecar through _FestivosTrabajados are passed without Trim,
            ' so each one's SQL type follows the field's own type.
            cmd.Parameters.Add("@permitir_checar", _PermitirChecar)
            cmd.Parameters.Add("@requiere_checar", _RequiereChecar)
            cmd.Parameters.Add("@horas_extras", _HorasExtras)
            cmd.Parameters.Add("@horario_flexible", _HorarioFlexible)
            cmd.Parameters.Add("@prima_dominical", _PrimaDominical)
            cmd.Parameters.Add("@festivos_trabajados", _FestivosTrabajados)
            cmd.Parameters.Add("@CLAVE_EMPRESA", _CveEmpresa.Trim)
            cmd.Parameters.Add("@CLAVE_DEPTO", _CveDepartamento.Trim)
            cmd.Parameters.Add("@TURNO_ACTUAL", _TurnoActual.Trim)
            ' ExecuteNonQuery is used because no result set is read back. The method returns 0
            ' whatever row count the procedure reports.
            Dim i As Integer = cmd.ExecuteNonQuery
            Return 0
        Catch ex As Exception
            MessageBox.Show("UpdateRelojKardexTrabajadorABC : " & ex.Message)
        Finally
            ' This method creates no DataTable or adapter, so cleanup covers only the connection
            ' and the command.
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Looks up sp_CAP_GetCatSalarioMinimo_ by the integer RegID, which is sent untouched and
    ''' inferred as int.
    ''' </summary>
    Public Shared Function GetCatSalarioMinimo(ByVal RegID As Integer) As DataTable
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_CAP_GetCatSalarioMinimo_"
            cmd.Parameters.Add("@REGID", RegID)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatSalarioMinimo : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs sp_CAP_BorraCatSalarioMinimo_ for RegID through Fill, so the procedure executes and any
    ''' rows it selects are returned. If it selects nothing, the result is an empty, column-less
    ''' table rather than Nothing.
    ''' </summary>
    Public Shared Function BorraCatSalarioMinimo(ByVal RegID As Integer) As DataTable
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_CAP_BorraCatSalarioMinimo_"
            cmd.Parameters.Add("@REGID", RegID)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.BorraCatSalarioMinimo : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends a dated record keyed by RegID to sp_CAP_ActualizaCatSalarioMinimo_, with three Double
    ''' amounts, _TOPE, an _Afecta code and zonaf. The user is not an argument: it is read from
    ''' gUSUARIO.Login, which must be set before the call.
    ''' </summary>
    Public Shared Function ActualizaCatSalarioMinimo(ByVal RegID As Integer, ByVal Fecha As Date, ByVal _SALARIOA As Double, ByVal _SALARIOB As Double, ByVal _SALARIOC As Double, ByVal _TOPE As Double, ByVal _Afecta As String, ByVal zonaf As Double) As DataTable
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_CAP_ActualizaCatSalarioMinimo_"
            cmd.Parameters.Add("@REGID", RegID)
            ' Fecha.Date drops the time of day, so a value of 15:45 on any day is sent as midnight
            ' of that same day.
            cmd.Parameters.Add("@FECHA", Fecha.Date)
            ' Double arguments are inferred as SQL float, so the amounts travel with binary
            ' floating-point precision rather than as decimal.
            cmd.Parameters.Add("@SALARIOA", _SALARIOA)
            cmd.Parameters.Add("@SALARIOB", _SALARIOB)
            cmd.Parameters.Add("@SALARIOC", _SALARIOC)
            cmd.Parameters.Add("@TOPE", _TOPE)
            cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            cmd.Parameters.Add("@AFECTA", _Afecta.Trim)
            cmd.Parameters.Add("@ZONAF", zonaf)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaCatSalarioMinimo : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows of sp_CAT_GetTiposAusentismos_ for a company key and an absence key. Both
    ''' are trimmed, so leading or trailing blanks never reach the procedure.
    ''' </summary>
    Public Shared Function GetCatTiposAusen(ByVal Empresa As String, ByVal Clave As String) As DataTable
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_CAT_GetTiposAusentismos_"
            ' The key parameter here is @CLAVE_AUSE, while the update procedure below takes
            ' @CLAVE_AUSEN. Each name must match its own procedure, because binding is by name.
            cmd.Parameters.Add("@CLAVE_COMPANIA", Empresa.Trim)
            cmd.Parameters.Add("@CLAVE_AUSE", Clave.Trim)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatTiposAusen : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Instance counterpart of GetCatTiposAusen. It sends the nine values held in this object's
    ''' fields to sp_CAT_ActualizaTiposAusen_ and returns 0 once the call completes; the Catch path
    ''' also yields 0.
    ''' </summary>
    Public Function ActualizaTiposAusen() As Integer
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_CAT_ActualizaTiposAusen_"

            ' @CLAVE_COMPANIA takes _CveEmpresa, the same field the other instance methods read,
            ' so one object can carry the company key across these calls.
            cmd.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
            cmd.Parameters.Add("@CLAVE_AUSEN", _CveAusentismo.Trim)
            cmd.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            cmd.Parameters.Add("@GOCESUELDO", _GoceSueldo.Trim)
            cmd.Parameters.Add("@MODIFICASUP", _ModSupervisor.Trim)
            cmd.Parameters.Add("@USUARIO", _Usuario.Trim)
            ' _Rubro is the only value in this call sent without Trim, so its SQL type follows the
            ' field's own type.
            cmd.Parameters.Add("@RUBRO", _Rubro)
            cmd.Parameters.Add("@APLICA_VAR", _AplicaVar.Trim)
            cmd.Parameters.Add("@APLICA_PTU", _AplicaPtu.Trim)
            da = New SqlDataAdapter(cmd)
            ' Fill is what executes the procedure. The rows it collects are never returned; dt is
            ' disposed in Finally.
            da.Fill(dt)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaTiposAusen : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows of sp_CAT_GetMotivosCambio_ for a trimmed company key and a trimmed motive
    ''' key; a Nothing key ends in the Catch and a Nothing result.
    ''' </summary>
    Public Shared Function GetCatMotivosCambio(ByVal ClaveEmp As String, ByVal ClaveMot As String) As DataTable
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_CAT_GetMotivosCambio_"
            cmd.Parameters.Add("@CLAVE_COMPANIA", ClaveEmp.Trim)
            cmd.Parameters.Add("@CLAVE_MOTIVO", ClaveMot.Trim)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatMotivosCambio : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends _CveEmpresa, _CveMotivo, _Descripcion and _Usuario to sp_CAT_ActualizaMotivosCambio_.
    ''' Unlike ActualizaCatSalarioMinimo, the user comes from the object's _Usuario field, not from
    ''' gUSUARIO.
    ''' </summary>
    Public Function ActualizaMotivosCambio() As Integer
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_CAT_ActualizaMotivosCambio_"
            cmd.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
            cmd.Parameters.Add("@CLAVE_MOTIVO", _CveMotivo.Trim)
            cmd.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            cmd.Parameters.Add("@USUARIO", _Usuario.Trim)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaMotivosCambio : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads sp_CAT_GetTiposBaja_ for one company key and one type key, both trimmed before they
    ''' are sent.
    ''' </summary>
    Public Shared Function GetCatTiposBaja(ByVal ClaveEmp As String, ByVal ClaveTip As String) As DataTable
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_CAT_GetTiposBaja_"
            cmd.Parameters.Add("@CLAVE_COMPANIA", ClaveEmp.Trim)
            cmd.Parameters.Add("@CLAVE_TIPO", ClaveTip.Trim)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatTiposBaja : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Writes five string fields, including _CausaIMSS, to sp_CAT_ActualizaTiposBajas_. All five
    ''' are trimmed, so each must be non-Nothing. It returns 0 on completion and also on failure.
    ''' </summary>
    Public Function ActualizaTiposBaja() As Integer
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_CAT_ActualizaTiposBajas_"
            cmd.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
            cmd.Parameters.Add("@CLAVE_TIPO", _CveTipoBaja.Trim)
            cmd.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            cmd.Parameters.Add("@USUARIO", _Usuario.Trim)
            cmd.Parameters.Add("@CAUSAIMSS", _CausaIMSS.Trim)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaTiposBaja : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The signature order is company, type, classification, but the parameters are added as type,
    ''' classification, company. Because stored procedure parameters bind by name, the order does
    ''' not matter; renaming any of them would.
    ''' </summary>
    Public Shared Function GetCatClasificacionBaja(ByVal CveEmpresa As String, ByVal ClaveTip As String, ByVal ClaveClasi As String) As DataTable
        Dim dt As New DataTable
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
            cmd.CommandText = "sp_CAT_GetClasificacionBajas_"
            cmd.Parameters.Add("@CLAVE_TIPO", ClaveTip.Trim)
            cmd.Parameters.Add("@CLAVE_CLASIFICACION", ClaveClasi.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatClasificacionBaja : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

End Class
End Namespace
