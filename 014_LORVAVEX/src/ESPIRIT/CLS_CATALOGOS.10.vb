' Reads lookup catalogs and a few report datasets from SQL Server for the application's screens,
' with one shared function per stored procedure. Every function follows the same path: it opens a
' fresh connection from MOD_GLOBAL.gCONFIG.CONN_STRING_SIST, builds a stored-procedure command
' with trimmed string or boxed numeric parameters, fills a DataTable through a SqlDataAdapter, and
' returns the result. No state is kept between calls, so the functions can be called in any order.
' On any exception the error is shown in a message box tagged with a method name, and the function
' ends without a Return, so callers get Nothing, or 0 from the Double-returning function.
Imports System.Data.SqlClient
Imports ConsoftData.Data
Imports Procnasa.CORE

Namespace ESPIRIT
Partial Public Class CLS_CATALOGOS

#Region " METODOS Y FUNCIONES "
    ''' <summary>
    ''' Objtetine la lista de Motivos de Baja  ACTIVO
    ''' </summary>
    ''' <param name="CveCompania">Clave de la compañia</param>
    Public Shared Function GetCatalogoMotivoBaja2(ByVal CveCompania As String) As DataTable
        ' These are declared without values so the Finally block can test them with ?. when an
        ' earlier step throws before they are assigned. For example, if New SqlConnection rejects
        ' the connection string, cn, cms and dta all stay Nothing.
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        ' The table is created at declaration, unlike the ADO.NET objects, so it exists even when
        ' the connection step fails.
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            ' The connection is opened here rather than left to Fill. Because of that, Fill leaves
            ' it open afterwards, and the Finally block is what closes it.
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            ' CommandTimeout is measured in seconds. The same value is used by every command in
            ' this class.
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "sp_CAT_GetTiposBaja_"
            ' Trim removes surrounding spaces so padded keys still match. If CveCompania is
            ' Nothing, Trim throws, the Catch shows the message, and the caller receives Nothing.
            cms.Parameters.Add("@CLAVE_COMPANIA", CveCompania.Trim)
            ' The type filter is always sent as an empty string, so only the company key changes
            ' between calls.
            cms.Parameters.Add("@CLAVE_TIPO", "")

            ' The adapter uses cms as its select command. No insert, update or delete commands are
            ' set, so changes to the returned table are not written back through it.
            dta = New SqlDataAdapter(cms)

            ' Fill creates one column per result-set column and one row per returned row. An empty
            ' result still produces a table with columns and zero rows, and that table is
            ' returned.
            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            ' The message box takes the place of rethrowing, so the caller never sees the
            ' exception. Execution then leaves the Try without reaching Return, and VB returns
            ' Nothing, so callers must check for Nothing before binding the result.
            MessageBox.Show("GetCatalogoMotivoBaja : " & ex.Message)
        Finally
            ' Close runs before the Dispose calls. The ?. operators skip any object that was never
            ' created because the failure happened earlier in the Try block.
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Objtiene la Lista de clasificaciones de  Bajas
    ''' </summary>
    Public Shared Function GetCatalogoClasificacionBaja() As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            ' No parameters are sent, unlike GetCatalogoClasificacionBaja2, so this list cannot be
            ' narrowed by company or type from here.
            cms.CommandText = "sp_CLS_CATALOGOS_GetCatalogoClasificacionBajas_"
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            ' This follows the same failure rule as the other readers: a message box is shown and
            ' Nothing is returned.
            MessageBox.Show("GetCatalogoClasificacionBaja : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Obtiene la Clasificacion de Bajas  ACTIVAS
    ''' </summary>
    ''' <param name="CveTipoBaja">Clave de Tipo de baja</param>
    Public Shared Function GetCatalogoClasificacionBaja2(ByVal CveEmpresa As String, ByVal CveTipoBaja As String) As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            ' Parameters are matched by name, so their order below does not have to match the
            ' procedure's declaration.
            cms.CommandText = "sp_CAT_GetClasificacionBajas_"
            cms.Parameters.Add("@CLAVE_TIPO", CveTipoBaja.Trim)
            ' The classification key is always sent empty, which leaves the type and company keys
            ' as the only values that vary. Both of those are trimmed, so a Nothing in either one
            ' ends in the Catch.
            cms.Parameters.Add("@CLAVE_CLASIFICACION", "")
            cms.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("GetCatalogoClasificacionBaja : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Performs a parameterless read of the procedure named below and returns its rows unchanged.
    ''' After showing a message on failure, it returns Nothing.
    ''' </summary>
    Public Shared Function GetCatalogoTiposTrabajador() As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            ' Nothing is added to cms.Parameters, so the procedure must accept a call with no
            ' arguments.
            cms.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposTrabajador_"
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposTrabajador : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Performs a parameterless catalog read that shares the connect, fill and clean-up sequence of
    ''' the other readers.
    ''' </summary>
    Public Shared Function GetCatalogoLiquidaciones() As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "sp_CLS_CATALOGOS_GetCatalogoLiquidaciones_"
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            ' The message prefix includes the class name, which helps tell this failure apart from
            ' those of same-named functions elsewhere.
            MessageBox.Show("CLS_CATALOGOS.GetCatalogoLiquidaciones : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Performs a parameterless read whose procedure name has a different prefix from the
    ''' surrounding catalog procedures. The calling pattern is unchanged.
    ''' </summary>
    Public Shared Function GetCatalogoTiposDeFiniquitos() As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "sp_FIN_CATALOGOS_GetTiposFiniquitos_"
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetCatalogoTiposDeFiniquitos : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Performs a parameterless read of a single catalog. An empty result comes back as a zero-row
    ''' table, not as Nothing.
    ''' </summary>
    Public Shared Function GetCatalogoCausasRenuncia() As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "sp_CLS_CATALOGOS_GetCatalogoCausasRenuncia_"
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetCatalogoCausasRenuncia_ : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads the catalog with no company filter. GetCatalogoSupervisoresEmp reads it filtered by
    ''' company key.
    ''' </summary>
    Public Shared Function GetCatalogoSupervisores() As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "sp_CLS_CATALOGOS_GetCatalogoSupervisores_"
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetCatalogoSupervisores : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' This is the company-filtered counterpart of GetCatalogoSupervisores. It calls a separate
    ''' procedure rather than passing an optional parameter.
    ''' </summary>
    Public Shared Function GetCatalogoSupervisoresEmp(ByVal Empresa As String) As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "sp_CLS_CATALOGOS_GetCatalogoSupervisoresEmp_"
            ' Empresa is trimmed before it is sent. A Nothing value throws inside the Try, so the
            ' caller gets Nothing rather than an unfiltered list.
            cms.Parameters.Add("@CVEEMPRESA", Empresa.Trim)
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetCatalogoSupervisoresEmp : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Performs a parameterless catalog read and returns whatever rows the procedure produces.
    ''' </summary>
    Public Shared Function GetCatalogoTiposPago() As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposPago_"
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetCatalogoTiposPago : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Performs a parameterless catalog read. The error tag below names this class and method.
    ''' </summary>
    Public Shared Function GetCatalogoBancosSAT() As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "sp_CAT_GetCatalogoBancosSAT_"
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetCatalogoBancosSAT : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends three trimmed keys: company, department and position. If any one of them is Nothing,
    ''' the call ends in the Catch before the query runs.
    ''' </summary>
    Public Shared Function GetCatPuestosJerarquicos(ByVal ClaveEmp As String, ByVal ClaveDepto As String, ByVal ClavePuesto As String) As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            ' The three parameter names must match the procedure's declared names exactly, because
            ' they are bound by name.
            cms.CommandText = "sp_CAT_GetPuestosJerarquicos_"
            cms.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            cms.Parameters.Add("@CLAVE_DEPTO", ClaveDepto.Trim)
            cms.Parameters.Add("@CLAVE_PUESTO", ClavePuesto.Trim)

            dta = New SqlDataAdapter(cms)
            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatPuestosJerarquicos : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Tabla con datos de puestos para imprimir lista
    ''' </summary>
    Public Shared Function GetCatPuestosUnicoJerarquicos(ByVal ClaveEmp As String, ByVal ClavePuesto As String) As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            ' Unlike GetCatPuestosJerarquicos, only the company and position keys are sent, and no
            ' department key is included.
            cms.CommandText = "sp_CAT_GetPuestosUnicosJerarquicos_"
            cms.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            cms.Parameters.Add("@CLAVE_PUESTO", ClavePuesto.Trim)

            dta = New SqlDataAdapter(cms)
            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatPuestosUnicoJerarquicos : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Obtiene el salario mínimo actual para los puestos.
    ''' </summary>
    Public Shared Function GetSalarioMinimoPuestos() As Double
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        ' Only the first row is read. Any further rows the procedure returns are ignored.
        Dim R As DataRow
        Dim Tabla As New DataTable
        ' The value starts at 0 and is assigned only when a row exists. An empty result therefore
        ' returns 0.
        Dim SalMinimo As Double

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "sp_GetSalarioMinimoPuestos_"
            dta = New SqlDataAdapter(cms)
            dta.Fill(Tabla)
            ' The table was created with New, so this check passes. The row count check below is
            ' what guards the Rows(0) access.
            If Not Tabla Is Nothing Then
                If Tabla.Rows.Count > 0 Then
                    R = Tabla.Rows(0)
                    ' IIf evaluates both branches before it chooses one, which is harmless here
                    ' because both are plain reads. DBNull maps to 0, and CDbl converts the boxed
                    ' value, so a stored 123.45 comes back as 123.45. A missing SALARIO_MINIMO
                    ' column throws and lands in the Catch.
                    SalMinimo = CDbl(IIf(Not IsDBNull(R.Item("SALARIO_MINIMO")), R.Item("SALARIO_MINIMO"), 0))
                End If
            End If
            ' On an exception no Return executes, so the Double default of 0 is returned. That
            ' result cannot be told apart from a stored zero or an empty result.
            Return SalMinimo
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetSalarioMinimoPuestos : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads rows for a company key together with an integer operation selector. Which rows each
    ''' selector value yields is decided by the procedure.
    ''' </summary>
    Public Shared Function GetFirmasByEmpresa(ByVal CveEmp As String, ByVal Opera As Integer) As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "sp_GetFirmasByEmpresa_"
            cms.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            ' CObj gives the argument the type Object, so the (String, Object) overload of
            ' Parameters.Add receives the integer as the parameter's value.
            cms.Parameters.Add("@OPERACION", CObj(Opera))
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("GetFirmasByEmpresa : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Despite the Crea prefix, the function returns the procedure's result set as a DataTable,
    ''' exactly as the catalog readers do.
    ''' </summary>
    Public Shared Function CreaTempTbchecaListaAsis(ByVal CveEmp As String, ByVal FecIni As Date, ByVal FecFin As Date) As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "sp_REL_CreaTempTbchecaListaAsis_"
            cms.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            ' Dates are sent as DateTime values with their time part. Nothing here truncates them
            ' to whole days or checks that FecIni is not later than FecFin.
            cms.Parameters.Add("@fecha_inicial", FecIni)
            cms.Parameters.Add("@fecha_final", FecFin)
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("CreaTempTbchecaListaAsis : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Filters by payroll type, company key and exercise year. The two strings are trimmed and the
    ''' year is boxed.
    ''' </summary>
    Public Shared Function GetPeriodosNominaVSNorberiaByEjercicio(ByVal TipoNomina As String, ByVal CveEmpresa As String, ByVal Ejercicio As Integer) As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "sp_GetPeriodosNominaVSNorberiaByEjercicio_"
            cms.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            cms.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            ' The year is sent as an integer, such as 2024, through the Object overload, like the
            ' other numeric parameters in this class.
            cms.Parameters.Add("@EJERCICIO", CObj(Ejercicio))
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("GetPeriodosNominaVSNorberiaByEjercicio : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Performs a parameterless read of the available exercises. GetEjerciciosAcumuladosNorberia
    ''' adds an operation selector to the same kind of read.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumulados() As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            ' No parameters are sent, so every call runs the same query, and repeated calls differ
            ' only if the underlying data changes.
            cms.CommandText = "sp_GetEjerciciosAcumulados_"
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("GetEjerciciosAcumulados : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Passes a single integer selector to its procedure. The function adds no validation or range
    ''' check of its own.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumuladosNorberia(ByVal Operacion As Integer) As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            cms.CommandText = "sp_GetEjerciciosAcumuladosNorberia_"
            ' Operacion is boxed with CObj so it reaches the Object overload as the parameter's
            ' value.
            cms.Parameters.Add("@Operacion", CObj(Operacion))
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("GetEjerciciosAcumuladosNorberia : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Performs a parameterless read of the month list. It returns Nothing on failure, like the
    ''' other readers.
    ''' </summary>
    Public Shared Function GetMeses() As DataTable
        Dim cn As SqlConnection
        Dim cms As SqlCommand
        Dim dta As SqlDataAdapter
        Dim Tabla As New DataTable

        Try
            cn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cms = New SqlCommand
            cms.Connection = cn
            cms.CommandTimeout = 30000
            cms.CommandType = CommandType.StoredProcedure
            ' The procedure supplies the month rows, so their order and column names come from the
            ' database, not from this code.
            cms.CommandText = "sp_GetMeses_"
            dta = New SqlDataAdapter(cms)

            dta.Fill(Tabla)
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("GetMeses : " & ex.Message)
        Finally
            cn?.Close()
            cms?.Dispose()
            Tabla.Dispose()
            dta?.Dispose()
            cn?.Dispose()
        End Try
    End Function

#End Region

End Class
End Namespace
