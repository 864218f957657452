''' <summary>
''' Holds the fields of a payroll calendar (payroll type, start and end dates, days per period, and
''' the current period, periods per month, period end and NAPP) and passes them to stored procedures
''' on the system connection string. Generating calendars and listing them each return a DataTable.
''' The parameterless generate overload, insert and update read their arguments from the fields, so
''' the properties must be set before they are called. Each method opens and closes its own
''' connection. On any exception it shows a message box instead of throwing, so the DataTable
''' methods return Nothing and the other two return False.
''' </summary>
Public Class CLS_CALENDARIOS
    Private _dias As Integer
    Private _fecha_inicial As Date
    Private _fecha_final As Date
    Private _tipo_nomina As Integer
    ''' <summary>
    ''' This field and the three after it are read only by UpdateCalendariosNomina.
    ''' </summary>
    Private _NAPP As String
    Private _Periodo_Actual As Integer
    Private _Periodos_Mes As Integer
    Private _Fin_Periodo As String

    Public Property FechaInicial() As Date
        Get
            Return _fecha_inicial
        End Get
        Set(ByVal Value As Date)
            _fecha_inicial = Value
        End Set
    End Property

    Public Property FechaFinal() As Date
        Get
            Return _fecha_final
        End Get
        Set(ByVal Value As Date)
            _fecha_final = Value
        End Set
    End Property

    Public Property Dias() As Integer
        Get
            Return _dias
        End Get
        Set(ByVal Value As Integer)
            _dias = Value
        End Set
    End Property

    Public Property tipo_nomina() As Integer
        Get
            Return _tipo_nomina
        End Get
        Set(ByVal Value As Integer)
            _tipo_nomina = Value
        End Set
    End Property

    Public Property NAPP() As String
        Get
            Return _NAPP
        End Get
        Set(ByVal Value As String)
            _NAPP = Value
        End Set
    End Property

    Public Property PeriodoActual() As Integer
        Get
            Return _Periodo_Actual
        End Get
        Set(ByVal Value As Integer)
            _Periodo_Actual = Value
        End Set
    End Property

    Public Property PeriodosMes() As Integer
        Get
            Return _Periodos_Mes
        End Get
        Set(ByVal Value As Integer)
            _Periodos_Mes = Value
        End Set
    End Property

    Public Property FinPeriodo() As String
        Get
            Return _Fin_Periodo
        End Get
        Set(ByVal Value As String)
            _Fin_Periodo = Value
        End Set
    End Property

    ''' <summary>
    ''' Forwards the four generation fields, so tipo_nomina, FechaInicial, FechaFinal and Dias must
    ''' already be set; a date never assigned goes out as Date's default value.
    ''' </summary>
    Public Function GenerarCalendariosNomina() As DataTable
        Return GenerarCalendariosNomina(Me._tipo_nomina, Me._fecha_inicial, Me._fecha_final, Me._dias)
    End Function
    ''' <summary>
    ''' Returns whatever rows the procedure gives back for these arguments. Catch has no Return, so
    ''' after an error the function ends with the default value Nothing, and callers must check for
    ''' it.
    ''' </summary>
    Public Function GenerarCalendariosNomina(ByVal TipoNomina As Integer, ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal DiasPeriodo As Integer) As DataTable

        Dim dt As New DataTable
        Dim conn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing

        Try
            Cursor.Current = Cursors.WaitCursor

            ' A new connection is built for each call from the global configuration string, and
            ' the Finally block closes and disposes it whether or not the call succeeded.
            conn = New SqlClient.SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = conn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAP_GenerarCalendariosNomina_"

                ' Add(name, value) takes the SQL type from the .NET value passed, so the Integer
                ' and Date arguments go out as their matching SQL types.
                .Parameters.Add("@TipoNomina", TipoNomina)
                .Parameters.Add("@FechaInicial", FechaInicial)
                .Parameters.Add("@FechaFinal", FechaFinal)
                .Parameters.Add("@DiasporPeriodo", DiasPeriodo)
            End With

            ' Fill runs the procedure once on the still-open connection and reads the result set
            ' it returns.
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)


            Cursor.Current = Cursors.Default

            Return dt
        Catch ex As Exception
            MessageBox.Show("GenerarCalendariosNomina : " & ex.Message)
        Finally
            ' Close runs before the disposals, and each step is guarded because an exception in
            ' New or Open leaves the later objects as Nothing.
            If conn IsNot Nothing Then conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
            If da IsNot Nothing Then da.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Takes no arguments and returns every row the procedure yields, or Nothing after an error, as
    ''' the generate method does.
    ''' </summary>
    Public Function GetCalendariosNomina() As DataTable

        Dim dt As New DataTable
        Dim conn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing

        Try
            Cursor.Current = Cursors.WaitCursor

            conn = New SqlClient.SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = conn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAP_GetCalendariosNomina_"

                ' ExecuteNonQuery runs the procedure here and stores its affected-row count in i.
                ' The Fill below runs it again on the same command to read its result set.
                Dim i As Integer = .ExecuteNonQuery()
            End With

            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)


            Cursor.Current = Cursors.Default

            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCalendariosNomina : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
            If da IsNot Nothing Then da.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Inserts a calendar from the fields. Declared without a return type, it returns True on
    ''' success and False on failure; failures are shown in a message box and never rethrown.
    ''' </summary>
    Public Function InsertCalendariosNomina()

        Dim conn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing

        Try
            conn = New SqlClient.SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = conn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAP_InsertCalendariosNomina_"

                ' Only the four generation fields are sent; the period-tracking fields play no
                ' part in an insert.
                .Parameters.Add("@TipoNomina", _tipo_nomina)
                .Parameters.Add("@FechaInicial", _fecha_inicial)
                .Parameters.Add("@FechaFinal", _fecha_final)
                .Parameters.Add("@DiasporPeriodo", _dias)

                Dim i As Integer = .ExecuteNonQuery()
            End With
            ' True is returned once ExecuteNonQuery finishes, whatever row count it reported.
            Return True

        Catch ex As Exception
            MessageBox.Show("InsertCalendariosNomina : " & ex.Message)
            Return False
        Finally
            If conn IsNot Nothing Then conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same contract as InsertCalendariosNomina: no declared type, so the result is an Object
    ''' holding True on success or False after a shown error.
    ''' </summary>
    Public Function UpdateCalendariosNomina()

        Dim conn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing

        Try
            conn = New SqlClient.SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = conn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAP_UpdateCalendariosNomina_"

                ' All eight fields are sent, including the period-tracking ones, so a calendar
                ' read back must have every property filled before it is updated.
                .Parameters.Add("@TipoNomina", _tipo_nomina)
                .Parameters.Add("@NAPP", _NAPP)
                .Parameters.Add("@FechaInicial", _fecha_inicial)
                .Parameters.Add("@FechaFinal", _fecha_final)
                .Parameters.Add("@PeriodoActual", _Periodo_Actual)
                .Parameters.Add("@Periodosmes", _Periodos_Mes)
                .Parameters.Add("@FinPeriodo", _Fin_Periodo)
                .Parameters.Add("@DiasporPeriodo", _dias)

                Dim i As Integer = .ExecuteNonQuery()
            End With
            Return True

        Catch ex As Exception
            MessageBox.Show("UpdateCalendariosNomina : " & ex.Message)
            Return False
        Finally
            ' Finally runs after Return True or Return False has been evaluated, so the connection
            ' is closed on both outcomes.
            If conn IsNot Nothing Then conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function
End Class
