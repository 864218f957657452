' Holds one absence or incapacity record for a worker and saves or deletes it through SQL Server
' stored procedures. The instance methods send the record's fields as stored procedure parameters.
' The shared functions read absences by type and date, or a worker's incapacities, into a
' DataTable. Every method opens its own connection from the global system connection string and
' closes it in Finally. Errors are shown in a message box instead of being rethrown, so a caller
' cannot tell whether a call succeeded.
Imports System.Data
Imports System.Data.SqlClient


Namespace CAP_ALLETIX
    ''' <summary>
    ''' The properties are plain backing-field wrappers with no validation, so whatever is assigned
    ''' reaches the stored procedure unchanged, apart from the conversions noted in
    ''' InsertIncapacidad.
    ''' </summary>
    Public Class CLS_AUSENTISMO
#Region "Propiedades/Campos"
        ''' <summary>
        ''' Only DeleteIncapacidad reads this key, and InsertIncapacidad never fills it in, so a
        ''' caller must assign Id before deleting.
        ''' </summary>
        Private _ID As Integer
        Public Property Id() As Integer
            Set(ByVal value As Integer)
                _ID = value
            End Set
            Get
                Return _ID
            End Get
        End Property

        Private _CLAVE_TRABAJADOR As String = ""
        Public Property ClaveTrabajador() As String
            Set(ByVal value As String)
                _CLAVE_TRABAJADOR = value
            End Set
            Get
                Return _CLAVE_TRABAJADOR
            End Get
        End Property

        ''' <summary>
        ''' The start and end dates default to the moment the object is built, so an insert with
        ''' unset dates records a zero-length span at that time.
        ''' </summary>
        Private _fecha_inicio As Date = Date.Now
        Public Property FechaInicial() As Date
            Set(ByVal value As Date)
                _fecha_inicio = value
            End Set
            Get
                Return _fecha_inicio
            End Get
        End Property

        Private _fecha_fin As Date = Date.Now
        Public Property FechaFinal() As Date
            Set(ByVal value As Date)
                _fecha_fin = value
            End Set
            Get
                Return _fecha_fin
            End Get
        End Property

        Private _duracion As Integer = 0
        Public Property Duracion() As Integer
            Set(ByVal value As Integer)
                _duracion = value
            End Set
            Get
                Return _duracion
            End Get
        End Property

        Private _tipo_ausentismo As String = ""
        Public Property TipoAusentismo() As String
            Set(ByVal value As String)
                _tipo_ausentismo = value
            End Set
            Get
                Return _tipo_ausentismo
            End Get
        End Property

        Private _clasificacion As String = ""
        Public Property Clasificacion() As String
            Set(ByVal value As String)
                _clasificacion = value
            End Set
            Get
                Return _clasificacion
            End Get
        End Property

        Private _nota As String = ""
        Public Property Nota() As String
            Set(ByVal value As String)
                _nota = value
            End Set
            Get
                Return _nota
            End Get
        End Property

        Private _folio_incapacidad As String = ""
        Public Property FolioIncapacidad() As String
            Set(ByVal value As String)
                _folio_incapacidad = value
            End Set
            Get
                Return _folio_incapacidad
            End Get
        End Property

        Private _ramaImss As String = ""
        Public Property RamaImss() As String
            Set(ByVal value As String)
                _ramaImss = value
            End Set
            Get
                Return _ramaImss
            End Get
        End Property

        Private _riesgo As String = ""
        ''' <summary>
        ''' This property is typed Object but stored as a string through CStr, so an assigned number
        ''' such as 3 is kept and returned as "3".
        ''' </summary>
        Public Property RiesgoTrabajo() As Object
            Set(ByVal value As Object)
                _riesgo = CStr(value)
            End Set
            Get
                Return _riesgo
            End Get
        End Property

        Private _secuela As String = ""
        Public Property Secuela() As String
            Set(ByVal value As String)
                _secuela = value
            End Set
            Get
                Return _secuela
            End Get
        End Property


#End Region


#Region "Propiedades shared"

#End Region

#Region "Constructores"
        Public Sub New()

        End Sub
#End Region

#Region "Metodos/Funciones"
        ''' <summary>
        ''' Sends every field except Id as one stored procedure call; the row count from
        ''' ExecuteNonQuery is stored in a local and not checked.
        ''' </summary>
        Public Sub InsertIncapacidad()
            Dim cmd As SqlCommand
            Dim cn As SqlConnection

            Try
                ' A new connection is opened for each call, so nothing is shared between instances
                ' or calls.
                cn = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand

                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_CAP_AddIncapacidad_ "
                    .Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
                    .Parameters.Add("@fecha_i", _fecha_inicio)
                    .Parameters.Add("@fecha_f", _fecha_fin)
                    .Parameters.Add("@duracion", _duracion)
                    .Parameters.Add("@tipo", _tipo_ausentismo)
                    ' The classification is upper-cased before sending, so "parcial" and "PARCIAL"
                    ' reach the database as the same value.
                    .Parameters.Add("@clasificacion", _clasificacion.ToUpper())
                    .Parameters.Add("@nota", _nota)
                    .Parameters.Add("@folio", _folio_incapacidad)
                    ' In VB a String compared with Nothing also matches "", so these IIf calls
                    ' turn a Nothing value into an empty string, and the procedure receives ""
                    ' rather than NULL.
                    .Parameters.Add("@CLAVE_RAMA", IIf(_ramaImss = Nothing, "", _ramaImss))
                    .Parameters.Add("@CLAVE_RIESGO", IIf(_riesgo = Nothing, "", _riesgo))
                    .Parameters.Add("@CLAVE_SECUELA", IIf(_secuela = Nothing, "", _secuela))
                    Dim resultado As Integer = .ExecuteNonQuery()
                End With

            Catch ex As Exception
                ' The exception is swallowed after the message, so the caller continues as if the
                ' insert had run.
                MessageBox.Show("CLS_AUSENTISMO.InsertIncapacidad : " & ex.Message)
            Finally
                ' The null-conditional calls skip cleanup for any object that was never created
                ' because an earlier step threw.
                cn?.Close()
                cmd?.Dispose()
                cn?.Dispose()
            End Try
        End Sub

#Region "Delete"
        ''' <summary>
        ''' Removes the record identified by the current Id; no other field is sent.
        ''' </summary>
        Public Sub DeleteIncapacidad()
            Dim cmd As SqlCommand
            Dim cn As SqlConnection

            Try
                cn = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand

                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_CAP_DeleteIncapacidad_ "
                    ' If Id was never assigned it is 0, and 0 is what the procedure receives.
                    .Parameters.Add("@ID_INCAPACIDAD", _ID)
                    Dim resultado As Integer = .ExecuteNonQuery()
                End With

            Catch ex As Exception
                MessageBox.Show("CLS_AUSENTISMO.DeleteIncapacidad : " & ex.Message)
            Finally
                cn?.Close()
                cmd?.Dispose()
                cn?.Dispose()
            End Try

        End Sub

