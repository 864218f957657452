' Reads worker data by running SQL Server stored procedures and returns their result sets as
' DataTables, or a stored photo as an Image. Instance methods query the current worker through the
' _CLAVE_TRABAJADOR field held elsewhere in this partial class, so that field must be set first.
' Shared methods need no instance and take their filters (user, company, branch, payroll keys or a
' date range) as arguments. Each querying method opens its own connection from
' gCONFIG.CONN_STRING_SIST, runs one procedure, fills a table and releases everything in Finally,
' so nothing is shared between calls. When opening, running or filling fails, the method shows a
' MessageBox and returns Nothing instead of throwing, so callers must test the result for Nothing.
Imports System.Data.SqlClient
Imports MinetraLogic
Imports MinetraCore

Namespace ESPIRIT
Partial Public Class CLS_TRABAJADOR
#Region " Declarations "

#End Region

#Region " Methods "

    ''' <summary>
    ''' Runs sp_GRL_GetTrabajadorHistorialPuesto_ for the worker key in _CLAVE_TRABAJADOR and
    ''' returns its whole result set; the key is sent as stored, without trimming.
    ''' </summary>
    Public Function GetHistorialPuestos() As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            ' CommandTimeout is in seconds, so 30000 lets the procedure run about 8 hours 20
            ' minutes before SqlClient cancels it; every command in this class uses the same
            ' value.
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadorHistorialPuesto_"

            ' Parameters.Add with a name and a value infers the SQL type from the .NET type of the
            ' value, and no size is set, so the parameter takes whatever type and length the field
            ' holds at call time.
            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            ' Finally still runs before the caller receives this table; if any earlier step
            ' throws, control jumps to Catch, and with no Return there the function ends and VB
            ' yields Nothing.
            Return dt
        Catch ex As Exception
            ' The error reaches the user only as this modal dialog, and the caller sees nothing
            ' but a Nothing result, so a failed query and a missing table look the same to calling
            ' code.
            MessageBox.Show("GetHistorialPuestos : " + ex.Message)
        Finally
            ' Finally runs on the success path and on the error path alike, so the connection is
            ' closed either way; cm and da are checked for Nothing because a failure before they
            ' are created leaves them unassigned.
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same flow as GetHistorialPuestos but runs the ...Emp_ procedure, again with the current
    ''' worker key sent untrimmed.
    ''' </summary>
    Public Function GetHistorialPuestosEmp() As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadorHistorialPuestoEmp_"

            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetHistorialPuestosEmp : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Filters the worker's history by company as well, and unlike the two methods above it trims
    ''' the worker key; a Nothing company key makes Trim throw inside Try, which ends in the message
    ''' box and a Nothing result.
    ''' </summary>
    Public Function GetHistorialPuestosEmpByEmpresa(ByVal CveEmpresa As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadorHistorialPuestoEmpByEmpresa_"

            ' Trimming means a key such as " A01 " reaches the procedure as "A01", so padded keys
            ' from fixed-width columns still match.
            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR.Trim)
            cm.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetHistorialPuestosEmp : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs sp_GRL_GetTrabajadorHistorialTurno_ for the current worker key, following the same
    ''' open, fill and dispose sequence as the history queries above.
    ''' </summary>
    Public Function GetHistorialTurnos() As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadorHistorialTurno_"

            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetHistorialTurnos : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Loads the worker's photo bytes from the first row's "foto" column and decodes them into an
    ''' Image; an empty result, a NULL column or bytes that cannot be decoded all give Nothing.
    ''' </summary>
    Public Function GetFotografia() As Image
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadorFotografia_"

            cm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            ' AndAlso stops after the row count test, so row 0 is never read when the procedure
            ' returns no rows; a NULL "foto" also falls to the Nothing branch below.
            If (dt.Rows.Count > 0) AndAlso (Not IsDBNull(dt.Rows(0)("foto"))) Then
                ' DirectCast succeeds only when the column holds a binary value; any other type
                ' throws InvalidCastException, which skips the inner Try and reaches the outer
                ' Catch and its message box.
                Dim dato() As Byte = DirectCast(dt.Rows(0)("foto"), Byte())
                If dato IsNot Nothing Then
                    Try
                        ' The stream is left open on purpose: an Image built by FromStream keeps
                        ' reading from its source stream for its whole lifetime, so disposing it
                        ' here would break later drawing or saving of the returned photo.
                        Dim mstream As New System.IO.MemoryStream(dato)
                        Return Image.FromStream(mstream)
                    Catch ex As Exception
                        ' Bytes that are not a recognised image format make FromStream throw; this
                        ' inner Catch returns Nothing with no message, so a damaged photo looks
                        ' the same to the caller as a missing one.
                        Return Nothing
                    End Try
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("GetFotografia : " + ex.Message)
        Finally
            ' Cleanup order differs from the other methods but the effect is the same: the
            ' connection is closed and every object created so far is disposed.
            cn.Close()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cm IsNot Nothing Then cm.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shared and parameterless, so it can be called without a worker instance; it returns the full
    ''' result of sp_GRL_GetTrabajadoresVigentes_ with no filter applied here.
    ''' </summary>
    Public Shared Function GetTrabajadoresActivos() As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresVigentes_"

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivos : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends the user and the company key to a _Pfl_ procedure, which decides the filtering; both
    ''' strings are trimmed, so Nothing in either one throws inside Try and the call returns Nothing
    ''' after the message box.
    ''' </summary>
    Public Shared Function GetTrabajadoresActivosPorEmpresa(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresVigentesPorEmpresa_Pfl_"

            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivosPorEmpresa : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes the same two trimmed inputs as GetTrabajadoresActivosPorEmpresa but runs the
    ''' ...Ayuda_Pfl_ procedure, so the two can return different rows for identical arguments.
    ''' </summary>
    Public Shared Function GetTrabajadoresAyuda(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresAyuda_Pfl_"

            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresAyuda : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Adds a trimmed branch key to the user and company pair; all three must be non-Nothing or the
    ''' call ends in the error path.
    ''' </summary>
    Public Shared Function GetTrabajadoresActivosPorEmpresaSucursal(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal CveSucursal As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresVigentesPorEmpresaSucursal_Pfl_"

            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cm.Parameters.Add("@CVESUCURSAL", CveSucursal.Trim)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivosPorEmpresaSucursal : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same user and company inputs as GetTrabajadoresActivosPorEmpresa, sent to the
    ''' ...IncBajas_Pfl_ procedure instead.
    ''' </summary>
    Public Shared Function GetTrabajadoresActivosPorEmpresaIncBajas(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresVigentesPorEmpresaIncBajas_Pfl_"

            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivosPorEmpresaIncBajas : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    Public Shared Function GetTrabajadoresActivosPorEmpresaVacaciones(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal CveTrab As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresVigentesVacaciones_Pfl_"

            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cm.Parameters.Add("@CVETRAB", CveTrab.Trim)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivosPorEmpresaVacaciones : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function


    Public Shared Function GetTrabajadoresActivosPorEmpresaVacacionesByNomina(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal CveTrab As String, ByVal CveNom As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresVigentesVacacionesByNomina_Pfl_"

            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cm.Parameters.Add("@CVETRAB", CveTrab.Trim)
            cm.Parameters.Add("@CVENOM", CveNom.Trim)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivosPorEmpresaVacacionesByNomina : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function


    Public Shared Function GetTrabajadoresActivosPorEmpresaIncBajasByNomina(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal CveNomina As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresVigentesPorEmpresaIncBajasByNomina_Pfl_"

            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cm.Parameters.Add("@CVENOMINA", CveNomina.Trim)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresActivosPorEmpresaIncBajasByNomina : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same user and company inputs again, sent to sp_GRL_GetTrabajadoresTodosEmpresa_Pfl_.
    ''' </summary>
    Public Shared Function GetTrabajadoresTodosPorEmpresa(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresTodosEmpresa_Pfl_"

            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresTodosPorEmpresa : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    Public Shared Function GetTrabajadoresCalculoNominaPorEmpresa(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal TipoNomina As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresCalculoNominaPorEmpresa_Pfl_"

            cm.Parameters.Add("@USUARIO", Usuario.Trim)
            cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cm.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)

            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresCalculoNominaPorEmpresa : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' CDate(Nothing) gives DateTime.MinValue, which the two-date overload turns into DBNull for
    ''' both bounds, so this call sends two NULL dates and leaves the range entirely to the
    ''' procedure.
    ''' </summary>
    Public Shared Function GetTrabajadoresVigentes() As DataTable

        Return GetTrabajadoresVigentes(CDate(Nothing), CDate(Nothing))

    End Function

    ''' <summary>
    ''' DateTime.MinValue works as the "no date" sentinel for either bound, so a caller can fix one
    ''' end of the range and leave the other open.
    ''' </summary>
    Public Shared Function GetTrabajadoresVigentes(ByVal FechaInicio As DateTime, ByVal FechaFin As DateTime) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresVigentesByFecha_"
            ' IIf evaluates both branches and returns Object, which is fine here since both are
            ' plain values; FechaInicio = MinValue sends DBNull, while any other date is sent as a
            ' DateTime, which also avoids passing year 1, below the 1753 floor of SQL Server's
            ' datetime type.
            cm.Parameters.Add("@fecha_i", IIf(FechaInicio = CDate(Nothing), DBNull.Value, FechaInicio))
            cm.Parameters.Add("@fecha_f", IIf(FechaFin = CDate(Nothing), DBNull.Value, FechaFin))
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresVigentes : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same NULL-date sentinel handling as GetTrabajadoresVigentes, plus a payroll type and a
    ''' branch filter for the ...ByFechaCNI_ procedure.
    ''' </summary>
    Public Shared Function GetTrabajadoresVigentes2(ByVal FechaInicio As DateTime, ByVal FechaFin As DateTime, ByVal TipoNomina As String, ByVal FiltroSucursal As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlCommand
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_GRL_GetTrabajadoresVigentesByFechaCNI_"
            cm.Parameters.Add("@fecha_i", IIf(FechaInicio = CDate(Nothing), DBNull.Value, FechaInicio))
            cm.Parameters.Add("@fecha_f", IIf(FechaFin = CDate(Nothing), DBNull.Value, FechaFin))
            ' These two strings are passed as given, without Trim, so any surrounding spaces reach
            ' the procedure, and a Nothing string does not throw here the way it does in the
            ' trimmed methods above.
            cm.Parameters.Add("@tiponom", TipoNomina)
            cm.Parameters.Add("@filtroSucursal", FiltroSucursal)
            da = New SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresVigentes : " + ex.Message)
        Finally
            cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

#End Region

End Class
End Namespace
