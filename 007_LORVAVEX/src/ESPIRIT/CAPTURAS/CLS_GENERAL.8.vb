' Wraps one SQL Server stored procedure per method against the database named by
' gCONFIG.CONN_STRING_SIST, covering catalog updates, lookups, deletions and operation-log
' searches. Shared methods take every input as an argument and return a DataTable or String, while
' instance methods read private fields that the caller must set on the object before calling. Each
' method opens its own connection, builds a stored-procedure command, runs it through a
' SqlDataAdapter into a DataTable and releases everything in Finally. Errors are shown in a
' message box and not rethrown, so the caller gets the return type's default value instead.
Imports System.Data.SqlClient
Imports System.Math
Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL
    ''' <summary>
    ''' Sends the baja type key, classification key, description, user and company key held in this
    ''' instance's fields. Those fields must be assigned before the call. Each one is trimmed, so a
    ''' field still Nothing raises a NullReferenceException that ends in the message box below.
    ''' </summary>
    Public Function ActualizaClasificacionBaja() As Integer
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            ' A new connection is created and opened on every call and closed in Finally, so no
            ' connection outlives the method and no state carries over between calls.
            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            ' CommandTimeout is measured in seconds, so 30000 lets the procedure run for about 8.3
            ' hours (30000 / 3600) before the client stops waiting.
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CAT_ActualizaClasificacionBajas_"
            ' Parameters.Add(name, value) lets ADO.NET infer the SQL type from the .NET value.
            ' With CommandType.StoredProcedure the parameters bind by name, so these strings must
            ' match the procedure's parameter names, while their order here does not matter.
            cmdSQL.Parameters.Add("@CLAVE_TIPO", _CveTipoBaja.Trim)
            cmdSQL.Parameters.Add("@CLAVE_CLASI", _CveClasificacionBaja.Trim)
            cmdSQL.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            cmdSQL.Parameters.Add("@USUARIO", _Usuario.Trim)
            cmdSQL.Parameters.Add("@CVEEMPRESA", _CveEmpresa.Trim)

            adp = New SqlDataAdapter(cmdSQL)
            ' Fill runs the procedure even when only its side effect matters. If no result set
            ' comes back, dt simply stays empty.
            adp.Fill(dt)
            ' The implicit result of an Integer function starts at 0, so the value is 0 both here
            ' and when the Catch runs. The message box is the only sign that the update did not
            ' happen.
            ActualizaClasificacionBaja = 0
        Catch ex As Exception
            ' The exception is reported and swallowed, so control falls through to Finally and End
            ' Function, and the caller continues with the default result.
            Call MessageBox.Show("CLS_GENERAL.ActualizaClasificacionBaja : " & ex.Message)
        Finally
            ' Finally runs after both success and failure. The IsNot Nothing checks cover a throw
            ' before a variable was assigned, for example cmdSQL is still Nothing if New
            ' SqlConnection or Open fails.
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            ' dt is created with New in its declaration, so it never needs a null check.
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            ' The connection is closed first and then disposed, releasing it whether or not Open
            ' succeeded.
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ' *********************************************************************************
    '  GetBitacoraOperacionByBuscarTexto
    '   Método que devuelve la información de movimientos de trabajadores 
    '   por busqueda de texto
    ' *********************************************************************************
    Public Shared Function GetBitacoraOperacionByBuscarTexto(ByVal BuscarTexto As String,
                                                             ByVal AplicaFecha As String,
                                                             ByVal FechaDel As DateTime,
                                                             ByVal FechaAl As DateTime,
                                                             ByVal Criterio1 As String,
                                                             ByVal Criterio2 As String,
                                                             ByVal Criterio3 As String,
                                                             ByVal Criterio4 As String,
                                                             ByVal Criterio5 As String,
                                                             ByVal Criterio6 As String) As DataTable
        ' Searches the operation log by free text, with an optional date range and six further
        ' criteria passed straight through. How AplicaFecha and the criteria narrow the rows is
        ' decided by the procedure. The method returns the filled table, or Nothing if any step
        ' throws, including a Nothing argument reaching Trim.
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_GRL_GetBitacoraOperacionByBuscarTexto_"
            cmdSQL.Parameters.Add("@BUSCARTEXTO", BuscarTexto.Trim)
            cmdSQL.Parameters.Add("@APLICA_FECHA", AplicaFecha.Trim)
            ' Both dates are always sent as DateTime values, even when AplicaFecha tells the
            ' procedure to ignore them. A value outside SQL datetime's range, such as
            ' DateTime.MinValue, therefore makes the whole call fail.
            cmdSQL.Parameters.Add("@FECHADEL", FechaDel)
            cmdSQL.Parameters.Add("@FECHAAL", FechaAl)
            cmdSQL.Parameters.Add("@CRITERIO1", Criterio1.Trim)
            cmdSQL.Parameters.Add("@CRITERIO2", Criterio2.Trim)
            cmdSQL.Parameters.Add("@CRITERIO3", Criterio3.Trim)
            cmdSQL.Parameters.Add("@CRITERIO4", Criterio4.Trim)
            cmdSQL.Parameters.Add("@CRITERIO5", Criterio5.Trim)
            cmdSQL.Parameters.Add("@CRITERIO6", Criterio6.Trim)
            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            ' Assigning to the function name sets the return value without leaving the Try, so
            ' Finally still runs before the caller receives the table.
            GetBitacoraOperacionByBuscarTexto = dt
        Catch ex As Exception
            Call MessageBox.Show("CLS_GENERAL.GetBitacoraOperacionByBuscarTexto : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ' *********************************************************************************
    '  GetBitacoraOperacionByTrabajador
    '   Método que devuelve la información de movimientos de trabajadores 
    '   por trabajador
    ' *********************************************************************************
    Public Shared Function GetBitacoraOperacionByTrabajador(ByVal CveTrab As String,
                                                            ByVal AplicaFecha As String,
                                                            ByVal FechaDel As DateTime,
                                                            ByVal FechaAl As DateTime,
                                                            ByVal Criterio1 As String,
                                                            ByVal Criterio2 As String,
                                                            ByVal Criterio3 As String,
                                                            ByVal Criterio4 As String,
                                                            ByVal Criterio5 As String,
                                                            ByVal Criterio6 As String) As DataTable
        ' Has the same shape and parameters as the text search above, except that the first
        ' argument is a worker key sent as @CLAVE_TRABAJADOR. The result is the filled table, or
        ' Nothing when an exception is caught.
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_GRL_GetBitacoraOperacionByTrabajador_"
            ' All string arguments are trimmed before sending, so a key with trailing spaces such
            ' as "123  " reaches the procedure as "123". A Nothing argument fails here and returns
            ' Nothing.
            cmdSQL.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            cmdSQL.Parameters.Add("@APLICA_FECHA", AplicaFecha.Trim)
            cmdSQL.Parameters.Add("@FECHADEL", FechaDel)
            cmdSQL.Parameters.Add("@FECHAAL", FechaAl)
            cmdSQL.Parameters.Add("@CRITERIO1", Criterio1.Trim)
            cmdSQL.Parameters.Add("@CRITERIO2", Criterio2.Trim)
            cmdSQL.Parameters.Add("@CRITERIO3", Criterio3.Trim)
            cmdSQL.Parameters.Add("@CRITERIO4", Criterio4.Trim)
            cmdSQL.Parameters.Add("@CRITERIO5", Criterio5.Trim)
            cmdSQL.Parameters.Add("@CRITERIO6", Criterio6.Trim)

            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            GetBitacoraOperacionByTrabajador = dt
        Catch ex As Exception
            Call MessageBox.Show("CLS_GENERAL.GetBitacoraOperacionByTrabajador : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Looks up a worker's earlier baja movement within a company and returns the rows, or Nothing
    ''' on error. The signature takes the worker key before the company key, but parameters bind by
    ''' name, so the different order below has no effect.
    ''' </summary>
    Public Shared Function GetBajaAnt(ByVal CveTrab As String, ByVal CveEmpresa As String, ByVal FechaBaja As Date) As DataTable
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_GRL_GetTrabajadorMovimientoBajaAnt_"
            cmdSQL.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            cmdSQL.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            ' The FechaBaja argument is sent under the name @fecha_reingreso, so the procedure
            ' uses the supplied date as the reingreso date.
            cmdSQL.Parameters.Add("@fecha_reingreso", FechaBaja)

            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            GetBajaAnt = dt
        Catch ex As Exception
            Call MessageBox.Show("CLS_GENERAL.GetBajaAnt : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Deletes by company, worker key and payroll type through the procedure. It returns 0 whether
    ''' the procedure succeeds or the exception is caught, so failures show only as the message box.
    ''' </summary>
    Public Shared Function ABCBorraNomina(ByVal CveEmpresa As String, ByVal CveTrab As String, ByVal TipoNomina As String) As Integer
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CLS_TRABAJADORES_BorraNomina_"
            cmdSQL.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmdSQL.Parameters.Add("@CVETRABAJADOR", CveTrab.Trim)
            cmdSQL.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)

            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            ABCBorraNomina = 0
        Catch ex As Exception
            Call MessageBox.Show("CLS_GENERAL.ABCBorraNomina : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Asks the procedure whether a payroll record exists for the company, worker and payroll type.
    ''' It returns the EXISTE column of the first result row as a String, or Nothing on any error.
    ''' </summary>
    Public Shared Function ABCBuscaNomina(ByVal CveEmpresa As String, ByVal CveTrab As String, ByVal TipoNomina As String) As String
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Dim providencia As String
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CLS_TRABAJADORES_ExisteNomina_"
            cmdSQL.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmdSQL.Parameters.Add("@CVETRABAJADOR", CveTrab.Trim)
            cmdSQL.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)

            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            ' Rows(0) assumes at least one row, so an empty result raises IndexOutOfRangeException
            ' and the method returns Nothing. The Object-to-String assignment relies on implicit
            ' conversion, so a DBNull value throws InvalidCastException and ends the same way.
            providencia = dt.Rows(0)("EXISTE")
            ABCBuscaNomina = providencia
        Catch ex As Exception
            Call MessageBox.Show("CLS_GENERAL.ABCBuscaNomina : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ' *********************************************************************************
    '  GetCatGradoAcademico
    '   Método que devuelve los grados academicos de un nivel
    ' *********************************************************************************
    Public Shared Function GetCatGradoAcademico(ByVal Nivel As String, ByVal Clave As String) As DataTable
        ' Returns the academic grades for a level key and grade key, trimmed and sent as
        ' @CVE_NIVEL and @CVE_GRADO. It returns Nothing if the call fails.
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CAT_GetGradoAcademico_"
            cmdSQL.Parameters.Add("@CVE_NIVEL", Nivel.Trim)
            cmdSQL.Parameters.Add("@CVE_GRADO", Clave.Trim)
            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            GetCatGradoAcademico = dt
        Catch ex As Exception
            Call MessageBox.Show("CLS_GENERAL.GetCatGradoAcademico : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ' *********************************************************************************
    '  GetCatNivelAcademico
    '   Método que devuelve los niveles académicos de un nivel de estudios
    ' *********************************************************************************
    Public Shared Function GetCatNivelAcademico(ByVal Clave As String, ByVal Filtro As String) As DataTable
        ' Clave goes to @CVE_ESC and Filtro to @FILTRO. How a filter text narrows the levels is
        ' left to the procedure. The method returns the table, or Nothing on error.
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CAT_GetNivelAcademico_"
            cmdSQL.Parameters.Add("@CVE_ESC", Clave.Trim)
            cmdSQL.Parameters.Add("@FILTRO", Filtro.Trim)
            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            GetCatNivelAcademico = dt
        Catch ex As Exception
            Call MessageBox.Show("CLS_GENERAL.GetCatNivelAcademico : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Reads _CveNivelEsco and _Descripcion from this instance, which must be set first. The user
    ''' comes from the global gUSUARIO.Login, unlike ActualizaClasificacionBaja, which uses the
    ''' instance's _Usuario field.
    ''' </summary>
    Public Function ActualizaNivelAcademico() As Integer
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CAT_ActualizaNivelAcademico_"
            cmdSQL.Parameters.Add("@CLAVE", _CveNivelEsco.Trim)
            cmdSQL.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            ' gUSUARIO and its Login must already be populated. A Nothing Login raises an
            ' exception here, and it is reported like any other failure.
            cmdSQL.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)

            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            ActualizaNivelAcademico = 0
        Catch ex As Exception
            Call MessageBox.Show("CLS_GENERAL.ActualizaNivelAcademico : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Identifies the grade by the pair _CveNivelEsco and _CveGradoEsco, so both fields plus
    ''' _Descripcion must be set before calling. It returns 0 after success or a caught failure.
    ''' </summary>
    Public Function ActualizaGradoAcademico() As Integer
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CAT_ActualizaGradoAcademico_"
            cmdSQL.Parameters.Add("@CVENIVEL", _CveNivelEsco.Trim)
            cmdSQL.Parameters.Add("@CVEGRADO", _CveGradoEsco.Trim)
            cmdSQL.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            cmdSQL.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)

            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            ActualizaGradoAcademico = 0
        Catch ex As Exception
            Call MessageBox.Show("CLS_GENERAL.ActualizaGradoAcademico : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ' *********************************************************************************
    '  GetCatInstituciones
    '   Método que devuelve instituciones por filtro
    ' *********************************************************************************
    Public Shared Function GetCatInstituciones(ByVal Clave As String, ByVal Filtro As String) As DataTable
        ' Sends the same parameter names as GetCatNivelAcademico (@CVE_ESC, @FILTRO) but to the
        ' institutions procedure. It returns the table, or Nothing on error.
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CAT_GetInstituciones_"
            cmdSQL.Parameters.Add("@CVE_ESC", Clave.Trim)
            cmdSQL.Parameters.Add("@FILTRO", Filtro.Trim)
            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            GetCatInstituciones = dt
        Catch ex As Exception
            Call MessageBox.Show("CLS_GENERAL.GetCatInstituciones : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Saves the institution held in _CveInstituto, _Descripcion and _CveTipo, with the user taken
    ''' from gUSUARIO.Login. The result is 0 in every outcome that does not escape the Try.
    ''' </summary>
    Public Function ActualizaInstituciones() As Integer
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CAT_ActualizaInstituciones_"
            cmdSQL.Parameters.Add("@CLAVE", _CveInstituto.Trim)
            cmdSQL.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            cmdSQL.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            ' CObj hands the value to Add as an Object, so the name/value overload receives it as
            ' the parameter's value. Unlike the string fields it is not trimmed.
            cmdSQL.Parameters.Add("@CVE_TIPO", CObj(_CveTipo))
            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            ActualizaInstituciones = 0
        Catch ex As Exception
            Call MessageBox.Show("CLS_GENERAL.ActualizaInstituciones : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ' *********************************************************************************
    '  GetCatFideicomisos
    '   Método que devuelve los fideicomisos dada la clave de la empresa
    ' *********************************************************************************
    Public Shared Function GetCatFideicomisos(ByVal ClaveEmp As String,
                                          ByVal ClaveFideicomiso As String,
                                          ByVal Opcional As String) As DataTable

        ' Returns the trust records for a company, filtered by trust key and the Opcional
        ' argument, whose meaning the procedure decides. The message box here shows only the
        ' method name, without the class prefix.
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CAT_GetFideicomisos_"
            cmdSQL.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            cmdSQL.Parameters.Add("@CLAVE", ClaveFideicomiso.Trim)
            cmdSQL.Parameters.Add("@OPCIONAL", Opcional.Trim)

            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            GetCatFideicomisos = dt
        Catch ex As Exception
            Call MessageBox.Show("GetCatFideicomisos : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    Public Function ActualizaFideicomisos() As Integer
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CAT_ActualizaFideicomisos_"
            cmdSQL.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
            cmdSQL.Parameters.Add("@CLAVE", _CveFideicomiso.Trim)
            cmdSQL.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            ActualizaFideicomisos = 0
        Catch ex As Exception
            Call MessageBox.Show("ActualizaFideicomisos : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Calls the integration-factor delete procedure and returns its EXISTE_REGISTRO answer as a
    ''' Boolean. ExisteRegistro starts as False, so the result is True only when the procedure
    ''' answers "SI".
    ''' </summary>
    Public Function BorraFactorIntegracion(ByVal CveEmp As String, ByVal CveFactor As String) As Boolean
        Dim ExisteRegistro As Boolean
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CAT_BorraFactorIntegracion_"
            cmdSQL.Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim)
            cmdSQL.Parameters.Add("@CLAVE_FACTOR", CveFactor.Trim)
            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            ' Walking through the cases: a first row of "SI" gives True, a first row of "NO" gives
            ' False, no rows skips the assignment and gives False, and an exception also leaves
            ' False.
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ' IIf evaluates both branches before choosing, which costs nothing here
                    ' because both are constants. Only the first row is read, so any later rows
                    ' are ignored.
                    ExisteRegistro = IIf(dt.Rows(0)("EXISTE_REGISTRO") = "SI", True, False)
                End If
            End If
            BorraFactorIntegracion = ExisteRegistro
        Catch ex As Exception
            Call MessageBox.Show("CLS_GENERAL.BorraFactorIntegracion : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Applies the same pattern to a payroll-frequency key. It returns True only when the first
    ''' row's EXISTE_REGISTRO is "SI", and False for any other value, no rows or a caught exception.
    ''' </summary>
    Public Function BorraFrecuenciaPago(ByVal CveEmp As String, ByVal CveNom As String) As Boolean
        Dim ExisteRegistro As Boolean
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CAT_BorraFrecuenciaPago_"
            cmdSQL.Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim)
            cmdSQL.Parameters.Add("@CLAVE_NOMINA", CveNom.Trim)
            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ExisteRegistro = IIf(dt.Rows(0)("EXISTE_REGISTRO") = "SI", True, False)
                End If
            End If
            BorraFrecuenciaPago = ExisteRegistro
        Catch ex As Exception
            Call MessageBox.Show("CLS_GENERAL.BorraFactorIntegracion : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Returns the periods for a payroll type within a company, or Nothing if the connection, the
    ''' procedure or a Nothing argument throws.
    ''' </summary>
    Public Shared Function GetPeriodosByTipoNominaEmpresa(ByVal TipoNomina As String, ByVal CveEmpresa As String) As DataTable
        Dim cnSQL As SqlConnection    ' Conexión a la base 
        Dim cmdSQL As SqlCommand      ' Comando a ejecutar 
        Dim adp As SqlDataAdapter ' Adaptador que ejecuta el comando y el resultado lo regresa al DataSet
        Dim dt As New DataTable
        Try

            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()

            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_rpt_GetPeriodosByTipoNominaEmpresa_"
            ' The payroll type is sent first and the company second, matching the named parameters
            ' of the report procedure.
            cmdSQL.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            cmdSQL.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            adp = New SqlDataAdapter(cmdSQL)
            adp.Fill(dt)
            GetPeriodosByTipoNominaEmpresa = dt
        Catch ex As Exception
            Call MessageBox.Show("GetPeriodosByTipoNominaEmpresa : " & ex.Message)
        Finally
            If cnSQL IsNot Nothing Then cnSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If cnSQL IsNot Nothing Then cnSQL.Dispose()
        End Try

    End Function

End Class
End Namespace
