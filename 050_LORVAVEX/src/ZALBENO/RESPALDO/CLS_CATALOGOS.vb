' Wraps a set of SQL Server stored procedures whose names refer to respaldo catalogs,
' notifications, properties and a log (bitacora), one public function per procedure. Every
' function builds its own SqlConnection from gCONFIG.CONN_STRING_SIST, runs one procedure, fills a
' DataTable from whatever result set it returns, and closes everything in Finally. All but one
' function are Shared and take their inputs as arguments. ActualizaPropiedadesRespaldo is the
' instance method: it reads the private fields, so a caller sets the properties first and then
' calls it. Errors surface only as a MessageBox prefixed with a function name, after which the
' function ends with its type's default value.
Imports System.Data.SqlClient
Namespace ZALBENO.RESPALDO
''' <summary>
''' Instances carry one set of property values for ActualizaPropiedadesRespaldo; the Shared
''' functions never touch instance state, so they are called on the class itself.
''' </summary>
Public Class CLS_CATALOGOS

#Region "Propiedades"
    ''' <summary>
    ''' Backing fields for the public properties; the only reader besides the getters is
    ''' ActualizaPropiedadesRespaldo, which sends each field as one procedure parameter.
    ''' </summary>
    Private _ClaveResp As String
    Private _RutaLocal As String
    Private _RutaExt1 As String
    Private _RutaExt2 As String
    Private _DepuraLog As Boolean
    Private _NumDias As Integer
    ''' <summary>
    ''' Sent as its own parameter next to the seven weekday flags below; nothing in this class keeps
    ''' it consistent with them, so any reconciliation happens in the procedure or the caller.
    ''' </summary>
    Private _TodosDias As Boolean
    Private _Lun As Boolean
    Private _Mar As Boolean
    Private _Mie As Boolean
    Private _Jue As Boolean
    Private _Vie As Boolean
    Private _Sab As Boolean
    Private _Dom As Boolean
    Private _ComprimeZip As Boolean
    ''' <summary>
    ''' If never assigned this stays DateTime.MinValue, which the inferred SQL datetime parameter
    ''' type cannot hold, so the update call would end in the Catch block.
    ''' </summary>
    Private _Hora As DateTime
    Private _AplicacionWinRAR As String
    ''' <summary>
    ''' Dim at class level declares a Private field, like the ones above.
    ''' </summary>
    Dim _Carpeta_Aplicaciones As Boolean

    ''' <summary>
    ''' Exposed as String but stored in a Boolean field, so a set goes through Visual Basic's
    ''' String-to-Boolean conversion ("True"/"False" or numeric text) and a get returns the
    ''' Boolean's text form; text that cannot convert throws InvalidCastException at the setter.
    ''' </summary>
    Public Property Carpeta_Aplicaciones() As String
        Get
            Return _Carpeta_Aplicaciones
        End Get
        Set(ByVal value As String)
            _Carpeta_Aplicaciones = value
        End Set
    End Property

    Public Property AplicacionWinRAR As String
        Get
            Return Me._AplicacionWinRAR
        End Get
        Set(ByVal Value As String)
            Me._AplicacionWinRAR = Value
        End Set
    End Property

    Public Property ClaveResp As String
        Get
            Return Me._ClaveResp
        End Get
        Set(ByVal Value As String)
            Me._ClaveResp = Value
        End Set
    End Property

    Public Property RutaLocal() As String
        Get
            Return Me._RutaLocal
        End Get
        Set(ByVal Value As String)
            Me._RutaLocal = Value
        End Set
    End Property

    Public Property RutaExt1() As String
        Get
            Return Me._RutaExt1
        End Get
        Set(ByVal Value As String)
            Me._RutaExt1 = Value
        End Set
    End Property

    Public Property RutaExt2() As String
        Get
            Return Me._RutaExt2
        End Get
        Set(ByVal Value As String)
            Me._RutaExt2 = Value
        End Set
    End Property

    Public Property ComprimeZip() As Boolean
        Get
            Return Me._ComprimeZip
        End Get
        Set(ByVal Value As Boolean)
            Me._ComprimeZip = Value
        End Set
    End Property
    Public Property DepuraLog() As Boolean
        Get
            Return Me._DepuraLog
        End Get
        Set(ByVal Value As Boolean)
            Me._DepuraLog = Value
        End Set
    End Property
    Public Property NumDias() As Integer
        Get
            Return Me._NumDias
        End Get
        Set(ByVal Value As Integer)
            Me._NumDias = Value
        End Set
    End Property

    Public Property TodosDias() As Boolean
        Get
            Return Me._TodosDias
        End Get
        Set(ByVal Value As Boolean)
            Me._TodosDias = Value
        End Set
    End Property

    Public Property Lun() As Boolean
        Get
            Return Me._Lun
        End Get
        Set(ByVal Value As Boolean)
            Me._Lun = Value
        End Set
    End Property

    Public Property Mar() As Boolean
        Get
            Return Me._Mar
        End Get
        Set(ByVal Value As Boolean)
            Me._Mar = Value
        End Set
    End Property

    Public Property Mie() As Boolean
        Get
            Return Me._Mie
        End Get
        Set(ByVal Value As Boolean)
            Me._Mie = Value
        End Set
    End Property

    Public Property Jue() As Boolean
        Get
            Return Me._Jue
        End Get
        Set(ByVal Value As Boolean)
            Me._Jue = Value
        End Set
    End Property

    Public Property Vie() As Boolean
        Get
            Return Me._Vie
        End Get
        Set(ByVal Value As Boolean)
            Me._Vie = Value
        End Set
    End Property

    Public Property Sab() As Boolean
        Get
            Return Me._Sab
        End Get
        Set(ByVal Value As Boolean)
            Me._Sab = Value
        End Set
    End Property

    Public Property Dom() As Boolean
        Get
            Return Me._Dom
        End Get
        Set(ByVal Value As Boolean)
            Me._Dom = Value
        End Set
    End Property

    Public Property Hora() As DateTime
        Get
            Return Me._Hora
        End Get
        Set(ByVal Value As DateTime)
            Me._Hora = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Takes no arguments and returns whatever rows sp_GetRespaldosActivos_ produces; on any
    ''' exception it shows a message and returns Nothing, so callers must check for Nothing before
    ''' binding or iterating.
    ''' </summary>
    Public Shared Function GetRespaldosActivos() As DataTable

        ' These locals start as Nothing, which the null-conditional calls in Finally depend on
        ' when an exception occurs before an object is created.
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Adp As SqlDataAdapter

        Dim Dt As New DataTable()
        Try
            ' A new connection per call means no connection is shared between the functions in
            ' this class; pooling, if enabled by the connection string, is left to SqlClient.
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand()
            Cmd.Connection = Conn
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_GetRespaldosActivos_"
            Adp = New SqlDataAdapter(Cmd)
            ' Fill runs the procedure on the already-open connection and leaves it open; closing
            ' happens in Finally.
            Adp.Fill(Dt)
            Return Dt
        Catch ex As Exception
            ' After the message the function falls out of Try without a Return, so Visual Basic
            ' supplies the default Nothing.
            MessageBox.Show("GetRespaldosActivos : " & ex.Message)
        Finally
            ' Finally runs both after a Return and after a caught exception; the ?. skips objects
            ' never created, e.g. when Open throws before Cmd exists.
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Adp?.Dispose()
            Conn?.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Looks up rows for one key; the key is trimmed before it is bound, so " A1 " and "A1" reach
    ''' the procedure as the same value.
    ''' </summary>
    Public Shared Function GetCatalogoRespaldo(Clave As String) As DataTable

        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Adp As SqlDataAdapter

        Dim Dt As New DataTable()
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand()
            Cmd.Connection = Conn
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_GetCatalogoRespaldos_"
            ' Calling Trim on a Nothing key throws NullReferenceException inside Try, which lands
            ' in the Catch below and returns Nothing.
            Cmd.Parameters.Add("@CVERESP", Clave.Trim)
            Adp = New SqlDataAdapter(Cmd)
            Adp.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoRespaldo : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Adp?.Dispose()
            Conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' All three arguments are trimmed strings; Activado is passed as text, not Boolean, so its
    ''' accepted values are defined by the procedure.
    ''' </summary>
    Public Shared Function ActualizaCatalogoRespaldo(Clave As String, Descripcion As String, Activado As String) As DataTable

        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Adp As SqlDataAdapter

        Dim Dt As New DataTable()
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand()
            Cmd.Connection = Conn
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_ActualizaCatalogoRespaldos_"
            Cmd.Parameters.Add("@CVERESP", Clave.Trim)
            Cmd.Parameters.Add("@DESRESP", Descripcion.Trim)
            ' Parameters.Add(name, value) infers the SQL type from the .NET value, here nvarchar
            ' from String.
            Cmd.Parameters.Add("@ACTIVADO", Activado.Trim)
            Adp = New SqlDataAdapter(Cmd)
            Adp.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("ActualizaCatalogoRespaldo : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Adp?.Dispose()
            Conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as ActualizaCatalogoRespaldo, binding a name and an address for one key; any of
    ''' the three being Nothing ends in the Catch.
    ''' </summary>
    Public Shared Function ActualizaNotificaRespaldo(Clave As String, Nombre As String, Correo As String) As DataTable

        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Adp As SqlDataAdapter

        Dim Dt As New DataTable()
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand()
            Cmd.Connection = Conn
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_ActualizaNotificaRespaldos_"
            Cmd.Parameters.Add("@CVERESP", Clave.Trim)
            Cmd.Parameters.Add("@NOMBRE", Nombre.Trim)
            Cmd.Parameters.Add("@CORREO", Correo.Trim)
            Adp = New SqlDataAdapter(Cmd)
            Adp.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("ActualizaNotificaRespaldo : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Adp?.Dispose()
            Conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Parameterless read of the log rows; returns Nothing on failure like the other readers.
    ''' </summary>
    Public Shared Function GetBitacoraRespaldo() As DataTable

        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Adp As SqlDataAdapter

        Dim Dt As New DataTable()
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand()
            Cmd.Connection = Conn
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_GetBitacoraRespaldo_"
            Adp = New SqlDataAdapter(Cmd)
            Adp.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetBitacoraRespaldo : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Adp?.Dispose()
            Conn?.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' ID is an Integer and bound untouched, so unlike the string keys there is no trimming or null
    ''' case.
    ''' </summary>
    Public Shared Function DepuraBitacoraByID(ID As Integer) As DataTable

        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Adp As SqlDataAdapter

        Dim Dt As New DataTable()
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand()
            Cmd.Connection = Conn
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_DepuraRespaldosByID_"
            Cmd.Parameters.Add("@ID", ID)
            Adp = New SqlDataAdapter(Cmd)
            Adp.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("DepuraBitacoraByID : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Adp?.Dispose()
            Conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Dias is passed through unchanged; any range check, such as for zero or negative values, lies
    ''' in the procedure.
    ''' </summary>
    Public Shared Function GetBitacoraDepura(Dias As Integer) As DataTable

        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Adp As SqlDataAdapter

        Dim Dt As New DataTable()
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand()
            Cmd.Connection = Conn
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_GetRespaldosDepura_"
            Cmd.Parameters.Add("@DIAS", Dias)
            Adp = New SqlDataAdapter(Cmd)
            Adp.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetBitacoraDepura : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Adp?.Dispose()
            Conn?.Dispose()
        End Try

    End Function

    Public Shared Function GetPropiedadesRespaldo(Clave As String) As DataTable

        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Adp As SqlDataAdapter

        Dim Dt As New DataTable()
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand()
            Cmd.Connection = Conn
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_GetPropiedadesRespaldo_"
            Cmd.Parameters.Add("@CLAVE", Clave.Trim)
            Adp = New SqlDataAdapter(Cmd)
            Adp.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetPropiedadesRespaldo : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Adp?.Dispose()
            Conn?.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Opcion is bound as an Integer alongside the trimmed key; which values it accepts is decided
    ''' by the procedure.
    ''' </summary>
    Public Shared Function GetNotificarRespaldo(Clave As String, Opcion As Integer) As DataTable

        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Adp As SqlDataAdapter

        Dim Dt As New DataTable()
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand()
            Cmd.Connection = Conn
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_GetNotificarRespaldos_"
            Cmd.Parameters.Add("@CVERESP", Clave.Trim)
            Cmd.Parameters.Add("@OPCION", Opcion)
            Adp = New SqlDataAdapter(Cmd)
            Adp.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetNotificarRespaldo : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Adp?.Dispose()
            Conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Instance method: it reads the fields set through the properties, so every string property
    ''' (RutaLocal, RutaExt1, RutaExt2, ClaveResp, AplicacionWinRAR) must be assigned first, or its
    ''' Trim throws and the call ends in Catch.
    ''' </summary>
    Public Function ActualizaPropiedadesRespaldo() As DataTable

        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Adp As SqlDataAdapter

        Dim Dt As New DataTable()
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand()
            Cmd.Connection = Conn
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_ActualizaPropiedadesRespaldo_"
            ' The parameter order here follows the Add calls but binding is by name, so reordering
            ' these lines does not change which value reaches which procedure parameter.
            Cmd.Parameters.Add("@RUTALOCAL", _RutaLocal.Trim)
            Cmd.Parameters.Add("@RUTAEXT1", _RutaExt1.Trim)
            Cmd.Parameters.Add("@RUTAEXT2", _RutaExt2.Trim)
            Cmd.Parameters.Add("@DEPURALOG", _DepuraLog)
            Cmd.Parameters.Add("@RESPHIST", _NumDias)
            Cmd.Parameters.Add("@TODOSDIAS", _TodosDias)
            Cmd.Parameters.Add("@LUN", _Lun)
            Cmd.Parameters.Add("@MAR", _Mar)
            Cmd.Parameters.Add("@MIE", _Mie)
            Cmd.Parameters.Add("@JUE", _Jue)
            Cmd.Parameters.Add("@VIE", _Vie)
            Cmd.Parameters.Add("@SAB", _Sab)
            Cmd.Parameters.Add("@DOM", _Dom)
            ' Bound as a full DateTime; a value built only from a time of day still carries a date
            ' part, which the procedure receives as well.
            Cmd.Parameters.Add("@HORA", _Hora)
            Cmd.Parameters.Add("@COMPRIMEZIP", _ComprimeZip)
            Cmd.Parameters.Add("@CLAVE", _ClaveResp.Trim)
            Cmd.Parameters.Add("@APLICACIONWINRAR", _AplicacionWinRAR.Trim)
            ' Passes the Boolean field, not the String property, so the procedure sees a bit
            ' value.
            Cmd.Parameters.Add("@CARPETA_APLICACIONES", _Carpeta_Aplicaciones)
            Adp = New SqlDataAdapter(Cmd)
            Adp.Fill(Dt)
            Return Dt
        Catch ex As Exception
            ' The message is labeled GetPropiedadesRespaldo, so an error from this update appears
            ' under that name in the dialog.
            MessageBox.Show("GetPropiedadesRespaldo : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Adp?.Dispose()
            Conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Writes one log entry from nine separate arguments and returns an Int32 status instead of a
    ''' DataTable.
    ''' </summary>
    Public Shared Function ActualizaBitacoraRespaldo(Fecha As Date, Hora As String, [Base] As String, RutaLocal As String _
                                                    , RutaExt1 As String, RutaExt2 As String, Usuario As String _
                                                    , Estatus As String, Modo As String) As Int32

        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Adp As SqlDataAdapter

        Dim Dt As New DataTable()
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand()
            Cmd.Connection = Conn
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_ActualizaBitacoraRespaldo_"
            ' Fecha is bound as a Date while Hora is a trimmed string, so date and time reach the
            ' procedure as two separately typed values.
            Cmd.Parameters.Add("@FECHA", Fecha)
            Cmd.Parameters.Add("@HORA", Hora.Trim)
            Cmd.Parameters.Add("@BASE", [Base].Trim)
            Cmd.Parameters.Add("@RUTA_LOCAL", RutaLocal.Trim)
            Cmd.Parameters.Add("@RUTA_EXT1", RutaExt1.Trim)
            Cmd.Parameters.Add("@RUTA_EXT2", RutaExt2.Trim)
            Cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            Cmd.Parameters.Add("@ESTATUS", Estatus.Trim)

            ' Every string argument is trimmed, so a Nothing in any of the eight string arguments
            ' throws before the procedure runs.
            Cmd.Parameters.Add("@MODO", Modo.Trim)
            Adp = New SqlDataAdapter(Cmd)
            ' Fill is used only to execute the procedure; any rows it returns are loaded into Dt
            ' and then discarded.
            Adp.Fill(Dt)
            ' Returns 0 once the procedure completes without an exception.
            Return 0
        Catch ex As Exception
            ' After the message the function falls out of Try and Visual Basic returns the Int32
            ' default, 0, the same value as the success path.
            MessageBox.Show("ActualizaBitacoraRespaldo : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Adp?.Dispose()
            Conn?.Dispose()
        End Try

    End Function

End Class
End Namespace
