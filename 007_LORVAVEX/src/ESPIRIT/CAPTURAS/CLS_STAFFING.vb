' Reads and writes staffing records in the system database through stored procedures. Each record
' is keyed by company, branch, department and position codes and carries 21 occupancy counts, one
' per 5-point step from 0 to 100. A caller sets the code properties and the Ocupacion fields on an
' instance, then calls Insert, InsertRegistro or UpdateRegistro. Delete works from Id, while
' DeleteRegistro and the two shared GetStaffing functions take their input as arguments. Every
' method opens its own connection from gCONFIG.CONN_STRING_SIST, runs one procedure and closes it,
' so no connection is shared between calls. Errors are shown in a message box and are not
' rethrown.
Namespace ESPIRIT.CAPTURAS
Public Class CLS_STAFFING

    ''' <summary>
    ''' Record identifier used only by Delete; it is filled through the untyped Id property.
    ''' </summary>
    Private _ID As Integer
    Private _CLAVE_SUCURSAL As String = ""
    Private _CLAVE_DEPTO As String = ""
    Private _CLAVE_PUESTO As String = ""
    ''' <summary>
    ''' Unlike the other three codes this one has no initializer, so it stays Nothing until
    ''' ClaveEmpresa is set.
    ''' </summary>
    Private _CLAVE_EMPRESA As String
    Public Ocupacion0 As Integer = 0
    Public Ocupacion5 As Integer = 0
    Public Ocupacion10 As Integer = 0
    Public Ocupacion15 As Integer = 0
    Public Ocupacion20 As Integer = 0
    Public Ocupacion25 As Integer = 0
    Public Ocupacion30 As Integer = 0
    Public Ocupacion35 As Integer = 0
    Public Ocupacion40 As Integer = 0
    Public Ocupacion45 As Integer = 0
    Public Ocupacion50 As Integer = 0
    Public Ocupacion55 As Integer = 0
    Public Ocupacion60 As Integer = 0
    Public Ocupacion65 As Integer = 0
    Public Ocupacion70 As Integer = 0
    Public Ocupacion75 As Integer = 0
    Public Ocupacion80 As Integer = 0
    Public Ocupacion85 As Integer = 0
    Public Ocupacion90 As Integer = 0
    Public Ocupacion95 As Integer = 0
    Public Ocupacion100 As Integer = 0

    ''' <summary>
    ''' Declared without a type, so it is Object to callers; on set the value is converted to
    ''' Integer when stored in _ID.
    ''' </summary>
    Public Property Id

        Get
            Return _ID
        End Get
        Set(value)
            _ID = value
        End Set

    End Property

    Public Property ClaveEmpresa As String

        Get
            Return _CLAVE_EMPRESA
        End Get
        Set(value As String)
            _CLAVE_EMPRESA = value
        End Set

    End Property


    Public Property ClaveSucursal As String

        Get
            Return _CLAVE_SUCURSAL
        End Get
        Set(value As String)
            _CLAVE_SUCURSAL = value
        End Set

    End Property

    Public Property ClaveDepartamento As String

        Get
            Return _CLAVE_DEPTO
        End Get
        Set(value As String)
            _CLAVE_DEPTO = value
        End Set

    End Property

    Public Property ClavePuesto As String

        Get
            Return _CLAVE_PUESTO
        End Get
        Set(value As String)
            _CLAVE_PUESTO = value
        End Set

    End Property


    ''' <summary>
    ''' Sends only the department and position codes plus the 21 counts; company and branch are not
    ''' passed, unlike InsertRegistro. The affected-row count is kept in vRegs but not returned.
    ''' </summary>
    Public Sub Insert()

        Dim gConn As SqlClient.SqlConnection
        Dim gCmd As SqlClient.SqlCommand
        Dim vRegs As Integer


        Try

            ' A new connection is opened per call, so each procedure runs in its own connection
            ' with no transaction spanning several calls.
            gConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConn.Open()

            gCmd = New SqlClient.SqlCommand()
            gCmd.Connection = gConn
            ' CommandTimeout is in seconds, so 30000 allows about 8 hours 20 minutes before the
            ' command is cancelled.
            gCmd.CommandTimeout = 30000
            gCmd.CommandType = CommandType.StoredProcedure
            gCmd.CommandText = "sp_CAP_AddRegistroStaffing_ "
            ' Parameter names must match the procedure's declared names, because
            ' CommandType.StoredProcedure binds them by name.
            gCmd.Parameters.Add("@CLAVE_DEPTO", _CLAVE_DEPTO)
            gCmd.Parameters.Add("@CLAVE_PUESTO", _CLAVE_PUESTO)
            gCmd.Parameters.Add("@porc0", Ocupacion0)
            gCmd.Parameters.Add("@porc5", Ocupacion5)
            gCmd.Parameters.Add("@porc10", Ocupacion10)
            gCmd.Parameters.Add("@porc15", Ocupacion15)
            gCmd.Parameters.Add("@porc20", Ocupacion20)
            gCmd.Parameters.Add("@porc25", Ocupacion25)
            gCmd.Parameters.Add("@porc30", Ocupacion30)
            gCmd.Parameters.Add("@porc35", Ocupacion35)

            gCmd.Parameters.Add("@porc40", Ocupacion40)
            gCmd.Parameters.Add("@porc45", Ocupacion45)
            gCmd.Parameters.Add("@porc50", Ocupacion50)
            gCmd.Parameters.Add("@porc55", Ocupacion55)
            gCmd.Parameters.Add("@porc60", Ocupacion60)
            gCmd.Parameters.Add("@porc65", Ocupacion65)
            gCmd.Parameters.Add("@porc70", Ocupacion70)
            gCmd.Parameters.Add("@porc75", Ocupacion75)
            gCmd.Parameters.Add("@porc80", Ocupacion80)
            gCmd.Parameters.Add("@porc85", Ocupacion85)

            gCmd.Parameters.Add("@porc90", Ocupacion90)
            gCmd.Parameters.Add("@porc95", Ocupacion95)
            gCmd.Parameters.Add("@porc100", Ocupacion100)


            ' ExecuteNonQuery returns the number of rows affected, or -1 when the procedure
            ' suppresses row counts.
            vRegs = gCmd.ExecuteNonQuery()


        Catch ex As Exception
            ' The exception is swallowed after display, so callers cannot tell from Insert whether
            ' the row was written.
            MessageBox.Show("CLS_STAFFING.Insert : " & ex.Message)
        Finally
            ' Closing and disposing here runs on both the success and the error path, so no
            ' connection stays open after the call.
            gConn.Close()
            If gCmd IsNot Nothing Then gCmd.Dispose()
            gConn.Dispose()
        End Try

    End Sub

    Public Sub Delete()

        Dim gConn As SqlClient.SqlConnection
        Dim gCmd As SqlClient.SqlCommand
        Dim vRegs As Integer

        Try

            gConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConn.Open()

            gCmd = New SqlClient.SqlCommand()
            gCmd.Connection = gConn
            gCmd.CommandTimeout = 30000
            gCmd.CommandType = CommandType.StoredProcedure
            gCmd.CommandText = "sp_CAP_DeleteRegistroStaffing_"
            ' Sends the Integer held in _ID; DeleteRegistro sends a caller-supplied Double to a
            ' differently named procedure instead.
            gCmd.Parameters.Add("@ID_STAFFING", _ID)
            vRegs = gCmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("CLS_STAFFING.Delete : " & ex.Message)
        Finally
            gConn.Close()
            If gCmd IsNot Nothing Then gCmd.Dispose()
            gConn.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Returns every row the listing procedure yields, with no filter parameter. If anything fails,
    ''' the message is shown and the function ends without a Return, so the caller receives Nothing.
    ''' </summary>
    Public Shared Function GetStaffing() As DataTable
        Dim gConn As SqlClient.SqlConnection
        Dim gCmd As SqlClient.SqlCommand
        Dim gAdaptador As SqlClient.SqlDataAdapter
        Dim dt As New DataTable


        Try
            gConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConn.Open()

            gCmd = New SqlClient.SqlCommand()
            gCmd.Connection = gConn
            gCmd.CommandTimeout = 30000
            gCmd.CommandType = CommandType.StoredProcedure
            gCmd.CommandText = "sp_CLS_STAFFING_GetRegistrosStaffing_"


            gAdaptador = New SqlClient.SqlDataAdapter(gCmd)
            ' Fill opens and closes the connection itself only when it is closed; here it is
            ' already open, so it stays open until Finally.
            gAdaptador.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_STAFFING.GetStaffing : " & ex.Message)
        Finally
            gConn.Close()
            If gCmd IsNot Nothing Then gCmd.Dispose()
            dt.Dispose()
            If gAdaptador IsNot Nothing Then gAdaptador.Dispose()
            gConn.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Same pattern as GetStaffing but filtered by company code, and it calls a different
    ''' procedure. Its error message carries the GetStaffing label, so failures from the two look
    ''' alike.
    ''' </summary>
    Public Shared Function GetStaffing2(Empresa As String) As DataTable
        Dim gConn As SqlClient.SqlConnection
        Dim gCmd As SqlClient.SqlCommand
        Dim gAdaptador As SqlClient.SqlDataAdapter
        Dim dt As New DataTable


        Try
            gConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConn.Open()

            gCmd = New SqlClient.SqlCommand()
            gCmd.Connection = gConn
            gCmd.CommandTimeout = 30000
            gCmd.CommandType = CommandType.StoredProcedure
            gCmd.CommandText = "sp_CAT_GetStaffing_"

            ' Trim strips surrounding spaces, so " 01 " is sent as "01". A Nothing Empresa throws
            ' here, inside the Try, and ends with the message box and a Nothing result.
            gCmd.Parameters.Add("@CLAVE_EMPRESA", Empresa.Trim)
            gAdaptador = New SqlClient.SqlDataAdapter(gCmd)
            gAdaptador.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_STAFFING.GetStaffing : " & ex.Message)
        Finally
            gConn.Close()
            If gCmd IsNot Nothing Then gCmd.Dispose()
            dt.Dispose()
            If gAdaptador IsNot Nothing Then gAdaptador.Dispose()
            gConn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Inserts a full record with all four codes and the 21 counts, and returns the affected-row
    ''' count reported by ExecuteNonQuery.
    ''' </summary>
    Public Function InsertRegistro() As Integer

        Dim gConn As SqlClient.SqlConnection
        Dim gCmd As SqlClient.SqlCommand


        Try

            gConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConn.Open()

            gCmd = New SqlClient.SqlCommand()
            gCmd.Connection = gConn
            gCmd.CommandTimeout = 30000
            gCmd.CommandType = CommandType.StoredProcedure
            gCmd.CommandText = "sp_CAT_InsertaStaffing_"

            gCmd.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_EMPRESA)
            gCmd.Parameters.Add("@CLAVE_SUCURSAL", _CLAVE_SUCURSAL)
            gCmd.Parameters.Add("@CLAVE_DEPTO", _CLAVE_DEPTO)
            gCmd.Parameters.Add("@CLAVE_PUESTO", _CLAVE_PUESTO)
            gCmd.Parameters.Add("@porc0", Ocupacion0)
            gCmd.Parameters.Add("@porc5", Ocupacion5)
            gCmd.Parameters.Add("@porc10", Ocupacion10)
            gCmd.Parameters.Add("@porc15", Ocupacion15)
            gCmd.Parameters.Add("@porc20", Ocupacion20)
            gCmd.Parameters.Add("@porc25", Ocupacion25)
            gCmd.Parameters.Add("@porc30", Ocupacion30)
            gCmd.Parameters.Add("@porc35", Ocupacion35)

            gCmd.Parameters.Add("@porc40", Ocupacion40)
            gCmd.Parameters.Add("@porc45", Ocupacion45)
            gCmd.Parameters.Add("@porc50", Ocupacion50)
            gCmd.Parameters.Add("@porc55", Ocupacion55)
            gCmd.Parameters.Add("@porc60", Ocupacion60)
            gCmd.Parameters.Add("@porc65", Ocupacion65)
            gCmd.Parameters.Add("@porc70", Ocupacion70)
            gCmd.Parameters.Add("@porc75", Ocupacion75)
            gCmd.Parameters.Add("@porc80", Ocupacion80)
            gCmd.Parameters.Add("@porc85", Ocupacion85)

            gCmd.Parameters.Add("@porc90", Ocupacion90)
            gCmd.Parameters.Add("@porc95", Ocupacion95)
            gCmd.Parameters.Add("@porc100", Ocupacion100)

            ' Typically 1 when one row is inserted; the exact value depends on the procedure's own
            ' statements and NOCOUNT setting.
            Dim resultSet As Integer = gCmd.ExecuteNonQuery()
            Return resultSet

        Catch ex As Exception
            ' After a failure the function falls through without a Return, so the Integer result
            ' is 0, the same value as an insert that touched no rows.
            MessageBox.Show("CLS_STAFFING.InsertRegistro : " & ex.Message)
        Finally
            gConn.Close()
            If gCmd IsNot Nothing Then gCmd.Dispose()
            gConn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends the same four codes and 21 counts as InsertRegistro but calls the update procedure. No
    ''' Id is passed, so only these values can tell the procedure which record to change.
    ''' </summary>
    Public Function UpdateRegistro() As Integer

        Dim gConn As SqlClient.SqlConnection
        Dim gCmd As SqlClient.SqlCommand


        Try

            gConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConn.Open()

            gCmd = New SqlClient.SqlCommand()
            gCmd.Connection = gConn
            gCmd.CommandTimeout = 30000
            gCmd.CommandType = CommandType.StoredProcedure
            gCmd.CommandText = "sp_CAT_ActualizaStaffing_"

            ' Codes come from the properties as currently set, so they must be assigned before the
            ' call; an unset company code goes as Nothing.
            gCmd.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_EMPRESA)
            gCmd.Parameters.Add("@CLAVE_SUCURSAL", _CLAVE_SUCURSAL)
            gCmd.Parameters.Add("@CLAVE_DEPTO", _CLAVE_DEPTO)
            gCmd.Parameters.Add("@CLAVE_PUESTO", _CLAVE_PUESTO)
            gCmd.Parameters.Add("@porc0", Ocupacion0)
            gCmd.Parameters.Add("@porc5", Ocupacion5)
            gCmd.Parameters.Add("@porc10", Ocupacion10)
            gCmd.Parameters.Add("@porc15", Ocupacion15)
            gCmd.Parameters.Add("@porc20", Ocupacion20)
            gCmd.Parameters.Add("@porc25", Ocupacion25)
            gCmd.Parameters.Add("@porc30", Ocupacion30)
            gCmd.Parameters.Add("@porc35", Ocupacion35)

            gCmd.Parameters.Add("@porc40", Ocupacion40)
            gCmd.Parameters.Add("@porc45", Ocupacion45)
            gCmd.Parameters.Add("@porc50", Ocupacion50)
            gCmd.Parameters.Add("@porc55", Ocupacion55)
            gCmd.Parameters.Add("@porc60", Ocupacion60)
            gCmd.Parameters.Add("@porc65", Ocupacion65)
            gCmd.Parameters.Add("@porc70", Ocupacion70)
            gCmd.Parameters.Add("@porc75", Ocupacion75)
            gCmd.Parameters.Add("@porc80", Ocupacion80)
            gCmd.Parameters.Add("@porc85", Ocupacion85)

            gCmd.Parameters.Add("@porc90", Ocupacion90)
            gCmd.Parameters.Add("@porc95", Ocupacion95)
            gCmd.Parameters.Add("@porc100", Ocupacion100)

            Dim resultSet As Integer = gCmd.ExecuteNonQuery()
            Return resultSet

        Catch ex As Exception
            MessageBox.Show("CLS_STAFFING.UpdateRegistro : " & ex.Message)
        Finally
            gConn.Close()
            If gCmd IsNot Nothing Then gCmd.Dispose()
            gConn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes by an identifier passed in rather than by the instance's _ID, through a different
    ''' procedure than Delete uses.
    ''' </summary>
    Public Sub DeleteRegistro(ByVal IdRegistro As Double)

        Dim gConn As SqlClient.SqlConnection
        Dim gCmd As SqlClient.SqlCommand
        Dim vRegs As Integer

        Try

            gConn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            gConn.Open()

            gCmd = New SqlClient.SqlCommand()
            gCmd.Connection = gConn
            gCmd.CommandTimeout = 30000
            gCmd.CommandType = CommandType.StoredProcedure
            gCmd.CommandText = "sp_CLS_STAFFING_DeleteRegistroStaffing_"
            ' The Double is passed as the parameter value as is, e.g. 15 goes as 15.0, and any
            ' conversion to the procedure's parameter type happens on the server.
            gCmd.Parameters.Add("@ID_STAFFING", IdRegistro)
            vRegs = gCmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("CLS_STAFFING.DeleteRegistro : " & ex.Message)
        Finally
            gConn.Close()
            If gCmd IsNot Nothing Then gCmd.Dispose()
            gConn.Dispose()
        End Try

    End Sub

End Class
End Namespace
