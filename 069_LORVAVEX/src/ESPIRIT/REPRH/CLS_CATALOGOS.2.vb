' Data-access members of a partial catalog class that reach SQL Server only through stored
' procedures on the connection string in gCONFIG.CONN_STRING_SIST. Shared functions take their
' filters as arguments. Instance functions read theirs from backing fields, so callers must set
' those fields (through properties such as Estado or other members) before calling. Every function
' opens its own connection, fills a DataTable through a SqlDataAdapter, and closes and disposes
' the connection, command and adapter in Finally. Exceptions are never rethrown: they are shown in
' a MessageBox and turned into a return value, so callers must check results instead of catching
' errors.
Imports System.Data.SqlClient

Namespace ESPIRIT.REPRH
Partial Public Class CLS_CATALOGOS

    'Campos de tablas

    'Filtros

#Region "Propiedades"

    ''' <summary>
    ''' Each property in this region stores and returns its backing field unchanged, with no
    ''' trimming or validation; trimming happens only when a field is sent as a stored procedure
    ''' parameter.
    ''' </summary>
    Public Property Calle As String
        Get
            Return _Calle
        End Get
        Set(value As String)
            _Calle = value
        End Set
    End Property

    Public Property Colonia As String
        Get
            Return _Colonia
        End Get
        Set(value As String)
            _Colonia = value
        End Set
    End Property

    Public Property Poblacion As String
        Get
            Return _Poblacion
        End Get
        Set(value As String)
            _Poblacion = value
        End Set
    End Property

    Public Property Municipio As String
        Get
            Return _Municipio
        End Get
        Set(value As String)
            _Municipio = value
        End Set
    End Property

    Public Property Estado As String
        Get
            Return _Estado
        End Get
        Set(value As String)
            _Estado = value
        End Set
    End Property

    Public Property Cp As String
        Get
            Return _Cp
        End Get
        Set(value As String)
            _Cp = value
        End Set
    End Property

    Public Property Telefono1 As String
        Get
            Return _Telefono1
        End Get
        Set(value As String)
            _Telefono1 = value
        End Set
    End Property

    Public Property Telefono2 As String
        Get
            Return _Telefono2
        End Get
        Set(value As String)
            _Telefono2 = value
        End Set
    End Property

    Public Property Telefono3 As String
        Get
            Return _Telefono3
        End Get
        Set(value As String)
            _Telefono3 = value
        End Set
    End Property

    Public Property Representante As String
        Get
            Return _Representante
        End Get
        Set(value As String)
            _Representante = value
        End Set
    End Property

    Public Property Ocupacion As String
        Get
            Return _Ocupacion
        End Get
        Set(value As String)
            _Ocupacion = value
        End Set
    End Property

    Public Property Representante2 As String
        Get
            Return _Representante2
        End Get
        Set(value As String)
            _Representante2 = value
        End Set
    End Property

    Public Property Ocupacion2 As String
        Get
            Return _Ocupacion2
        End Get
        Set(value As String)
            _Ocupacion2 = value
        End Set
    End Property

    Public Property RegFonacot As String
        Get
            Return _RegFonacot
        End Get
        Set(value As String)
            _RegFonacot = value
        End Set
    End Property

    Public Property RegInfonavit As String
        Get
            Return _RegInfonavit
        End Get
        Set(value As String)
            _RegInfonavit = value
        End Set
    End Property

    Public Property RegSiem As String
        Get
            Return _RegSiem
        End Get
        Set(value As String)
            _RegSiem = value
        End Set
    End Property

    Public Property RegEstatal As String
        Get
            Return _RegEstatal
        End Get
        Set(value As String)
            _RegEstatal = value
        End Set
    End Property


#End Region

#Region "Importar Verificar Errores"

    ''' <summary>
    ''' Runs sp_IMP_GetErrores_ with no parameters and returns its rows. On any exception the
    ''' message is shown, and because the Catch has no Return the function yields Nothing, so
    ''' callers should test for Nothing before reading rows.
    ''' </summary>
    Public Function GetImportarVerErrores() As DataTable

        Dim dt As New DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Try

            ' A new connection is made on each call, and the Finally closes and disposes it
            ' whether the fill succeeds or fails, so no connection outlives the call.
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            ' CommandTimeout is in seconds, so 30000 lets a single procedure call run about 8.3
            ' hours (30000 / 3600) before ADO.NET stops waiting.
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_IMP_GetErrores_"
            da = New SqlDataAdapter(cm)
            ' The connection is already open, so Fill uses it as is and leaves it open for the
            ' Finally to close.
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetImportarVerErrores : " & ex.Message)
        Finally
            ' Each variable is tested against Nothing because an exception in the constructor or
            ' in Open leaves the later variables unassigned, and VB initialises them to Nothing.
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()

        End Try

    End Function

