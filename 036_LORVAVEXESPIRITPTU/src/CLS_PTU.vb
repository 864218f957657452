''' <summary>
''' Gathers PTU calculation inputs in properties and passes them to SQL Server stored procedures
''' through SqlClient, returning each procedure's result set as a DataTable. The parameterless
''' CalculoDePtu and CalculoDePtuSdoAcum overloads forward the property fields to their
''' parameterized twins, so the properties must be set first. AfectaPtuEnNomina reads only
''' Clave_Empresa. The two Shared methods need no instance and query one worker's rows for a year.
''' Each method opens its own connection from gCONFIG.CONN_STRING_SIST and, if anything throws,
''' shows a message box and returns Nothing.
''' </summary>
Public Class CLS_PTU

    ''' <summary>
    ''' These fields back the public properties one to one and are read directly by the
    ''' parameterless overloads. A value set through a property therefore reaches the stored
    ''' procedure as set, except the company key, which is trimmed.
    ''' </summary>
    Private _sp_anio As Integer
    Private _sp_monto As Double
    Private _sp_sdTope As Double

    Private _sp_ausentismos As String
    Private _sp_ramasimss As String


    Private _sp_tipo_calculo As Integer
    ''' <summary>
    ''' If this is left Nothing, the Trim call in the calculation methods throws. The Catch then
    ''' handles it, so the method shows a message box and returns Nothing.
    ''' </summary>
    Private _Clave_Empresa As String

    Private _aplica_ausentismo As Integer


    Private _DiasVig As Integer
    Public Property DiasVig() As Integer
        Get
            Return _DiasVig
        End Get
        Set(ByVal value As Integer)
            _DiasVig = value
        End Set
    End Property
    Public Property Aplica_Ausentismo() As Integer
        Get
            Return _aplica_ausentismo
        End Get
        Set(ByVal value As Integer)
            _aplica_ausentismo = value
        End Set
    End Property

    Public Property SP_Anio() As Integer
        Get
            Return _sp_anio
        End Get
        Set(ByVal value As Integer)
            _sp_anio = value
        End Set
    End Property
    Public Property SP_MontoRepartir() As Double
        Get
            Return _sp_monto
        End Get
        Set(ByVal value As Double)
            _sp_monto = value
        End Set
    End Property
    Public Property SP_SueldoDiarioTope() As Double
        Get
            Return _sp_sdTope
        End Get
        Set(ByVal value As Double)
            _sp_sdTope = value
        End Set
    End Property
    Public Property SP_Ausentismos() As String
        Get
            Return _sp_ausentismos
        End Get
        Set(ByVal value As String)
            _sp_ausentismos = value
        End Set
    End Property

    Public Property SP_RamasIMSS() As String
        Get
            Return _sp_ramasimss
        End Get
        Set(ByVal value As String)
            _sp_ramasimss = value
        End Set
    End Property

    Public Property SP_TipoCalculo() As Integer
        Get
            Return _sp_tipo_calculo
        End Get
        Set(ByVal value As Integer)
            _sp_tipo_calculo = value
        End Set
    End Property
    Public Property Clave_Empresa() As String
        Get
            Return _Clave_Empresa
        End Get
        Set(ByVal value As String)
            _Clave_Empresa = value
        End Set
    End Property

    ''' <summary>
    ''' This overload passes the current field values. Numeric properties that were never set are
    ''' sent as 0 rather than being rejected.
    ''' </summary>
    Public Function CalculoDePtu() As DataTable
        Return Me.CalculoDePtu(_sp_anio, _sp_monto, _sp_ausentismos, _sp_ramasimss, _sp_tipo_calculo, _Clave_Empresa, _sp_sdTope, _aplica_ausentismo, _DiasVig)
    End Function
    ''' <summary>
    ''' Each argument maps one to one onto a procedure parameter, and the method returns the
    ''' procedure's first result set.
    ''' </summary>
    Public Function CalculoDePtu(ByVal Anio As Integer, ByVal MontoRepartir As Double, ByVal Ausentismos As String, ByVal RamasIMSS As String, ByVal TipoCalculo As Integer, ByVal ClaveEmpresa As String, ByVal SueldoDiarioTope As Double, ByVal AplicaAuse As Integer, ByVal DiasVig As Integer) As DataTable


        Dim cn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Dim dt As New DataTable

        Try

            ' A fresh connection is made per call; Finally closes and disposes it whether the
            ' method returns or throws.
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            ' CommandTimeout is in seconds, so 30000 lets the procedure run about 8.3 hours (30000
            ' / 3600) before SqlClient aborts it.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_PTU_CalculoDePtu_"

            ' Add with a name and value infers the SQL type from the .NET type: Integer goes as
            ' int, Double as float and String as nvarchar.
            cmd.Parameters.Add("@anio", Anio)
            cmd.Parameters.Add("@monto_repartir", MontoRepartir)
            cmd.Parameters.Add("@CLAVES_AUSENTISMO", Ausentismos)
            cmd.Parameters.Add("@CLAVE_INCAPACIDADES", RamasIMSS)
            cmd.Parameters.Add("@tipo_calculo", TipoCalculo)
            ' Trim strips surrounding spaces, so a padded key is sent without them.
            cmd.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            cmd.Parameters.Add("@sd_tope", SueldoDiarioTope)
            cmd.Parameters.Add("@aplica_ause", AplicaAuse)
            cmd.Parameters.Add("@Dias_Vig", DiasVig)

            da = New SqlClient.SqlDataAdapter(cmd)
            ' The connection is already open, so Fill leaves it open. It loads the procedure's
            ' first result set into dt.
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            ' After the message box the function reaches its end without a Return, so callers get
            ' Nothing rather than an empty table and must check for it.
            MessageBox.Show("CalculoDePTU : " & ex.Message)
        Finally
            ' This cleanup also runs after a successful Return, once dt has already been chosen as
            ' the result.
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' This forwards the same nine fields as CalculoDePtu, so both calculations need identical
    ''' setup and callers can switch between them freely.
    ''' </summary>
    Public Function CalculoDePtuSdoAcum() As DataTable
        Return Me.CalculoDePtuSdoAcum(_sp_anio, _sp_monto, _sp_ausentismos, _sp_ramasimss, _sp_tipo_calculo, _Clave_Empresa, _sp_sdTope, _aplica_ausentismo, _DiasVig)
    End Function
    Public Function CalculoDePtuSdoAcum(ByVal Anio As Integer, ByVal MontoRepartir As Double, ByVal Ausentismos As String, ByVal RamasIMSS As String, ByVal TipoCalculo As Integer, ByVal ClaveEmpresa As String, ByVal SueldoDiarioTope As Double, ByVal AplicaAuse As Integer, ByVal DiasVig As Integer) As DataTable


        Dim cn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Dim dt As New DataTable

        Try

            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            ' Only the procedure name differs from CalculoDePtu; the parameters and the message
            ' box prefix below are the same.
            cmd.CommandText = "sp_CLS_PTU_CalculoDePtuSdoAcum_"

            cmd.Parameters.Add("@anio", Anio)
            cmd.Parameters.Add("@monto_repartir", MontoRepartir)
            cmd.Parameters.Add("@CLAVES_AUSENTISMO", Ausentismos)
            cmd.Parameters.Add("@CLAVE_INCAPACIDADES", RamasIMSS)
            cmd.Parameters.Add("@tipo_calculo", TipoCalculo)
            cmd.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            cmd.Parameters.Add("@sd_tope", SueldoDiarioTope)
            cmd.Parameters.Add("@aplica_ause", AplicaAuse)
            cmd.Parameters.Add("@Dias_Vig", DiasVig)

            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CalculoDePTU : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function
    Public Function AfectaPtuEnNomina() As DataTable

        Dim cn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Dim dt As New DataTable

        Try

            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_PTU_AfectaPtuNomina_"

            cmd.Parameters.Add("@CLAVE_COMPANIA", _Clave_Empresa.Trim)

            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("AfectaPTUEnNomina : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Because this method is Shared, it can be called without building or configuring a CLS_PTU;
    ''' it uses only its two arguments.
    ''' </summary>
    Public Shared Function GetDetalleAusentismosPtu(ByVal ClaveTrabajador As String, ByVal Anio As Integer) As DataTable

        Dim cn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Dim dt As New DataTable

        Try

            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_PTU_GetAusentismosPtuByTrabajador_"


            ' The worker key is sent untrimmed, unlike the company key in the instance methods, so
            ' any surrounding spaces reach the procedure.
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add("@anio", Anio)

            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetDetalleAusentismosPTU : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' This has the same shape as GetDetalleAusentismosPtu but calls a different procedure. It also
    ''' returns Nothing after a message box on failure.
    ''' </summary>
    Public Shared Function GetDetalleMovimientosPTU(ByVal ClaveTrabajador As String, ByVal Anio As Integer) As DataTable

        Dim cn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Dim dt As New DataTable

        Try

            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlClient.SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_PTU_GetMovimientosPtuByTrabajador_"

            cmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add("@anio", Anio)

            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            ' The prefix names this method, so the message shows which of the two per-worker
            ' lookups failed.
            MessageBox.Show("GetDetalleMovimientosPTU : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function

End Class
