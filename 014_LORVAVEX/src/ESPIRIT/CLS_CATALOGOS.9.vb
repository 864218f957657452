' Loads reference catalogs from the system database by running stored procedures, and each shared
' function returns the result as a DataTable. Every function repeats the same steps. It opens a
' new SqlConnection with the connection string in MOD_GLOBAL.gCONFIG.CONN_STRING_SIST, runs one
' stored procedure, fills a new DataTable through a SqlDataAdapter and releases the ADO.NET
' objects in Finally. Some procedures also get a company key with its surrounding spaces trimmed.
' The calls share no state beyond that global connection string, so they can run in any order. On
' any exception the error text is shown in a message box and the function returns Nothing instead
' of a table, so callers must test for Nothing.
Option Explicit On
Imports System.Data.SqlClient
Namespace ESPIRIT
Partial Public Class CLS_CATALOGOS

#Region "Catálogos"

    ''' <summary>
    ''' Runs sp_CLS_CATALOGOS_GetCatalogoContratos_ with no parameters. The returned columns and
    ''' rows are exactly what the procedure produces, so any caller that binds by column name
    ''' depends on that procedure's result shape.
    ''' </summary>
    Public Shared Function GetCatalogoContratos() As DataTable
        ' The three ADO.NET locals start as Nothing and are set one at a time inside Try. If an
        ' earlier step throws, the later ones are still Nothing, which is why Finally tests each
        ' of them before calling Close or Dispose.
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            ' If the global connection string is malformed, the constructor throws and oConn stays
            ' Nothing. Finally then skips both Close and Dispose on it, and the caller gets
            ' Nothing.
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            ' CommandTimeout is measured in seconds, so 30000 lets one procedure call run 500
            ' minutes (30000 / 60), about 8 hours 20 minutes, before the client stops waiting.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoContratos_"
            da = New SqlDataAdapter(cmd)
            ' Fill runs the command and adds the result set's rows to dt. The connection was
            ' opened explicitly beforehand, so Fill leaves it open, and Finally is what closes it.
            da.Fill(dt)
            ' Assigning to the function name sets the return value. When an exception skips this
            ' line, the function ends without an assignment and returns Nothing.
            GetCatalogoContratos = dt
        Catch ex As Exception
            ' The exception is shown to the user and swallowed here, so nothing propagates to the
            ' caller. Only this function's message text carries the CLS_CATALOGOS class prefix.
            MessageBox.Show("CLS_CATALOGOS.GetCatalogoContratos : " & ex.Message)
        Finally
            ' Close runs before the disposals on every path, success or failure, and it does no
            ' harm when Open never succeeded.
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            ' The connection is disposed last, after the command and adapter that referenced it
            ' have been released.
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same steps as GetCatalogoContratos, calling sp_CLS_CATALOGOS_GetCatalogoTipoDocumentos_ with
    ''' no parameters. On error the message shows only the method name.
    ''' </summary>
    Public Shared Function GetCatalogoTipoDocumentos() As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTipoDocumentos_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoTipoDocumentos = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTipoDocumentos : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the unfiltered output of sp_CLS_CATALOGOS_GetCatalogoRegistrosPatronales_.
    ''' GetCatalogoRegistrosPatronalesByEmpresa is the variant that passes a company key to a
    ''' separate procedure.
    ''' </summary>
    Public Shared Function GetCatalogoRegistrosPatronales() As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable
        Dim col As DataColumn
        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoRegistrosPatronales_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoRegistrosPatronales = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoRegistrosPatronales : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoRegistrosPatronalesByEmpresa(ByVal CveEmp As String) As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable
        Dim col As DataColumn
        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoRegistrosPatronalesByEmpresa_"
            ' Trim strips leading and trailing whitespace, so " 001 " is sent as "001". A Nothing
            ' key makes Trim throw NullReferenceException, which Catch turns into a message box
            ' and a Nothing result. Add(name, value) infers the SQL type from the String value.
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoRegistrosPatronalesByEmpresa = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoRegistrosPatronalesByEmpresa : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The method name says Relacion, but the procedure it runs is
    ''' sp_CLS_CATALOGOS_GetCatalogoDepartamentoPuesto_. When tracing this call to the database,
    ''' search by the procedure name rather than the method name.
    ''' </summary>
    Public Shared Function GetRelacionDepartamentoPuesto() As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoDepartamentoPuesto_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetRelacionDepartamentoPuesto = dt
        Catch ex As Exception
            MessageBox.Show("GetRelacionDepartamentoPuesto : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs sp_CLS_CATALOGOS_GetCatalogoRamasImss_. The procedure name is plural where the method
    ''' name is singular, so the two don't match word for word.
    ''' </summary>
    Public Shared Function GetCatalogoRamaImss() As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoRamasImss_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoRamaImss = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoRamaImss : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs sp_CLS_CATALOGOS_GetCatalogoRiesgoTrabajo_. Here the procedure name is singular where
    ''' the method name is plural.
    ''' </summary>
    Public Shared Function GetCatalogoRiesgosTrabajo() As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoRiesgoTrabajo_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoRiesgosTrabajo = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoRiesgosTrabajo : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Parameterless load of sp_CLS_CATALOGOS_GetCatalogoSecuelasIncapacidad_. It follows the same
    ''' open, fill and release steps and returns the same Nothing on error as the functions above.
    ''' </summary>
    Public Shared Function GetCatalogoSecuelasIncapacidad() As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoSecuelasIncapacidad_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoSecuelasIncapacidad = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoSecuelasIncapacidad : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()

        End Try
    End Function

    Public Shared Function GetCatalogoTiposIntegracionByEmpresa(ByVal CveEmpresa As String) As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposIntegracionByEmpresa_"
            ' The trim happens on the client side before the value is bound, so the procedure
            ' never sees surrounding spaces the caller may have typed.
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoTiposIntegracionByEmpresa = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposIntegracionByEmpresa : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoTiposFactoresByEmpresa(ByVal CveEmpresa As String) As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposFactoresByEmpresa_"
            ' A Nothing CveEmpresa fails here, before any command runs, because Trim is called on
            ' it. The connection is already open at that point, and Finally still closes it.
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoTiposFactoresByEmpresa = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposFactoresByEmpresa : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()

        End Try
    End Function

    ''' <summary>
    ''' Unfiltered counterpart of GetCatalogoTiposIntegracionByEmpresa. It calls a separate
    ''' procedure with no parameters instead of passing an empty key to the filtered one.
    ''' </summary>
    Public Shared Function GetCatalogoTiposIntegracion() As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposIntegracion_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoTiposIntegracion = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposIntegracion : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()

        End Try
    End Function

    ''' <summary>
    ''' Unfiltered load from sp_CLS_CATALOGOS_GetCatalogoCambioPuesto_. The company-filtered rows
    ''' come from GetCatalogoCambioPuestoByEmpresa below.
    ''' </summary>
    Public Shared Function GetCatalogoCambioPuesto() As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoCambioPuesto_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoCambioPuesto = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoCambioPuesto : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoCambioPuestoByEmpresa(ByVal CveEmpresa As String) As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoCambioPuestoByEmpresa_"
            ' The parameter name must match the procedure's declaration exactly. If it is renamed
            ' on one side only, the call throws, and the user sees a message box with the SQL
            ' error text.
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoCambioPuestoByEmpresa = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoCambioPuestoByEmpresa : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Parameterless load from sp_CLS_CATALOGOS_GetCatalogoTiposNomina_.
    ''' GetCatalogoTiposNominaByEmpresa is the company-filtered variant.
    ''' </summary>
    Public Shared Function GetCatalogoTiposNomina() As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposNomina_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoTiposNomina = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposNomina : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoTiposNominaByEmpresa(ByVal CveEmpresa As String) As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposNominaByEmpresa_"
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoTiposNominaByEmpresa = dt
        Catch ex As Exception
            ' The message label reads GetCatalogoTiposNomina, the same label the unfiltered
            ' function shows. The message text alone therefore doesn't tell which of the two
            ' failed.
            MessageBox.Show("GetCatalogoTiposNomina : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The method name has Tipo, but the procedure it runs is
    ''' sp_CLS_CATALOGOS_GetCatalogoAusentismos_, with no parameters.
    ''' </summary>
    Public Shared Function GetCatalogoTipoAusentismos() As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoAusentismos_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoTipoAusentismos = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTipoAusentismos : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoTipoAusentismosEmpresa(ByVal CveEmpresa As String) As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoAusentismosEmpresa_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoTipoAusentismosEmpresa = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTipoAusentismosEmpresa : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Identical to GetCatalogoTipoAusentismosEmpresa except for the procedure name. Which rows
    ''' differ for PTU is decided entirely inside
    ''' sp_CLS_CATALOGOS_GetCatalogoAusentismosEmpresaByPTU_.
    ''' </summary>
    Public Shared Function GetCatalogoTipoAusentismosEmpresaByPTU(ByVal CveEmpresa As String) As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoAusentismosEmpresaByPTU_"
            ' Same @CVEEMPRESA name as the other absence-type functions that take a company key,
            ' so all three can be called with the same key value.
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoTipoAusentismosEmpresaByPTU = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTipoAusentismosEmpresaByPTU : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Third variant of the company-filtered absence catalog, calling
    ''' sp_CLS_CATALOGOS_GetCatalogoAusentismosEmpresaByVariable_. The filtering rule lives in that
    ''' procedure, not in this code.
    ''' </summary>
    Public Shared Function GetCatalogoTipoAusentismosEmpresaByVariable(ByVal CveEmpresa As String) As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoAusentismosEmpresaByVariable_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoTipoAusentismosEmpresaByVariable = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTipoAusentismosEmpresaByVariable : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Parameterless load from sp_CLS_CATALOGOS_GetCatalogoMotivosBaja_, which is plural where the
    ''' method name is singular. Like every function here, it returns Nothing after showing a
    ''' message box if anything in Try throws.
    ''' </summary>
    Public Shared Function GetCatalogoMotivoBaja() As DataTable
        Dim oConn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable

        Try
            oConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            cmd = New SqlCommand
            cmd.Connection = oConn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoMotivosBaja_"
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            GetCatalogoMotivoBaja = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoMotivoBaja : " & ex.Message)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            ' Every function here disposes the same local table it assigned as its return value.
            ' Any change to this release block should be applied to all of them consistently.
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function
#End Region
End Class
End Namespace