#End Region

#Region "Tablero Control"

    ''' <summary>
    ''' Shared, so it needs no instance state: the company key, grouping flag, date range, and
    ''' payroll, branch and grouping filters all come in as arguments. Agrupado is sent as an
    ''' integer and the dates as DateTime, because Parameters.Add with a value infers the SQL type
    ''' from the .NET type.
    ''' </summary>
    Public Shared Function GetTableroControl(ByVal ClaveEmp As String, ByVal Agrupado As Integer, ByVal FecIni As Date, ByVal FecFin As Date, ByVal FilNom As String, ByVal FilSuc As String, ByVal FilAgr As String) As DataTable

        Dim dt As New DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GetTableroControl_"
            ' ClaveEmp, FilSuc and FilAgr are trimmed but FilNom is sent unchanged. If any trimmed
            ' argument is Nothing, a NullReferenceException is raised, handled by the Catch, and
            ' the function returns Nothing.
            cm.Parameters.Add("@CveEmpresa", ClaveEmp.Trim)
            cm.Parameters.Add("@Agrupado", Agrupado)
            cm.Parameters.Add("@FechaI", FecIni)
            cm.Parameters.Add("@FechaF", FecFin)
            cm.Parameters.Add("@CveNom", FilNom)
            cm.Parameters.Add("@FilSuc", FilSuc.Trim)
            cm.Parameters.Add("@FilAgr", FilAgr.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetTableroControl : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()

        End Try

    End Function

#End Region

#Region "Catalogo Departamentos"

    ''' <summary>
    ''' Reads the departments of one company from sp_CAT_GetDepartamentos_, filtered by ClaveDepto.
    ''' Both keys are trimmed first, so a padded value such as "01  " reaches the procedure as "01".
    ''' </summary>
    Public Shared Function GetCatDepartamentos(ByVal ClaveEmp As String, ByVal ClaveDepto As String) As DataTable

        Dim dt As New DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_CAT_GetDepartamentos_"
            cm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            cm.Parameters.Add("@CLAVE_DEPTO", ClaveDepto.Trim)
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

#End Region


#Region "Trabajadores por Cursar"

    ''' <summary>
    ''' Instance method: every input comes from fields (_cveemp, _fechai, _fechaf and the _filtro*
    ''' fields) and from Operacion, and all of them must be set before the call. A trimmed string
    ''' left as Nothing raises an exception that the Catch reports, and the function then returns
    ''' Nothing.
    ''' </summary>
    Public Function GetTrabajadoresCursosST() As DataTable

        Dim dt As New DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresST_"
            cm.Parameters.Add("@CLAVE_EMPRESA", _cveemp.Trim)
            cm.Parameters.Add("@FECHAI", _fechai)
            cm.Parameters.Add("@FECHAF", _fechaf)
            cm.Parameters.Add("@FILTRO_NOMINA", _filtroNomina.Trim)
            cm.Parameters.Add("@FILTRO_ACTIVO", _filtroActivo.Trim)
            cm.Parameters.Add("@FILTRO_SUCURSAL", _filtroSucursal.Trim)
            cm.Parameters.Add("@FILTRO_TIPOTRAB", _filtroTipoTrab.Trim)
            cm.Parameters.Add("@FILTRO_AGRUPAR", _filtroAgrupado.Trim)
            cm.Parameters.Add("@FILTRO_APROBADO", _filtroAprobado.Trim)
            cm.Parameters.Add("@OPERACION", Operacion.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetTrabajadoresCursosST : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()

        End Try


    End Function

    Public Function GetTrabajadoresCursosSTPS() As DataTable

        Dim dt As New DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresSTPS_"
            cm.Parameters.Add("@CLAVE_EMPRESA", _cveemp.Trim)
            cm.Parameters.Add("@FECHAI", _fechai)
            cm.Parameters.Add("@FECHAF", _fechaf)
            cm.Parameters.Add("@FILTRO_NOMINA", _filtroNomina.Trim)
            cm.Parameters.Add("@FILTRO_ACTIVO", _filtroActivo.Trim)
            cm.Parameters.Add("@FILTRO_SUCURSAL", _filtroSucursal.Trim)
            cm.Parameters.Add("@FILTRO_TIPOTRAB", _filtroTipoTrab.Trim)
            cm.Parameters.Add("@FILTRO_AGRUPAR", _filtroAgrupado.Trim)
            cm.Parameters.Add("@FILTRO_APROBADO", _filtroAprobado.Trim)
            cm.Parameters.Add("@FILTRO_CURSO", _filtroCurso.Trim)
            cm.Parameters.Add("@OPERACION", Operacion.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetTrabajadoresCursosSTPS : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()

        End Try


    End Function

#End Region

#Region "Trabajadores por Resguardo"

    Public Shared Function GetTrabajadoresResguardo(ByVal ClaveEmp As String, ByVal TipoNom As String, ByVal Fechai As Date, ByVal Fechaf As Date, ByVal RangoTotal As String, ByVal FiltroSucursal As String, ByVal FiltroAgrupacion As String) As DataTable

        Dim dt As New DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresResguardo_"
            cm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            cm.Parameters.Add("@TIPO_NOMINA", TipoNom.Trim)
            ' The two dates are not trimmed and are typed as DateTime by their .NET values; the
            ' string arguments are trimmed, and a Nothing string throws inside the Try.
            cm.Parameters.Add("@FECHA_I", Fechai)
            cm.Parameters.Add("@FECHA_F", Fechaf)
            cm.Parameters.Add("@RANGO_TOTAL", RangoTotal.Trim)
            cm.Parameters.Add("@FILTRO_GENERAL", FiltroSucursal.Trim)
            cm.Parameters.Add("@FILTRO_AGRUPAR", FiltroAgrupacion.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetTrabajadoresResguardo : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()

        End Try

    End Function

#End Region

#Region "Catalogo Supervisores"

    ''' <summary>
    ''' Reads the full supervisor catalog with no filters. As with the other readers, a failure
    ''' shows the message and returns Nothing.
    ''' </summary>
    Public Shared Function GetSupervisoresCatalogo() As DataTable

        Dim dt As New DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GetCatalogoSupervisores_"
            da = New SqlDataAdapter(cm)
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("GetSupervisoresCatalogo : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()

        End Try

    End Function

#End Region


#Region "CATALOGO SUPERVISORES BY TIPO USUARIO"

    ''' <summary>
    ''' Narrows the supervisor list by company, user type and user name, all trimmed before being
    ''' passed to sp_GetCatalogoSupervisoresByTipo_.
    ''' </summary>
    Public Shared Function GetSupervisoresCatalogoByTipo(ByVal CveEmp As String, ByVal Tipo As String, ByVal Usuario As String) As DataTable

        Dim dt As New DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GetCatalogoSupervisoresByTipo_"
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())
            cm.Parameters.Add("@TIPOUSR", Tipo.Trim())
            cm.Parameters.Add("@USUARIO", Usuario.Trim())
            da = New SqlDataAdapter(cm)
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("GetSupervisoresCatalogoByTipo : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()

        End Try

    End Function

#End Region


#Region "Exporta Importa Frecuencia de pago"

    ''' <summary>
    ''' Calls sp_EXP_CatalogoFrecuenciasPago_ with the origin and destination company keys taken
    ''' from _CveEmpresaOri and _CveEmpresaDes, and returns its result. Unlike the readers above,
    ''' the Catch also returns dt, so on failure callers get a table rather than Nothing.
    ''' </summary>
    Public Function ExportaFrecuenciaPago() As DataTable

        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandTimeout = 30000
            cm.CommandText = "sp_EXP_CatalogoFrecuenciasPago_"
            cm.Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim)
            cm.Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("ExportaFrecuenciaPago : " & ex.Message)
            Return dt
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Sends one imported pay-frequency record, held in thirty fields, to
    ''' sp_IMP_CatalogoFrecuenciasPago_. The Boolean is an error flag: False means the call raised
    ''' no exception, and True means it failed and the message was already shown. A caller looping
    ''' over records can therefore count failures or stop on True.
    ''' </summary>
    Public Function ImportaFrecuenciaPago() As Boolean

        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandTimeout = 30000
            cm.CommandText = "sp_IMP_CatalogoFrecuenciasPago_"
            cm.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
            cm.Parameters.Add("@CATEGORIA", _Categoria.Trim)
            cm.Parameters.Add("@TIPONOMINA", _tipo_nomina.Trim)
            cm.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            cm.Parameters.Add("@P_ACTUAL", _p_actual.Trim)
            cm.Parameters.Add("@PERIODO", _periodo.Trim)
            ' The five date fields are added without Trim, so their own types set the SQL
            ' parameter types; every other field is a string with its padding trimmed.
            cm.Parameters.Add("@FECHA_INICIO", _fecha_inicio)
            cm.Parameters.Add("@FECHA_FINAL", _fecha_final)
            cm.Parameters.Add("@FECHA_PAGO", _fecha_pago)
            cm.Parameters.Add("@CORTE_INICIO", _corte_inicio)
            cm.Parameters.Add("@CORTE_FINAL", _corte_final)
            cm.Parameters.Add("@DIAS", _dias.Trim)
            cm.Parameters.Add("@SECUENCIA", _secuencia.Trim)
            cm.Parameters.Add("@PERIODO_MES", _periodo_mes.Trim)
            cm.Parameters.Add("@ESTADO", _Estado.Trim)
            cm.Parameters.Add("@ANIO_INICIO", _anio_inicio.Trim)
            cm.Parameters.Add("@ANIO_FIN", _anio_fin.Trim)
            cm.Parameters.Add("@BIM_INICIO", _bim_inicio.Trim)
            cm.Parameters.Add("@BIM_FIN", _bim_fin.Trim)
            cm.Parameters.Add("@MES_INICIO", _mes_inicio.Trim)
            cm.Parameters.Add("@MES_FIN", _mes_fin.Trim)
            cm.Parameters.Add("@TIPO_PERIODO", _tipo_periodo.Trim)
            cm.Parameters.Add("@MES_ACUMULA", _mes_acumula.Trim)
            cm.Parameters.Add("@EJERCICIO", _ejercicio.Trim)
            cm.Parameters.Add("@BISIESTO", _bisiesto.Trim)
            cm.Parameters.Add("@DIASBIM", _diasbim.Trim)
            cm.Parameters.Add("@INCBAJAS", _incbajas.Trim)
            cm.Parameters.Add("@APLICA_SEPD", _aplica_sepd.Trim)
            cm.Parameters.Add("@APLICA_SUBS", _aplica_subs.Trim)
            ' @USUARIO gets this fixed literal here, whereas ImportaCatGrupos sends
            ' gUSUARIO.Login.
            cm.Parameters.Add("@USUARIO", "LORVAVEX")
            cm.Parameters.Add("@OPERACION", _Operacion.Trim)
            da = New SqlDataAdapter(cm)
            ' Fill serves only to execute the procedure. The returned rows are never read, so
            ' success is judged only by the absence of an exception.
            da.Fill(dt)

            Return False

        Catch ex As Exception
            ' _linea identifies the failing record. The "#,##0" format groups thousands, so record
            ' 12345 appears as 12,345 under a culture that uses comma separators.
            MessageBox.Show("ImportaFrecuenciaPago : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()

        End Try

    End Function

#End Region

#Region "Importa Catalogos"

    ''' <summary>
    ''' Asks sp_IMP_ValidaIntegridadCatalogos_ whether one record's keys and values are consistent,
    ''' passing the record's fields and its line number. The result is the ERROR column of the first
    ''' returned row, and no rows leaves the default False. An exception gives True after the
    ''' message, and that includes CBool failing on a DBNull ERROR value.
    ''' </summary>
    Public Function ValidaIntegridadCatalogos() As Boolean

        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim dr As DataRow
        Dim Error_ As Boolean = False

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandTimeout = 30000
            cm.CommandText = "sp_IMP_ValidaIntegridadCatalogos_"
            cm.Parameters.Add("@OPERACION", _Operacion.Trim)
            cm.Parameters.Add("@LINEA", _linea.ToString)
            cm.Parameters.Add("@CLAVE_COMUN", _CveLogin.Trim)
            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CveTrab.Trim)
            cm.Parameters.Add("@CLAVE_EMPRESA", _CveEmpresa.Trim)
            cm.Parameters.Add("@CLAVE_SUCURSAL", _CveSucursal.Trim)
            cm.Parameters.Add("@CLAVE_DEPTO", _CveDepartamento.Trim)
            cm.Parameters.Add("@CLAVE_CCOSTO", _CveCentroCosto.Trim)
            cm.Parameters.Add("@CLAVE_PUESTO", _CvePuesto.Trim)
            cm.Parameters.Add("@CLAVE_TIPOFACTOR", _TipoFactor.Trim)
            cm.Parameters.Add("@CLAVE_NOMINA", _tipo_nomina.Trim)
            cm.Parameters.Add("@CLAVE_TURNO", _turno.Trim)
            ' @FECHA (from _alta_reingreso) and @IMPORTE (from _ImporteTotal) are untrimmed and
            ' typed by their values, while @IMPORTE2 is filled from the separate trimmed string
            ' field _importe.
            cm.Parameters.Add("@FECHA", _alta_reingreso)
            cm.Parameters.Add("@IMPORTE", _ImporteTotal)
            cm.Parameters.Add("@CLASE", _Clase.Trim)
            cm.Parameters.Add("@DESCANSO1", _descanso1.Trim)
            cm.Parameters.Add("@DESCANSO2", _descanso2.Trim)
            cm.Parameters.Add("@AGUINALDO", _Aguinaldo.Trim)
            cm.Parameters.Add("@VACACIONES", _Vacaciones.Trim)
            cm.Parameters.Add("@PVACA", _Pvaca.Trim)
            cm.Parameters.Add("@EXTRA1", _Extra1.Trim)
            cm.Parameters.Add("@EXTRA2", _Extra2.Trim)
            cm.Parameters.Add("@FACTOR", _Factor.Trim)
            cm.Parameters.Add("@VARIABLE", _variable.Trim)
            cm.Parameters.Add("@IMPORTE2", _importe.Trim)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)

            ' dt was created with New and stays set, so the Rows.Count test alone decides whether
            ' the default False is replaced.
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    dr = dt.Rows(0)
                    ' Only the first row is read and any further rows are ignored. CBool turns a
                    ' bit column into True or False, and a numeric value of 0 into False and any
                    ' other number into True.
                    Error_ = CBool(dr("ERROR"))
                End If
            End If

            Return Error_

        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.ValidaIntegridadCatalogos : " & ex.Message)
            Return True
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends one group record to sp_IMP_CatalogoGrupos_: a key, a description, the current login
    ''' and the operation. It uses the same error-flag convention as ImportaFrecuenciaPago,
    ''' returning False on success and True after showing the record number and the message.
    ''' </summary>
    Public Function ImportaCatGrupos() As Boolean

        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandTimeout = 30000
            cm.CommandText = "sp_IMP_CatalogoGrupos_"
            ' @CLAVE_GRUPO receives whatever _CveEmpresa holds, so that field must carry the group
            ' key when this method runs.
            cm.Parameters.Add("@CLAVE_GRUPO", _CveEmpresa.Trim)
            cm.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            ' gUSUARIO.Login is read at call time, so the user passed is whoever is logged in when
            ' the import runs; a Nothing login throws on Trim and returns True.
            cm.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            cm.Parameters.Add("@OPERACION", _Operacion.Trim)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)

            Return False

        Catch ex As Exception
            ' Reports the failing record with the same thousands-grouped _linea format as the
            ' pay-frequency import, so messages from both imports point at records the same way.
            MessageBox.Show("ImportaCatGrupos : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()

        End Try

    End Function


#End Region

End Class
End Namespace
