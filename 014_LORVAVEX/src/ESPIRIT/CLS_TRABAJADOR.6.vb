' Runs stored-procedure lookups for one worker and for lists related to workers. Most methods open
' their own connection from gCONFIG.CONN_STRING_SIST, run one procedure and close it in a Finally
' block, so no connection or command is shared between calls. The instance methods read the
' current object's keys (Clave, _CLAVE_TRABAJADOR, _CLAVE_COMPANIA), so those must be set before
' calling them; the Shared methods take every key as an argument. Two instance methods store what
' they read in the object's properties and fields, and the rest return a DataTable. Errors are
' shown in a message box and not rethrown, so callers get Nothing, or False from the account
' check, when a call fails.
Imports LORVAVEX.ESPIRIT

Namespace ESPIRIT
Partial Public Class CLS_TRABAJADOR

#Region "Campos datos pensiones"

    ''' <summary>
    ''' Loads the pension data of the worker named by Clave into the six pension properties. The
    ''' function declares no return type and returns no value, so it yields Nothing, and callers
    ''' read the properties after the call.
    ''' </summary>
    Public Function GetTrabajadorDatosPension()
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim param As SqlClient.SqlParameter
        Dim dr As SqlClient.SqlDataReader
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            ' The timeout is counted in seconds, so 30000 allows about eight hours and twenty
            ' minutes before the command is abandoned.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorDatosPension_"
            ' Stored procedure parameters are bound by name, so this name has to match the
            ' procedure's declaration exactly.
            param = New SqlClient.SqlParameter("@CLAVE_TRABAJADOR", Clave)
            cmd.Parameters.Add(param)
            ' Only the first row is read; any further rows the procedure returns are ignored.
            dr = cmd.ExecuteReader()
            ' With no row, the pension properties are reset, so values from an earlier worker do
            ' not remain.
            If dr.Read() Then
                ' IIf evaluates both of its arguments, so the column is read even when it is null.
                ' That read returns DBNull.Value instead of throwing. Null numeric columns become
                ' 0 and null dates become Nothing.
                OficioPension = IIf(Not IsDBNull(dr("oficio_pension")), dr("oficio_pension"), 0)
                FechaInicioPension = IIf(Not IsDBNull(dr("inicio_pension")), dr("inicio_pension"), Nothing)
                ValorPension = IIf(Not IsDBNull(dr("valor_pension")), dr("valor_pension"), 0)
                FechaOtorgaPension = IIf(Not IsDBNull(dr("otorga_pension")), dr("otorga_pension"), Nothing)
                TipoPension = IIf(Not IsDBNull(dr("tipo_pension")), dr("tipo_pension"), 0)
                TratamientoPension = IIf(Not IsDBNull(dr("tratamiento_pension")), dr("tratamiento_pension"), 0)
            Else
                OficioPension = 0
                FechaInicioPension = Nothing
                ValorPension = 0
                FechaOtorgaPension = Nothing
                TipoPension = 0
                TratamientoPension = 0
            End If
            ' The Finally block closes the reader again, and a second Close on a reader is
            ' allowed.
            dr.Close()
        Catch ex As Exception
            ' If reading fails partway through, the properties assigned before the failure hold
            ' new values and the rest keep their earlier ones.
            MessageBox.Show("GetTrabajadorDatosPension : " + ex.Message)
        Finally
            If Not dr Is Nothing Then dr.Close()
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Copies the dates and category of the worker's active contract into three fields. The fields
    ''' are cleared when GetContratoActivo finds no contract. Like the pension reader, it returns no
    ''' value.
    ''' </summary>
    Public Function GetTrabajadorDatosContrato()
        Try
            ' The active contract is looked up by the _CLAVE_TRABAJADOR field, not by Clave, so
            ' that field must already hold the worker's key.
            Dim dr As DataRow = GetContratoActivo(_CLAVE_TRABAJADOR)
            If Not (dr Is Nothing) Then
                _fecha_inicioContrato = dr("fecha_ingreso")
                _fecha_finContrato = dr("fecha_final")
                _tipo_contrato = dr("categoria")
            Else
                _fecha_inicioContrato = Nothing
                _fecha_finContrato = Nothing
                ' The contract type is cleared to an empty string rather than Nothing, so callers
                ' comparing it with "" see the no-contract case.
                _tipo_contrato = ""
            End If
        Catch ex As Exception
            MessageBox.Show("GetTrabajadorDatosContrato : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Asks sp_ValidaCuentas_ whether an account value of the given type exists for the worker, and
    ''' returns the EXISTE flag from the first result row.
    ''' </summary>
    Public Function ValidaCuentas_(ByVal CveTra As String, ByVal Valor As String, ByVal Tipo As String) As Boolean
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_ValidaCuentas_"
            ' This Add overload infers the SQL type from the value, so each trimmed string is sent
            ' as a Unicode string parameter. A Nothing argument makes Trim throw, which lands in
            ' the Catch.
            cmd.Parameters.Add("@CVE_TRAB", CveTra.Trim)
            cmd.Parameters.Add("@VALOR", Valor.Trim)
            cmd.Parameters.Add("@TIPO", Tipo.Trim)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            If (Not dt Is Nothing) AndAlso dt.Rows.Count > 0 Then
                ' EXISTE is converted to Boolean, so 1 gives True and 0 gives False. A null EXISTE
                ' fails the conversion and is handled by the Catch.
                Dim _EXISTE As Boolean = dt.Rows(0)("EXISTE")
                Return _EXISTE
            End If
        Catch ex As Exception
            ' After the message the function reaches its end without a Return, so it yields False.
            ' It also yields False when the procedure returns no rows.
            MessageBox.Show("ValidaCuentas_ : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the worker's mail accounts as a table. It is Shared, so it depends only on the key
    ''' passed in.
    ''' </summary>
    Public Shared Function GetCuentasCorreoByTrabajador_(ByVal CveTra As String) As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GetCuentasCorreoByTrabajador_"
            cmd.Parameters.Add("@CVETRAB", CveTra.Trim)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            ' Returning from inside Try still runs the Finally block before control goes back to
            ' the caller.
            Return dt
        Catch ex As Exception
            ' No Return follows the Catch, so a failed call returns Nothing and callers must check
            ' for it before using the table.
            MessageBox.Show("GetCuentasCorreoByTrabajador_ : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns staffing data for a company over a date range, filtered by branch, department, the
    ''' CveFI key and payroll, with Agrupar passed through to the procedure.
    ''' </summary>
    Public Shared Function GetStaffingVigencia(ByVal CveEmp As String, ByVal FecIni As DateTime, ByVal FecFin As DateTime, ByVal CveSuc As String, ByVal CveDep As String, ByVal CveFI As String, ByVal CveNom As String, ByVal Agrupar As Integer) As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_StaffingVigencia_"
            cmd.Parameters.Add("@CveEmp", CveEmp.Trim)
            ' The dates are passed as full DateTime values, time of day included, and are not
            ' trimmed to midnight here.
            cmd.Parameters.Add("@FecIni", FecIni)
            cmd.Parameters.Add("@FecFin", FecFin)
            cmd.Parameters.Add("@CveSuc", CveSuc.Trim)
            cmd.Parameters.Add("@CveDep", CveDep.Trim)
            cmd.Parameters.Add("@CveFI", CveFI.Trim)
            cmd.Parameters.Add("@CveNom", CveNom.Trim)
            ' Agrupar is sent as an integer parameter; what each value means is decided inside the
            ' procedure.
            cmd.Parameters.Add("@Agrupar", Agrupar)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetStaffingVigencia : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the concept rows for one worker, filtered by company, payroll type and period key.
    ''' </summary>
    Public Shared Function GetConceptosTrab(ByVal CveEmp As String, ByVal TipoNom As String, ByVal CveTrab As String, ByVal CvePer As String) As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GetConceptosTrab_"
            cmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
            ' The TipoNom argument is sent as @CVENOM, so the argument name and the procedure
            ' parameter name differ.
            cmd.Parameters.Add("@CVENOM", TipoNom.Trim)
            cmd.Parameters.Add("@CVETRAB", CveTrab.Trim)
            cmd.Parameters.Add("@CVEPER", CvePer.Trim)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetConceptosTrab : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the supervisors of a company as a table, keyed by the trimmed company code.
    ''' </summary>
    Public Shared Function GetSupervisoresByEmpresa(ByVal CveEmp As String) As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GetSupervisoresByEmpresa_"
            cmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetSupervisoresByEmpresa : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Calls sp_GetTrabajadorenLinea_ with company, worker, user and option. It has the same four
    ''' inputs as ExitTrabajadorenLinea, which calls a different procedure.
    ''' </summary>
    Public Shared Function GetTrabajadorenLinea(ByVal CveEmp As String, ByVal CveTrab As String, ByVal Usuario As String, ByVal Opcion As String) As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GetTrabajadorenLinea_"
            cmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
            cmd.Parameters.Add("@CVETRA", CveTrab.Trim)
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            ' Opcion is passed through unchanged apart from trimming, and the procedure decides
            ' what each option does.
            cmd.Parameters.Add("@OPCION", Opcion.Trim)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadorenLinea : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Mirrors GetTrabajadorenLinea with the same parameter names and calls
    ''' sp_ExitTrabajadorenLinea_ instead.
    ''' </summary>
    Public Shared Function ExitTrabajadorenLinea(ByVal CveEmp As String, ByVal CveTrab As String, ByVal Usuario As String, ByVal Opcion As String) As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_ExitTrabajadorenLinea_"
            cmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
            cmd.Parameters.Add("@CVETRA", CveTrab.Trim)
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@OPCION", Opcion.Trim)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ExitTrabajadorenLinea : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Like the worker pair above, except that the first key is the integer ID instead of a company
    ''' code.
    ''' </summary>
    Public Shared Function GetFiniquitoenLinea(ByVal ID As Integer, ByVal CveTrab As String, ByVal Usuario As String, ByVal Opcion As String) As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GetFiniquitoenLinea_"
            ' ID is an Integer, so it is sent as an integer parameter and is not trimmed.
            cmd.Parameters.Add("@ID", ID)
            cmd.Parameters.Add("@CVETRA", CveTrab.Trim)
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@OPCION", Opcion.Trim)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetFiniquitoenLinea : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Mirrors GetFiniquitoenLinea with identical parameters and calls sp_ExitFiniquitoenLinea_.
    ''' </summary>
    Public Shared Function ExitFiniquitoenLinea(ByVal ID As Integer, ByVal CveTrab As String, ByVal Usuario As String, ByVal Opcion As String) As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_ExitFiniquitoenLinea_"
            cmd.Parameters.Add("@ID", ID)
            cmd.Parameters.Add("@CVETRA", CveTrab.Trim)
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@OPCION", Opcion.Trim)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ExitFiniquitoenLinea : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Looks up postal code rows. Although it is an instance method, it reads no fields, only its
    ''' argument.
    ''' </summary>
    Public Function GetCodigosPostales(ByVal CodPos As Integer) As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetCodigosPostales_"
            ' The code travels as an Integer, so a code written with leading zeros, such as 01000,
            ' reaches the procedure as 1000.
            cmd.Parameters.Add("@CODPOS", CodPos)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCodigosPostales : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    Public Function GetTrabajadorDocumentoRequisitosContratacion(ByVal CveTrab As String, ByVal CveEmpresa As String, ByVal NumCampo As Integer) As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorDocumentoRequisitosContratacion_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@numcampo", NumCampo)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadorDocumentoRequisitosContratacion : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the current Infonavit movement for the worker and company held in this object's key
    ''' fields.
    ''' </summary>
    Public Function GetMovimientoActualInfonavit() As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetMovimientoActualInfonavit_"
            ' Both key fields must be non-Nothing before the call, or Trim throws and the method
            ' returns Nothing after the message.
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetMovimientoActualInfonavit : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns every Infonavit movement for the same worker and company keys as
    ''' GetMovimientoActualInfonavit, using a different procedure.
    ''' </summary>
    Public Function GetMovimientosInfonavit() As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetMovimientosInfonavit_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetMovimientosInfonavit : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the worker's pension movements through sp_GRL_GetMovimientosPensionesAli_, keyed by
    ''' this object's company and worker fields.
    ''' </summary>
    Public Function GetMovimientosPensiones() As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetMovimientosPensionesAli_"
            ' The company key is added before the worker key, the reverse of the Infonavit
            ' methods. This does not matter because procedure parameters bind by name.
            cmd.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_COMPANIA.Trim)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR.Trim)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetMovimientosPensiones : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the materials held in custody by this object's worker for the company passed in.
    ''' </summary>
    Public Function GetMaterialResguardo(ByVal CveEmpresa As String) As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetMaterialesResguardo_"
            ' The worker key comes from the field while the company comes from the argument, so a
            ' caller can query a company other than _CLAVE_COMPANIA.
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetMaterialResguardo : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

#End Region

End Class
End Namespace
