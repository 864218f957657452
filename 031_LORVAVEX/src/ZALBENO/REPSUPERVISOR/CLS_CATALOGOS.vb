' Wraps stored procedures on the system database in shared functions that a Windows Forms screen
' can call directly. Each function opens its own connection from gCONFIG.CONN_STRING_SIST and runs
' one procedure while a wait cursor is shown. It returns a DataTable filled by an adapter or, for
' the lock check, a single scalar string. No state is kept between calls, so they can run in any
' order; on failure the error is shown in a message box and the function returns Nothing, which
' callers must check for.
Imports System.Data.SqlClient
Namespace ZALBENO.REPSUPERVISOR
Public Class CLS_CATALOGOS
    ''' <summary>
    ''' Returns the rows that the supervisor-by-company procedure yields for a company key and a
    ''' supervisor filter. Both arguments are trimmed first, so " 01 " and "01" reach the procedure
    ''' as the same value.
    ''' </summary>
    Public Shared Function GetSupervisorUsuariosByEmpresa(ByVal empresa As String, ByVal filtro As String) As DataTable
        Dim dt As New DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Try
            Cursor.Current = Cursors.WaitCursor
            ' A new connection is opened per call and closed in Finally, so no connection outlives
            ' the function.
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand()
            cmd.Connection = cnn
            ' CommandTimeout is in seconds, so 30000 allows a procedure to run for more than eight
            ' hours before ADO.NET gives up.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_SUP_GetEmpleadosSupervisorByEmpresa_"

            ' Trim on a Nothing argument throws before the query runs; the Catch block then shows
            ' the message and the function returns Nothing.
            cmd.Parameters.Add("@cveempresa", empresa.Trim)
            cmd.Parameters.Add("@filtrosup", filtro.Trim)

            da = New SqlClient.SqlDataAdapter(cmd)
            ' Fill opens no connection of its own here because cnn is already open, and it adds
            ' one DataRow per result row to dt.
            da.Fill(dt)
            Cursor.Current = Cursors.Default
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetSupervisorUsuariosByEmpresa : " & ex.Message)
        Finally
            ' The connection is closed before the command and adapter are disposed; Close and
            ' Dispose both run on every path, including the error path.
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Fetches the users and menu options that a stored procedure yields for three payroll-type
    ''' strings. Each string is trimmed and passed positionally by name, so the order of the
    ''' parameters does not matter to SQL Server.
    ''' </summary>
    Public Shared Function GetCatalogoOpcionesMenu(ByVal enomina As String, ByVal pnomina As String, ByVal snomina As String) As DataTable
        Dim dt As New DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Try
            Cursor.Current = Cursors.WaitCursor
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand()
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_UTILERIA_USUARIOSyOPCIONESDEMENU_"

            cmd.Parameters.Add("@enomina", enomina.Trim)
            cmd.Parameters.Add("@pnomina", pnomina.Trim)
            cmd.Parameters.Add("@snomina", snomina.Trim)

            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Cursor.Current = Cursors.Default
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoOpcionesMenu : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Verifica si hay supervisores bloqueados
    ''' </summary>
    Public Shared Function CompruebaBloqueoSupervisores() As String
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Try
            Cursor.Current = Cursors.WaitCursor
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand()
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_UTILERIA_CompruebaBloqueoSupervisoresReloj_"
            ' ExecuteScalar reads only the first column of the first row. It returns Nothing when
            ' the procedure yields no rows, and that value is passed straight back to the caller.
            Dim resp As String = cmd.ExecuteScalar()
            Cursor.Current = Cursors.Default
            Return resp
        Catch ex As Exception
            MessageBox.Show("BloqueaSupervisores : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends a list of supervisors in one string, with an operation code, to the lock procedure and
    ''' returns whatever rows it reports.
    ''' </summary>
    Public Shared Function BloqueaSupervisores(ByVal cadenasupervisores As String, ByVal Operacion As String) As DataTable
        Dim dt As New DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Try
            Cursor.Current = Cursors.WaitCursor
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand()
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_UTILERIA_BloquearSupervisoresReloj_"

            ' Unlike the catalog queries, these values are passed untrimmed, so any padding
            ' reaches the procedure as given.
            cmd.Parameters.Add("@CADENASUPERVISORES", cadenasupervisores)
            cmd.Parameters.Add("@Operacion", Operacion)

            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Cursor.Current = Cursors.Default
            Return dt
        Catch ex As Exception
            MessageBox.Show("BloqueaSupervisores : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Unlocks the supervisors named in the string through a single procedure call and returns its
    ''' result rows, handling failures the same way as the lock call.
    ''' </summary>
    Public Shared Function DesbloqueaSupervisores(ByVal cadenasupervisores As String) As DataTable
        Dim dt As New DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Try
            Cursor.Current = Cursors.WaitCursor
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand()
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_UTILERIA_DesbloquearSupervisoresReloj_"

            cmd.Parameters.Add("@CADENASUPERVISORES", cadenasupervisores)

            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Cursor.Current = Cursors.Default
            Return dt
        Catch ex As Exception
            MessageBox.Show("DesbloqueaSupervisores : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function
End Class
End Namespace