#End Region

#End Region

#Region "Metodos/Funciones Shared"
        ''' <summary>
        ''' Returns the absences of the given type that fall on a single day.
        ''' </summary>
        Public Shared Function GetAusentismosByTipoAndFecha(ByVal ClaveAusentismo As String, ByVal Fecha As Date) As DataTable
            Dim cmd As SqlCommand
            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable


            Try
                cn = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand

                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_GRL_GetAusentismosByFecha_ "
                    .Parameters.Add("@CLAVE_AUSENTISMO", ClaveAusentismo)
                    ' The same date goes in as both range start and end, which limits the query to
                    ' that one day.
                    .Parameters.Add("@fecha_i", Fecha)
                    .Parameters.Add("@fecha_f", Fecha)

                    ' The adapter runs the already-opened command and loads the result rows into
                    ' dt, and dt is returned from inside Try.
                    da = New SqlDataAdapter(cmd)
                    da.Fill(dt)
                    Return dt
                End With

            Catch ex As Exception
                ' After the message the function ends without a Return, so a failed query gives
                ' the caller Nothing rather than an empty table.
                MessageBox.Show("GetAusentismosByTipoAndFecha : " & ex.Message)
            Finally
                cn?.Close()
                cmd?.Dispose()
                dt.Dispose()
                da?.Dispose()
                cn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Loads every incapacity the procedure returns for one worker key into a DataTable,
        ''' filtering by that key only.
        ''' </summary>
        Public Shared Function GetIncapacidadesByTrabajador(ByVal ClaveTrabajador As String) As DataTable
            Dim cmd As SqlCommand
            Dim cn As SqlConnection
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Try
                cn = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlCommand

                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_GRL_GetTrabajadorIncapacidades_"
                    .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)

                    da = New SqlDataAdapter(cmd)
                    ' As in GetAusentismosByTipoAndFecha, dt is returned from inside Try, Finally
                    ' still runs before control leaves, and an exception makes the function return
                    ' Nothing.
                    da.Fill(dt)
                    Return dt
                End With

            Catch ex As Exception
                MessageBox.Show("GetIncapacidadesByTrabajador : " & ex.Message)
            Finally
                cn?.Close()
                cmd?.Dispose()
                dt.Dispose()
                da?.Dispose()
                cn?.Dispose()
            End Try
        End Function


#End Region

    End Class
End Namespace
