' Gives derived data-access classes three SQL Server helpers. Each helper opens its own
' connection, runs one command, and disposes of the connection, command and adapter in a Finally
' block whether or not the command fails. The connection string is read from MOD_GLOBAL.gCONFIG
' once per instance, in the constructor.
Imports System.Data.SqlClient

Namespace ESPIRIT.Layers.DAL
    ''' <summary>
    ''' Clase base para el acceso a datos de la aplicación.
    ''' </summary>
    Public MustInherit Class CLS_BaseDataLayer
        Private ConnectionString As String

        Public Sub New()
            ' Later changes to the global configuration do not reach an instance that has already
            ' been constructed.
            ConnectionString = MOD_GLOBAL.gCONFIG.SystemConnectionString
        End Sub

        Protected Function ExecuteNonQuery(ByVal CommandText As String, ByVal ParamName As String(), ByVal ParamValues As Object()) As Integer
            Dim Result As Integer
            Dim Conn As New SqlConnection(ConnectionString)
            Dim Cmd As New SqlCommand(CommandText, Conn)
            Try
                ' ParamName and ParamValues are parallel arrays, and ParamValues needs at least as
                ' many entries as ParamName. With {"@a","@id"} and {5, 7}, @a gets 5 and @id gets
                ' 7. A Nothing name array sends no parameters.
                If ParamName IsNot Nothing Then
                    For i As Integer = 0 To ParamName.Length - 1
                        Cmd.Parameters.AddWithValue(ParamName(i), ParamValues(i))
                    Next
                End If
                Conn.Open()
                ' Returns the number of rows affected for INSERT, UPDATE and DELETE, and -1 for
                ' other statements.
                Result = Cmd.ExecuteNonQuery()
                Conn.Close()
            Finally
                If Conn IsNot Nothing Then Conn.Dispose()
                If Cmd IsNot Nothing Then Cmd.Dispose()
            End Try
            Return Result
        End Function

        Protected Function ExecuteScalar(ByVal CommandText As String, ByVal ParamNames As String(), ByVal ParamValues As Object()) As Object
            Dim Result As Object
            Dim Conn As New SqlConnection(ConnectionString)
            Dim Cmd As New SqlCommand(CommandText, Conn)
            Try
                If ParamNames IsNot Nothing Then
                    For i As Integer = 0 To ParamNames.Length - 1
                        Cmd.Parameters.AddWithValue(ParamNames(i), ParamValues(i))
                    Next
                End If
                Conn.Open()
                ' Gives the first column of the first row, Nothing when no rows come back, and
                ' DBNull.Value for a SQL NULL.
                Result = Cmd.ExecuteScalar()
                Conn.Close()
            Finally
                If Conn IsNot Nothing Then Conn.Dispose()
                If Cmd IsNot Nothing Then Cmd.Dispose()
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Takes no parameters, so any values must already be written into CommandText.
        ''' </summary>
        Protected Function ExecuteDatatable(ByVal CommandText As String) As DataTable
            Dim R_Table As New DataTable
            Dim Conn As New SqlConnection(ConnectionString)
            Dim Cmd As New SqlCommand(CommandText, Conn)
            Dim Adapter As New SqlDataAdapter(Cmd)
            Try
                Conn.Open()
                Adapter.Fill(R_Table)
                Conn.Close()
            Finally
                If Conn IsNot Nothing Then Conn.Dispose()
                If Cmd IsNot Nothing Then Cmd.Dispose()
                If Adapter IsNot Nothing Then Adapter.Dispose()
            End Try
            Return R_Table
        End Function
    End Class
End Namespace
