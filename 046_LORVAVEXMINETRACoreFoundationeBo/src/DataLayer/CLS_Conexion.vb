' Gives the books framework parameterized access to SQL Server. Each call opens its own
' connection, builds a text command from a flat name/value array, and returns a filled DataTable,
' a single value, or the count of affected rows. The connection string is the caller's if one is
' given. Otherwise it is DefaultConnectionString, then CONFIG.SystemConnectionString, and an
' exception is raised when none is set. Estuder and Pass prefer their own CONFIG strings and
' otherwise fall back to that same chain. Connections are disposed at the end of each call, so
' separate calls never share a connection or transaction.
Imports System.Data.SqlClient

Namespace DataLayer

    ''' <summary>
    ''' Acceso a la base del sistema para el framework de books: comandos con parámetros sobre
    ''' System.Data.SqlClient. La cadena por omisión la fija el programa al arrancar
    ''' (CLS_Conexion.DefaultConnectionString = CONFIG.SystemConnectionString).
    ''' </summary>
    Public Class CLS_Conexion

        ''' <summary>
        ''' Empty until the program sets it. Cadena reads it on every call, so a change affects all
        ''' later calls.
        ''' </summary>
        Private Shared m_DefaultConnectionString As String = ""

        ''' <summary>Cadena que usan las clases que no reciben una (CLS_BookDataset, CLS_MAESTRA sin ConnectionString...).</summary>
        Public Shared Property DefaultConnectionString As String
            Get
                Return m_DefaultConnectionString
            End Get
            Set(value As String)
                m_DefaultConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' An explicit string wins. With "" passed, an empty default and
        ''' CONFIG.SystemConnectionString set, that system string is returned.
        ''' </summary>
        Friend Shared Function Cadena(ByVal ConnectionString As String) As String
            If Not String.IsNullOrEmpty(ConnectionString) Then Return ConnectionString
            Dim Omision As String = m_DefaultConnectionString
            ' CONFIG is checked for Nothing before any of its strings is read.
            If String.IsNullOrEmpty(Omision) AndAlso LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing Then
                Omision = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
            If String.IsNullOrEmpty(Omision) Then
                ' Failing here with a clear message happens before any SqlConnection is created
                ' with an empty string.
                Throw New Exception("No hay cadena de conexión para el book (ni CLS_Conexion.DefaultConnectionString ni CONFIG.SystemConnectionString).")
            End If
            Return Omision
        End Function

        ''' <summary>
        ''' Base Estuder (menús, ribbon y configuración del cliente): CONFIG.EstuderConnectionString;
        ''' sin ella, la del sistema.
        ''' </summary>
        Friend Shared ReadOnly Property Estuder As String
            Get
                ' An empty or missing EstuderConnectionString falls back to Cadena(""), which can
                ' raise the same exception.
                If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.EstuderConnectionString) Then
                    Return LORVAVEX.PROCNASA.GLOBAL.CONFIG.EstuderConnectionString
                End If
                Return Cadena("")
            End Get
        End Property

        ''' <summary>
        ''' Base de usuarios ABCP (sistemas y sus permisos): CONFIG.PassConnectionString; sin ella,
        ''' la del sistema.
        ''' </summary>
        Friend Shared ReadOnly Property Pass As String
            Get
                ' Same fallback as Estuder, using PassConnectionString.
                If LORVAVEX.PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.PassConnectionString) Then
                    Return LORVAVEX.PROCNASA.GLOBAL.CONFIG.PassConnectionString
                End If
                Return Cadena("")
            End Get
        End Property

        Private Shared Function Comando(ByVal cn As SqlConnection, ByVal SQL As String, ByVal Parametros As Object()) As SqlCommand
            Dim cmd As New SqlCommand(SQL, cn)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = 30000
            If Parametros IsNot Nothing Then
                ' Pairs are read in steps of two, so a trailing name without a value is ignored.
                ' For a length of 5, i takes 0 and 2, and element 4 is skipped.
                For i As Integer = 0 To Parametros.Length - 2 Step 2
                    Dim valor As Object = Parametros(i + 1)
                    ' A Nothing value becomes DBNull.Value, so SQL receives NULL; AddWithValue
                    ' infers the SQL type from the .NET value.
                    cmd.Parameters.AddWithValue(CStr(Parametros(i)), If(valor Is Nothing, DBNull.Value, valor))
                Next
            End If
            Return cmd
        End Function

        ''' <summary>Parametros: nombre, valor, nombre, valor...</summary>
        Friend Shared Function Tabla(ByVal SQL As String, ByVal ConnectionString As String, ParamArray Parametros As Object()) As DataTable
            ' The connection is opened and closed within this call. The returned DataTable stays
            ' usable after it closes.
            Using cn As New SqlConnection(Cadena(ConnectionString))
                cn.Open()
                Using da As New SqlDataAdapter(Comando(cn, SQL, Parametros))
                    Dim dt As New DataTable
                    da.Fill(dt)
                    Return dt
                End Using
            End Using
        End Function

        Friend Shared Function Escalar(ByVal SQL As String, ByVal ConnectionString As String, ParamArray Parametros As Object()) As Object
            Using cn As New SqlConnection(Cadena(ConnectionString))
                cn.Open()
                ' ExecuteScalar returns the first column of the first row. Callers' MAX + 1
                ' queries wrap MAX in COALESCE, so they never get DBNull on an empty table.
                Return Comando(cn, SQL, Parametros).ExecuteScalar()
            End Using
        End Function

        Friend Shared Function Ejecutar(ByVal SQL As String, ByVal ConnectionString As String, ParamArray Parametros As Object()) As Integer
            Using cn As New SqlConnection(Cadena(ConnectionString))
                cn.Open()
                ' Returns the number of affected rows, which callers test with "> 0" to learn
                ' whether a row matched.
                Return Comando(cn, SQL, Parametros).ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' A List passed to the ParamArray overload would arrive as a single element and add no
        ''' parameters, so this overload converts it to an array first.
        ''' </summary>
        Friend Shared Function Ejecutar(ByVal SQL As String, ByVal ConnectionString As String, ByVal Parametros As List(Of Object)) As Integer
            Return Ejecutar(SQL, ConnectionString, Parametros.ToArray())
        End Function

    End Class

End Namespace
