' Reads and writes catalog rows for employer registrations, branches, cost centers, materials and
' divisions, plus project exercise parameters, through SQL Server stored procedures on
' gCONFIG.CONN_STRING_SIST. Shared Get methods take their filter keys as arguments and return the
' filled DataTable. Instance Actualiza methods send the values held in the object's underscore
' fields, so those fields must be set on the same instance before the call. Borra methods take
' keys and report whether the first result row flags EXISTE_REGISTRO as SI. Every method opens its
' own connection, fills a local DataTable through a SqlDataAdapter and closes everything in
' Finally. No Catch rethrows: each shows a MessageBox labelled with the method and hands the
' caller a fallback value.
Imports CN_Datos
Imports System.Data.SqlClient
Imports System.Text.StringBuilder
Imports CrystalDecisions.Shared

Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL







    ''' <summary>
    ''' Sends the employer registration held in the instance fields to sp_CAT_ActualizaRegPatronal_.
    ''' Any table the procedure returns is filled into dt but never inspected, so a result of 0
    ''' means only that no exception was raised.
    ''' </summary>
    Public Function ActualizaRegPatronal() As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Try
            ' Each call builds a fresh connection, so no connection or transaction is shared
            ' between this method and the others; two calls in a row are two separate units of
            ' work.
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            ' CommandTimeout is in seconds, so 30000 lets one procedure call run for 500 minutes,
            ' about 8 h 20 min, before it is cancelled.
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_ActualizaRegPatronal_"
            ' Every string field is trimmed before binding, so " A01 " is stored as "A01". The
            ' Add(name, value) overload infers each parameter's SQL type from the .NET value it is
            ' given.
            cm.Parameters.Add("@CLAVE_REGPAT", _CveRegPatronal.Trim)
            cm.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            cm.Parameters.Add("@ACTIVIDAD", _Actividad.Trim)
            cm.Parameters.Add("@CALLE", _Calle.Trim)
            cm.Parameters.Add("@COLONIA", _Colonia.Trim)
            cm.Parameters.Add("@POBLACION", _Poblacion.Trim)
            cm.Parameters.Add("@MUNICIPIO", _Municipio.Trim)
            cm.Parameters.Add("@ESTADO", _Estado.Trim)
            cm.Parameters.Add("@CP", _Cp.Trim)
            cm.Parameters.Add("@TELEFONO1", _Telefono1.Trim)
            cm.Parameters.Add("@TELEFONO2", _Telefono2.Trim)
            cm.Parameters.Add("@TELEFONO3", _Telefono3.Trim)
            cm.Parameters.Add("@REPRESENTANTE", _Representante.Trim)
            cm.Parameters.Add("@OCUPACION", _Ocupacion.Trim)
            cm.Parameters.Add("@GUIA", _Guia.Trim)
            cm.Parameters.Add("@ZONA", _Zona.Trim)
            cm.Parameters.Add("@CLASE", _Clase.Trim)
            cm.Parameters.Add("@RIESGO", _Riesgo.Trim)
            cm.Parameters.Add("@USUARIO", _Usuario.Trim)
            da = New SqlDataAdapter(cm)
            ' Fill runs the command and absorbs any result set even though this is an update.
            ' Because cn is already open, the adapter leaves the connection in the state it found
            ' it.
            da.Fill(dt)
            ' The Finally block still runs before this 0 reaches the caller.
            Return 0
        Catch ex As Exception
            ' Any failure ends here, including an unset field reaching Trim. The message box is
            ' shown and the function then returns -1, which differs from the 0 returned on
            ' success.
            MessageBox.Show("CLS_GENERAL.ActualizaRegPatronal : " & ex.Message)
            Return -1
        Finally
            ' Close comes before Dispose. The guards matter because cn stays Nothing if the
            ' SqlConnection constructor throws, cm stays Nothing if Open fails, and da stays
            ' Nothing if anything fails before the adapter is built.
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            ' dt needs no guard because it is created at its declaration, before the Try.
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the branches matching the company and branch keys, as the procedure filters them.
    ''' Both arguments are bound untrimmed. The Catch has no Return, so on failure the function ends
    ''' with Nothing after the message box, and callers must test the result before using it.
    ''' </summary>
    Public Shared Function GetCatSucursales(ByVal ClaveEmp As String, ByVal ClaveSuc As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_GetSucursales_"
            cm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp)
            cm.Parameters.Add("@CLAVE_SUCURSAL", ClaveSuc)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatSucursales : " & ex.Message)
        Finally
            ' This cleanup also runs after Return dt. The filled table holds its rows in memory,
            ' so closing cn here does not affect the rows the caller reads.
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Binds no filter: whatever rows sp_CAT_GetRegPatronalSuc_ produces are returned whole. As in
    ''' the other Get methods, the result is Nothing after a failure.
    ''' </summary>
    Public Shared Function GetCatRegPatronalSuc() As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_GetRegPatronalSuc_"
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatRegPatronal : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    Public Function ActualizaSucursales() As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_ActualizaSucursales_"
            cm.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
            cm.Parameters.Add("@CLAVE_SUCURSAL", _CveSucursal.Trim)
            cm.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            cm.Parameters.Add("@CALLE", _Calle.Trim)
            cm.Parameters.Add("@COLONIA", _Colonia.Trim)
            cm.Parameters.Add("@POBLACION", _Poblacion.Trim)
            cm.Parameters.Add("@MUNICIPIO", _Municipio.Trim)
            cm.Parameters.Add("@ESTADO", _Estado.Trim)
            cm.Parameters.Add("@CP", _Cp.Trim)
            cm.Parameters.Add("@TELEFONO1", _Telefono1.Trim)
            cm.Parameters.Add("@TELEFONO2", _Telefono2.Trim)
            cm.Parameters.Add("@TELEFONO3", _Telefono3.Trim)
            cm.Parameters.Add("@REPRESENTANTE", _Representante.Trim)
            cm.Parameters.Add("@OCUPACION", _Ocupacion.Trim)
            cm.Parameters.Add("@REPRESENTANTE2", _Representante2.Trim)
            cm.Parameters.Add("@OCUPACION2", _Ocupacion2.Trim)
            cm.Parameters.Add("@NUMERO", _Numero.Trim)
            cm.Parameters.Add("@NOMCOMERCIAL", _NomComercial.Trim)
            cm.Parameters.Add("@GERENTE", _Gerente.Trim)
            cm.Parameters.Add("@CUENTA", _Cuenta.Trim)
            ' This is the same _CveRegPatronal field that ActualizaRegPatronal sends as
            ' @CLAVE_REGPAT. Setting it once on an instance therefore feeds both calls.
            cm.Parameters.Add("@REGPAT", _CveRegPatronal.Trim)
            cm.Parameters.Add("@USUARIO", _Usuario.Trim)
            cm.Parameters.Add("@SUBCLAVE", _SubCveEmresa.Trim)
            cm.Parameters.Add("@SERIETIMBRADO", _Serie_Timbrado.Trim)
            ' _IdProyRn, _IdReciboNet, _IdAuditaNet, _IdGuardata and _ComMan are bound without
            ' Trim. Their values go as they stand, and each parameter's SQL type follows the
            ' field's .NET type.
            cm.Parameters.Add("@IDPROYRN", _IdProyRn)
            cm.Parameters.Add("@CVESTPS", _CveSTPS.Trim)
            cm.Parameters.Add("@IDRECIBONET", _IdReciboNet)
            cm.Parameters.Add("@IDAUDITANET", _IdAuditaNet)
            cm.Parameters.Add("@GUARDATA", _IdGuardata)
            cm.Parameters.Add("@COMMAN", _ComMan)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaSucursales : " & ex.Message)
            ' Among the Actualiza methods, only this one and ActualizaRegPatronal return -1 on
            ' failure.
            Return -1
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Calls the delete procedure with the trimmed company and branch keys. It returns True only
    ''' when the first result row has EXISTE_REGISTRO equal to SI. The Catch has no Return, so after
    ''' the message box a failure also yields the Boolean default False.
    ''' </summary>
    Public Function BorraSucursales(ByVal CveEmp As String, ByVal CveSuc As String) As Boolean
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable
        Dim bExisteReg As Boolean

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_BorraSucursales_"
            cm.Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim)
            cm.Parameters.Add("@CLAVE_SUCURSAL", CveSuc.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            If dt IsNot Nothing Then
                ' The row count check keeps Rows(0) from being read on an empty result; with no
                ' rows, bExisteReg keeps its default False.
                If dt.Rows.Count > 0 Then
                    ' Only the first row is read. A value of "SI" gives True, while "NO" or any
                    ' other text gives False.
                    bExisteReg = IIf(dt.Rows(0).Item("EXISTE_REGISTRO") = "SI", True, False)
                End If
            End If
            ' The Finally cleanup still runs before this value reaches the caller.
            Return bExisteReg
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.BorraSucursales : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs sp_GetEjercicioParamsProy_ with no parameters and returns its rows, or Nothing after a
    ''' failure. Its message prefix has no class name, unlike the other methods.
    ''' </summary>
    Public Shared Function GetEjercicioParamsProy() As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GetEjercicioParamsProy_"
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetEjercicioParamsProy : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Filters by the company key alone, passed untrimmed. Returns Nothing after the message box if
    ''' the call fails.
    ''' </summary>
    Public Shared Function GetCatParametrosSuc(ByVal ClaveEmp As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_GetParametrosSuc_"
            cm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatParametrosSuc : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Both arguments are trimmed, so passing Nothing for either one throws at Trim, shows the
    ''' message box and returns Nothing.
    ''' </summary>
    Public Shared Function GetSucursalesPrm(ByVal ClaveEmp As String, ByVal Operacion As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            ' SQL Server resolves a bracket-quoted procedure name to the same object as the
            ' unbracketed name.
            cm.CommandText = "[sp_CAT_GetSucursalesPrm_]"
            cm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            cm.Parameters.Add("@OPERACION", Operacion.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetSucursalesPrm : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Follows the same pattern as GetCatSucursales, with a cost center key in place of the branch
    ''' key. Both arguments are bound untrimmed.
    ''' </summary>
    Public Shared Function GetCatCentroCosto(ByVal ClaveEmp As String, ByVal ClaveCCosto As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_GetCentroCosto_"
            cm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp)
            cm.Parameters.Add("@CLAVE_CCOSTO", ClaveCCosto)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatCentroCosto : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Sends the cost center held in the company, cost center, description, account, user and trust
    ''' key fields, all trimmed. The Catch has no Return, so a failure ends the function with the
    ''' Integer default 0, the same value as success; only the message box tells the two apart.
    ''' </summary>
    Public Function ActualizaCentroCosto() As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_ActualizaCcostos_"
            cm.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
            cm.Parameters.Add("@CLAVE_CCOSTO", _CveCentroCosto.Trim)
            ' _Descripcion, _Cuenta and _Usuario are the same fields the other Actualiza methods
            ' read. On a reused instance they still hold whatever was last assigned to them.
            cm.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            cm.Parameters.Add("@CUENTA", _Cuenta.Trim)
            cm.Parameters.Add("@USUARIO", _Usuario.Trim)
            cm.Parameters.Add("@CVEFIDEICOMISO", _CveFideicomiso.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaCentroCosto : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function

    Public Function BorraCentroCosto(ByVal CveEmp As String, ByVal CveCCos As String) As Boolean
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable
        Dim bExisteReg As Boolean

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_BorraCentrosCosto_"
            cm.Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim)
            cm.Parameters.Add("@CLAVE_CENTROC", CveCCos.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ' A first row with EXISTE_REGISTRO = "SI" gives True. Any other value, or an
                    ' empty result, leaves False.
                    bExisteReg = IIf(dt.Rows(0).Item("EXISTE_REGISTRO") = "SI", True, False)
                End If
            End If
            Return bExisteReg
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.BorraCentroCosto : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Both keys are trimmed before binding, so a Nothing argument throws at Trim and the function
    ''' returns Nothing after the message box.
    ''' </summary>
    Public Shared Function GetCatMateriales(ByVal ClaveEmp As String, ByVal ClaveMateriales As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_GetMateriales_"
            cm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            cm.Parameters.Add("@CLAVE_MATERIAL", ClaveMateriales.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatDepartamentos : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    Public Function ActualizaMateriales() As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_ActualizaMateriales_"
            cm.Parameters.Add("@CLAVE", _CveMaterial.Trim)
            cm.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            ' _Costo is bound as it stands, without Trim, so the parameter's SQL type comes from
            ' the field's .NET type.
            cm.Parameters.Add("@COSTO", _Costo)
            cm.Parameters.Add("@CVEEMPRESA", _CveEmpresa.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaDepartamentos : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Trims both keys, like GetCatMateriales, and returns the rows for the company and division
    ''' keys, or Nothing after a failure.
    ''' </summary>
    Public Shared Function GetCatDivisiones(ByVal ClaveEmp As String, ByVal ClaveDivision As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_GetDivisiones_"
            cm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            cm.Parameters.Add("@CLAVE_DIVISION", ClaveDivision.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatDivisiones : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Sends four trimmed fields: company, division, description and account. No user field is
    ''' sent. With no Return in the Catch, the function yields 0 after a failure too.
    ''' </summary>
    Public Function ActualizaDivisiones() As Integer
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_ActualizaDivisiones_"
            ' Shares _CveEmpresa and _Cuenta with ActualizaSucursales and ActualizaCentroCosto, so
            ' stale values from an earlier call on the same instance are sent unless they are
            ' reassigned.
            cm.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
            cm.Parameters.Add("@CLAVE_DIVISION", _CveDivision.Trim)
            cm.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            cm.Parameters.Add("@CUENTA", _Cuenta.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaDivisiones : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Follows the same contract as BorraSucursales. It returns True only when the first row is
    ''' flagged SI. It returns False when there is no row, when the flag holds another value, or
    ''' when the call fails and the message box is shown.
    ''' </summary>
    Public Function BorraDivisiones(ByVal CveEmp As String, ByVal CveDiv As String) As Boolean
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable
        Dim bExisteReg As Boolean

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_BorraDivisiones_"
            cm.Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim)
            cm.Parameters.Add("@CLAVE_DIVISION", CveDiv.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ' For example, a first row whose EXISTE_REGISTRO is "SI" gives True, and "NO"
                    ' gives False.
                    bExisteReg = IIf(dt.Rows(0).Item("EXISTE_REGISTRO") = "SI", True, False)
                End If
            End If
            Return bExisteReg
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.BorraDivisiones : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

End Class
End Namespace
