' Returns the databases on a SQL Server instance as a DataTable by running the system procedure
' sp_databases against master. The connection uses Windows integrated security. If anything fails,
' the error is shown and an empty table with the columns database_name, database_size and remarks
' is returned instead, so a caller always receives a table object.
Imports LORVAVEX.PROCNASA.General
Imports System.Data.SqlClient
Namespace ESPIRIT
Module MOD_GENERAL
    Public Function ListaBaseDeDatosOnServer(ByVal Server As String, ByVal User As String, ByVal Pass As String) As DataTable
        Dim connection As SqlConnection
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Dim dt As New DataTable()
        Dim SQLConnectionstring As String
        Try
            'Abre la conexión a la base de datos
            SQLConnectionstring = "Data Source=" + Server + "; Integrated Security=True; Database = Master;"
            connection = New SqlConnection(SQLConnectionstring)
            connection.Open()
            'Ejecuta el comando
            Dim FilasAfectadas As Integer
            command = New SqlCommand
            command.Connection = connection
            command.CommandType = CommandType.StoredProcedure
            ' sp_databases returns one row per database with its name, size and remarks.
            command.CommandText = "sp_databases"
            adapter = New SqlDataAdapter(command)
            FilasAfectadas = adapter.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ListaBaseDeDatosOnServer : " & ex.Message)
            ' These columns are added only on failure, giving the empty result the same three
            ' columns as a successful call.
            Dim column As DataColumn
            column = New DataColumn("database_name", GetType(System.String))
            dt.Columns.Add(column)
            column = New DataColumn("database_size", GetType(System.Int32))
            dt.Columns.Add(column)
            column = New DataColumn("remarks", GetType(System.String))
            dt.Columns.Add(column)
            Return dt
        Finally
            If connection IsNot Nothing Then connection.Close()
            If command IsNot Nothing Then command.Dispose()
            dt.Dispose()
            If adapter IsNot Nothing Then adapter.Dispose()
            If connection IsNot Nothing Then connection.Dispose()
        End Try
    End Function
End Module
End Namespace
