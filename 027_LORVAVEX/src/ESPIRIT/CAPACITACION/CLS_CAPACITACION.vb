' Wraps the training module's stored procedures: readers hand back a filled DataTable, Load
' methods copy the first row of a SqlDataReader into the private fields, and writers send either
' their arguments or those fields through ExecuteNonQuery. Most instance writers are a public
' parameterless wrapper that gathers the current field values and forwards them, in order, to a
' private overload of the same name that builds the parameters. The fields are thus the state
' shared between a screen's property setters, a Load that refreshes them and a later write that
' sends them. A failure inside a Try ends in a MessageBox, and the caller then sees only Nothing,
' False or unchanged fields.
Imports System.Data.SqlClient
Namespace ESPIRIT.CAPACITACION
''' <summary>
''' Data access for the training module. Every method opens its own SqlConnection from
''' gCONFIG.CONN_STRING_SIST, runs one stored procedure and closes the connection again. No two
''' calls share a transaction, so a multi-step sequence such as programming a course and then adding
''' its sessions, resources and workers is not atomic. Instance methods read and write the private
''' fields behind the properties: set the properties a call needs before making it, and read them
''' back after a Load or Insert.
''' </summary>
Public Class CLS_CAPACITACION

    ''' <summary>
    ''' Keys go untrimmed, unlike the ByEmpresa readers. On failure the message box shows and
    ''' Nothing is returned, so test the result before binding it.
    ''' </summary>
    Public Shared Function GetCatCentroCosto(ByVal ClaveEmp As String, ByVal ClaveCCosto As String) As DataTable
        ' Declared before the Try so the Finally block can reach them.
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        ' The table is created before the Try, so it already exists when Finally runs. Fill adds
        ' the columns and rows of the procedure's first result set to it, and a result with no
        ' rows gives an empty table, not Nothing, so callers can tell "no rows" from "call failed"
        ' by testing for Nothing.
        Dim dataTable As New DataTable
        Try
            ' The connection string is read from gCONFIG on every call, so each reader and writer
            ' in this class connects with whatever value that setting holds at the moment of the
            ' call.
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            ' Open sits inside the Try, so a server that cannot be reached is reported through the
            ' message box below, and the caller then gets the Nothing result instead of an
            ' exception.
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            ' CommandTimeout is in seconds, so 30000 is 8 h 20 min, against the ADO.NET default of
            ' 30 s. No other reader in this class sets a limit this long.
            command.CommandTimeout = 30000
            ' With CommandType.StoredProcedure the CommandText is only the procedure name, and
            ' SqlClient passes each parameter by its name. The order in which parameters are added
            ' therefore does not have to follow the procedure's declaration, but every name has to
            ' match it exactly.
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CAT_GetCentroCosto_"

            ' Both keys are passed as given, without Trim. A Nothing leaves the parameter without
            ' a value, and ADO.NET then omits it from the call.
            command.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp)
            command.Parameters.Add("@CLAVE_CCOSTO", ClaveCCosto)
            ' Building the adapter from the command makes that command its SelectCommand. Because
            ' the connection is already open, Fill uses it as it is and leaves it open, and the
            ' Finally block is what closes it.
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            ' The exception is not rethrown. After the message, control leaves the Catch and
            ' reaches End Function without passing a Return, which is how the Nothing result comes
            ' about.
            MessageBox.Show("CLS_CATALOGOS.GetCatCentroCosto : " + ex.Message)
        Finally
            ' Runs after the Return inside the Try as well as after a caught error, so the
            ' connection is closed on both paths.
            connection.Close()
            ' The command is still Nothing when the connection failed to open, so it is disposed
            ' only when it exists. The adapter two lines below is tested the same way because it
            ' is created only after both parameters are added.
            If Not command Is Nothing Then command.Dispose()
            ' Disposing a DataTable does not remove its rows or columns, so the table already
            ' handed to the caller by the Return above stays readable after this line.
            dataTable.Dispose()
            If Not dataAdapter Is Nothing Then dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lookup key for both instructor loads and for every instructor write. After a successful load
    ''' it holds the key exactly as the row returned it, which can differ in padding from the value
    ''' that was sent.
    ''' </summary>
    Private _clave_instructor As String
    ''' <summary>
    ''' Sent as an Int parameter by the instructor inserts and updates. Both instructor loads turn a
    ''' NULL tipo_instructor column into 0.
    ''' </summary>
    Private _tipo_instructor As Integer
    Private _clave_trabajador As String
    Private _nombre_instructor As String
    Private _direccion As String
    Private _telefono As String
    Private _clave_escolaridad As String
    Private _styps As String
    ''' <summary>
    ''' A Double, so every instructor write sends it as a float parameter and a value such as 150.75
    ''' keeps its fraction. A NULL tarifa in either instructor load becomes 0.
    ''' </summary>
    Private _tarifa As Double
    ''' <summary>
    ''' Course key shared by the course loads and writes and by every course link insert.
    ''' LoadCatalogoProgramacion also overwrites it with the scheduled course's key, so a course
    ''' link made after that load uses the programming's course.
    ''' </summary>
    Private _clave_curso As String
    Private _nombre_curso As String
    Private _tipo_curso As String
    ''' <summary>
    ''' LoadCatalogoCursos* leave Nothing here when the column is NULL, not an empty string.
    ''' </summary>
    Private _obligatorio As String 'BOOLEAN
    Private _requisitos As String
    ''' <summary>
    ''' Sent as a float parameter by the course insert and update. The course loads turn a NULL
    ''' valor_curricular into 0.
    ''' </summary>
    Private _valor_curricular As Double
    Private _cupo_minimo As Integer
    Private _cupo_maximo As Integer
    Private _observaciones As String
    Private _dirigido As String

    ''' <summary>
    ''' The three cost fields are filled by every course load and by LoadCatalogoProgramacion.
    ''' Loading a programming row therefore replaces any course costs held before, and the
    ''' programming writes send whichever values are current at that moment.
    ''' </summary>
    Private _costo_instructor As Double
    Private _costo_recursos As Double
    Private _costo_x_persona As Double

    Private _temario As String
    ''' <summary>
    ''' No Load fills this key or the department and position keys below, so each keeps whatever the
    ''' caller last assigned, also across several link inserts in a row on the same object.
    ''' </summary>
    Private _clave_conocimiento As String
    ''' <summary>
    ''' Sent both by InsertCatalogoCursosDeptos, next to the course key, and by
    ''' InsertCatalogoProgramacionTrabajadores, next to the programming ID, so one assignment can
    ''' serve both calls.
    ''' </summary>
    Private _clave_depto As String
    Private _clave_puesto As String

    ''' <summary>
    ''' The resource fields are shared by the course-level and the programming-level resource
    ''' inserts, and no Load fills them. Setting them once lets the same resource be written against
    ''' ClaveCurso and then against IDCurso.
    ''' </summary>
    Private _descripcion As String
    Private _cantidad As Double
    Private _xpersona As String
    Private _costo As Double
    Private _nota As String

    ''' <summary>
    ''' Programming ID, not a catalog course key; ClaveCurso is the course key.
    ''' InsertCatalogoProgramacion and LoadCatalogoProgramacion set it. Every schedule child insert
    ''' and both Vigentes queries read it.
    ''' </summary>
    Private _id_curso As Integer   'PROGRAMACION
    ''' <summary>
    ''' The place is sent by the programming insert and update and by every session insert, so a
    ''' session carries the programming's place unless Lugar is changed between the two calls.
    ''' </summary>
    Private _lugar As String
    Private _estado As String
    ''' <summary>
    ''' Days and hours are Integers. The programming load turns a NULL column into 0, and the
    ''' programming insert and update send both as Int parameters.
    ''' </summary>
    Private _dias As Integer
    Private _horas As Integer
    ''' <summary>
    ''' Date fields start as Nothing, which is 1/1/0001 00:00. Sent unchanged, they fail the
    ''' inferred datetime parameter, which begins at 1753, so set them before any call that uses
    ''' them.
    ''' </summary>
    Private _fecha_inicial As Date
    Private _fecha_final As Date
    Private _costo_gastos As Double

    ''' <summary>
    ''' The session date and the two hour fields below are set only by callers and sent only by
    ''' InsertCatalogoProgramacionSesiones.
    ''' </summary>
    Private _fecha_sesion As Date
    Private _hora_inicio As Date
    Private _hora_fin As Date

    Private _tema As String
    ''' <summary>
    ''' Company key for the ByEmpresa loads and writes. No Load assigns it, so the caller has to set
    ''' it before any of those calls.
    ''' </summary>
    Private _cveempresa As String
    ''' <summary>
    ''' Filled only by LoadCatalogoCursosByID and sent only by InsertCatalogoCursos, like the two
    ''' STPS codes and the hours text below.
    ''' </summary>
    Private _cveSTPStematica As String
    ''' <summary>
    ''' Filled only by LoadDatosInstructorByEmpresa and sent only by
    ''' ActualizaCatalogoInstructoresByEmpresa, which trims it before its Try.
    ''' </summary>
    Private _Rfc As String
    Private _CveSTPSModalidad As Integer
    Private _CveSTPSObjetivo As Integer
    Private _Numhoras As String

    Public Property Rfc() As String
        Get
            Return _Rfc
        End Get
        Set(ByVal value As String)
            _Rfc = value
        End Set
    End Property

    Public Property CveSTPStematica() As String
        Get
            Return _cveSTPStematica
        End Get
        Set(ByVal value As String)
            _cveSTPStematica = value
        End Set
    End Property

    ''' <summary>
    ''' Held as Integer but sent as text. InsertCatalogoCursos converts it with CStr, so 0 goes as
    ''' "0".
    ''' </summary>
    Public Property CveSTPSModalidad() As Integer
        Get
            Return _CveSTPSModalidad
        End Get
        Set(ByVal value As Integer)
            _CveSTPSModalidad = value
        End Set
    End Property

    Public Property CveSTPSObjetivo() As Integer
        Get
            Return _CveSTPSObjetivo
        End Get
        Set(ByVal value As Integer)
            _CveSTPSObjetivo = value
        End Set
    End Property

    Public Property NumHoras() As String
        Get
            Return _Numhoras
        End Get
        Set(ByVal value As String)
            _Numhoras = value
        End Set
    End Property

    ''' <summary>
    ''' VB names are not case-sensitive, so callers and comments may write CveEmpresa for this
    ''' property; both spellings reach _cveempresa.
    ''' </summary>
    Public Property cveempresa() As String
        Get
            Return _cveempresa
        End Get
        Set(ByVal value As String)
            _cveempresa = value
        End Set
    End Property

    Public Property ClaveInstructor() As String
        Get
            Return _clave_instructor
        End Get
        Set(ByVal value As String)
            _clave_instructor = value
        End Set
    End Property
    Public Property TipoInstructor() As Integer
        Get
            Return _tipo_instructor
        End Get
        Set(ByVal value As Integer)
            _tipo_instructor = value
        End Set
    End Property
    Public Property ClaveTrabajador() As String
        Get
            Return _clave_trabajador
        End Get
        Set(ByVal value As String)
            _clave_trabajador = value
        End Set
    End Property
    Public Property NombreInstructor() As String
        Get
            Return _nombre_instructor
        End Get
        Set(ByVal value As String)
            _nombre_instructor = value
        End Set
    End Property
    Public Property Direccion() As String
        Get
            Return _direccion
        End Get
        Set(ByVal value As String)
            _direccion = value
        End Set
    End Property
    Public Property Telefono() As String
        Get
            Return _telefono
        End Get
        Set(ByVal value As String)
            _telefono = value
        End Set
    End Property
    Public Property ClaveEscolaridad() As String
        Get
            Return _clave_escolaridad
        End Get
        Set(ByVal value As String)
            _clave_escolaridad = value
        End Set
    End Property
    Public Property STYPS() As String
        Get
            Return _styps
        End Get
        Set(ByVal value As String)
            _styps = value
        End Set
    End Property
    Public Property Tarifa() As Double
        Get
            Return _tarifa
        End Get
        Set(ByVal value As Double)
            _tarifa = value
        End Set
    End Property
    Public Property ClaveCurso() As String
        Get
            Return _clave_curso
        End Get
        Set(ByVal value As String)
            _clave_curso = value
        End Set
    End Property
    Public Property NombreCurso() As String
        Get
            Return _nombre_curso
        End Get
        Set(ByVal value As String)
            _nombre_curso = value
        End Set
    End Property
    Public Property TipoCurso() As String
        Get
            Return _tipo_curso
        End Get
        Set(ByVal value As String)
            _tipo_curso = value
        End Set
    End Property
    Public Property Obligatorio() As String
        Get
            Return _obligatorio
        End Get
        Set(ByVal value As String)
            _obligatorio = value
        End Set
    End Property
    Public Property Requisitos() As String
        Get
            Return _requisitos
        End Get
        Set(ByVal value As String)
            _requisitos = value
        End Set
    End Property
    Public Property ValorCurricular() As Double
        Get
            Return _valor_curricular
        End Get
        Set(ByVal value As Double)
            _valor_curricular = value
        End Set
    End Property
    Public Property CupoMinimo() As Integer
        Get
            Return _cupo_minimo
        End Get
        Set(ByVal value As Integer)
            _cupo_minimo = value
        End Set
    End Property
    Public Property CupoMaximo() As Integer
        Get
            Return _cupo_maximo
        End Get
        Set(ByVal value As Integer)
            _cupo_maximo = value
        End Set
    End Property
    Public Property Observaciones() As String
        Get
            Return _observaciones
        End Get
        Set(ByVal value As String)
            _observaciones = value
        End Set
    End Property
    Public Property Dirigido() As String
        Get
            Return _dirigido
        End Get
        Set(ByVal value As String)
            _dirigido = value
        End Set
    End Property

    Public Property CostoInstructor() As Double
        Get
            Return _costo_instructor
        End Get
        Set(ByVal value As Double)
            _costo_instructor = value
        End Set
    End Property
    Public Property CostoRecursos() As Double
        Get
            Return _costo_recursos
        End Get
        Set(ByVal value As Double)
            _costo_recursos = value
        End Set
    End Property
    Public Property CostoXPersona() As Double
        Get
            Return _costo_x_persona
        End Get
        Set(ByVal value As Double)
            _costo_x_persona = value
        End Set
    End Property

    Public Property Temario() As String
        Get
            Return _temario
        End Get
        Set(ByVal value As String)
            _temario = value
        End Set
    End Property

    Public Property ClaveConocimiento() As String
        Get
            Return _clave_conocimiento
        End Get
        Set(ByVal value As String)
            _clave_conocimiento = value
        End Set
    End Property

    Public Property ClaveDepto() As String
        Get
            Return _clave_depto
        End Get
        Set(ByVal value As String)
            _clave_depto = value
        End Set
    End Property

    Public Property ClavePuesto() As String
        Get
            Return _clave_puesto
        End Get
        Set(ByVal value As String)
            _clave_puesto = value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Return _descripcion
        End Get
        Set(ByVal value As String)
            _descripcion = value
        End Set
    End Property
    Public Property Cantidad() As Double
        Get
            Return _cantidad
        End Get
        Set(ByVal value As Double)
            _cantidad = value
        End Set
    End Property
    Public Property XPersona() As String
        Get
            Return _xpersona
        End Get
        Set(ByVal value As String)
            _xpersona = value
        End Set
    End Property
    Public Property Costo() As Double
        Get
            Return _costo
        End Get
        Set(ByVal value As Double)
            _costo = value
        End Set
    End Property
    Public Property Nota() As String
        Get
            Return _nota
        End Get
        Set(ByVal value As String)
            _nota = value
        End Set
    End Property

    Public Property IDCurso() As Integer
        Get
            Return _id_curso
        End Get
        Set(ByVal value As Integer)
            _id_curso = value
        End Set
    End Property
    Public Property Lugar() As String
        Get
            Return _lugar
        End Get
        Set(ByVal value As String)
            _lugar = value
        End Set
    End Property
    Public Property Estado() As String
        Get
            Return _estado
        End Get
        Set(ByVal value As String)
            _estado = value
        End Set
    End Property
    Public Property Dias() As Integer
        Get
            Return _dias
        End Get
        Set(ByVal value As Integer)
            _dias = value
        End Set
    End Property
    Public Property Horas() As Integer
        Get
            Return _horas
        End Get
        Set(ByVal value As Integer)
            _horas = value
        End Set
    End Property

    Public Property FechaInicial() As Date
        Get
            Return _fecha_inicial
        End Get
        Set(ByVal value As Date)
            _fecha_inicial = value
        End Set
    End Property
    Public Property FechaFinal() As Date
        Get
            Return _fecha_final
        End Get
        Set(ByVal value As Date)
            _fecha_final = value
        End Set
    End Property

    Public Property CostoGastos() As Double
        Get
            Return _costo_gastos
        End Get
        Set(ByVal value As Double)
            _costo_gastos = value
        End Set
    End Property

    Public Property FechaSesion() As Date
        Get
            Return _fecha_sesion
        End Get
        Set(ByVal value As Date)
            _fecha_sesion = value
        End Set
    End Property
    Public Property HoraInicio() As Date
        Get
            Return _hora_inicio
        End Get
        Set(ByVal value As Date)
            _hora_inicio = value
        End Set
    End Property
    Public Property HoraFin() As Date
        Get
            Return _hora_fin
        End Get
        Set(ByVal value As Date)
            _hora_fin = value
        End Set
    End Property

    Public Property Tema() As String
        Get
            Return _tema
        End Get
        Set(ByVal value As String)
            _tema = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the knowledge catalog with no parameter and no filter.
    ''' GetCatalogoConocimientosByEmpresa below runs a separate procedure that takes a company key.
    ''' </summary>
    Public Shared Function GetCatalogoConocimientos() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoConocimientos_"
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoConocimientos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' CveEmp.Trim runs inside the Try. Passing Nothing raises NullReferenceException, which the
    ''' catch turns into the message box, and the function returns Nothing.
    ''' </summary>
    Public Shared Function GetCatalogoConocimientosByEmpresa(ByVal CveEmp As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoConocimientosByEmpresa_"
            ' Parameter names must match the procedure's declaration. This procedure takes
            ' @CVEMPRESA, while the idioma, instructor and course readers take @CVEEMPRESA.
            command.Parameters.Add("@CVEMPRESA", CveEmp.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoConocimientosByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            If Not dataAdapter Is Nothing Then dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' No parameter, so the whole idioma list comes back; the ByEmpresa variant below trims and
    ''' sends a company key.
    ''' </summary>
    Public Shared Function GetCatalogoIdiomas() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoIdiomas_"
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoIdiomas : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The empresa key is trimmed before sending. A Nothing key shows the message box and returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetCatalogoIdiomasByEmpresa(ByVal CveEmp As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoIdiomasByEmpresa_"
            command.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoIdiomasByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' An instance method that reads no field, so any instance, even a freshly created one, gives
    ''' the same result.
    ''' </summary>
    Public Function GetCatalogoInstructores() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoInstructores_"
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoInstructores : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The trimmed empresa key filters the instructor list. On error the result is Nothing.
    ''' </summary>
    Public Function GetCatalogoInstructoresByEmpresa(ByVal CveEmp As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoInstructoresByEmpresa_"
            command.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoInstructoresByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same shape as GetCatalogoInstructores, running sp_CPT_CatalogoInstructoresCursos_ with no
    ''' parameters and the default timeout.
    ''' </summary>
    Public Function GetCatalogoInstructoresCursos() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoInstructoresCursos_"
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoInstructoresCursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function GetCatalogoInstructoresCursosByEmpresa(ByVal CveEmp As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoInstructoresCursosByEmpresa_"
            command.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoInstructoresCursosByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function GetCatalogoCursos() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoCursos_"
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing after the message box when the query fails or CveEmp is Nothing.
    ''' </summary>
    Public Function GetCatalogoCursosByEmpresa(ByVal CveEmp As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoCursosByEmpresa_"
            command.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCursosByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same empresa filter and failure behaviour as GetCatalogoCursosByEmpresa, run through a
    ''' separate procedure.
    ''' </summary>
    Public Function GetCatalogoCursosTodosByEmpresa(ByVal CveEmp As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoCursosTodosByEmpresa_"
            command.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCursosTodosByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function GetCatalogoCursosConocimientos() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoCursosConocimientos_"
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCursosConocimientos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same failure rule as the other ByEmpresa readers: a Nothing key fails at Trim inside the
    ''' Try, and the message box is followed by a Nothing result.
    ''' </summary>
    Public Function GetCatalogoCursosConocimientosByEmpresa(ByVal CveEmp As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoCursosConocimientosByEmpresa_"
            command.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCursosConocimientosByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' No parameters, like every unfiltered catalog reader in this class.
    ''' </summary>
    Public Function GetCatalogoCursosDeptos() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoCursosDeptos_"
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCursosDeptos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function GetCatalogoCursosDeptosByEmpresa(ByVal CveEmp As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoCursosDeptosByEmpresa_"
            command.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCursosDeptosByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Unfiltered reader with the default command timeout and no parameters.
    ''' </summary>
    Public Function GetCatalogoCursosPuestos() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoCursosPuestos_"
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCursosPuestos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function GetCatalogoCursosPuestosByEmpresa(ByVal CveEmp As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoCursosPuestosByEmpresa_"
            command.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCursosPuestosByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the course resources procedure with no parameters.
    ''' </summary>
    Public Function GetCatalogoCursosRecursos() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoCursosRecursos_"
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCursosRecursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function GetCatalogoCursosRecursosByEmpresa(ByVal CveEmp As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoCursosRecursosByEmpresa_"
            command.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCursosRecursosByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the programming list without any key.
    ''' </summary>
    Public Function GetCatalogoProgramacion() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoProgramacion_"
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoProgramacion : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' An instance method that still takes the company as an argument instead of reading
    ''' CveEmpresa, so the field does not need to be set for it.
    ''' </summary>
    Public Function GetCatalogoProgramacionByEmpresa(ByVal CveEmp As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoProgramacionByEmpresa_"
            ' The programming readers use @CLAVE_EMPRESA, not @CVEEMPRESA as in the course catalog
            ' readers.
            command.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoProgramacionByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shared reader for the programming workers procedure with no parameters; the ByID and
    ''' ByEmpresa versions below narrow it.
    ''' </summary>
    Public Shared Function GetCatalogoProgramacionTrabajadores() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoProgramacionTrabajadores_"
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoProgramacionTrabajadores : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Filters by the integer programming ID. On error the result is Nothing.
    ''' </summary>
    Public Shared Function GetCatalogoProgramacionTrabajadoresByID(ByVal ID As Integer) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoProgramacionTrabajadoresByID_"
            ' The integer is sent as is. No row for it gives an empty table, not Nothing.
            command.Parameters.Add("@ID", ID)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoProgramacionTrabajadoresByID : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' cveemp is trimmed inside the Try. Nothing there shows the message box and returns Nothing.
    ''' </summary>
    Public Shared Function GetCatalogoProgramacionTrabajadoresByEmpresa(ByVal cveemp As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoProgramacionTrabajadoresByEmpresa_"
            command.Parameters.Add("@CLAVE_EMPRESA", cveemp.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoProgramacionTrabajadoresByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Instance method because it reads IDCurso, FechaInicial and FechaFinal from the object.
    ''' </summary>
    Public Function GetCatalogoTrabajadoresVigentes() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            ' 500 seconds is 8 min 20 s, against the 30-second default the plain catalog readers
            ' use.
            command.CommandTimeout = 500
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoTrabajadoresVigentes_"
            ' _id_curso, _fecha_inicial and _fecha_final come from the instance, so set IDCurso,
            ' FechaInicial and FechaFinal before calling. An unset Date is 1/1/0001. The inferred
            ' datetime parameter only accepts years from 1753, so such a call fails with an
            ' overflow, which appears in the message box.
            command.Parameters.Add("@ID_PROGRA", _id_curso)
            command.Parameters.Add("@fecha_inicial", _fecha_inicial)
            command.Parameters.Add("@fecha_final", _fecha_final)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoTrabajadoresVigentes : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes the company as an argument and trims it inside the Try, while the programming ID and
    ''' both dates still come from the instance fields, so an object with only a company set cannot
    ''' make this call succeed.
    ''' </summary>
    Public Function GetCatalogoTrabajadoresVigentesByEmpresa(ByVal cveemp As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            ' Same 500-second limit (8 min 20 s) as the non-empresa variant.
            command.CommandTimeout = 500
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoTrabajadoresVigentesByEmpresa_"
            ' Same instance fields as GetCatalogoTrabajadoresVigentes. Set IDCurso, FechaInicial
            ' and FechaFinal first. An unset date is 1/1/0001, which the inferred datetime
            ' parameter rejects.
            command.Parameters.Add("@ID_PROGRA", _id_curso)
            command.Parameters.Add("@fecha_inicial", _fecha_inicial)
            command.Parameters.Add("@fecha_final", _fecha_final)
            ' A Nothing argument fails at this Trim inside the Try, so the message box shows and
            ' the result is Nothing.
            command.Parameters.Add("@CLAVE_EMPRESA", cveemp.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("sp_CPT_CatalogoTrabajadoresVigentesByEmpresa_ : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Instance method that reads no field; returns the session procedure's rows with no parameter.
    ''' </summary>
    Public Function GetCatalogoProgramacionSesiones() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoProgramacionSesiones_"
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoProgramacionSesiones : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same shape as GetCatalogoProgramacionSesiones for the programming resources procedure, with
    ''' no parameters.
    ''' </summary>
    Public Function GetCatalogoProgramacionRecursos() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoProgramacionRecursos_"
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoProgramacionRecursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shared reader without parameters; GetCatalogoKardexCursosByTrabajadores_ below narrows it by
    ''' company and worker.
    ''' </summary>
    Public Shared Function GetCatalogoKardexCursosTrabajadores_() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoKardexCursosTrabajadores_"
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoKardexCursosTrabajadores_ : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Both empresa and trabajador keys are trimmed inside the Try. A Nothing in either ends in the
    ''' message box and a Nothing result.
    ''' </summary>
    Public Shared Function GetCatalogoKardexCursosByTrabajadores_(ByVal cveemp As String, ByVal cvetrab As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoKardexCursosByTrabajador_"
            ' The company and worker keys go as @CLAVE_EMPRESA and @CLAVE_TRABAJADOR, the names
            ' the programming procedures also use.
            command.Parameters.Add("@CLAVE_EMPRESA", cveemp.Trim)
            command.Parameters.Add("@CLAVE_TRABAJADOR", cvetrab.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetCatalogoKardexCursosByTrabajadores_ : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Filters by the trimmed empresa key. Failures return Nothing.
    ''' </summary>
    Public Shared Function GetAyudaKardexCursos_(ByVal CveEmp As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoAyudaKardexCursos_"
            ' Uses @CLAVE_EMPRESA, like the programming readers, not @CVEEMPRESA.
            command.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            Return dataTable

        Catch ex As Exception
            MessageBox.Show("GetAyudaKardexCursos_ : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            dataTable.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Looks up by _clave_instructor as held, untrimmed, then overwrites every instructor field
    ''' except Rfc and CveEmpresa from the first row.
    ''' </summary>
    Public Sub LoadDatosInstructor()
        ' The reader is declared outside the Try so Finally can close it when the failure came
        ' after ExecuteReader.
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim ddr As SqlDataReader = Nothing
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoInstructoresByClave_"
            ' Sent as held, including any padding. The by-empresa load trims the same key.
            command.Parameters.Add("@CLAVE_INSTRUCTOR", _clave_instructor)
            ' The reader streams rows over the open connection, so every value is copied into a
            ' field before Finally closes it; nothing read here stays tied to the reader
            ' afterwards.
            ddr = command.ExecuteReader
            ' Only the first row is read. When the key matches no row, the first ddr(...) access
            ' throws InvalidOperationException, the message box shows and no field changes.
            ddr.Read()

            ' IIf evaluates both branches and returns Object, which is then converted to the
            ' field's type. The DBNull test keeps a NULL out of the conversion, because converting
            ' DBNull to String or a number throws. A NULL text column becomes "", and a NULL
            ' numeric column becomes 0.
            _clave_instructor = IIf(Not IsDBNull(ddr("CLAVE_INSTRUCTOR")), ddr("CLAVE_INSTRUCTOR"), "")
            ' The Object from the reader is converted to Integer on assignment; a smallint or
            ' tinyint column converts without loss, and a NULL takes the 0 default.
            _tipo_instructor = IIf(Not IsDBNull(ddr("tipo_instructor")), ddr("tipo_instructor"), 0)

            ' A column name the procedure does not return throws at that access, leaving the
            ' fields already assigned above changed and the ones after it unchanged.
            _clave_trabajador = IIf(Not IsDBNull(ddr("CLAVE_TRABAJADOR")), ddr("CLAVE_TRABAJADOR"), "")
            _nombre_instructor = IIf(Not IsDBNull(ddr("nombre_instructor")), ddr("nombre_instructor"), "")
            _direccion = IIf(Not IsDBNull(ddr("direccion")), ddr("direccion"), "")
            _telefono = IIf(Not IsDBNull(ddr("telefono")), ddr("telefono"), "")
            _clave_escolaridad = IIf(Not IsDBNull(ddr("CLAVE_ESCOLARIDAD")), ddr("CLAVE_ESCOLARIDAD"), "")
            _styps = IIf(Not IsDBNull(ddr("styps")), ddr("styps"), "")
            ' A NULL tarifa becomes 0.0 in the Double field.
            _tarifa = IIf(Not IsDBNull(ddr("tarifa")), ddr("tarifa"), 0)
            ' The reader is closed here and again in Finally. Calling Close on a reader that is
            ' already closed has no effect.
            ddr.Close()

        Catch ex As Exception
            MessageBox.Show("LoadDatosInstructor : " + ex.Message)
        Finally
            ' Closing the reader before the connection releases both whether the load succeeded,
            ' found no row or failed on a column.
            If Not ddr Is Nothing Then ddr.Close()
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Needs ClaveInstructor and CveEmpresa set. Both are trimmed inside the Try, so a Nothing
    ''' shows the message box and leaves the fields unchanged.
    ''' </summary>
    Public Sub LoadDatosInstructorByEmpresa()
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim ddr As SqlDataReader = Nothing
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoInstructoresByClaveByEmpresa_"
            ' Trimmed, unlike LoadDatosInstructor: a key held as "A01  " is sent as "A01", and the
            ' CLAVE_INSTRUCTOR written back from the row then replaces the padded value.
            command.Parameters.Add("@CLAVE_INSTRUCTOR", _clave_instructor.Trim)
            ' _cveempresa.Trim is inside the Try. An unset CveEmpresa shows the message box and
            ' the instructor fields keep their values.
            command.Parameters.Add("@CLAVE_EMPRESA", _cveempresa.Trim)
            ddr = command.ExecuteReader
            ' Only the first row is used. If no instructor matches this clave and empresa, the
            ' first column access throws and no field changes, including Rfc.
            ddr.Read()

            _clave_instructor = IIf(Not IsDBNull(ddr("CLAVE_INSTRUCTOR")), ddr("CLAVE_INSTRUCTOR"), "")
            _tipo_instructor = IIf(Not IsDBNull(ddr("tipo_instructor")), ddr("tipo_instructor"), 0)

            _clave_trabajador = IIf(Not IsDBNull(ddr("CLAVE_TRABAJADOR")), ddr("CLAVE_TRABAJADOR"), "")
            _nombre_instructor = IIf(Not IsDBNull(ddr("nombre_instructor")), ddr("nombre_instructor"), "")
            _direccion = IIf(Not IsDBNull(ddr("direccion")), ddr("direccion"), "")
            _telefono = IIf(Not IsDBNull(ddr("telefono")), ddr("telefono"), "")
            _clave_escolaridad = IIf(Not IsDBNull(ddr("CLAVE_ESCOLARIDAD")), ddr("CLAVE_ESCOLARIDAD"), "")
            _styps = IIf(Not IsDBNull(ddr("styps")), ddr("styps"), "")
            _tarifa = IIf(Not IsDBNull(ddr("tarifa")), ddr("tarifa"), 0)
            ' RFC is read only by this load. LoadDatosInstructor leaves Rfc as it was, and
            ' ActualizaCatalogoInstructoresByEmpresa needs Rfc to be set.
            _Rfc = IIf(Not IsDBNull(ddr("RFC")), ddr("RFC"), "")
            ddr.Close()

        Catch ex As Exception
            MessageBox.Show("LoadDatosInstructor : " + ex.Message)
        Finally
            If Not ddr Is Nothing Then ddr.Close()
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Looks up by _clave_curso untrimmed. Fills the course fields and costs but not hours, STPS
    ''' codes or empresa.
    ''' </summary>
    Public Sub LoadCatalogoCursos()
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim ddr As SqlDataReader = Nothing
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoCursosByClave_"
            ' Sent untrimmed, unlike the by-empresa course load.
            command.Parameters.Add("@CLAVE_CURSO", _clave_curso)
            ddr = command.ExecuteReader
            ' The first matching row fills the course fields. With no match, the first column read
            ' throws, the message box shows and the fields keep their previous values.
            ddr.Read()

            ' The key is read back from the row, so after the call ClaveCurso holds the stored
            ' value, which may differ in padding from the one that was sent.
            _clave_curso = IIf(Not IsDBNull(ddr("CLAVE_CURSO")), ddr("CLAVE_CURSO"), "")
            _nombre_curso = IIf(Not IsDBNull(ddr("nombre_curso")), ddr("nombre_curso"), "")
            ' A NULL tipo_curso or obligatorio leaves Nothing, not an empty string as with the
            ' other text fields. If that value reaches InsertCatalogoCursos or
            ' UpdateCatalogoCursos, the SqlParameter has no value. ADO.NET then leaves the
            ' parameter out of the call instead of sending NULL.
            _tipo_curso = IIf(Not IsDBNull(ddr("tipo_curso")), ddr("tipo_curso"), Nothing)
            _obligatorio = IIf(Not IsDBNull(ddr("obligatorio")), ddr("obligatorio"), Nothing)
            _requisitos = IIf(Not IsDBNull(ddr("requisitos")), ddr("requisitos"), "")
            ' NULL numeric course columns become 0, so a zero value cannot be told apart from a
            ' missing one after loading.
            _valor_curricular = IIf(Not IsDBNull(ddr("valor_curricular")), ddr("valor_curricular"), 0)
            _cupo_minimo = IIf(Not IsDBNull(ddr("cupo_minimo")), ddr("cupo_minimo"), 0)
            _cupo_maximo = IIf(Not IsDBNull(ddr("cupo_maximo")), ddr("cupo_maximo"), 0)
            _observaciones = IIf(Not IsDBNull(ddr("observaciones")), ddr("observaciones"), "")
            _dirigido = IIf(Not IsDBNull(ddr("dirigido")), ddr("dirigido"), "")

            ' A NULL cost loads as 0, so a load followed by UpdateCatalogoCursos sends 0 where the
            ' column held NULL.
            _costo_instructor = IIf(Not IsDBNull(ddr("costo_instructor")), ddr("costo_instructor"), 0)
            _costo_recursos = IIf(Not IsDBNull(ddr("costo_recursos")), ddr("costo_recursos"), 0)
            ' The column is costo_xpersona, matching the @costo_xpersona parameter used by the
            ' writes.
            _costo_x_persona = IIf(Not IsDBNull(ddr("costo_xpersona")), ddr("costo_xpersona"), 0)

            ' The reader's name lookup falls back to a case-insensitive match, so the capitalised
            ' Temario and the lower-case names elsewhere in this method both resolve.
            _temario = IIf(Not IsDBNull(ddr("Temario")), ddr("Temario"), "")
            ddr.Close()

        Catch ex As Exception
            MessageBox.Show("LoadCatalogoCursos : " + ex.Message)
        Finally
            ddr.Close()
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Needs CveEmpresa and ClaveCurso set. Both are trimmed inside the Try. On top of
    ''' LoadCatalogoCursos it also fills _horas.
    ''' </summary>
    Public Sub LoadCatalogoCursosByEmpresa()
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim ddr As SqlDataReader = Nothing
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoCursosByClaveByEmpresa_"
            ' Trimmed inside the Try. A Nothing CveEmpresa or ClaveCurso ends in the message box
            ' without changing the fields.
            command.Parameters.Add("@CLAVE_EMPRESA", _cveempresa.Trim)
            command.Parameters.Add("@CLAVE_CURSO", _clave_curso.Trim)
            ddr = command.ExecuteReader
            ' The first row of the result is used. When nothing matches, the first ddr(...) throws
            ' before any field is written.
            ddr.Read()

            ' As in LoadCatalogoCursos, the stored key replaces the trimmed one that was sent.
            _clave_curso = IIf(Not IsDBNull(ddr("CLAVE_CURSO")), ddr("CLAVE_CURSO"), "")
            _nombre_curso = IIf(Not IsDBNull(ddr("nombre_curso")), ddr("nombre_curso"), "")
            ' As in LoadCatalogoCursos, NULL tipo_curso and obligatorio leave Nothing. A later
            ' save then sends no value for @tipo_curso or @obligatorio.
            _tipo_curso = IIf(Not IsDBNull(ddr("tipo_curso")), ddr("tipo_curso"), Nothing)
            _obligatorio = IIf(Not IsDBNull(ddr("obligatorio")), ddr("obligatorio"), Nothing)
            _requisitos = IIf(Not IsDBNull(ddr("requisitos")), ddr("requisitos"), "")
            _valor_curricular = IIf(Not IsDBNull(ddr("valor_curricular")), ddr("valor_curricular"), 0)
            _cupo_minimo = IIf(Not IsDBNull(ddr("cupo_minimo")), ddr("cupo_minimo"), 0)
            _cupo_maximo = IIf(Not IsDBNull(ddr("cupo_maximo")), ddr("cupo_maximo"), 0)
            _observaciones = IIf(Not IsDBNull(ddr("observaciones")), ddr("observaciones"), "")
            _dirigido = IIf(Not IsDBNull(ddr("dirigido")), ddr("dirigido"), "")

            _costo_instructor = IIf(Not IsDBNull(ddr("costo_instructor")), ddr("costo_instructor"), 0)
            _costo_recursos = IIf(Not IsDBNull(ddr("costo_recursos")), ddr("costo_recursos"), 0)
            _costo_x_persona = IIf(Not IsDBNull(ddr("costo_xpersona")), ddr("costo_xpersona"), 0)

            _temario = IIf(Not IsDBNull(ddr("Temario")), ddr("Temario"), "")

            ' Only this course load fills _horas. LoadCatalogoCursos and LoadCatalogoCursosByID
            ' leave it unchanged; the ByID load puts HORAS into _Numhoras.
            _horas = IIf(Not IsDBNull(ddr("HORAS")), ddr("HORAS"), 0)
            ddr.Close()


        Catch ex As Exception
            MessageBox.Show("LoadCatalogoCursos : " + ex.Message)
        Finally
            If Not ddr Is Nothing Then ddr.Close()
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Takes the ID as an argument rather than from IDCurso. Besides the course fields, it fills
    ''' the STPS codes and NumHoras that InsertCatalogoCursos needs.
    ''' </summary>
    Public Sub LoadCatalogoCursosByID(ByVal ID As Integer)
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim ddr As SqlDataReader = Nothing
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoCursosByID_"
            ' The ID goes as an Int parameter and is not stored. This load leaves IDCurso
            ' unchanged, so it does not disturb a programming ID held by the same object.
            command.Parameters.Add("@ID", ID)
            ddr = command.ExecuteReader
            ' With no row for this ID, the first column access throws and every course field keeps
            ' its old value.
            ddr.Read()

            _clave_curso = IIf(Not IsDBNull(ddr("CLAVE_CURSO")), ddr("CLAVE_CURSO"), "")
            _nombre_curso = IIf(Not IsDBNull(ddr("nombre_curso")), ddr("nombre_curso"), "")
            ' NULL tipo_curso and obligatorio leave Nothing here too, unlike the empty-string
            ' default of the other text columns.
            _tipo_curso = IIf(Not IsDBNull(ddr("tipo_curso")), ddr("tipo_curso"), Nothing)
            _obligatorio = IIf(Not IsDBNull(ddr("obligatorio")), ddr("obligatorio"), Nothing)
            _requisitos = IIf(Not IsDBNull(ddr("requisitos")), ddr("requisitos"), "")
            _valor_curricular = IIf(Not IsDBNull(ddr("valor_curricular")), ddr("valor_curricular"), 0)
            _cupo_minimo = IIf(Not IsDBNull(ddr("cupo_minimo")), ddr("cupo_minimo"), 0)
            _cupo_maximo = IIf(Not IsDBNull(ddr("cupo_maximo")), ddr("cupo_maximo"), 0)
            _observaciones = IIf(Not IsDBNull(ddr("observaciones")), ddr("observaciones"), "")
            _dirigido = IIf(Not IsDBNull(ddr("dirigido")), ddr("dirigido"), "")

            _costo_instructor = IIf(Not IsDBNull(ddr("costo_instructor")), ddr("costo_instructor"), 0)
            _costo_recursos = IIf(Not IsDBNull(ddr("costo_recursos")), ddr("costo_recursos"), 0)
            _costo_x_persona = IIf(Not IsDBNull(ddr("costo_xpersona")), ddr("costo_xpersona"), 0)

            _temario = IIf(Not IsDBNull(ddr("Temario")), ddr("Temario"), "")

            ' NULL STPS columns fall back to fixed codes: _cveSTPStematica gets "1000", and
            ' _CveSTPSModalidad and _CveSTPSObjetivo get "1". The string "1" becomes Integer 1
            ' when assigned to the Integer fields.
            _cveSTPStematica = IIf(Not IsDBNull(ddr("CVE_STPS_TEMATICA")), ddr("CVE_STPS_TEMATICA"), "1000")
            _CveSTPSModalidad = IIf(Not IsDBNull(ddr("CVE_STPS_MODALIDAD")), ddr("CVE_STPS_MODALIDAD"), "1")
            _CveSTPSObjetivo = IIf(Not IsDBNull(ddr("CVE_STPS_OBJETIVO")), ddr("CVE_STPS_OBJETIVO"), "1")
            ' HORAS lands as text in _Numhoras, with "0" when NULL. LoadCatalogoCursosByEmpresa
            ' puts the same column into the Integer _horas instead, so the two loads fill
            ' different fields.
            _Numhoras = IIf(Not IsDBNull(ddr("HORAS")), ddr("HORAS"), "0")

            ddr.Close()


        Catch ex As Exception
            MessageBox.Show("LoadCatalogoCursos : " + ex.Message)
        Finally
            ddr.Close()
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the programming fields, including the course and instructor keys and names, dates
    ''' and all four costs.
    ''' </summary>
    Public Sub LoadCatalogoProgramacion()
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim ddr As SqlDataReader = Nothing
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_CatalogoProgramacionByID_"
            ' Looked up by _id_curso, so set IDCurso first. This procedure names the key
            ' @ID_CURSO; the worker, session and resource procedures receive the same _id_curso
            ' value as @ID_PROGRA.
            command.Parameters.Add("@ID_CURSO", _id_curso)
            ddr = command.ExecuteReader
            ' Only the first row is used. With no row, the first ddr("ID") throws and every
            ' programming field keeps its previous value.
            ddr.Read()
            ' Replaces the ID that was sent with the one the row carries. A NULL gives 0, which
            ' later child inserts would send as @ID_PROGRA.
            _id_curso = IIf(Not IsDBNull(ddr("ID")), ddr("ID"), 0)
            ' The course and instructor keys and names come from the programming row and replace
            ' any course or instructor loaded earlier into this object; a later session insert
            ' sends this instructor key.
            _clave_curso = IIf(Not IsDBNull(ddr("CLAVE_CURSO")), ddr("CLAVE_CURSO"), "")
            _nombre_curso = IIf(Not IsDBNull(ddr("nombre_curso")), ddr("nombre_curso"), "")
            _clave_instructor = IIf(Not IsDBNull(ddr("CLAVE_INSTRUCTOR")), ddr("CLAVE_INSTRUCTOR"), "")
            _nombre_instructor = IIf(Not IsDBNull(ddr("nombre_instructor")), ddr("nombre_instructor"), "")
            ' Lugar and Estado get "" for NULL, and Lugar then feeds every session insert made
            ' through this object.
            _lugar = IIf(Not IsDBNull(ddr("lugar")), ddr("lugar"), "")
            _estado = IIf(Not IsDBNull(ddr("estado")), ddr("estado"), "")
            _cupo_minimo = IIf(Not IsDBNull(ddr("cupo_minimo")), ddr("cupo_minimo"), 0)
            _cupo_maximo = IIf(Not IsDBNull(ddr("cupo_maximo")), ddr("cupo_maximo"), 0)
            ' A NULL dias or horas becomes 0, and UpdateCatalogoProgramacion sends that 0 back as
            ' it is.
            _dias = IIf(Not IsDBNull(ddr("dias")), ddr("dias"), 0)
            _horas = IIf(Not IsDBNull(ddr("horas")), ddr("horas"), 0)
            ' A NULL date becomes Nothing, which for a Date is 1/1/0001 00:00. A .NET DateTime
            ' parameter is inferred as SQL datetime, which only accepts years from 1753. Sending
            ' this value back through UpdateCatalogoProgramacion or the Vigentes calls therefore
            ' fails, and the message box shows.
            _fecha_inicial = IIf(Not IsDBNull(ddr("fecha_inicial")), ddr("fecha_inicial"), Nothing)
            _fecha_final = IIf(Not IsDBNull(ddr("fecha_final")), ddr("fecha_final"), Nothing)
            _costo_instructor = IIf(Not IsDBNull(ddr("costo_instructor")), ddr("costo_instructor"), 0)
            _costo_recursos = IIf(Not IsDBNull(ddr("costo_recursos")), ddr("costo_recursos"), 0)
            _costo_x_persona = IIf(Not IsDBNull(ddr("costo_xpersona")), ddr("costo_xpersona"), 0)
            ' Gastos is read only by this programming load and sent by the programming insert and
            ' update.
            _costo_gastos = IIf(Not IsDBNull(ddr("costo_gastos")), ddr("costo_gastos"), 0)
            ddr.Close()

        Catch ex As Exception
            MessageBox.Show("LoadCatalogoProgramacion : " + ex.Message)
        Finally
            ddr.Close()
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Calls the by-empresa procedure. All three values are trimmed inside the Try, so a Nothing
    ''' ends in the message box.
    ''' </summary>
    Public Shared Function ActualizaCatalogoConocimientos( _
                                     ByVal ClaveConocimiento As String, _
                                     ByVal NombreConocimiento As String, _
                                     ByVal CveEmpresa As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            ' The procedure called is the ByEmpresa one, so a company key is required here
            ' although the method name does not say so.
            command.CommandText = "sp_CPT_ActualizaCatalogoConocimientoByEmpresa_"
            ' All three values are trimmed inside the Try, so padding typed by a user never
            ' reaches the procedure, and a Nothing in any of them ends in the message box.
            command.Parameters.Add("@CLAVE_CONOCIMIENTO", ClaveConocimiento.Trim)
            command.Parameters.Add("@nombre_conocimiento", NombreConocimiento.Trim)
            command.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            ' Runs the update without reading results. The method's return value is Nothing either
            ' way.
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("ActualizaCatalogoConocimientos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends no empresa key, and the values go untrimmed.
    ''' </summary>
    Public Shared Function InsertCatalogoConocimientos( _
                                     ByVal ClaveConocimiento As String, _
                                     ByVal NombreConocimiento As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoConocimiento_"
            ' Without Trim, a Nothing argument does not throw here; it reaches the call as a
            ' parameter with no value, which ADO.NET leaves out.
            command.Parameters.Add("@CLAVE_CONOCIMIENTO", ClaveConocimiento)
            command.Parameters.Add("@nombre_conocimiento", NombreConocimiento)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoConocimientos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends no empresa key. ActualizaCatalogoIdiomas is the idioma write that carries one.
    ''' </summary>
    Public Shared Function InsertCatalogoIdiomas( _
                                     ByVal ClaveIdioma As String, _
                                     ByVal NombreIdioma As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoIdioma_"
            ' Sent untrimmed, while ActualizaCatalogoIdiomas trims all three of its values.
            command.Parameters.Add("@CLAVE_IDIOMA", ClaveIdioma)
            command.Parameters.Add("@nombre_idioma", NombreIdioma)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoIdiomas : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Keys and name are trimmed inside the Try before being sent with the empresa.
    ''' </summary>
    Public Shared Function ActualizaCatalogoIdiomas( _
                                 ByVal ClaveIdioma As String, _
                                 ByVal NombreIdioma As String, _
                                 ByVal CveEmp As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_ActualizaCatalogoIdioma_"
            command.Parameters.Add("@CLAVE_IDIOMA", ClaveIdioma.Trim)
            command.Parameters.Add("@nombre_idioma", NombreIdioma.Trim)
            command.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            flag = command.ExecuteNonQuery()
            ' True is returned only after ExecuteNonQuery succeeds. On the Catch path no Return
            ' runs, so the untyped function yields Nothing and callers can test for True.
            Return True

        Catch ex As Exception
            MessageBox.Show("ActualizaCatalogoIdiomas : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Passes the nine instructor fields as they stand, untrimmed, with no empresa key.
    ''' </summary>
    Public Function InsertCatalogoInstructores()
        Return InsertCatalogoInstructores(_clave_instructor, _tipo_instructor, _clave_trabajador, _nombre_instructor, _direccion, _telefono, _clave_escolaridad, _styps, _tarifa)
    End Function
    ''' <summary>
    ''' Builds the nine-parameter insert from its arguments in the order the wrapper passes them.
    ''' The strings are positional, so swapping two of them in either list still compiles and sends
    ''' values under the wrong parameter names.
    ''' </summary>
    Private Function InsertCatalogoInstructores( _
                                   ByVal ClaveInstructor As String, _
                                   ByVal TipoInstructor As Integer, _
                                   ByVal ClaveTrabajador As String, _
                                   ByVal NombreInstructor As String, _
                                   ByVal Direccion As String, _
                                   ByVal Telefono As String, _
                                   ByVal Escolaridad As String, _
                                   ByVal styps As String, _
                                   ByVal tarifa As Double)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoInstructores_"
            command.Parameters.Add("@CLAVE_INSTRUCTOR", ClaveInstructor)
            ' The Add(name, value) overload infers the SQL type from the VB value: Integer gives
            ' Int, Double gives float and String gives nvarchar.
            command.Parameters.Add("@tipo_instructor", TipoInstructor)
            command.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            command.Parameters.Add("@nombre_instructor", NombreInstructor)
            command.Parameters.Add("@direccion", Direccion)
            command.Parameters.Add("@telefono", Telefono)
            command.Parameters.Add("@CLAVE_ESCOLARIDAD", Escolaridad)
            command.Parameters.Add("@styps", styps)
            command.Parameters.Add("@tarifa", tarifa)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoInstructores : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function InsertCatalogoInstructoresByEmpresa()
        ' _cveempresa.Trim runs before the private method's Try. An unset CveEmpresa raises
        ' NullReferenceException to the caller instead of showing the message box.
        Return InsertCatalogoInstructoresByEmpresa(_clave_instructor, _tipo_instructor, _clave_trabajador, _nombre_instructor, _direccion, _telefono, _clave_escolaridad, _styps, _tarifa, _cveempresa.Trim)
    End Function
    ''' <summary>
    ''' Receives CveEmp already trimmed by the wrapper and trims it again; the other nine values go
    ''' as held.
    ''' </summary>
    Private Function InsertCatalogoInstructoresByEmpresa( _
                                   ByVal ClaveInstructor As String, _
                                   ByVal TipoInstructor As Integer, _
                                   ByVal ClaveTrabajador As String, _
                                   ByVal NombreInstructor As String, _
                                   ByVal Direccion As String, _
                                   ByVal Telefono As String, _
                                   ByVal Escolaridad As String, _
                                   ByVal styps As String, _
                                   ByVal tarifa As Double, _
                                   ByVal CveEmp As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoInstructoresByEmpresa_"
            command.Parameters.Add("@CLAVE_INSTRUCTOR", ClaveInstructor)
            command.Parameters.Add("@tipo_instructor", TipoInstructor)
            command.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            command.Parameters.Add("@nombre_instructor", NombreInstructor)
            command.Parameters.Add("@direccion", Direccion)
            command.Parameters.Add("@telefono", Telefono)
            command.Parameters.Add("@CLAVE_ESCOLARIDAD", Escolaridad)
            command.Parameters.Add("@styps", styps)
            command.Parameters.Add("@tarifa", tarifa)
            ' This procedure takes the company as @CVEEMPRESA, while the course, link and
            ' programming procedures take @CLAVE_EMPRESA.
            command.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoInstructores : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function ActualizaCatalogoInstructoresByEmpresa()
        ' Both _cveempresa.Trim and _Rfc.Trim run here, outside any Try. CveEmpresa and Rfc must
        ' therefore both be set, or a NullReferenceException reaches the caller.
        ' LoadDatosInstructorByEmpresa fills Rfc and never leaves it Nothing, because a NULL RFC
        ' becomes an empty string. LoadDatosInstructor does not touch Rfc.
        Return ActualizaCatalogoInstructoresByEmpresa(_clave_instructor, _tipo_instructor, _clave_trabajador, _nombre_instructor, _direccion, _telefono, _clave_escolaridad, _styps, _tarifa, _cveempresa.Trim, _Rfc.Trim)
    End Function
    Private Function ActualizaCatalogoInstructoresByEmpresa( _
                                   ByVal ClaveInstructor As String, _
                                   ByVal TipoInstructor As Integer, _
                                   ByVal ClaveTrabajador As String, _
                                   ByVal NombreInstructor As String, _
                                   ByVal Direccion As String, _
                                   ByVal Telefono As String, _
                                   ByVal Escolaridad As String, _
                                   ByVal styps As String, _
                                   ByVal tarifa As Double, _
                                   ByVal CveEmp As String, _
                                   ByVal Rfc As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_ActualizaCatalogoInstructoresByEmpresa_"
            command.Parameters.Add("@CLAVE_INSTRUCTOR", ClaveInstructor)
            command.Parameters.Add("@tipo_instructor", TipoInstructor)
            command.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            command.Parameters.Add("@nombre_instructor", NombreInstructor)
            command.Parameters.Add("@direccion", Direccion)
            command.Parameters.Add("@telefono", Telefono)
            command.Parameters.Add("@CLAVE_ESCOLARIDAD", Escolaridad)
            command.Parameters.Add("@styps", styps)
            command.Parameters.Add("@tarifa", tarifa)
            command.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            ' RFC is the only extra value compared with UpdateCatalogoInstructoresByEmpresa. An
            ' Rfc loaded as "" from a NULL column goes as an empty string, not as NULL.
            command.Parameters.Add("@RFC", Rfc.Trim)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("ActualizaCatalogoInstructoresByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function InsertCatalogoInstructoresCursos()
        ' Links the current ClaveInstructor to ClaveCurso, untrimmed. The ByEmpresa version trims
        ' both.
        Return InsertCatalogoInstructoresCursos(_clave_instructor, _clave_curso)
    End Function
    ''' <summary>
    ''' Two untrimmed keys; a Nothing in either goes as a missing parameter instead of raising.
    ''' </summary>
    Private Function InsertCatalogoInstructoresCursos( _
                                   ByVal ClaveInstructor As String, _
                                   ByVal ClaveCurso As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoInstructoresCursos_"
            command.Parameters.Add("@CLAVE_INSTRUCTOR", ClaveInstructor)
            command.Parameters.Add("@CLAVE_CURSO", ClaveCurso)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoInstructoresCursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function
    Public Function InsertCatalogoInstructoresCursosByEmpresa()
        ' CveEmpresa is passed untrimmed and trimmed inside the private method's Try. An unset
        ' value, or an unset instructor or course clave, ends in the message box.
        Return InsertCatalogoInstructoresCursosByEmpresa(_clave_instructor, _clave_curso, _cveempresa)
    End Function
    ''' <summary>
    ''' Trims all three keys inside the Try, so a Nothing in any of them shows the message box.
    ''' </summary>
    Private Function InsertCatalogoInstructoresCursosByEmpresa( _
                                   ByVal ClaveInstructor As String, _
                                   ByVal ClaveCurso As String, _
                                   ByVal CveEmp As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoInstructoresCursosByEmpresa_"
            command.Parameters.Add("@CLAVE_INSTRUCTOR", ClaveInstructor.Trim)
            command.Parameters.Add("@CLAVE_CURSO", ClaveCurso.Trim)
            command.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoInstructoresCursosByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function InsertCatalogoCursos()
        ' CveEmpresa goes in untrimmed and is trimmed inside the private method's Try, so an unset
        ' value ends in the message box rather than an exception. CStr turns the Integer codes
        ' into text because the private method takes them as strings; an unset code goes as "0".
        ' CveSTPStematica and NumHoras must also be set, otherwise Trim fails inside the Try.
        ' LoadCatalogoCursosByID fills both.
        Return InsertCatalogoCursos(_clave_curso, _nombre_curso, _tipo_curso, _obligatorio, _requisitos, _valor_curricular, _cupo_minimo, _cupo_maximo, _observaciones, _dirigido, _costo_instructor, _costo_recursos, _costo_x_persona, _temario, _cveempresa, _cveSTPStematica, CStr(_CveSTPSModalidad), CStr(_CveSTPSObjetivo), _Numhoras)
    End Function
    ''' <summary>
    ''' The positional parameter list has to stay in step with the wrapper's nineteen arguments; the
    ''' STPS codes and the hours arrive here as strings.
    ''' </summary>
    Private Function InsertCatalogoCursos( _
                                   ByVal ClaveCurso As String, _
                                   ByVal NombreCurso As String, _
                                   ByVal TipoCurso As String, _
                                   ByVal Obligatorio As String, _
                                   ByVal Requisitos As String, _
                                   ByVal ValorCurricular As Double, _
                                   ByVal CupoMinimo As Integer, _
                                   ByVal CupoMaximo As Integer, _
                                   ByVal Observaciones As String, _
                                   ByVal Dirigido As String, _
                                   ByVal CostoInstructor As Double, _
                                   ByVal CostoRecursos As Double, _
                                   ByVal CostoXPersona As Double, _
                                   ByVal temario As String, _
                                   ByVal cveempresa As String, _
                                   ByVal cveSTPSTematica As String, _
                                   ByVal cveSTPSModalidad As String, _
                                   ByVal cveSTPSObjetivo As String, _
                                   ByVal NumHoras As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            ' This is the only course insert in the class, and it always calls the by-empresa
            ' procedure. CveEmpresa is therefore required even though the method name does not say
            ' ByEmpresa.
            command.CommandText = "sp_CPT_InsertCatalogoCursosByEmpresa_"
            ' The course key and the text fields go untrimmed, while the company, STPS and hours
            ' values below are trimmed.
            command.Parameters.Add("@CLAVE_CURSO", ClaveCurso)
            command.Parameters.Add("@nombre_curso", NombreCurso)
            command.Parameters.Add("@tipo_curso", TipoCurso)
            command.Parameters.Add("@obligatorio", Obligatorio)
            command.Parameters.Add("@requisitos", Requisitos)
            ' ValorCurricular, both cupos and the three costs go as numbers inferred from their VB
            ' types; only the STPS codes and the hours travel as text.
            command.Parameters.Add("@valor_curricular", ValorCurricular)
            command.Parameters.Add("@cupo_minimo", CupoMinimo)
            command.Parameters.Add("@cupo_maximo", CupoMaximo)
            command.Parameters.Add("@observaciones", Observaciones)
            command.Parameters.Add("@dirigido", Dirigido)
            command.Parameters.Add("@costo_instructor", CostoInstructor)
            command.Parameters.Add("@costo_recursos", CostoRecursos)
            command.Parameters.Add("@costo_xpersona", CostoXPersona)
            command.Parameters.Add("@temario", temario)
            ' Trimming here, inside the Try, is what sends an unset CveEmpresa to the message box
            ' instead of the caller.
            command.Parameters.Add("@CLAVE_EMPRESA", cveempresa.Trim)
            command.Parameters.Add("@CVESTPSTEMATICA", cveSTPSTematica.Trim)
            ' Modalidad and objetivo are sent as text here, not as numbers. The public wrapper
            ' converted the Integer fields with CStr.
            command.Parameters.Add("@CVESTPSMODALIDAD", cveSTPSModalidad.Trim)
            command.Parameters.Add("@CVESTPSOBJETIVO", cveSTPSObjetivo.Trim)
            ' Hours go as text, for example "40" for a value loaded from HORAS, while the
            ' programming writes send the Integer Horas.
            command.Parameters.Add("@NUMHORAS", NumHoras.Trim)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoCursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function InsertCatalogoCursosConocimientos()
        ' Links ClaveCurso to ClaveConocimiento as held, without trimming or empresa.
        Return InsertCatalogoCursosConocimientos(_clave_curso, _clave_conocimiento)
    End Function
    ''' <summary>
    ''' Two untrimmed keys and no company; Nothing values go as missing parameters.
    ''' </summary>
    Private Function InsertCatalogoCursosConocimientos( _
                                   ByVal ClaveCurso As String, _
                                   ByVal ClaveConocimiento As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoCursosConocimientos_"
            command.Parameters.Add("@CLAVE_CURSO", ClaveCurso)
            command.Parameters.Add("@CLAVE_CONOCIMIENTO", ClaveConocimiento)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoCursosConocimientos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function
    Public Function InsertCatalogoCursosConocimientosByEmpresa()
        ' _cveempresa.Trim is evaluated before the private method's Try. A Nothing reaches the
        ' caller as an exception rather than as a message box.
        Return InsertCatalogoCursosConocimientosByEmpresa(_clave_curso, _clave_conocimiento, _cveempresa.Trim)
    End Function
    ''' <summary>
    ''' Receives the company key already trimmed by the wrapper; course and knowledge keys are
    ''' trimmed below.
    ''' </summary>
    Private Function InsertCatalogoCursosConocimientosByEmpresa( _
                                   ByVal ClaveCurso As String, _
                                   ByVal ClaveConocimiento As String, _
                                   ByVal Cveemp As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoCursosConocimientosByEmpresa_"
            ' Course and knowledge keys are trimmed here, inside the Try. A Nothing in either
            ' shows the message box.
            command.Parameters.Add("@CLAVE_CURSO", ClaveCurso.Trim)
            command.Parameters.Add("@CLAVE_CONOCIMIENTO", ClaveConocimiento.Trim)
            command.Parameters.Add("@CLAVE_EMPRESA", Cveemp.Trim)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoCursosConocimientosByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function InsertCatalogoCursosDeptos()
        ' Links ClaveCurso to ClaveDepto as held, with no empresa key.
        Return InsertCatalogoCursosDeptos(_clave_curso, _clave_depto)
    End Function
    ''' <summary>
    ''' Links course and department keys untrimmed, with no company.
    ''' </summary>
    Private Function InsertCatalogoCursosDeptos( _
                                   ByVal ClaveCurso As String, _
                                   ByVal ClaveDepto As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoCursosDeptos_"
            command.Parameters.Add("@CLAVE_CURSO", ClaveCurso)
            command.Parameters.Add("@CLAVE_DEPTO", ClaveDepto)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoCursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function
    Public Function InsertCatalogoCursosDeptosByEmpresa()
        ' _cveempresa.Trim is outside the private Try, so CveEmpresa must be set or the caller
        ' gets a NullReferenceException.
        Return InsertCatalogoCursosDeptosByEmpresa(_clave_curso, _clave_depto, _cveempresa.Trim)
    End Function
    ''' <summary>
    ''' All three keys are trimmed inside the Try; only the company key could already have failed in
    ''' the wrapper.
    ''' </summary>
    Private Function InsertCatalogoCursosDeptosByEmpresa( _
                                   ByVal ClaveCurso As String, _
                                   ByVal ClaveDepto As String, _
                                   ByVal CveEmp As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoCursosDeptosByEmpresa_"
            command.Parameters.Add("@CLAVE_CURSO", ClaveCurso.Trim)
            command.Parameters.Add("@CLAVE_DEPTO", ClaveDepto.Trim)
            command.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoCursosDeptosByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function InsertCatalogoCursosPuestos()
        ' Links ClaveCurso to ClavePuesto as held, with no empresa key.
        Return InsertCatalogoCursosPuestos(_clave_curso, _clave_puesto)
    End Function
    ''' <summary>
    ''' Untrimmed course and position keys, with no company.
    ''' </summary>
    Private Function InsertCatalogoCursosPuestos( _
                                   ByVal ClaveCurso As String, _
                                   ByVal ClavePuesto As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoCursosPuestos_"
            command.Parameters.Add("@CLAVE_CURSO", ClaveCurso)
            command.Parameters.Add("@CLAVE_PUESTO", ClavePuesto)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoCursosPuestos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function
    Public Function InsertCatalogoCursosPuestosByEmpresa()
        ' As with the departamento link, _cveempresa.Trim here throws to the caller when
        ' CveEmpresa is unset.
        Return InsertCatalogoCursosPuestosByEmpresa(_clave_curso, _clave_puesto, _cveempresa.Trim)
    End Function
    ''' <summary>
    ''' Same as the department link: course, position and company keys trimmed, the company key
    ''' already trimmed once by the wrapper.
    ''' </summary>
    Private Function InsertCatalogoCursosPuestosByEmpresa( _
                                   ByVal ClaveCurso As String, _
                                   ByVal ClavePuesto As String, _
                                   ByVal CveEmp As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoCursosPuestosByEmpresa_"
            command.Parameters.Add("@CLAVE_CURSO", ClaveCurso.Trim)
            command.Parameters.Add("@CLAVE_PUESTO", ClavePuesto.Trim)
            command.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoCursosPuestosByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function InsertCatalogoCursosRecursos()
        ' Keyed by ClaveCurso, not by IDCurso. Values go untrimmed.
        Return InsertCatalogoCursosRecursos(_clave_curso, _descripcion, _cantidad, _xpersona, _costo, _nota)
    End Function
    ''' <summary>
    ''' Sends six values untrimmed; a Nothing Descripcion or Nota goes as a missing parameter.
    ''' </summary>
    Private Function InsertCatalogoCursosRecursos( _
                                   ByVal ClaveCurso As String, _
                                   ByVal Descripcion As String, _
                                   ByVal Cantidad As Double, _
                                   ByVal PorPersona As String, _
                                   ByVal Costo As Double, _
                                   ByVal Nota As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoCursosRecursos_"
            command.Parameters.Add("@CLAVE_CURSO", ClaveCurso)
            command.Parameters.Add("@descripcion", Descripcion)
            ' Cantidad and Costo are Doubles, so a quantity such as 2.5 keeps its fraction.
            command.Parameters.Add("@cantidad", Cantidad)
            ' The String _xpersona is sent as @x_persona as is, with no conversion.
            command.Parameters.Add("@x_persona", PorPersona)
            command.Parameters.Add("@costo", Costo)
            command.Parameters.Add("@nota", Nota)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoCursosRecursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function
    Public Function InsertCatalogoCursosRecursosByEmpresa()
        ' _cveempresa.Trim runs here, outside the Try, so an unset CveEmpresa raises
        ' NullReferenceException to the caller. The other values go untrimmed.
        Return InsertCatalogoCursosRecursosByEmpresa(_clave_curso, _descripcion, _cantidad, _xpersona, _costo, _nota, _cveempresa.Trim)
    End Function
    ''' <summary>
    ''' Only the company key is trimmed. Course key, description and note go as held, while the
    ''' department and position links trim the course key too.
    ''' </summary>
    Private Function InsertCatalogoCursosRecursosByEmpresa( _
                                   ByVal ClaveCurso As String, _
                                   ByVal Descripcion As String, _
                                   ByVal Cantidad As Double, _
                                   ByVal PorPersona As String, _
                                   ByVal Costo As Double, _
                                   ByVal Nota As String, _
                                   ByVal CveEmp As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoCursosRecursosByEmpresa_"
            command.Parameters.Add("@CLAVE_CURSO", ClaveCurso)
            command.Parameters.Add("@descripcion", Descripcion)
            command.Parameters.Add("@cantidad", Cantidad)
            command.Parameters.Add("@x_persona", PorPersona)
            command.Parameters.Add("@costo", Costo)
            command.Parameters.Add("@nota", Nota)
            command.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoCursosRecursosByEmpresa : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Call this first when programming a course. InsertCatalogoProgramacionTrabajadores,
    ''' InsertCatalogoProgramacionSesiones, InsertCatalogoProgramacionRecursos and both
    ''' InsertTrabajadoresVigentes methods all send _id_curso, which only this insert or
    ''' LoadCatalogoProgramacion sets.
    ''' </summary>
    Public Function InsertCatalogoProgramacion()
        ' _cveempresa.Trim runs here, outside the private method's Try. If CveEmpresa was never
        ' set, the NullReferenceException goes straight to the caller and no message box appears.
        ' The Date arguments go through as they are; an unset one is 1/1/0001.
        Return InsertCatalogoProgramacion(_clave_curso, _clave_instructor, _lugar, _estado, _cupo_minimo, _cupo_maximo, _dias, _horas, _fecha_inicial, _fecha_final, _costo_instructor, _costo_recursos, _costo_x_persona, _costo_gastos, _cveempresa.Trim)
    End Function
    ''' <summary>
    ''' Fifteen positional values. The wrapper passes the date fields unchanged, so an unset date
    ''' reaches here as 1/1/0001 and fails inside the Try, ending in the message box.
    ''' </summary>
    Private Function InsertCatalogoProgramacion( _
               ByVal ClaveCurso As String, _
               ByVal ClaveInstructor As String, _
               ByVal Lugar As String, _
               ByVal Estado As String, _
               ByVal CupoMinimo As Integer, _
               ByVal CupoMaximo As Integer, _
               ByVal Dias As Integer, _
               ByVal Horas As Integer, _
               ByVal FechaInicial As Date, _
               ByVal FechaFinal As Date, _
               ByVal CostoInstructor As Double, _
               ByVal CostoRecursos As Double, _
               ByVal CostoXPersona As Double, _
               ByVal CostoGastos As Double, _
               ByVal cveemp As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        ' The adapter is used because this insert reads a result back; the other writes use
        ' ExecuteNonQuery.
        Dim dataAdapter As SqlDataAdapter = Nothing
        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoProgramacion_"
            command.Parameters.Add("@CLAVE_CURSO", ClaveCurso)
            command.Parameters.Add("@CLAVE_INSTRUCTOR", ClaveInstructor)
            command.Parameters.Add("@lugar", Lugar)
            command.Parameters.Add("@estado", Estado)
            command.Parameters.Add("@cupo_minimo", CupoMinimo)
            ' Cupo values go as Integer, with no check here that the minimum is at most the
            ' maximum.
            command.Parameters.Add("@cupo_maximo", CupoMaximo)
            command.Parameters.Add("@dias", Dias)
            command.Parameters.Add("@horas", Horas)
            ' FechaInicial and FechaFinal go as datetime parameters. The Vigentes methods later
            ' send the same two fields, so between the calls they keep the dates used here unless
            ' changed.
            command.Parameters.Add("@fecha_inicial", FechaInicial)
            command.Parameters.Add("@fecha_final", FechaFinal)
            command.Parameters.Add("@costo_instructor", CostoInstructor)
            command.Parameters.Add("@costo_recursos", CostoRecursos)
            command.Parameters.Add("@costo_xpersona", CostoXPersona)
            command.Parameters.Add("@costo_gastos", CostoGastos)
            ' Trimmed again here; the wrapper has already trimmed it, so this Trim never meets
            ' Nothing.
            command.Parameters.Add("@CLAVE_EMPRESA", cveemp.Trim)

            ' Read with an adapter instead of ExecuteNonQuery because the new ID comes back as a
            ' result set.
            dataAdapter = New SqlDataAdapter(command)
            ' The first cell is converted to Integer on the assignment below: a decimal 57 becomes
            ' 57, while a DBNull there throws InvalidCastException, which the catch reports in the
            ' same way as an empty result.
            dataAdapter.Fill(dataTable)
            ' The procedure must return the new programming ID as the first column of its first
            ' row. That value becomes IDCurso for the session, resource and worker inserts that
            ' follow. If no row comes back, Rows(0) throws, the message box shows, and _id_curso
            ' keeps its earlier value. Child inserts made after that would carry the earlier ID.
            _id_curso = dataTable.Rows(0)(0)

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoProgramacion : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function InsertCatalogoProgramacionTrabajadores()
        ' Sends _id_curso with the current ClaveTrabajador, ClaveDepto and ClavePuesto. IDCurso
        ' must hold a programming ID before the call.
        Return InsertCatalogoProgramacionTrabajadores(_id_curso, _clave_trabajador, _clave_depto, _clave_puesto)
    End Function
    ''' <summary>
    ''' Four positional values. IDCurso arrives from _id_curso, so a 0 left by an unset field or by
    ''' a NULL ID in a load goes through unchanged.
    ''' </summary>
    Private Function InsertCatalogoProgramacionTrabajadores( _
                                   ByVal IDCurso As Integer, _
                                   ByVal ClaveTrabajador As String, _
                                   ByVal ClaveDepto As String, _
                                   ByVal ClavePuesto As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoProgramacionTrabajadores_"
            ' The parameter is named @ID_PROGRA, but the value is the same _id_curso that
            ' programming procedures take as @ID_CURSO.
            command.Parameters.Add("@ID_PROGRA", IDCurso)
            command.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            command.Parameters.Add("@CLAVE_DEPTO", ClaveDepto)
            command.Parameters.Add("@CLAVE_PUESTO", ClavePuesto)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoCursosRecursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function InsertTrabajadoresVigentesByDeptosPuestos_()
        ' Sends _id_curso with the instance dates. Set IDCurso, FechaInicial and FechaFinal before
        ' calling.
        Return InsertTrabajadoresVigentesByDeptosPuestos_(_id_curso, _fecha_inicial, _fecha_final)
    End Function
    Public Function InsertTrabajadoresVigentesByDeptosPuestosByEmpresa_(ByVal claveemp As String)
        ' claveemp.Trim is evaluated here, outside the private method's Try, so passing Nothing
        ' raises NullReferenceException to the caller. IDCurso, FechaInicial and FechaFinal come
        ' from the instance and must be set first.
        Return InsertTrabajadoresVigentesByDeptosPuestosByEmpresa_(_id_curso, _fecha_inicial, _fecha_final, claveemp.Trim)
    End Function
    ''' <summary>
    ''' Takes only the programming ID and the two dates; the wrapper passes them unchanged from the
    ''' fields.
    ''' </summary>
    Private Function InsertTrabajadoresVigentesByDeptosPuestos_( _
                                ByVal IDCurso As Integer, _
                                ByVal FechaInicial As Date, _
                                ByVal FechaFinal As Date)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            ' 1000 seconds is 16 min 40 s, against the 30-second ADO.NET default. This is the
            ' longest timeout among the write calls.
            command.CommandTimeout = 1000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertTrabajadoresVigentesByDeptosPuestos_"
            ' The same _id_curso is sent here as @ID_PROGRA.
            command.Parameters.Add("@ID_PROGRA", IDCurso)
            command.Parameters.Add("@fecha_inicial", FechaInicial)
            command.Parameters.Add("@fecha_final", FechaFinal)
            ' ExecuteNonQuery waits for the whole procedure within the 1000-second limit; past it
            ' the client raises a timeout SqlException, which the message box reports.
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertTrabajadoresVigentesByDeptosPuestos_ : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same three values as the non-empresa version, plus the company key, which arrives already
    ''' trimmed.
    ''' </summary>
    Private Function InsertTrabajadoresVigentesByDeptosPuestosByEmpresa_( _
                                ByVal IDCurso As Integer, _
                                ByVal FechaInicial As Date, _
                                ByVal FechaFinal As Date, _
                                ByVal ClaveEmp As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            ' Same 1000-second limit (16 min 40 s) as the non-empresa variant.
            command.CommandTimeout = 1000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertTrabajadoresVigentesByDeptosPuestosByEmpresa_"
            command.Parameters.Add("@ID_PROGRA", IDCurso)
            command.Parameters.Add("@fecha_inicial", FechaInicial)
            command.Parameters.Add("@fecha_final", FechaFinal)
            command.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertTrabajadoresVigentesByDeptosPuestosByEmpresa_ : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function InsertCatalogoProgramacionSesiones()
        ' Needs _id_curso from a prior InsertCatalogoProgramacion or LoadCatalogoProgramacion,
        ' plus the session fields. The instructor and place sent are those currently held in
        ' ClaveInstructor and Lugar.
        Return InsertCatalogoProgramacionSesiones(_id_curso, _clave_instructor, _fecha_sesion, _hora_inicio, _hora_fin, _tema, _lugar)
    End Function
    ''' <summary>
    ''' Seven positional values in the same order as the wrapper's list; the date and both hours are
    ''' separate Date values.
    ''' </summary>
    Private Function InsertCatalogoProgramacionSesiones( _
                                ByVal IDCurso As Integer, _
                                ByVal ClaveInstructor As String, _
                                ByVal FechaSesion As Date, _
                                ByVal HoraInicio As Date, _
                                ByVal HoraFin As Date, _
                                ByVal Tema As String, _
                                ByVal Lugar As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoProgramacionSesiones_"
            command.Parameters.Add("@ID_PROGRA", IDCurso)
            command.Parameters.Add("@CLAVE_INSTRUCTOR", ClaveInstructor)
            ' FechaSesion is sent as a full Date. An unset value is 1/1/0001, which the inferred
            ' datetime parameter rejects.
            command.Parameters.Add("@fecha_sesion", FechaSesion)
            ' HoraInicio and HoraFin are Date values, so the date part travels with the time.
            ' Unset, each is 1/1/0001 00:00, which fails the datetime range.
            command.Parameters.Add("@hora_inicio", HoraInicio)
            command.Parameters.Add("@hora_fin", HoraFin)
            ' Tema and Lugar go untrimmed; a Nothing goes as a missing parameter.
            command.Parameters.Add("@Tema", Tema)
            command.Parameters.Add("@Lugar", Lugar)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoProgramacionSesiones : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function InsertCatalogoProgramacionRecursos()
        ' Attaches the resource to _id_curso. The course-level resource insert uses ClaveCurso
        ' with the same description, quantity, per-person flag, cost and note fields.
        Return InsertCatalogoProgramacionRecursos(_id_curso, _descripcion, _cantidad, _xpersona, _costo, _nota)
    End Function
    ''' <summary>
    ''' Same resource values as the course-level insert, keyed by the programming ID instead of the
    ''' course key.
    ''' </summary>
    Private Function InsertCatalogoProgramacionRecursos( _
                                   ByVal IDCurso As Integer, _
                                   ByVal Descripcion As String, _
                                   ByVal Cantidad As Double, _
                                   ByVal PorPersona As String, _
                                   ByVal Costo As Double, _
                                   ByVal Nota As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_InsertCatalogoProgramacionRecursos_"
            ' The resource belongs to the programming row in _id_curso, not to the course catalog.
            command.Parameters.Add("@ID_PROGRA", IDCurso)
            command.Parameters.Add("@descripcion", Descripcion)
            command.Parameters.Add("@cantidad", Cantidad)
            command.Parameters.Add("@x_persona", PorPersona)
            command.Parameters.Add("@costo", Costo)
            command.Parameters.Add("@nota", Nota)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertCatalogoProgramacionRecursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Checks by empresa and clave, while DeleteCatalogoConocimientos deletes by a numeric ID. Both
    ''' keys are trimmed inside the Try, so passing Nothing ends in the message box and a False
    ''' result.
    ''' </summary>
    Public Shared Function DeleteValidaConocimiento(ByVal CveEmp As String, ByVal CveCon As String) As Boolean
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim flag As Integer
        Dim dataTable As New DataTable
        ' ExisteDB starts as False, so the result stays False unless a row with a non-NULL EXISTE
        ' is read. For example EXISTE = 1 gives True, 0 gives False, and NULL passes through the 0
        ' default to False.
        Dim ExisteDB As Boolean
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteValidaConocimiento_"
            command.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            command.Parameters.Add("@CLAVE_CONOCIMIENTO", CveCon.Trim)
            dataAdapter = New SqlDataAdapter(command)
            ' Filled as a table so the first row's EXISTE column can be read after the connection
            ' closes.
            dataAdapter.Fill(dataTable)

            If Not dataTable Is Nothing Then
                If dataTable.Rows.Count > 0 Then
                    Dim ExistDataTable As DataRow = dataTable.Rows(0)
                    ' EXISTE is read from the first row only and converted to Boolean by VB rules,
                    ' where a bit 1 or any non-zero number gives True. A NULL EXISTE, an empty
                    ' result and a caught exception all end in False. A False result therefore
                    ' does not separate "not found" from "query failed".
                    ExisteDB = IIf(Not IsDBNull(ExistDataTable("EXISTE")), ExistDataTable("EXISTE"), 0)
                End If
            End If
            Return ExisteDB

        Catch ex As Exception
            MessageBox.Show("DeleteValidaConocimiento : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by numeric row ID. DeleteValidaConocimiento checks by empresa and clave instead.
    ''' </summary>
    Public Shared Function DeleteCatalogoConocimientos(ByVal ID_Conocimiento As Integer)

        ' Takes only the numeric ID and reads no field; no value comes back to the caller.
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteCatalogoConocimiento_"
            command.Parameters.Add("@ID_CONOCIMIENTO", ID_Conocimiento)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteCatalogoConocimientos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the numeric idioma ID; like the other deletes, it returns no value to the caller.
    ''' </summary>
    Public Shared Function DeleteCatalogoIdiomas(ByVal ID_Idioma As Integer)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteCatalogoIdioma_"
            command.Parameters.Add("@ID_IDIOMA", ID_Idioma)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteCatalogoIdiomas : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by numeric ID and reads no instance field.
    ''' </summary>
    Public Function DeleteCatalogoInstructores(ByVal ID_Instructor As Integer)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteCatalogoInstructores_"
            command.Parameters.Add("@ID_INSTRUCTOR", ID_Instructor)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteCatalogoInstructores : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Shared Function DeleteValidaInstructores(ByVal CveEmp As String, ByVal CveCon As String) As Boolean
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim flag As Integer
        Dim dataTable As New DataTable
        Dim ExisteDB As Boolean
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteValidaInstructores_"
            command.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            command.Parameters.Add("@CLAVE_INSTRUCTOR", CveCon.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            If Not dataTable Is Nothing Then
                If dataTable.Rows.Count > 0 Then
                    Dim ExistDataTable As DataRow = dataTable.Rows(0)
                    ' Same rule as DeleteValidaConocimiento: a non-zero EXISTE in the first row
                    ' gives True. No row, a NULL value or an error all give False.
                    ExisteDB = IIf(Not IsDBNull(ExistDataTable("EXISTE")), ExistDataTable("EXISTE"), 0)
                End If
            End If
            Return ExisteDB

        Catch ex As Exception
            MessageBox.Show("DeleteValidaInstructores : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function DeleteCatalogoInstructoresCursos(ByVal ID_Curso As Integer)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteCatalogoInstructoresCursos_"
            command.Parameters.Add("@ID_CURSO", ID_Curso)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteCatalogoInstructoresCursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Shared Function DeleteValidaCursos(ByVal CveEmp As String, ByVal CveCon As String) As Boolean
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing

        Dim flag As Integer
        Dim dataTable As New DataTable
        Dim ExisteDB As Boolean
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteValidaCursos_"
            command.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            command.Parameters.Add("@CLAVE_CURSO", CveCon.Trim)
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)

            If Not dataTable Is Nothing Then
                If dataTable.Rows.Count > 0 Then
                    Dim ExistDataTable As DataRow = dataTable.Rows(0)
                    ' Only the first row's EXISTE counts. A missing row, a NULL or a failed query
                    ' returns False.
                    ExisteDB = IIf(Not IsDBNull(ExistDataTable("EXISTE")), ExistDataTable("EXISTE"), 0)
                End If
            End If
            Return ExisteDB

        Catch ex As Exception
            MessageBox.Show("DeleteValidaInstructores : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Deletes by numeric ID. DeleteValidaCursos checks by empresa and clave.
    ''' </summary>
    Public Function DeleteCatalogoCursos(ByVal ID_Curso As Integer)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteCatalogoCursos_"
            command.Parameters.Add("@ID_CURSO", ID_Curso)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteCatalogoCursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes one course-knowledge link by its integer ID; no field is read.
    ''' </summary>
    Public Function DeleteCatalogoCursosConocimientos(ByVal ID_Conocimiento As Integer)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteCatalogoCursosConocimientos_"
            command.Parameters.Add("@ID_CONOCIMIENTO", ID_Conocimiento)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteCatalogoCursosConocimientos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes one course-department link by its integer ID.
    ''' </summary>
    Public Function DeleteCatalogoCursosDeptos(ByVal ID_Depto As Integer)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteCatalogoCursosDeptos_"
            command.Parameters.Add("@ID_DEPTO", ID_Depto)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteCatalogoCursosDeptos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes one course-position link by its integer ID.
    ''' </summary>
    Public Function DeleteCatalogoCursosPuestos(ByVal ID_Puesto As Integer)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteCatalogoCursosPuestos_"
            command.Parameters.Add("@ID_PUESTO", ID_Puesto)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteCatalogoCursosPuestos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function DeleteCatalogoCursosRecursos(ByVal ID_Recurso As Integer)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteCatalogoCursosRecursos_"
            command.Parameters.Add("@ID_RECURSO", ID_Recurso)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteCatalogoCursosRecursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deleting by an argument leaves _id_curso as it was, so an object that held this programming
    ''' still carries the deleted ID and sends it on any later child insert.
    ''' </summary>
    Public Function DeleteCatalogoProgramacion(ByVal ID_Curso As Integer)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteCatalogoProgramacion_"
            command.Parameters.Add("@ID_CURSO", ID_Curso)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteCatalogoProgramacion : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Removes one enrolled-worker row by its integer ID, the key UpdateEvaluacionByTrabajador_
    ''' also uses.
    ''' </summary>
    Public Function DeleteCatalogoProgramacionTrabajadores(ByVal ID_Trabajador As Integer)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteCatalogoProgramacionTrabajadores_"
            command.Parameters.Add("@ID_TRABAJADOR", ID_Trabajador)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteCatalogoProgramacionTrabajadores : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes one session by its own ID, not by the programming ID.
    ''' </summary>
    Public Function DeleteCatalogoProgramacionSesiones(ByVal ID_Sesion As Integer)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteCatalogoProgramacionSesiones_"
            command.Parameters.Add("@ID_SESION", ID_Sesion)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteCatalogoProgramacionSesiones : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes one programming resource by its ID.
    ''' </summary>
    Public Function DeleteCatalogoProgramacionRecursos(ByVal ID_Recurso As Integer)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteCatalogoProgramacionRecursos_"
            command.Parameters.Add("@ID_RECURSO", ID_Recurso)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteCatalogoProgramacionRecursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Shared Function DeleteKardexCursosTrabajadores_(ByVal ID_Trabajador As Integer)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_DeleteKardexCursosTrabajadores_"
            command.Parameters.Add("@ID_TRABAJADOR", ID_Trabajador)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteKardexCursosTrabajadores_ : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function UpdateCatalogoInstructores()
        ' Sends no empresa key and no RFC, only the nine instructor fields.
        Return UpdateCatalogoInstructores(_clave_instructor, _tipo_instructor, _clave_trabajador, _nombre_instructor, _direccion, _telefono, _clave_escolaridad, _styps, _tarifa)
    End Function
    ''' <summary>
    ''' Same nine positional values as InsertCatalogoInstructores, sent to the update procedure,
    ''' with no company and no RFC.
    ''' </summary>
    Private Function UpdateCatalogoInstructores( _
                                    ByVal ClaveInstructor As String, _
                                    ByVal TipoInstructor As Integer, _
                                    ByVal ClaveTrabajador As String, _
                                    ByVal NombreInstructor As String, _
                                    ByVal Direccion As String, _
                                    ByVal Telefono As String, _
                                    ByVal Escolaridad As String, _
                                    ByVal styps As String, _
                                    ByVal tarifa As Double)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_UpdateCatalogoInstructores_"
            command.Parameters.Add("@CLAVE_INSTRUCTOR", ClaveInstructor)
            command.Parameters.Add("@tipo_instructor", TipoInstructor)
            command.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            command.Parameters.Add("@nombre_instructor", NombreInstructor)
            command.Parameters.Add("@direccion", Direccion)
            command.Parameters.Add("@telefono", Telefono)
            command.Parameters.Add("@CLAVE_ESCOLARIDAD", Escolaridad)
            command.Parameters.Add("@styps", styps)
            command.Parameters.Add("@tarifa", tarifa)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("UpdateCatalogoInstructores : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends no RFC. The Actualiza variant is the instructor write that also carries Rfc.
    ''' </summary>
    Public Function UpdateCatalogoInstructoresByEmpresa()
        ' CveEmpresa is passed as is and trimmed inside the Try, so Nothing shows the message box
        ' rather than throwing to the caller. ActualizaCatalogoInstructoresByEmpresa trims it here
        ' instead.
        Return UpdateCatalogoInstructoresByEmpresa(_clave_instructor, _tipo_instructor, _clave_trabajador, _nombre_instructor, _direccion, _telefono, _clave_escolaridad, _styps, _tarifa, _cveempresa)
    End Function
    ''' <summary>
    ''' CveEmp arrives untrimmed from the wrapper and is trimmed below, inside the Try.
    ''' </summary>
    Private Function UpdateCatalogoInstructoresByEmpresa( _
                                    ByVal ClaveInstructor As String, _
                                    ByVal TipoInstructor As Integer, _
                                    ByVal ClaveTrabajador As String, _
                                    ByVal NombreInstructor As String, _
                                    ByVal Direccion As String, _
                                    ByVal Telefono As String, _
                                    ByVal Escolaridad As String, _
                                    ByVal styps As String, _
                                    ByVal tarifa As Double, _
                                    ByVal CveEmp As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_UpdateCatalogoInstructoresByEmpresa_"
            command.Parameters.Add("@CLAVE_INSTRUCTOR", ClaveInstructor)
            command.Parameters.Add("@tipo_instructor", TipoInstructor)
            command.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            command.Parameters.Add("@nombre_instructor", NombreInstructor)
            command.Parameters.Add("@direccion", Direccion)
            command.Parameters.Add("@telefono", Telefono)
            command.Parameters.Add("@CLAVE_ESCOLARIDAD", Escolaridad)
            command.Parameters.Add("@styps", styps)
            command.Parameters.Add("@tarifa", tarifa)
            command.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("UpdateCatalogoInstructores : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function UpdateCatalogoCursos()
        ' Sends no empresa key, STPS codes or hours. Only the fourteen listed course fields go to
        ' the procedure. Tipo and obligatorio left as Nothing by a load go without a value.
        Return UpdateCatalogoCursos(_clave_curso, _nombre_curso, _tipo_curso, _obligatorio, _requisitos, _valor_curricular, _cupo_minimo, _cupo_maximo, _observaciones, _dirigido, _costo_instructor, _costo_recursos, _costo_x_persona, _temario)
    End Function
    ''' <summary>
    ''' Fourteen positional values in the same order as the first fourteen of the course insert.
    ''' </summary>
    Private Function UpdateCatalogoCursos( _
                                    ByVal ClaveCurso As String, _
                                    ByVal NombreCurso As String, _
                                    ByVal TipoCurso As String, _
                                    ByVal Obligatorio As String, _
                                    ByVal Requisitos As String, _
                                    ByVal ValorCurricular As Double, _
                                    ByVal CupoMinimo As Integer, _
                                    ByVal CupoMaximo As Integer, _
                                    ByVal Observaciones As String, _
                                    ByVal Dirigido As String, _
                                    ByVal CostoInstructor As Double, _
                                    ByVal CostoRecursos As Double, _
                                    ByVal CostoXPersona As Double, _
                                    ByVal temario As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_UpdateCatalogoCursos_"
            command.Parameters.Add("@CLAVE_CURSO", ClaveCurso)
            command.Parameters.Add("@nombre_curso", NombreCurso)
            command.Parameters.Add("@tipo_curso", TipoCurso)
            command.Parameters.Add("@obligatorio", Obligatorio)
            command.Parameters.Add("@requisitos", Requisitos)
            command.Parameters.Add("@valor_curricular", ValorCurricular)
            command.Parameters.Add("@cupo_minimo", CupoMinimo)
            command.Parameters.Add("@cupo_maximo", CupoMaximo)
            command.Parameters.Add("@observaciones", Observaciones)
            command.Parameters.Add("@dirigido", Dirigido)
            command.Parameters.Add("@costo_instructor", CostoInstructor)
            command.Parameters.Add("@costo_recursos", CostoRecursos)
            command.Parameters.Add("@costo_xpersona", CostoXPersona)
            command.Parameters.Add("@temario", temario)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("UpdateCatalogoCursos : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    Public Function UpdateCatalogoProgramacion()
        ' Sends no empresa key, unlike InsertCatalogoProgramacion. IDCurso selects the row.
        ' FechaInicial and FechaFinal must be real dates: an unset Date is 1/1/0001, outside the
        ' datetime range.
        Return UpdateCatalogoProgramacion(_id_curso, _clave_curso, _clave_instructor, _lugar, _estado, _cupo_minimo, _cupo_maximo, _dias, _horas, _fecha_inicial, _fecha_final, _costo_instructor, _costo_recursos, _costo_x_persona, _costo_gastos)
    End Function
    ''' <summary>
    ''' The programming ID comes first, then the same fourteen values in the order the insert uses,
    ''' without the company key.
    ''' </summary>
    Private Function UpdateCatalogoProgramacion( _
               ByVal IDCurso As Integer, _
               ByVal ClaveCurso As String, _
               ByVal ClaveInstructor As String, _
               ByVal Lugar As String, _
               ByVal Estado As String, _
               ByVal CupoMinimo As Integer, _
               ByVal CupoMaximo As Integer, _
               ByVal Dias As Integer, _
               ByVal Horas As Integer, _
               ByVal FechaInicial As Date, _
               ByVal FechaFinal As Date, _
               ByVal CostoInstructor As Double, _
               ByVal CostoRecursos As Double, _
               ByVal CostoXPersona As Double, _
               ByVal CostoGastos As Double)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_UpdateCatalogoProgramacion_"
            ' The parameter is @ID_CURSO here; the child inserts send the same value as
            ' @ID_PROGRA.
            command.Parameters.Add("@ID_CURSO", IDCurso)
            command.Parameters.Add("@CLAVE_CURSO", ClaveCurso)
            command.Parameters.Add("@CLAVE_INSTRUCTOR", ClaveInstructor)
            command.Parameters.Add("@lugar", Lugar)
            command.Parameters.Add("@estado", Estado)
            command.Parameters.Add("@cupo_minimo", CupoMinimo)
            command.Parameters.Add("@cupo_maximo", CupoMaximo)
            command.Parameters.Add("@dias", Dias)
            command.Parameters.Add("@horas", Horas)
            command.Parameters.Add("@fecha_inicial", FechaInicial)
            command.Parameters.Add("@fecha_final", FechaFinal)
            command.Parameters.Add("@costo_instructor", CostoInstructor)
            command.Parameters.Add("@costo_recursos", CostoRecursos)
            command.Parameters.Add("@costo_xpersona", CostoXPersona)
            command.Parameters.Add("@costo_gastos", CostoGastos)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("UpdateCatalogoProgramacion : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends only IDCurso and CostoXPersona; every other programming column is left out of this
    ''' call. Set IDCurso first, from InsertCatalogoProgramacion or LoadCatalogoProgramacion.
    ''' </summary>
    Public Function UpdateCatalogoProgramacionPxPByID_()
        Return UpdateCatalogoProgramacionPxPByID_(_id_curso, _costo_x_persona)
    End Function
    ''' <summary>
    ''' Only two values go out, the programming ID and the per-person cost.
    ''' </summary>
    Private Function UpdateCatalogoProgramacionPxPByID_( _
                                   ByVal IDCurso As Integer, _
                                   ByVal CostoXPersona As Double)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim dataAdapter As SqlDataAdapter = Nothing
        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_UpdateCatalogoProgramacionPxPByID_"
            command.Parameters.Add("@ID_CURSO", IDCurso)
            command.Parameters.Add("@costo_xpersona", CostoXPersona)
            ' Filled as a table because the procedure returns the stored per-person cost as a
            ' result set.
            dataAdapter = New SqlDataAdapter(command)
            dataAdapter.Fill(dataTable)
            ' The field takes whatever the procedure returns in the first cell, so after this call
            ' CostoXPersona holds the server's value, not necessarily the one that was sent. If no
            ' row comes back, Rows(0) throws, the message box shows and the field keeps the sent
            ' value.
            _costo_x_persona = dataTable.Rows(0)(0)
        Catch ex As Exception
            MessageBox.Show("UpdateCatalogoProgramacionPxPByID_ : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
            dataAdapter.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shared and fed only by arguments. Calificacion is a Double sent as a float parameter, so a
    ''' grade such as 8.5 keeps its fraction.
    ''' </summary>
    Public Shared Function UpdateEvaluacionByTrabajador_( _
                                   ByVal IDTrabajador As Integer, _
                                   ByVal Estatus As String, _
                                   ByVal Calificacion As Double, _
                                   ByVal Nota As String)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_UpdateEvaluacionByTrabajador_"
            ' Sends the status as text and the note as given. A Nothing note leaves @nota without
            ' a value, so it is omitted rather than sent as NULL.
            command.Parameters.Add("@ID_TRABAJADOR", IDTrabajador)
            command.Parameters.Add("@estatus", Estatus)
            command.Parameters.Add("@calificacion", Calificacion)
            command.Parameters.Add("@nota", Nota)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("UpdateEvaluacionByTrabajador_ : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends only the ID. The status to set is up to the procedure.
    ''' </summary>
    Public Shared Function UpdateCatalogoProgramacionEstatus_( _
                                   ByVal IDCurso As Integer)

        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand = Nothing
        Dim flag As Integer
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            connection.Open()

            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CPT_UpdateCatalogoProgramacionEstatus_"
            ' Sends only the programming key as @ID_CURSO, the name the programming load, update
            ' and delete also use.
            command.Parameters.Add("@ID_CURSO", IDCurso)
            flag = command.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("UpdateCatalogoProgramacionEstatus_ : " + ex.Message)
        Finally
            connection.Close()
            command.Dispose()
            connection.Dispose()
        End Try
    End Function

End Class
End Namespace
