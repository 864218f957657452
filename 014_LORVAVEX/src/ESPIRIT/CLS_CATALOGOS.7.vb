' Runs one SQL Server stored procedure per shared function and hands back its first result set as
' a new DataTable. Every function takes the same path: it builds and opens a connection from
' gCONFIG.CONN_STRING_SIST, sets up a stored-procedure command, adds the arguments as named
' parameters with strings trimmed, fills the table through a SqlDataAdapter and returns it, and
' Finally closes and disposes what was created. The only shared input is that connection string,
' so no setup call is needed and the functions can run in any order. On any exception the function
' shows a MessageBox with a label and the error text, then returns Nothing instead of rethrowing,
' so callers must check for Nothing.
Imports System.Data.SqlClient
Namespace ESPIRIT
Partial Public Class CLS_CATALOGOS
    ''' <summary>
    ''' Takes no arguments, so the rows returned depend only on sp_CAT_GetTipoContratoSAT_ and on
    ''' the database the connection string points to.
    ''' </summary>
    Public Shared Function GetTiposContratosSAT() As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try
            ' Each call builds a new connection, and nothing is cached between calls. The
            ' connection is opened explicitly, and SqlDataAdapter.Fill leaves an already open
            ' connection open, so the Close in Finally is what releases it to the pool.
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            ' CommandTimeout is in seconds, so 30000 lets one call run up to 500 minutes, about 8
            ' hours 20 minutes, where the default is 30 seconds. The caller blocks that long if
            ' the procedure does not finish.
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CAT_GetTipoContratoSAT_"
                }
            ' The adapter takes sqlComm as its SelectCommand and runs it with whatever parameters
            ' are attached at that moment. In the functions that take arguments, every Add must
            ' therefore come before Fill.
            sqlDA = New SqlDataAdapter(sqlComm)
            ' Fill creates the columns from the result set's schema and loads all of its rows. If
            ' the procedure returns no result set, the table comes back with no columns and no
            ' rows rather than Nothing.
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            ' The exception is not rethrown. The user sees the label and message in a modal box,
            ' then control leaves the Catch without a Return, so the function's value is Nothing.
            MessageBox.Show("GetTiposContratosSAT : " + ex.Message)
        Finally
            ' Finally runs after the Return as well as after the Catch. The null-conditional calls
            ' matter because the locals start as Nothing: if the connection string is rejected,
            ' sqlConn, sqlComm and sqlDA were never assigned. If Open fails, sqlComm and sqlDA
            ' were never assigned. In either case a plain call here would raise
            ' NullReferenceException out of the function after the message was already shown.
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends fifteen values, twelve strings and three Integers, to
    ''' sp_CLS_CATALOGOS_ActualizaTiposContratos_ and returns whatever rows the procedure selects.
    ''' Every string is trimmed, so Nothing in any string argument raises NullReferenceException
    ''' before the command runs. That lands in the Catch: the connection already opened is closed by
    ''' Finally and the caller gets Nothing.
    ''' </summary>
    Public Shared Function ActualizaTiposContratos(Clave As String, Descripcion As String, Archivo As String, Categoria As Integer, Usuario As String, Testigo1 As String, Direccion1 As String,
                                                   Testigo2 As String, Direccion2 As String, Informacion As Integer, TipoSAT As String,
                                                   ImpDafault As String, ImpRuta As String, CveEmp As String, Aplica As Integer) As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_ActualizaTiposContratos_"
                }
            ' Parameters are matched to the procedure by name, not by position. The Add order
            ' therefore has no effect (@USUARIO comes after the witness fields although Usuario is
            ' fifth in the signature), but every name must match the procedure's declaration
            ' exactly. Trimming means "  A01 " reaches the procedure as "A01", while inner spaces
            ' are kept.
            sqlComm.Parameters.Add("@CLAVE", Clave.Trim())
            sqlComm.Parameters.Add("@DESCRIPCION", Descripcion.Trim())
            sqlComm.Parameters.Add("@ARCHIVO", Archivo.Trim())
            ' Add with a name and a value infers the SQL type from the .NET value. Integer
            ' arguments go as int and String arguments as nvarchar sized to the value.
            sqlComm.Parameters.Add("@CATEGORIA", Categoria)
            sqlComm.Parameters.Add("@TESTIGO1", Testigo1.Trim())
            sqlComm.Parameters.Add("@DIRECCION1", Direccion1.Trim())
            sqlComm.Parameters.Add("@TESTIGO2", Testigo2.Trim())
            sqlComm.Parameters.Add("@DIRECCION2", Direccion2.Trim())
            sqlComm.Parameters.Add("@USUARIO", Usuario.Trim())
            sqlComm.Parameters.Add("@INFORMACION", Informacion)
            ' The argument TipoSAT travels as @CVETIPOSAT and CveEmp as @CVEEMP. Renaming on
            ' either side means updating this mapping.
            sqlComm.Parameters.Add("@CVETIPOSAT", TipoSAT.Trim())
            sqlComm.Parameters.Add("@IMPDAFAULT", ImpDafault.Trim())
            sqlComm.Parameters.Add("@IMPRUTA", ImpRuta.Trim())
            sqlComm.Parameters.Add("@CVEEMP", CveEmp.Trim())
            sqlComm.Parameters.Add("@APLICA", Aplica)
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("ActualizaTiposContratos : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Passes only the trimmed user and company keys to sp_CLS_CATALOGOS_AfectaIntegrados_, so
    ''' which rows are touched or returned is decided by the procedure from those two values.
    ''' </summary>
    Public Shared Function AfectaIntegrados(Usuario As String, CveEmpresa As String) As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_AfectaIntegrados_"
                }
            sqlComm.Parameters.Add("@USUARIO", Usuario.Trim())
            sqlComm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("AfectaIntegrados : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends a key, an application date, and the user and company keys to
    ''' sp_CLS_CATALOGOS_CalculaIntegrados_, then returns its result set.
    ''' </summary>
    Public Shared Function CalculaIntegrados(Clave As String, FechaAplica As Date, Usuario As String, CveEmpresa As String) As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_CalculaIntegrados_"
                }
            sqlComm.Parameters.Add("@CLAVE", Clave.Trim())
            ' The Date is passed as given and inferred as datetime, so any time-of-day part
            ' supplied by the caller goes with it. Date.MinValue (year 1) falls below the datetime
            ' range, which starts in 1753. That fails when Fill executes and ends in the message
            ' box.
            sqlComm.Parameters.Add("@FECHAAPLICA", FechaAplica)
            sqlComm.Parameters.Add("@USUARIO", Usuario.Trim())
            sqlComm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("CalculaIntegrados : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends the company key, the factor key and the Integra text to
    ''' sp_CLS_CATALOGOS_ReCalculaFactoresIntegracion_. Each of the three is trimmed, so none may be
    ''' Nothing.
    ''' </summary>
    Public Shared Function ReCalculaFactoresIntegracion(CveEmpresa As String, CveFactor As String, Integra As String) As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_ReCalculaFactoresIntegracion_"
            }
            sqlComm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            sqlComm.Parameters.Add("@CVEFACTOR", CveFactor.Trim())
            sqlComm.Parameters.Add("@INTEGRA", Integra.Trim())
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("ReCalculaFactoresIntegracion : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    ' Infor integrado
    Public Shared Function GetFactoresIntegracion(Empresa As String, Clave As String) As DataTable
        ' Reads through sp_CLS_CATALOGOS_GetFactoresIntegracion_ filtered by the company and key
        ' passed in, both trimmed.
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_GetFactoresIntegracion_"
                }
            ' Here and in ActualizaFactoresIntegracion the company goes under @CLAVE_EMPRESA.
            ' Elsewhere in this class it goes under @CVEEMPRESA or @CLAVEEMPRESA. Each spelling
            ' belongs to its own procedure and cannot be unified on this side alone.
            sqlComm.Parameters.Add("@CLAVE_EMPRESA", Empresa.Trim())
            sqlComm.Parameters.Add("@CLAVE", Clave.Trim())
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("GetFactoresIntegracion : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Passes only the key, with no company value. GetFactoresIntegracionDetallePorEmpresa is the
    ''' variant that adds the company key and calls a different procedure.
    ''' </summary>
    Public Shared Function GetFactoresIntegracionDetalle(Clave As String) As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_GetFactoresIntegracionDetalle_"
                }
            sqlComm.Parameters.Add("@CLAVE", Clave.Trim())
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("GetFactoresIntegracion : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    Public Shared Function GetFactoresIntegracionDetallePorEmpresa(Clave As String, CveEmpresa As String) As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_GetFactoresIntegracionDetallePorEmpresa_"
                }
            sqlComm.Parameters.Add("@CLAVE", Clave.Trim())
            sqlComm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("GetFactoresIntegracionDetallePorEmpresa : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends company, key, description, category, Integra text and user to
    ''' sp_CLS_CATALOGOS_ActualizaFactoresIntegracion_. Categoria is a String here and is trimmed,
    ''' so it goes as text, unlike the Integer category in ActualizaTiposContratos.
    ''' </summary>
    Public Shared Function ActualizaFactoresIntegracion(Empresa As String, Clave As String, Descripcion As String, Categoria As String, Usuario As String, Integra As String) As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim sqlDA As SqlDataAdapter
        Dim dtsReturn As DataTable = New DataTable()
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_ActualizaFactoresIntegracion_"
                }
            sqlComm.Parameters.Add("@CLAVE_EMPRESA", Empresa.Trim())
            sqlComm.Parameters.Add("@CLAVE", Clave.Trim())
            sqlComm.Parameters.Add("@DESCRIPCION", Descripcion.Trim())
            sqlComm.Parameters.Add("@CATEGORIA", Categoria.Trim())
            sqlComm.Parameters.Add("@INTEGRA", Integra.Trim())
            sqlComm.Parameters.Add("@USUARIO", Usuario.Trim())
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("ActualizaFactoresIntegracion : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends one detail row to sp_CLS_CATALOGOS_ActualizaFactoresIntegracionDetalle_: the key and
    ''' user as trimmed text, three Integer values as int and four Double values as float. Doubles
    ''' are binary floating point, so a value such as 0.1 reaches the server as the nearest binary
    ''' fraction, not an exact decimal.
    ''' </summary>
    Public Shared Function ActualizaFactoresIntegracionDetalle(Clave As String, Anio As Integer, Aguinaldo As Integer, Vacaciones As Integer, PrimaVac As Double, PorcExtra As Double, PorcExtraDia As Double, Factor As Double, Usuario As String) As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim sqlDA As SqlDataAdapter
        Dim dtsReturn As DataTable = New DataTable()
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_ActualizaFactoresIntegracionDetalle_"
                }
            sqlComm.Parameters.Add("@CLAVE", Clave.Trim())
            sqlComm.Parameters.Add("@ANIO", Anio)
            sqlComm.Parameters.Add("@AGUINALDO", Aguinaldo)
            sqlComm.Parameters.Add("@VACACIONES", Vacaciones)
            sqlComm.Parameters.Add("@PRIMAVAC", PrimaVac)
            sqlComm.Parameters.Add("@PORCEXTRA", PorcExtra)
            sqlComm.Parameters.Add("@PORCEXTRADIA", PorcExtraDia)
            sqlComm.Parameters.Add("@FACTOR", Factor)
            sqlComm.Parameters.Add("@USUARIO", Usuario.Trim())
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("ActualizaFactoresIntegracionDetalle : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Company-level counterpart of ActualizaFactoresIntegracionDetalle that also sends Variable
    ''' and ImporteAnual. The procedure it calls ends in DetalleEmpresa_, not DetallePorEmpresa_, so
    ''' searching by the function name will not find it.
    ''' </summary>
    Public Shared Function ActualizaFactoresIntegracionDetallePorEmpresa(Clave As String, Anio As Integer, Aguinaldo As Integer, Vacaciones As Integer, PrimaVac As Double, PorcExtra As Double, PorcExtraDia As Double, Factor As Double, Usuario As String, CveEmpresa As String, Variable As Double, ImporteAnual As Double) As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim sqlDA As SqlDataAdapter
        Dim dtsReturn As DataTable = New DataTable()
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_ActualizaFactoresIntegracionDetalleEmpresa_"
                }
            sqlComm.Parameters.Add("@CLAVE", Clave.Trim())
            sqlComm.Parameters.Add("@ANIO", Anio)
            sqlComm.Parameters.Add("@AGUINALDO", Aguinaldo)
            sqlComm.Parameters.Add("@VACACIONES", Vacaciones)
            sqlComm.Parameters.Add("@PRIMAVAC", PrimaVac)
            sqlComm.Parameters.Add("@PORCEXTRA", PorcExtra)
            sqlComm.Parameters.Add("@PORCEXTRADIA", PorcExtraDia)
            ' Variable and ImporteAnual are added before @FACTOR although they come last in the
            ' signature, which name binding makes irrelevant. Callers still pass them
            ' positionally, though, and swapping two Double arguments at a call site compiles
            ' without complaint.
            sqlComm.Parameters.Add("@VARIABLE", Variable)
            sqlComm.Parameters.Add("@IMPORTEANUAL", ImporteAnual)
            sqlComm.Parameters.Add("@FACTOR", Factor)
            sqlComm.Parameters.Add("@USUARIO", Usuario.Trim())
            sqlComm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("ActualizaFactoresIntegracionDetallePorEmpresa : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    Public Shared Function CreaFactoresIntegracion(ClaveEmpresa As String, Clave As String, Usuario As String, integra As String) As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_CreaFactoresIntegracion_"
            }
            sqlComm.Parameters.Add("@CLAVEEMPRESA", ClaveEmpresa.Trim())
            sqlComm.Parameters.Add("@CLAVE", Clave.Trim())
            sqlComm.Parameters.Add("@INTEGRA", integra.Trim())
            sqlComm.Parameters.Add("@USUARIO", Usuario.Trim())
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("CreaFactoresIntegracion : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Parameterless read through sp_CLS_CATALOGOS_GetCatalogoConceptos_. Its error label is the
    ''' only one in this class that carries the class name as a prefix.
    ''' </summary>
    Public Shared Function GetCatalogoConceptos() As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try

            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoConceptos_"
                }
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetCatalogoConceptos : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Parameterless read through sp_CLS_CATALOGOS_GetCatalogoEstados_, returning the procedure's
    ''' first result set.
    ''' </summary>
    Public Shared Function GetCatalogoEstados() As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoEstados_"
                }
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("GetCatalogoEstados : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoEstados2() As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CAT_GetEntidadesFed_"
            }
            sqlComm.Parameters.Add("@CLAVE_ENTIDAD", "")
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("GetCatalogoEstados : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Parameterless read through sp_CLS_CATALOGOS_GetCatalogoEscolaridad_. As with the other
    ''' reads, a failure yields Nothing rather than an empty table.
    ''' </summary>
    Public Shared Function GetCatalogoEscolaridad() As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoEscolaridad_"
                }
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("GetCatalogoEscolaridad : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Parameterless read through sp_CLS_CATALOGOS_GetCatalogoCarreras_, following the same open,
    ''' fill, return and cleanup order.
    ''' </summary>
    Public Shared Function GetCatalogoCarreras() As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoCarreras_"
                }
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("GetCatalogoCarreras : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Parameterless read through sp_CLS_CATALOGOS_GetCatalogoCompanias_. Each call opens its own
    ''' connection, so repeated calls do not share or reuse a table.
    ''' </summary>
    Public Shared Function GetCatalogoCompanias() As DataTable
        Dim sqlConn As SqlConnection
        Dim sqlComm As SqlCommand
        Dim dtsReturn As DataTable = New DataTable()
        Dim sqlDA As SqlDataAdapter
        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            sqlComm = New SqlCommand With {
                .Connection = sqlConn, ' Add the connection
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_CATALOGOS_GetCatalogoCompanias_"
                }
            sqlDA = New SqlDataAdapter(sqlComm)
            sqlDA.Fill(dtsReturn)
            Return dtsReturn
        Catch ex As Exception
            MessageBox.Show("GetCatalogoCompanias : " + ex.Message)
        Finally
            sqlConn?.Close()
            sqlComm?.Dispose()
            dtsReturn.Dispose()
            sqlDA?.Dispose()
            sqlConn?.Dispose()
        End Try
    End Function
End Class
End Namespace
