' Sends one record at a time into SQL Server stored procedures through the Importa methods, and
' reads rows back as a DataTable through the Exporta methods. Every method takes its input from
' members of the partial class that the caller must set first, opens its own connection from
' gCONFIG.CONN_STRING_SIST, runs a single stored procedure, and releases the connection, command
' and adapter in Finally. Each Importa method returns False when the procedure ran and True after
' any exception, once a message box naming the record number in _linea has been dismissed. No
' connection is kept between calls, so the methods can run in any order, but members keep whatever
' values earlier calls or records left in them.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.REPRH
Imports LORVAVEX.ESPIRIT.SGIDT
Imports ESPIRIT
Imports System.Windows.Forms

Namespace ESPIRIT.REPRH
Partial Public Class CLS_CATALOGOS

#Region "Variables"

#End Region

#Region "Function Integracion"

    Public Function ImportaCatEmpresas() As Boolean

        Dim oConnection As SqlConnection
        Dim oSqlCommand As SqlCommand
        Dim oSqlDataAdapter As SqlDataAdapter
        Dim dt As New DataTable

        Try
            ' A new connection per call means a failed record leaves no open state behind for the
            ' next one.
            oConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConnection.Open()

            oSqlCommand = New SqlCommand
            oSqlCommand.Connection = oConnection
            oSqlCommand.CommandType = CommandType.StoredProcedure
            ' CommandTimeout is in seconds, so 30000 allows a single call to run for about 8 hours
            ' 20 minutes before SqlClient gives up.
            oSqlCommand.CommandTimeout = 30000

            oSqlCommand.CommandText = "sp_IMP_CatalogoEmpresas_"

            ' Parameters.Add with a name and a value infers the SQL type from the value, so every
            ' trimmed member here goes in as a string parameter.
            oSqlCommand.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim())
            oSqlCommand.Parameters.Add("@DESCRIPCION", _Descripcion.Trim())
            oSqlCommand.Parameters.Add("@RFC", _Rfc.Trim())
            oSqlCommand.Parameters.Add("@CALLE", _Calle.Trim())
            oSqlCommand.Parameters.Add("@COLONIA", _Colonia.Trim())
            oSqlCommand.Parameters.Add("@POBLACION", _Poblacion.Trim())
            oSqlCommand.Parameters.Add("@MUNICIPIO", _Municipio.Trim())
            oSqlCommand.Parameters.Add("@ESTADO", _Estado.Trim())
            oSqlCommand.Parameters.Add("@CP", _Cp.Trim())
            oSqlCommand.Parameters.Add("@TELEFONO1", _Telefono1.Trim())
            oSqlCommand.Parameters.Add("@TELEFONO2", _Telefono2.Trim())
            oSqlCommand.Parameters.Add("@TELEFONO3", _Telefono3.Trim())
            oSqlCommand.Parameters.Add("@REPRESENTANTE", _Representante.Trim())
            oSqlCommand.Parameters.Add("@OCUPACION", _Ocupacion.Trim())
            ' These four registration parameters get constant values rather than members, so
            ' whatever the caller sets elsewhere never reaches them through this method.
            oSqlCommand.Parameters.Add("@REGFONACOT", "")
            oSqlCommand.Parameters.Add("@REGINFONAVIT", "")
            oSqlCommand.Parameters.Add("@REGSIEM", "")
            oSqlCommand.Parameters.Add("@REGESTATAL", "")
            oSqlCommand.Parameters.Add("@CVEPERFIL", _CvePerfil.Trim())
            oSqlCommand.Parameters.Add("@DESPERFIL", _DesPerfil.Trim())
            ' The user recorded for the write is this fixed literal, not anything supplied by the
            ' caller.
            oSqlCommand.Parameters.Add("@USUARIO", "LORVAVEX")
            oSqlCommand.Parameters.Add("@CVEBANCO", _CveBanco.Trim())
            oSqlCommand.Parameters.Add("@CVEGRUPO", _CveGrupo.Trim())
            oSqlCommand.Parameters.Add("@OPERACION", _Operacion.Trim())

            ' Fill is what actually executes the procedure; any rows it returns land in dt and are
            ' discarded, since only success or failure is reported.
            oSqlDataAdapter = New SqlDataAdapter(oSqlCommand)
            oSqlDataAdapter.Fill(dt)

            ' False signals success under this method's convention, and True signals failure.
            Return False

        Catch ex As Exception

            ' Format with "#,##0" adds group separators, so a _linea of 12345 shows as 12,345 in
            ' the current culture; MessageBox.Show is modal and blocks this thread until the user
            ' closes it.
            MessageBox.Show("ImportaCatEmpresas : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True

        Finally
            ' The null-conditional calls matter because Finally also runs when Open or an earlier
            ' step throws, at which point the command and adapter were never assigned and are
            ' still Nothing.
            oConnection?.Close()
            oSqlCommand?.Dispose()
            dt.Dispose()
            oSqlDataAdapter?.Dispose()

            ' Dispose runs after Close, so the connection is released whether or not it was ever
            ' opened.
            oConnection?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Writes an employer registration to sp_IMP_CatalogoRegPatronales_, keyed by _CveRegPatronal;
    ''' unlike the company import it sends no company key. It reads the same address, phone and
    ''' representative members as ImportaCatEmpresas, so a caller that loads both kinds of record
    ''' must refresh those members for each record or stale values carry over.
    ''' </summary>
    Public Function ImportaCatRegPatronal() As Boolean

        Dim oConnection As SqlConnection
        Dim oSqlCommand As SqlCommand
        Dim oSqlDataAdapter As SqlDataAdapter
        Dim dt As New DataTable

        Try
            oConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConnection.Open()

            oSqlCommand = New SqlCommand
            oSqlCommand.Connection = oConnection
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandTimeout = 30000

            oSqlCommand.CommandText = "sp_IMP_CatalogoRegPatronales_"

            ' A Nothing in _CveRegPatronal or any other trimmed member raises an exception here,
            ' which reaches the Catch and is reported against the current _linea.
            oSqlCommand.Parameters.Add("@CLAVE_REGPAT", _CveRegPatronal.Trim())
            oSqlCommand.Parameters.Add("@DESCRIPCION", _Descripcion.Trim())
            oSqlCommand.Parameters.Add("@ACTIVIDAD", _Actividad.Trim())
            oSqlCommand.Parameters.Add("@CALLE", _Calle.Trim())
            oSqlCommand.Parameters.Add("@COLONIA", _Colonia.Trim())
            oSqlCommand.Parameters.Add("@POBLACION", _Poblacion.Trim())
            oSqlCommand.Parameters.Add("@MUNICIPIO", _Municipio.Trim())
            oSqlCommand.Parameters.Add("@ESTADO", _Estado.Trim())
            oSqlCommand.Parameters.Add("@CP", _Cp.Trim())
            oSqlCommand.Parameters.Add("@TELEFONO1", _Telefono1.Trim())
            oSqlCommand.Parameters.Add("@TELEFONO2", _Telefono2.Trim())
            oSqlCommand.Parameters.Add("@TELEFONO3", _Telefono3.Trim())
            oSqlCommand.Parameters.Add("@REPRESENTANTE", _Representante.Trim())
            oSqlCommand.Parameters.Add("@OCUPACION", _Ocupacion.Trim())
            ' The guide, zone, class and risk values travel as trimmed text like the rest, with no
            ' conversion in this method.
            oSqlCommand.Parameters.Add("@GUIA", _Guia.Trim())
            oSqlCommand.Parameters.Add("@ZONA", _Zona.Trim())
            oSqlCommand.Parameters.Add("@CLASE", _Clase.Trim())
            oSqlCommand.Parameters.Add("@RIESGO", _Riesgo.Trim())
            ' Same fixed user literal as the company import.
            oSqlCommand.Parameters.Add("@USUARIO", "LORVAVEX")
            oSqlCommand.Parameters.Add("@OPERACION", _Operacion.Trim())

            oSqlDataAdapter = New SqlDataAdapter(oSqlCommand)
            oSqlDataAdapter.Fill(dt)

            Return False

        Catch ex As Exception
            MessageBox.Show("ImportaCatRegPatronal : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True

        Finally
            oConnection?.Close()
            oSqlCommand?.Dispose()
            dt.Dispose()
            oSqlDataAdapter?.Dispose()

            oConnection?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Writes a branch to sp_IMP_CatalogoSucursales_, sending both _CveRegPatronal and _CveEmpresa
    ''' alongside _CveSucursal, so all three members must hold the keys for the current record. It
    ''' is the widest import here, adding a second representative and occupation, the trade name,
    ''' the manager, the form and a sub-key.
    ''' </summary>
    Public Function ImportaCatSucursales() As Boolean

        Dim oConnection As SqlConnection
        Dim oSqlCommand As SqlCommand
        Dim oSqlDataAdapter As SqlDataAdapter
        Dim dt As New DataTable

        Try
            oConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConnection.Open()

            oSqlCommand = New SqlCommand
            oSqlCommand.Connection = oConnection
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandTimeout = 30000

            oSqlCommand.CommandText = "sp_IMP_CatalogoSucursales_"

            oSqlCommand.Parameters.Add("@REGPAT", _CveRegPatronal.Trim())
            oSqlCommand.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim())
            oSqlCommand.Parameters.Add("@CLAVE_SUCURSAL", _CveSucursal.Trim())
            oSqlCommand.Parameters.Add("@DESCRIPCION", _Descripcion.Trim())
            oSqlCommand.Parameters.Add("@CALLE", _Calle.Trim())
            oSqlCommand.Parameters.Add("@NUMERO", _Numero.Trim())
            oSqlCommand.Parameters.Add("@COLONIA", _Colonia.Trim())
            oSqlCommand.Parameters.Add("@POBLACION", _Poblacion.Trim())
            oSqlCommand.Parameters.Add("@MUNICIPIO", _Municipio.Trim())
            oSqlCommand.Parameters.Add("@ESTADO", _Estado.Trim())
            oSqlCommand.Parameters.Add("@CP", _Cp.Trim())
            oSqlCommand.Parameters.Add("@TELEFONO1", _Telefono1.Trim())
            oSqlCommand.Parameters.Add("@TELEFONO2", _Telefono2.Trim())
            oSqlCommand.Parameters.Add("@TELEFONO3", _Telefono3.Trim())
            oSqlCommand.Parameters.Add("@NOMCOMERCIAL", _NomComercial.Trim())
            oSqlCommand.Parameters.Add("@GERENTE", _Gerente.Trim())
            oSqlCommand.Parameters.Add("@REPRESENTANTE", _Representante.Trim())
            oSqlCommand.Parameters.Add("@OCUPACION", _Ocupacion.Trim())
            oSqlCommand.Parameters.Add("@REPRESENTANTE2", _Representante2.Trim())
            oSqlCommand.Parameters.Add("@OCUPACION2", _Ocupacion2.Trim())
            oSqlCommand.Parameters.Add("@CUENTA", _Cuenta.Trim())
            oSqlCommand.Parameters.Add("@SUBCLAVE", _SubCveEmpresa.Trim())
            oSqlCommand.Parameters.Add("@FORMULARIO", _formulario.Trim())
            ' These four members are passed without Trim, so their runtime type, not String,
            ' decides the inferred parameter type; a Nothing here raises no exception in this
            ' method.
            oSqlCommand.Parameters.Add("@RECIBONET", _ReciboNet)
            oSqlCommand.Parameters.Add("@AUDITANET", _AuditaNet)
            oSqlCommand.Parameters.Add("@GUARDATA", _Guardata)
            oSqlCommand.Parameters.Add("@COMMAN", _Comman)
            oSqlCommand.Parameters.Add("@OPERACION", _Operacion.Trim())

            oSqlDataAdapter = New SqlDataAdapter(oSqlCommand)
            oSqlDataAdapter.Fill(dt)

            ' Success is again signalled by False.
            Return False

        Catch ex As Exception
            MessageBox.Show("ImportaCatSucursales : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True

        Finally
            oConnection?.Close()
            oSqlCommand?.Dispose()
            dt.Dispose()
            oSqlDataAdapter?.Dispose()

            oConnection?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads branch rows from sp_EXP_CatalogoSucursales_ using the two keys in _CveEmpresaOri and
    ''' _CveEmpresaDes, and returns the table Fill produced. On any exception it shows a message,
    ''' without a record number, and still returns dt. That table is empty when the failure came
    ''' before Fill, so an empty result can mean either no rows or an error the user has already
    ''' been told about.
    ''' </summary>
    Public Function ExportaCatSucursales() As DataTable

        Dim oConnection As SqlConnection
        Dim oSqlCommand As SqlCommand
        Dim oSqlDataAdapter As SqlDataAdapter
        Dim dt As New DataTable

        Try
            oConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConnection.Open()

            oSqlCommand = New SqlCommand
            oSqlCommand.Connection = oConnection
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandTimeout = 30000

            oSqlCommand.CommandText = "sp_EXP_CatalogoSucursales_"
            ' Both keys are trimmed, so a Nothing in either throws and takes the error path above.
            oSqlCommand.Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim())
            oSqlCommand.Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim())

            oSqlDataAdapter = New SqlDataAdapter(oSqlCommand)
            ' Fill creates the columns from the procedure's result set, so the returned table's
            ' shape is whatever the procedure selects.
            oSqlDataAdapter.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("ExportaCatSucursales : " & ex.Message)
            ' The same table object is returned on failure, holding whatever Fill had loaded
            ' before the exception.
            Return dt
        Finally
            oConnection?.Close()
            oSqlCommand?.Dispose()
            dt.Dispose()
            oSqlDataAdapter?.Dispose()

            oConnection?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Writes a cost center keyed by _CveEmpresa and _CveCentroCosto to
    ''' sp_IMP_CatalogoCentroCostos_, along with its description and account. Only these five values
    ''' are sent, so other members set for earlier record types are ignored here.
    ''' </summary>
    Public Function ImportaCatCenCostos() As Boolean

        Dim oConnection As SqlConnection
        Dim oSqlCommand As SqlCommand
        Dim oSqlDataAdapter As SqlDataAdapter
        Dim dt As New DataTable

        Try
            oConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConnection.Open()

            oSqlCommand = New SqlCommand
            oSqlCommand.Connection = oConnection
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandTimeout = 30000

            oSqlCommand.CommandText = "sp_IMP_CatalogoCentroCostos_"

            oSqlCommand.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim())
            oSqlCommand.Parameters.Add("@CLAVE_CCOSTO", _CveCentroCosto.Trim())
            oSqlCommand.Parameters.Add("@DESCRIPCION", _Descripcion.Trim())
            oSqlCommand.Parameters.Add("@CUENTA", _Cuenta.Trim())
            ' @OPERACION is forwarded trimmed; this method does nothing with its value and leaves
            ' its meaning to the procedure.
            oSqlCommand.Parameters.Add("@OPERACION", _Operacion.Trim())

            oSqlDataAdapter = New SqlDataAdapter(oSqlCommand)
            oSqlDataAdapter.Fill(dt)

            Return False

        Catch ex As Exception
            MessageBox.Show("ImportaCatCenCostos : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True

        Finally
            oConnection?.Close()
            oSqlCommand?.Dispose()
            dt.Dispose()
            oSqlDataAdapter?.Dispose()

            oConnection?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads cost centers back through sp_EXP_CatalogoCentroCostos_ with the same two keys and the
    ''' same error handling as ExportaCatSucursales: a message box, then the table as filled so far.
    ''' </summary>
    Public Function ExportaCatCenCostos() As DataTable

        Dim oConnection As SqlConnection
        Dim oSqlCommand As SqlCommand
        Dim oSqlDataAdapter As SqlDataAdapter
        Dim dt As New DataTable

        Try
            oConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConnection.Open()

            oSqlCommand = New SqlCommand
            oSqlCommand.Connection = oConnection
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandTimeout = 30000

            oSqlCommand.CommandText = "sp_EXP_CatalogoCentroCostos_"
            oSqlCommand.Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim())
            oSqlCommand.Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim())

            oSqlDataAdapter = New SqlDataAdapter(oSqlCommand)
            oSqlDataAdapter.Fill(dt)

            ' The caller receives the table only after Finally has run, by which time the
            ' connection is already closed.
            Return dt

        Catch ex As Exception
            MessageBox.Show("ExportaCatCenCostos : " & ex.Message)
            Return dt
        Finally
            oConnection?.Close()
            oSqlCommand?.Dispose()
            dt.Dispose()
            oSqlDataAdapter?.Dispose()

            oConnection?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Writes a division keyed by _CveEmpresa and _CveDivision to sp_IMP_CatalogoDivisiones_; apart
    ''' from the key and procedure name it sends the same shape as the cost center import.
    ''' </summary>
    Public Function ImportaCatDivisiones() As Boolean

        Dim oConnection As SqlConnection
        Dim oSqlCommand As SqlCommand
        Dim oSqlDataAdapter As SqlDataAdapter
        Dim dt As New DataTable

        Try
            oConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConnection.Open()

            oSqlCommand = New SqlCommand
            oSqlCommand.Connection = oConnection
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandTimeout = 30000

            oSqlCommand.CommandText = "sp_IMP_CatalogoDivisiones_"

            oSqlCommand.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim())
            oSqlCommand.Parameters.Add("@CLAVE_DIVISION", _CveDivision.Trim())
            oSqlCommand.Parameters.Add("@DESCRIPCION", _Descripcion.Trim())
            oSqlCommand.Parameters.Add("@CUENTA", _Cuenta.Trim())
            ' The result is False or True from this method's own Try, independent of the other
            ' imports.
            oSqlCommand.Parameters.Add("@OPERACION", _Operacion.Trim())

            oSqlDataAdapter = New SqlDataAdapter(oSqlCommand)
            oSqlDataAdapter.Fill(dt)

            Return False

        Catch ex As Exception
            MessageBox.Show("ImportaCatDivisiones : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True

        Finally
            oConnection?.Close()
            oSqlCommand?.Dispose()
            dt.Dispose()
            oSqlDataAdapter?.Dispose()

            oConnection?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns division rows from sp_EXP_CatalogoDivisiones_ for the keys in _CveEmpresaOri and
    ''' _CveEmpresaDes, with a message box and the partly filled or empty table on failure.
    ''' </summary>
    Public Function ExportaCatDivisiones() As DataTable

        Dim oConnection As SqlConnection
        Dim oSqlCommand As SqlCommand
        Dim oSqlDataAdapter As SqlDataAdapter
        Dim dt As New DataTable

        Try
            oConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConnection.Open()

            oSqlCommand = New SqlCommand
            oSqlCommand.Connection = oConnection
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandTimeout = 30000

            oSqlCommand.CommandText = "sp_EXP_CatalogoDivisiones_"
            oSqlCommand.Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim())
            oSqlCommand.Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim())

            oSqlDataAdapter = New SqlDataAdapter(oSqlCommand)
            oSqlDataAdapter.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("ExportaCatDivisiones : " & ex.Message)
            Return dt
        Finally
            oConnection?.Close()
            oSqlCommand?.Dispose()
            dt.Dispose()
            oSqlDataAdapter?.Dispose()

            oConnection?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Writes a department to sp_IMP_CatalogoDepartamentos_, keyed by _CveEmpresa and
    ''' _CveDepartamento. It also carries _CveCentroCosto and _CveDivision, the same members the
    ''' cost center and division imports use as their own keys.
    ''' </summary>
    Public Function ImportaCatDeptos() As Boolean

        Dim oConnection As SqlConnection
        Dim oSqlCommand As SqlCommand
        Dim oSqlDataAdapter As SqlDataAdapter
        Dim dt As New DataTable

        Try
            oConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConnection.Open()

            oSqlCommand = New SqlCommand
            oSqlCommand.Connection = oConnection
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandTimeout = 30000

            oSqlCommand.CommandText = "sp_IMP_CatalogoDepartamentos_"

            oSqlCommand.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim())
            oSqlCommand.Parameters.Add("@CLAVE_DEPTO", _CveDepartamento.Trim())
            oSqlCommand.Parameters.Add("@DESCRIPCION", _Descripcion.Trim())
            oSqlCommand.Parameters.Add("@CUENTA", _Cuenta.Trim())
            ' Because these members are shared, a value still left from an earlier cost center or
            ' division record is sent here unless the caller sets it for this department.
            oSqlCommand.Parameters.Add("@CLAVE_CCOSTO", _CveCentroCosto.Trim())
            oSqlCommand.Parameters.Add("@CLAVE_DIVISION", _CveDivision.Trim())
            oSqlCommand.Parameters.Add("@OPERACION", _Operacion.Trim())

            oSqlDataAdapter = New SqlDataAdapter(oSqlCommand)
            oSqlDataAdapter.Fill(dt)

            Return False

        Catch ex As Exception
            MessageBox.Show("ImportaCatDeptos : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True

        Finally
            oConnection?.Close()
            oSqlCommand?.Dispose()
            dt.Dispose()
            oSqlDataAdapter?.Dispose()

            oConnection?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns department rows from sp_EXP_CatalogoDepartamentos_ for the two keys, following the
    ''' same fill, message and return pattern as the other Exporta methods.
    ''' </summary>
    Public Function ExportaCatDeptos() As DataTable

        Dim oConnection As SqlConnection
        Dim oSqlCommand As SqlCommand
        Dim oSqlDataAdapter As SqlDataAdapter
        Dim dt As New DataTable

        Try
            oConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConnection.Open()

            oSqlCommand = New SqlCommand
            oSqlCommand.Connection = oConnection
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandTimeout = 30000

            oSqlCommand.CommandText = "sp_EXP_CatalogoDepartamentos_"
            oSqlCommand.Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim())
            oSqlCommand.Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim())

            oSqlDataAdapter = New SqlDataAdapter(oSqlCommand)
            oSqlDataAdapter.Fill(dt)

            ' On success the table holds every row of the procedure's first result set.
            Return dt

        Catch ex As Exception
            MessageBox.Show("ExportaCatDeptos : " & ex.Message)
            Return dt
        Finally
            oConnection?.Close()
            oSqlCommand?.Dispose()
            dt.Dispose()
            oSqlDataAdapter?.Dispose()

            oConnection?.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Writes a factor keyed by _CveEmpresa and _CveFactor to sp_IMP_CatalogoFactores_. Every
    ''' value, including _Anio, _Factor and _importe, goes through Trim and is therefore sent as
    ''' text, so converting it to a number is left to the procedure or the database.
    ''' </summary>
    Public Function ImportaCatFactores() As Boolean

        Dim oConnection As SqlConnection
        Dim oSqlCommand As SqlCommand
        Dim oSqlDataAdapter As SqlDataAdapter
        Dim dt As New DataTable

        Try
            oConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConnection.Open()

            oSqlCommand = New SqlCommand
            oSqlCommand.Connection = oConnection
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandTimeout = 30000

            oSqlCommand.CommandText = "sp_IMP_CatalogoFactores_"

            oSqlCommand.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim())
            oSqlCommand.Parameters.Add("@CLAVE_FACTOR", _CveFactor.Trim())
            oSqlCommand.Parameters.Add("@DESCRIPCION", _Descripcion.Trim())
            oSqlCommand.Parameters.Add("@CATEGORIA", _Categoria.Trim())
            ' A Nothing in any of these members throws at its Trim call, so that parameter and the
            ' ones after it are never added and the procedure is not called.
            oSqlCommand.Parameters.Add("@ANIO", _Anio.Trim())
            oSqlCommand.Parameters.Add("@AGUINALDO", _Aguinaldo.Trim())
            oSqlCommand.Parameters.Add("@VACACIONES", _Vacaciones.Trim())
            oSqlCommand.Parameters.Add("@PVACA", _Pvaca.Trim())
            oSqlCommand.Parameters.Add("@EXTRA1", _Extra1.Trim())
            oSqlCommand.Parameters.Add("@EXTRA2", _Extra2.Trim())
            oSqlCommand.Parameters.Add("@FACTOR", _Factor.Trim())
            oSqlCommand.Parameters.Add("@VARIABLE", _variable.Trim())
            oSqlCommand.Parameters.Add("@IMPORTE", _importe.Trim())
            oSqlCommand.Parameters.Add("@OPERACION", _Operacion.Trim())

            oSqlDataAdapter = New SqlDataAdapter(oSqlCommand)
            oSqlDataAdapter.Fill(dt)

            Return False

        Catch ex As Exception
            MessageBox.Show("ImportaCatFactores : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True

        Finally
            oConnection?.Close()
            oSqlCommand?.Dispose()
            dt.Dispose()
            oSqlDataAdapter?.Dispose()

            oConnection?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns factor rows from sp_EXP_CatalogoFactores_ for the keys in _CveEmpresaOri and
    ''' _CveEmpresaDes; failures show a message without the record number, since these methods do
    ''' not read _linea.
    ''' </summary>
    Public Function ExportaCatFactores() As DataTable

        Dim oConnection As SqlConnection
        Dim oSqlCommand As SqlCommand
        Dim oSqlDataAdapter As SqlDataAdapter
        Dim dt As New DataTable

        Try
            oConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConnection.Open()

            oSqlCommand = New SqlCommand
            oSqlCommand.Connection = oConnection
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandTimeout = 30000

            oSqlCommand.CommandText = "sp_EXP_CatalogoFactores_"
            oSqlCommand.Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim())
            oSqlCommand.Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim())

            oSqlDataAdapter = New SqlDataAdapter(oSqlCommand)
            oSqlDataAdapter.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("ExportaCatFactores : " & ex.Message)
            Return dt
        Finally
            oConnection?.Close()
            oSqlCommand?.Dispose()
            dt.Dispose()
            oSqlDataAdapter?.Dispose()

            oConnection?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Writes a position to sp_IMP_CatalogoPuestos_, keyed by _CveEmpresa, _CveDepartamento and
    ''' _CvePuesto, and linked to a factor through _CveFactor. It reuses _Cuenta and _Descripcion,
    ''' so those must be set again for each position.
    ''' </summary>
    Public Function ImportaCatPuestos() As Boolean

        Dim oConnection As SqlConnection
        Dim oSqlCommand As SqlCommand
        Dim oSqlDataAdapter As SqlDataAdapter
        Dim dt As New DataTable

        Try
            oConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConnection.Open()

            oSqlCommand = New SqlCommand
            oSqlCommand.Connection = oConnection
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandTimeout = 30000

            oSqlCommand.CommandText = "sp_IMP_CatalogoPuestos_"

            oSqlCommand.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim())
            oSqlCommand.Parameters.Add("@CLAVE_DEPTO", _CveDepartamento.Trim())
            oSqlCommand.Parameters.Add("@CLAVE_PUESTO", _CvePuesto.Trim())
            oSqlCommand.Parameters.Add("@DESCRIPCION", _Descripcion.Trim())
            oSqlCommand.Parameters.Add("@CLAVE_FACTOR", _CveFactor.Trim())
            ' The base salary and the number of openings are sent trimmed, as text.
            oSqlCommand.Parameters.Add("@SUELDO", _SueldoBase.Trim())
            oSqlCommand.Parameters.Add("@PLAZAS", _Plazas.Trim())
            oSqlCommand.Parameters.Add("@CUENTA", _Cuenta.Trim())
            oSqlCommand.Parameters.Add("@ACTIVIDAD1", _Actividad1.Trim())
            oSqlCommand.Parameters.Add("@ACTIVIDAD2", _Actividad2.Trim())
            oSqlCommand.Parameters.Add("@CUOTA", _cuota.Trim())
            ' _tope_sm is the one member in this method passed without Trim, so its own runtime
            ' type sets the parameter type.
            oSqlCommand.Parameters.Add("@TOPE_SM", _tope_sm)
            oSqlCommand.Parameters.Add("@OPERACION", _Operacion.Trim())

            oSqlDataAdapter = New SqlDataAdapter(oSqlCommand)
            oSqlDataAdapter.Fill(dt)

            Return False

        Catch ex As Exception
            MessageBox.Show("ImportaCatPuestos : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True

        Finally
            oConnection?.Close()
            oSqlCommand?.Dispose()
            dt.Dispose()
            oSqlDataAdapter?.Dispose()

            oConnection?.Dispose()
        End Try

    End Function

    Public Function ImportaCatTurnos() As Boolean

        Dim oConnection As SqlConnection
        Dim oSqlCommand As SqlCommand
        Dim oSqlDataAdapter As SqlDataAdapter
        Dim dt As New DataTable

        Try
            oConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConnection.Open()

            oSqlCommand = New SqlCommand
            oSqlCommand.Connection = oConnection
            oSqlCommand.CommandType = CommandType.StoredProcedure
            oSqlCommand.CommandTimeout = 30000

            oSqlCommand.CommandText = "sp_IMP_CatalogoTurnos_"

            oSqlCommand.Parameters.Add("@CLAVE_EMPRESA", _CveEmpresa.Trim())
            oSqlCommand.Parameters.Add("@CLAVE_TURNO", _turno.Trim())
            oSqlCommand.Parameters.Add("@DESCRIPCION", _Descripcion.Trim())
            ' The day and the four clock times are sent as trimmed text, with no parsing or
            ' validation in this method.
            oSqlCommand.Parameters.Add("@DIA", _dias.Trim())
            oSqlCommand.Parameters.Add("@HR_ENTRADA", _hr_entrada.Trim())
            oSqlCommand.Parameters.Add("@HR_SALCOM", _hr_salcom.Trim())
            oSqlCommand.Parameters.Add("@HR_ENTCOM", _hr_entcom.Trim())
            oSqlCommand.Parameters.Add("@HR_SALIDA", _hr_salida.Trim())
            ' This category comes from _categoriaT, not the _Categoria used by the factor import,
            ' and is passed without Trim.
            oSqlCommand.Parameters.Add("@CATEGORIA", _categoriaT)
            oSqlCommand.Parameters.Add("@OPERACION", _Operacion.Trim())

            oSqlDataAdapter = New SqlDataAdapter(oSqlCommand)
            oSqlDataAdapter.Fill(dt)

            Return False

        Catch ex As Exception
            MessageBox.Show("ImportaCatTurnos : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            ' As in every import, True here means the record failed and the user has already seen
            ' the message for this _linea.
            Return True

        Finally
            oConnection?.Close()
            oSqlCommand?.Dispose()
            dt.Dispose()
            oSqlDataAdapter?.Dispose()

            oConnection?.Dispose()
        End Try

    End Function

#End Region

End Class
End Namespace
