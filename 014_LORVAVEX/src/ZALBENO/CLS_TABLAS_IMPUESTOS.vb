' Looks up one row of tax-bracket figures through SQL Server stored procedures and returns it as
' an instance of this class, whose four Double properties mirror the limite_inferior,
' limite_superior, cuota_fija and excedente columns. Every shared lookup follows the same path:
' open a connection from gCONFIG.CONN_STRING_SIST, run one stored procedure, fill a DataTable,
' copy the first row into a fresh instance, then close and dispose everything in Finally.
' GetTopeCRED uses the same path but returns a single TOPE value. Failures are shown in a message
' box instead of being thrown, so callers must cope with the default return value.
Imports System.Data
Imports System.Data.SqlClient

Namespace ZALBENO
''' <summary>
''' Plain holder for one bracket row; the shared functions build a fresh instance per call, so there
''' is no state shared between lookups.
''' </summary>
Public Class CLS_TABLAS_IMPUESTOS

    ''' <summary>
    ''' The four fields start at 0, and a lookup whose procedure returns no rows leaves them that
    ''' way, so a caller gets all zeros rather than Nothing in that case.
    ''' </summary>
    Private _limite_inferior As Double = 0
    Private _limite_superior As Double = 0
    Private _cuota_fija As Double = 0
    Private _excedente As Double = 0


    Public Property LimiteInferior() As Double
        Get
            Return _limite_inferior
        End Get
        Set(Value As Double)
            _limite_inferior = Value
        End Set
    End Property

    Public Property LimiteSuperior() As Double
        Get
            Return _limite_superior
        End Get
        Set(Value As Double)
            _limite_superior = Value
        End Set
    End Property

    Public Property CuotaFija() As Double
        Get
            Return _cuota_fija
        End Get
        Set(Value As Double)
            _cuota_fija = Value
        End Set
    End Property

    Public Property Excedente() As Double
        Get
            Return _excedente
        End Get
        Set(Value As Double)
            _excedente = Value
        End Set
    End Property


    ''' <summary>
    ''' Sends BaseGravable to sp_CLS_IMPUESTOS_GetTablaImpuestos113_ and returns the bracket the
    ''' procedure picks for it; which bracket matches is decided entirely on the database side.
    ''' </summary>
    Public Shared Function GetTablaImpuestos113(ByVal BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim Tabla As New DataTable
        Dim Row As DataRow
        Dim Tabla_Impuestos As New CLS_TABLAS_IMPUESTOS

        Dim ObjectConnection As SqlConnection
        Dim Command As SqlCommand
        Dim Adapter As SqlDataAdapter

        Try
            ' A new connection is opened per call and released in Finally, so nothing stays open
            ' between lookups.
            ObjectConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ObjectConnection.Open()
            Command = New SqlCommand
            Command.Connection = ObjectConnection
            Command.CommandTimeout = 30000
            Command.CommandType = CommandType.StoredProcedure
            Command.CommandText = "sp_CLS_IMPUESTOS_GetTablaImpuestos113_"
            ' The value is attached as @base_gravable, with its SQL type inferred from the Double,
            ' so the procedure receives it as a number, not as text.
            Command.Parameters.Add("@base_gravable", BaseGravable)
            Adapter = New SqlDataAdapter(Command)
            ' Fill runs the procedure and copies every returned row into Tabla; only the first is
            ' read below, so if the procedure returned several matching brackets, the rest would
            ' be ignored.
            Adapter.Fill(Tabla)

            If Tabla.Rows.Count > 0 Then
                Row = Tabla.Rows(0)
                ' Row values come back as Object; a DBNull column becomes 0, and any other value
                ' is converted implicitly to Double on assignment. For example, a row with
                ' limite_inferior NULL and cuota_fija 150.5 yields LimiteInferior 0 and CuotaFija
                ' 150.5.
                Tabla_Impuestos.LimiteInferior = IIf(Not IsDBNull(Row("limite_inferior")), Row("limite_inferior"), 0)
                Tabla_Impuestos.LimiteSuperior = IIf(Not IsDBNull(Row("limite_superior")), Row("limite_superior"), 0)
                Tabla_Impuestos.CuotaFija = IIf(Not IsDBNull(Row("cuota_fija")), Row("cuota_fija"), 0)
                Tabla_Impuestos.Excedente = IIf(Not IsDBNull(Row("excedente")), Row("excedente"), 0)
            End If

            ' The values were already copied out of the DataTable, so disposing Tabla in Finally
            ' does not affect the returned instance.
            Return Tabla_Impuestos
        Catch ex As Exception
            ' After the message the function ends without a Return, so on any error (connection,
            ' procedure or a missing column name) the caller receives Nothing and must check for
            ' it before reading the properties.
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos113 : " & ex.Message)
        Finally
            ' Finally runs on both the success and the error path; each step checks for Nothing
            ' because a failure in the constructor or Open leaves the later objects unassigned.
            If ObjectConnection IsNot Nothing Then ObjectConnection.Close()
            If Command IsNot Nothing Then Command.Dispose()
            ' Tabla is created at declaration, so it is always disposed without a Nothing check.
            Tabla.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            If ObjectConnection IsNot Nothing Then ObjectConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same sequence as GetTablaImpuestos113, but it runs the
    ''' sp_CLS_IMPUESTOS_GetTablaImpuestos113Q_ procedure, so any difference in the bracket returned
    ''' comes from that procedure alone.
    ''' </summary>
    Public Shared Function GetTablaImpuestos113Q(ByVal BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim Tabla As New DataTable
        Dim Row As DataRow
        Dim Tabla_Impuestos As New CLS_TABLAS_IMPUESTOS

        Dim ObjectConnection As SqlConnection
        Dim Command As SqlCommand
        Dim Adapter As SqlDataAdapter

        Try
            ObjectConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ObjectConnection.Open()
            Command = New SqlCommand
            Command.Connection = ObjectConnection
            Command.CommandTimeout = 30000
            Command.CommandType = CommandType.StoredProcedure
            Command.CommandText = "sp_CLS_IMPUESTOS_GetTablaImpuestos113Q_"
            Command.Parameters.Add("@base_gravable", BaseGravable)
            Adapter = New SqlDataAdapter(Command)
            Adapter.Fill(Tabla)

            ' An empty result set skips the copy and returns the all-zero instance created above.
            If Tabla.Rows.Count > 0 Then
                Row = Tabla.Rows(0)
                Tabla_Impuestos.LimiteInferior = IIf(Not IsDBNull(Row("limite_inferior")), Row("limite_inferior"), 0)
                Tabla_Impuestos.LimiteSuperior = IIf(Not IsDBNull(Row("limite_superior")), Row("limite_superior"), 0)
                Tabla_Impuestos.CuotaFija = IIf(Not IsDBNull(Row("cuota_fija")), Row("cuota_fija"), 0)
                Tabla_Impuestos.Excedente = IIf(Not IsDBNull(Row("excedente")), Row("excedente"), 0)
            End If

            Return Tabla_Impuestos
        Catch ex As Exception
            ' On failure the caller gets Nothing, just as in the other bracket lookups.
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos113 : " & ex.Message)
        Finally
            If ObjectConnection IsNot Nothing Then ObjectConnection.Close()
            If Command IsNot Nothing Then Command.Dispose()
            Tabla.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            If ObjectConnection IsNot Nothing Then ObjectConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends BaseGravable to sp_CLS_IMPUESTOS_GetTablaImpuestos114_ and maps its first row the same
    ''' way as the 113 lookup.
    ''' </summary>
    Public Shared Function GetTablaImpuestos114(ByVal BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim Tabla As New DataTable
        Dim Row As DataRow
        Dim Tabla_Impuestos As New CLS_TABLAS_IMPUESTOS

        Dim ObjectConnection As SqlConnection
        Dim Command As SqlCommand
        Dim Adapter As SqlDataAdapter

        Try
            ObjectConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ObjectConnection.Open()
            Command = New SqlCommand
            Command.Connection = ObjectConnection
            Command.CommandTimeout = 30000
            Command.CommandType = CommandType.StoredProcedure
            Command.CommandText = "sp_CLS_IMPUESTOS_GetTablaImpuestos114_"
            Command.Parameters.Add("@base_gravable", BaseGravable)
            Adapter = New SqlDataAdapter(Command)
            Adapter.Fill(Tabla)

            If Tabla.Rows.Count > 0 Then
                Row = Tabla.Rows(0)
                Tabla_Impuestos.LimiteInferior = IIf(Not IsDBNull(Row("limite_inferior")), Row("limite_inferior"), 0)
                Tabla_Impuestos.LimiteSuperior = IIf(Not IsDBNull(Row("limite_superior")), Row("limite_superior"), 0)
                Tabla_Impuestos.CuotaFija = IIf(Not IsDBNull(Row("cuota_fija")), Row("cuota_fija"), 0)
                ' Each column is checked separately, so a row can come back with some values taken
                ' from the database and others set to 0.
                Tabla_Impuestos.Excedente = IIf(Not IsDBNull(Row("excedente")), Row("excedente"), 0)
            End If

            Return Tabla_Impuestos
        Catch ex As Exception
            ' The function ends here without a Return, so the result is Nothing after the message
            ' is dismissed.
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos114 : " & ex.Message)
        Finally
            If ObjectConnection IsNot Nothing Then ObjectConnection.Close()
            If Command IsNot Nothing Then Command.Dispose()
            Tabla.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            If ObjectConnection IsNot Nothing Then ObjectConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Queries sp_CLS_IMPUESTOS_GetTablaImpuestos114Q_ with the same single parameter and the same
    ''' first-row mapping.
    ''' </summary>
    Public Shared Function GetTablaImpuestos114Q(ByVal BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim Tabla As New DataTable
        Dim Row As DataRow
        Dim Tabla_Impuestos As New CLS_TABLAS_IMPUESTOS

        Dim ObjectConnection As SqlConnection
        Dim Command As SqlCommand
        Dim Adapter As SqlDataAdapter

        Try
            ObjectConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ObjectConnection.Open()
            Command = New SqlCommand
            Command.Connection = ObjectConnection
            Command.CommandTimeout = 30000
            Command.CommandType = CommandType.StoredProcedure
            Command.CommandText = "sp_CLS_IMPUESTOS_GetTablaImpuestos114Q_"
            Command.Parameters.Add("@base_gravable", BaseGravable)
            Adapter = New SqlDataAdapter(Command)
            Adapter.Fill(Tabla)

            If Tabla.Rows.Count > 0 Then
                Row = Tabla.Rows(0)
                Tabla_Impuestos.LimiteInferior = IIf(Not IsDBNull(Row("limite_inferior")), Row("limite_inferior"), 0)
                Tabla_Impuestos.LimiteSuperior = IIf(Not IsDBNull(Row("limite_superior")), Row("limite_superior"), 0)
                Tabla_Impuestos.CuotaFija = IIf(Not IsDBNull(Row("cuota_fija")), Row("cuota_fija"), 0)
                Tabla_Impuestos.Excedente = IIf(Not IsDBNull(Row("excedente")), Row("excedente"), 0)
            End If

            ' The instance returned holds either the first row's values or the zeros from the
            ' field initializers.
            Return Tabla_Impuestos
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos114 : " & ex.Message)
        Finally
            If ObjectConnection IsNot Nothing Then ObjectConnection.Close()
            If Command IsNot Nothing Then Command.Dispose()
            Tabla.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            If ObjectConnection IsNot Nothing Then ObjectConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends BaseGravable to sp_CLS_IMPUESTOS_GetTablaImpuestos115_; the procedure is expected to
    ''' return the four bracket columns by name, and a missing column raises an exception that is
    ''' handled in the Catch below.
    ''' </summary>
    Public Shared Function GetTablaImpuestos115(ByVal BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim Tabla As New DataTable
        Dim Row As DataRow
        Dim Tabla_Impuestos As New CLS_TABLAS_IMPUESTOS

        Dim ObjectConnection As SqlConnection
        Dim Command As SqlCommand
        Dim Adapter As SqlDataAdapter

        Try
            ObjectConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ObjectConnection.Open()
            Command = New SqlCommand
            Command.Connection = ObjectConnection
            Command.CommandTimeout = 30000
            Command.CommandType = CommandType.StoredProcedure
            Command.CommandText = "sp_CLS_IMPUESTOS_GetTablaImpuestos115_"
            Command.Parameters.Add("@base_gravable", BaseGravable)
            Adapter = New SqlDataAdapter(Command)
            Adapter.Fill(Tabla)

            If Tabla.Rows.Count > 0 Then
                Row = Tabla.Rows(0)
                Tabla_Impuestos.LimiteInferior = IIf(Not IsDBNull(Row("limite_inferior")), Row("limite_inferior"), 0)
                Tabla_Impuestos.LimiteSuperior = IIf(Not IsDBNull(Row("limite_superior")), Row("limite_superior"), 0)
                Tabla_Impuestos.CuotaFija = IIf(Not IsDBNull(Row("cuota_fija")), Row("cuota_fija"), 0)
                Tabla_Impuestos.Excedente = IIf(Not IsDBNull(Row("excedente")), Row("excedente"), 0)
            End If

            Return Tabla_Impuestos
        Catch ex As Exception
            ' As in the other lookups, the failure path returns Nothing to the caller.
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos115 : " & ex.Message)
        Finally
            If ObjectConnection IsNot Nothing Then ObjectConnection.Close()
            If Command IsNot Nothing Then Command.Dispose()
            Tabla.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            If ObjectConnection IsNot Nothing Then ObjectConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Queries sp_CLS_IMPUESTOS_GetTablaImpuestos115Q_ and maps its first row exactly as the 115
    ''' lookup does.
    ''' </summary>
    Public Shared Function GetTablaImpuestos115Q(ByVal BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim Tabla As New DataTable
        Dim Row As DataRow
        Dim Tabla_Impuestos As New CLS_TABLAS_IMPUESTOS

        Dim ObjectConnection As SqlConnection
        Dim Command As SqlCommand
        Dim Adapter As SqlDataAdapter

        Try
            ObjectConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ObjectConnection.Open()
            Command = New SqlCommand
            Command.Connection = ObjectConnection
            Command.CommandTimeout = 30000
            Command.CommandType = CommandType.StoredProcedure
            Command.CommandText = "sp_CLS_IMPUESTOS_GetTablaImpuestos115Q_"
            Command.Parameters.Add("@base_gravable", BaseGravable)
            Adapter = New SqlDataAdapter(Command)
            Adapter.Fill(Tabla)

            ' Only row 0 matters here; a procedure that returns no row leaves every property at 0.
            If Tabla.Rows.Count > 0 Then
                Row = Tabla.Rows(0)
                Tabla_Impuestos.LimiteInferior = IIf(Not IsDBNull(Row("limite_inferior")), Row("limite_inferior"), 0)
                Tabla_Impuestos.LimiteSuperior = IIf(Not IsDBNull(Row("limite_superior")), Row("limite_superior"), 0)
                Tabla_Impuestos.CuotaFija = IIf(Not IsDBNull(Row("cuota_fija")), Row("cuota_fija"), 0)
                Tabla_Impuestos.Excedente = IIf(Not IsDBNull(Row("excedente")), Row("excedente"), 0)
            End If

            Return Tabla_Impuestos
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos115 : " & ex.Message)
        Finally
            If ObjectConnection IsNot Nothing Then ObjectConnection.Close()
            If Command IsNot Nothing Then Command.Dispose()
            Tabla.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            If ObjectConnection IsNot Nothing Then ObjectConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads a single TOPE value from sp_CLS_IMPUESTOS_GetTopeCRED_, which is called without
    ''' parameters, so the result does not depend on any input.
    ''' </summary>
    Public Shared Function GetTopeCRED() As Double
        Dim Tabla As New DataTable
        Dim Row As DataRow
        ' Tope is never assigned explicitly before the query, so it keeps the Double default of 0
        ' when no row comes back.
        Dim Tope As Double

        Dim ObjectConnection As SqlConnection
        Dim Command As SqlCommand
        Dim Adapter As SqlDataAdapter

        Try
            ObjectConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ObjectConnection.Open()
            Command = New SqlCommand
            Command.Connection = ObjectConnection
            Command.CommandTimeout = 30000
            Command.CommandType = CommandType.StoredProcedure
            ' No parameters are added, unlike the bracket lookups.
            Command.CommandText = "sp_CLS_IMPUESTOS_GetTopeCRED_"
            Adapter = New SqlDataAdapter(Command)
            Adapter.Fill(Tabla)

            If Tabla.Rows.Count > 0 Then
                Row = Tabla.Rows(0)
                ' A NULL TOPE becomes 0, so a NULL in the database, an empty result and a stored
                ' zero all reach the caller as the same value.
                Tope = IIf(Not IsDBNull(Row("TOPE")), Row("TOPE"), 0)
            End If

            ' Only the first row's TOPE is used; any further rows are ignored.
            Return Tope
        Catch ex As Exception
            ' On error the function falls off its end and returns 0, the Double default, which
            ' callers cannot tell apart from a real zero limit.
            MessageBox.Show("CLS_IMPUESTOS.GetTopeCRED : " & ex.Message)
        Finally
            If ObjectConnection IsNot Nothing Then ObjectConnection.Close()
            If Command IsNot Nothing Then Command.Dispose()
            Tabla.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            If ObjectConnection IsNot Nothing Then ObjectConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' General form of the bracket lookup: ClaveTabla picks the table on the database side, so one
    ''' procedure can serve any table key instead of a function per table.
    ''' </summary>
    Public Shared Function GetTablaImpuestos(ByVal ClaveTabla As String, ByVal BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim Tabla As New DataTable
        Dim Row As DataRow
        Dim Tabla_Impuestos As New CLS_TABLAS_IMPUESTOS

        Dim ObjectConnection As SqlConnection
        Dim Command As SqlCommand
        Dim Adapter As SqlDataAdapter

        Try
            ObjectConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ObjectConnection.Open()
            Command = New SqlCommand
            Command.Connection = ObjectConnection
            Command.CommandTimeout = 30000
            Command.CommandType = CommandType.StoredProcedure
            Command.CommandText = "sp_CLS_IMPUESTOS_GetTablaImpuestos_"
            ' ClaveTabla is sent as a string parameter; the code does not validate it, so whether
            ' an unknown key returns no row, and therefore all zeros, depends on the procedure.
            Command.Parameters.Add("@CLAVE_TABLA", ClaveTabla)
            ' Both parameters are matched by name, so the order they are added in does not matter
            ' to the procedure.
            Command.Parameters.Add("@base_gravable", BaseGravable)
            Adapter = New SqlDataAdapter(Command)
            Adapter.Fill(Tabla)

            If Tabla.Rows.Count > 0 Then
                Row = Tabla.Rows(0)
                Tabla_Impuestos.LimiteInferior = IIf(Not IsDBNull(Row("limite_inferior")), Row("limite_inferior"), 0)
                Tabla_Impuestos.LimiteSuperior = IIf(Not IsDBNull(Row("limite_superior")), Row("limite_superior"), 0)
                Tabla_Impuestos.CuotaFija = IIf(Not IsDBNull(Row("cuota_fija")), Row("cuota_fija"), 0)
                Tabla_Impuestos.Excedente = IIf(Not IsDBNull(Row("excedente")), Row("excedente"), 0)
            End If

            ' The returned instance has the same shape as the one from the fixed-table lookups, so
            ' callers can use either interchangeably.
            Return Tabla_Impuestos
        Catch ex As Exception
            ' The error path returns Nothing, as in the other bracket lookups.
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos : " & ex.Message)
        Finally
            If ObjectConnection IsNot Nothing Then ObjectConnection.Close()
            If Command IsNot Nothing Then Command.Dispose()
            Tabla.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            If ObjectConnection IsNot Nothing Then ObjectConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the same procedure as GetTablaImpuestos113, with the same parameter and mapping, so for
    ''' the same BaseGravable both functions return the same values; only the error message prefix
    ''' differs.
    ''' </summary>
    Public Shared Function GetTablaImpuestos113DIN(ByVal BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim Tabla As New DataTable
        Dim Row As DataRow
        Dim Tabla_Impuestos As New CLS_TABLAS_IMPUESTOS

        Dim ObjectConnection As SqlConnection
        Dim Command As SqlCommand
        Dim Adapter As SqlDataAdapter

        Try
            ObjectConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ObjectConnection.Open()
            Command = New SqlCommand
            Command.Connection = ObjectConnection
            Command.CommandTimeout = 30000
            Command.CommandType = CommandType.StoredProcedure
            ' The procedure name matches the one in GetTablaImpuestos113, so any change made to
            ' that procedure affects both functions.
            Command.CommandText = "sp_CLS_IMPUESTOS_GetTablaImpuestos113_"
            Command.Parameters.Add("@base_gravable", BaseGravable)
            Adapter = New SqlDataAdapter(Command)
            Adapter.Fill(Tabla)

            If Tabla.Rows.Count > 0 Then
                Row = Tabla.Rows(0)
                Tabla_Impuestos.LimiteInferior = IIf(Not IsDBNull(Row("limite_inferior")), Row("limite_inferior"), 0)
                Tabla_Impuestos.LimiteSuperior = IIf(Not IsDBNull(Row("limite_superior")), Row("limite_superior"), 0)
                Tabla_Impuestos.CuotaFija = IIf(Not IsDBNull(Row("cuota_fija")), Row("cuota_fija"), 0)
                Tabla_Impuestos.Excedente = IIf(Not IsDBNull(Row("excedente")), Row("excedente"), 0)
            End If

            ' The result is returned before Finally runs, and Finally then releases the
            ' connection, command, table and adapter.
            Return Tabla_Impuestos
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos113DIN : " & ex.Message)
        Finally
            If ObjectConnection IsNot Nothing Then ObjectConnection.Close()
            If Command IsNot Nothing Then Command.Dispose()
            Tabla.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            If ObjectConnection IsNot Nothing Then ObjectConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the same procedure as GetTablaImpuestos115, with identical mapping, so the two return
    ''' the same bracket for the same base.
    ''' </summary>
    Public Shared Function GetTablaImpuestos115DIN(ByVal BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim Tabla As New DataTable
        Dim Row As DataRow
        Dim Tabla_Impuestos As New CLS_TABLAS_IMPUESTOS

        Dim ObjectConnection As SqlConnection
        Dim Command As SqlCommand
        Dim Adapter As SqlDataAdapter

        Try
            ObjectConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ObjectConnection.Open()
            Command = New SqlCommand
            Command.Connection = ObjectConnection
            Command.CommandTimeout = 30000
            Command.CommandType = CommandType.StoredProcedure
            ' This is the same procedure as in GetTablaImpuestos115, not a separate DIN-specific
            ' one.
            Command.CommandText = "sp_CLS_IMPUESTOS_GetTablaImpuestos115_"
            Command.Parameters.Add("@base_gravable", BaseGravable)
            Adapter = New SqlDataAdapter(Command)
            Adapter.Fill(Tabla)

            If Tabla.Rows.Count > 0 Then
                Row = Tabla.Rows(0)
                Tabla_Impuestos.LimiteInferior = IIf(Not IsDBNull(Row("limite_inferior")), Row("limite_inferior"), 0)
                Tabla_Impuestos.LimiteSuperior = IIf(Not IsDBNull(Row("limite_superior")), Row("limite_superior"), 0)
                Tabla_Impuestos.CuotaFija = IIf(Not IsDBNull(Row("cuota_fija")), Row("cuota_fija"), 0)
                ' Like every other bracket lookup, a DBNull excedente becomes 0.
                Tabla_Impuestos.Excedente = IIf(Not IsDBNull(Row("excedente")), Row("excedente"), 0)
            End If

            Return Tabla_Impuestos
        Catch ex As Exception
            ' The message prefix names this function, which is the only thing that tells its
            ' errors apart from those of GetTablaImpuestos115.
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos115DIN : " & ex.Message)
        Finally
            ' Close comes before Dispose on the connection; the Nothing checks cover a constructor
            ' or Open that threw before the later objects were assigned.
            If ObjectConnection IsNot Nothing Then ObjectConnection.Close()
            If Command IsNot Nothing Then Command.Dispose()
            Tabla.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            If ObjectConnection IsNot Nothing Then ObjectConnection.Dispose()
        End Try
    End Function

End Class
End Namespace
