' Static data-access helpers on the partial CLS_CATALOGOS class. Each opens its own SQL Server
' connection from gCONFIG.CONN_STRING_SIST, runs one stored procedure and releases its objects
' before returning. Read methods load the procedure's first result set into a DataTable through a
' SqlDataAdapter. Write and validation methods run ExecuteScalar or Fill and then discard or
' reduce the result. No state is shared between calls, so they can run in any order, and each call
' pays for its own connection open. Every method catches its own exceptions, shows them in a
' MessageBox with a label naming the method, and returns a default value (Nothing, 0, True or
' False) or, for the two Subs, simply returns.
Imports System.Data.SqlClient
Imports LORVAVEX.Shared

Namespace ESPIRIT
Partial Public Class CLS_CATALOGOS


    ''' <summary>
    ''' Runs sp_CPT_GetCatalogoSTPSTematicas_ with no parameters and returns its rows, with whatever
    ''' columns the procedure selects. If the connection or the query fails, the message box is
    ''' shown and the function ends without reaching Return, so VB hands back Nothing and callers
    ''' must check for it before reading Rows.
    ''' </summary>
    Public Shared Function GetCatalogoSTPSTematicas() As DataTable
        ' Declared without initial values so the Finally block can tell, through its IsNot Nothing
        ' checks, which objects were actually created before a failure; if the SqlConnection
        ' constructor throws, Cn stays Nothing and nothing is closed.
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable

        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                ' CommandTimeout is in seconds, so 30000 allows a run of about 8.3 hours (30000 /
                ' 3600) before the client gives up; methods that leave it unset get the library
                ' default of 30 seconds.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CPT_GetCatalogoSTPSTematicas_"
            End With

            Da = New SqlDataAdapter(Cmd)
            ' Fill uses the already-open connection and leaves it open afterwards, which is why
            ' the Finally block closes it explicitly.
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoSTPSTematicas : " & ex.Message)
        Finally
            ' Runs on success and on failure alike, including after the Return above, so each call
            ' releases its connection before control goes back to the caller.
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Same open, fill and return pattern as GetCatalogoSTPSTematicas against
    ''' sp_CPT_GetCatalogoSTPSProbatorios_; returns Nothing on error.
    ''' </summary>
    Public Shared Function GetCatalogoSTPSProbatorios() As DataTable
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable

        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CPT_GetCatalogoSTPSProbatorios_"
            End With

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoSTPSProbatorios : " & ex.Message)
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Filters by company key. CveEmp is trimmed before binding, so " 001 " is sent as "001"; a
    ''' Nothing argument makes Trim throw, which lands in the Catch and yields Nothing.
    ''' </summary>
    Public Shared Function GetCatalogoCursosByEmpresa(ByVal CveEmp As String) As DataTable
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable

        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                ' No CommandTimeout is set here, so this query gets the default 30-second limit
                ' instead of the long limit most of its siblings use.
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CPT_CatalogoCursosByEmpresa_"
                ' The Add(name, value) overload infers the SQL type from the .NET value passed,
                ' here a String.
                .Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            End With

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoCursosByEmpresa : " & ex.Message)
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes both a company key and a payroll type; both are trimmed and bound by parameter name,
    ''' so the order of the Add calls does not have to match the procedure's declaration order.
    ''' </summary>
    Public Shared Function GetCatalogoMaestros(ByVal CveEmp As String, ByVal TipNom As String) As DataTable
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable

        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CPT_GetCatalogoMaestros_"
                .Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
                .Parameters.Add("@TIPO_NOMINA", TipNom.Trim)
            End With

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoMaestros : " & ex.Message)
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Looks up satellite rows by integer ID; no trimming applies, and the default 30-second
    ''' timeout is used.
    ''' </summary>
    Public Shared Function GetCatalogoSatelites(ByVal ID As Integer) As DataTable
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable

        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetCatalogoSatelites_"
                .Parameters.Add("@ID", ID)
            End With

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoSatelites : " & ex.Message)
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends one satellite record to sp_CAT_ActualizaSatelites_ and returns 0. Every string
    ''' argument is trimmed, including the password values, so " abc " is sent as "abc". A caught
    ''' error also leaves the function without a Return, and the Integer default is 0, so both
    ''' outcomes return 0 and only the message box shows that an error occurred.
    ''' </summary>
    Public Shared Function ActualizaSatelites(ByVal Id As Integer,
                                 ByVal Producto As String,
                                 ByVal Referencia As String,
                                 ByVal Instancia As String,
                                 ByVal Usuario As String,
                                 ByVal UPassword As String,
                                 ByVal dbEbook As String,
                                 ByVal dbEstuder As String,
                                 ByVal dbPassword As String) As Integer

        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable


        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()

            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_ActualizaSatelites_"
                .Parameters.Add("@ID", Id)
                .Parameters.Add("@Producto", Producto.Trim)
                .Parameters.Add("@Referencia", Referencia.Trim)
                .Parameters.Add("@Instancia", Instancia.Trim)
                .Parameters.Add("@Usuario", Usuario.Trim)
                .Parameters.Add("@UPassword", UPassword.Trim)
                .Parameters.Add("@dbEbook", dbEbook.Trim)
                .Parameters.Add("@dbEstuder", dbEstuder.Trim)
                .Parameters.Add("@dbPassword", dbPassword.Trim)
            End With

            Da = New SqlDataAdapter(Cmd)
            ' Fill is what executes the procedure; any rows it returns are loaded into the local
            ' Dt and go no further.
            Da.Fill(Dt)

            Return 0

        Catch ex As Exception
            MessageBox.Show("ActualizaSatelites : " & ex.Message)

        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Unlike the other string lookups, Producto is bound as given, without Trim, so surrounding
    ''' spaces reach the procedure unchanged.
    ''' </summary>
    Public Shared Function GetSatelitesByProductoId(Producto As String, ID As Integer) As DataTable

        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable


        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetSatelitesByProductoId_"
                .Parameters.Add("@PRODUCTO", Producto)
                .Parameters.Add("@ID", ID)
            End With

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetSatelitesByProductoId : " & ex.Message)
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Parameterless read of sp_MPD_GetConceptos_, using the same open, fill and return pattern
    ''' with the long timeout.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosMPD() As DataTable
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable

        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_MPD_GetConceptos_"
            End With

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoConceptosMPD : " & ex.Message)
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Parameterless read of sp_MPD_GetConceptosFijos_; the structure is identical to
    ''' GetCatalogoConceptosMPD, with only the procedure name changed.
    ''' </summary>
    Public Shared Function GetCatalogoConceptosFijosMPD() As DataTable
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable

        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_MPD_GetConceptosFijos_"
            End With

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoConceptosFijosMPD : " & ex.Message)
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Three trimmed string filters go to sp_MPD_GetTrabajadores_; if any of them is Nothing, Trim
    ''' throws before the query runs and the caller receives Nothing.
    ''' </summary>
    Public Shared Function GetCatalogoTrabajadoresMPD(ByVal Tipo As String, ByVal CveEmp As String, ByVal TipNom As String) As DataTable
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable

        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_MPD_GetTrabajadores_"
                .Parameters.Add("@TIPO", Tipo.Trim)
                .Parameters.Add("@CVEEMP", CveEmp.Trim)
                .Parameters.Add("@TIPNOM", TipNom.Trim)
            End With

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTrabajadoresMPD : " & ex.Message)
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Tabla is passed as an ordinary string parameter like the two keys; this client only trims it
    ''' and binds it by name.
    ''' </summary>
    Public Shared Function GetTrabajadoresCargaMPD(ByVal Tabla As String, ByVal CveEmp As String, ByVal CvePer As String) As DataTable
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable

        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_MPD_GetTrabajadoresCarga_"
                .Parameters.Add("@TABLA", Tabla.Trim)
                .Parameters.Add("@CVEEMP", CveEmp.Trim)
                .Parameters.Add("@CVEPER", CvePer.Trim)
            End With

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresCargaMPD : " & ex.Message)
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads rows for one company key and one concept key from sp_MPD_GetCapturasFijas_; both keys
    ''' are trimmed, and the function returns Nothing on error.
    ''' </summary>
    Public Shared Function GetCapturasFijasMPD(ByVal CveEmp As String, ByVal CveCon As String) As DataTable
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable

        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_MPD_GetCapturasFijas_"
                .Parameters.Add("@CVEEMP", CveEmp.Trim)
                .Parameters.Add("@CVECON", CveCon.Trim)
            End With

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCapturasFijasMPD : " & ex.Message)
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Function

    Public Shared Sub AfectaCargaMPD(ByVal Sql As String)
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' ExecuteScalar, unlike Fill, requires an already-open connection, so Open must come
            ' before the command runs.
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_MPD_AfectaCarga_"
                .Parameters.Add("@query", Sql.Trim)
            End With
            ' ExecuteScalar returns the first column of the first row. If no row comes back it
            ' returns Nothing, which converts to 0; a DBNull value fails the Integer conversion
            ' and is reported as an error even though the procedure has already executed.
            Dim Resultado As Integer = Cmd.ExecuteScalar

        Catch ex As Exception
            MessageBox.Show("AfectaCargaMPD : " & ex.Message)
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            ' The Subs create only a connection and a command, so there is no adapter or table to
            ' release here.
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Sub

    Public Shared Sub AfectaCargaIHE(ByVal CveEmp As String, ByVal CveTra As String, ByVal CvePer As String, ByVal Sem As Integer, ByVal Anio As Integer, ByVal Text As Double, ByVal Des As Double, ByVal Fes As Double, ByVal Extf As Double)
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim id As Integer
        Dim Flg As Boolean
        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_IHE_ActualizaTiempoExtraByEmpresa_"
                .Parameters.Add("@CLAVE_TRABAJADOR", CveTra.Trim)
                .Parameters.Add("@CLAVE_PERIODO", CvePer.Trim)
                .Parameters.Add("@semana", Sem)
                .Parameters.Add("@ejercicio", Anio)
                .Parameters.Add("@tiempo_extra", Text)
                .Parameters.Add("@descansos", Des)
                .Parameters.Add("@festivos", Fes)
                .Parameters.Add("@extrafijo", Extf)
                .Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
                ' The user value comes from the shared gUSUARIO object rather than from a
                ' parameter, so gUSUARIO and its Login must be set before this is called;
                ' otherwise Trim or the member access throws into the Catch.
                .Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            End With
            ' The scalar is converted to Integer, so a DBNull result throws here after the
            ' procedure has already run, and the error is shown even though the call reached the
            ' server.
            id = Cmd.ExecuteScalar
            Flg = True

        Catch ex As Exception
            MessageBox.Show("AfectaCargaIHE : " & ex.Message)
            Flg = False
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs sp_IHE_ValidaTmp_ with an operation label and a SQL text. It returns True whenever the
    ''' call completes, whatever value comes back, and False only when an exception is caught. That
    ''' includes a DBNull scalar, which fails the Integer conversion into Resultado.
    ''' </summary>
    Public Shared Function ValidaTmpCargaIHE(ByVal Sql As String, ByVal Operacion As String) As Boolean
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Try
            Dim Resultado As Integer
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_IHE_ValidaTmp_"
                .Parameters.Add("@Operacion", Operacion.Trim)
                .Parameters.Add("@query", Sql.Trim)
            End With
            Resultado = Cmd.ExecuteScalar
            Return True
        Catch ex As Exception
            MessageBox.Show("ValidaTmpCargaIHE : " & ex.Message)
            Return False
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the Procede column of the first row that sp_IMP_ValidaExisteRegistros_ returns for a
    ''' table name. No rows gives False, and a bit value of 1 gives True. On any error, including a
    ''' DBNull Procede that cannot convert to Boolean, it returns True, so callers see True both
    ''' when the procedure says so and when the check itself fails.
    ''' </summary>
    Public Shared Function ValidaExisteRegistros(ByVal NomTabla As String) As Boolean
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable
        Dim Reg As DataRow
        Dim Flg As Boolean = False

        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 30000
                .CommandText = "sp_IMP_ValidaExisteRegistros_"
                .Parameters.Add("@NOM_TABLA", NomTabla.Trim)
            End With

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)

            If Dt IsNot Nothing Then
                ' An empty result leaves Flg at its initial False, which is then returned.
                If Dt.Rows.Count > 0 Then
                    Reg = Dt.Rows(0)
                    ' Relies on implicit conversion of the column value to Boolean: 1 becomes True
                    ' and 0 becomes False.
                    Flg = Reg.Item("Procede")
                End If
            End If

            Return Flg
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.ValidaExisteRegistros : " & ex.Message)
            Return True
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lists rows for one company key filtered by an origin string through
    ''' sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresaByOrigen_; both values are trimmed, and the
    ''' function returns Nothing on error.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumuladosEmpresaByOrigen(ByVal CveEmpresa As String, ByVal Origen As String) As DataTable
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable

        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresaByOrigen_"
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                .Parameters.Add("@ORIGEN", Origen.Trim)
            End With

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            ' The message label is the shorter text GetEjerciciosAcumuladosEmpresa, so search for
            ' that text when tracing this error back to this method.
            MessageBox.Show("GetEjerciciosAcumuladosEmpresa : " & ex.Message)
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Looks up a project, screen and sequence number and returns the LINK_URL of the first row,
    ''' trimmed. No row or a DBNull link gives an empty string, while an exception gives Nothing, so
    ''' callers should handle both results.
    ''' </summary>
    Public Shared Function GetLinkURLVideo(ByVal Proyecto As String, ByVal Pantalla As String, ByVal Secuencia As Integer) As String
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable

        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_HELP_GetLinkURLVideo_"
                .Parameters.Add("@proyecto", Proyecto.Trim)
                .Parameters.Add("@pantalla", Pantalla.Trim)
                .Parameters.Add("@secuencia", Secuencia)
            End With

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Dim Reg As DataRow
            Dim Resultado As String = ""
            If Dt IsNot Nothing Then
                If Dt.Rows.Count > 0 Then
                    Reg = Dt.Rows(0)
                    ' IIf evaluates both branches before choosing, so Reg.Item("LINK_URL") is read
                    ' even when it is DBNull. The result needs that column to exist, or this line
                    ' throws into the Catch. The Object result converts implicitly to String.
                    Resultado = IIf(Not IsDBNull(Reg.Item("LINK_URL")), Reg.Item("LINK_URL"), "")
                End If
            End If

            ' Trimming here means padding stored with the link never reaches the caller, and the
            ' empty-string default stays empty.
            Return Resultado.Trim
        Catch ex As Exception
            MessageBox.Show("GetLinkURLVideo : " & ex.Message)
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows of sp_GetBloqueoPantalla_ for one trimmed company key; returns Nothing on
    ''' error.
    ''' </summary>
    Public Shared Function GetBloqueoPantalla(ByVal CveEmp As String) As DataTable
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As New DataTable

        Try
            Cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn.Open()
            Cmd = New SqlCommand
            With Cmd
                .Connection = Cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GetBloqueoPantalla_"
                ' This procedure names its company parameter @CVE_EMP, not @CVEEMP or @CVEEMPRESA
                ' as elsewhere in this class. Parameters bind by name, so each spelling must match
                ' its own procedure exactly.
                .Parameters.Add("@CVE_EMP", CveEmp.Trim)
            End With

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetBloqueoPantalla : " & ex.Message)
        Finally
            If Cn IsNot Nothing Then Cn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            Dt.Dispose()
            If Da IsNot Nothing Then Da.Dispose()
            If Cn IsNot Nothing Then Cn.Dispose()
        End Try
    End Function

End Class
End Namespace
