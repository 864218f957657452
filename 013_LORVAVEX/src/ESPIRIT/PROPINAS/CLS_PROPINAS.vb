' Runs three stored procedures on the database named by gCONFIG.CONN_STRING_SIST and hands back
' each result as a DataTable. The properties hold the inputs for the main calculation, and the
' parameterless CalculoDePtu passes them to the overload that takes them as arguments. The two
' shared methods fetch per-worker detail for a date range and use no instance state. Each query
' opens its own connection, fills a table through a SqlDataAdapter, shows a message box and
' returns Nothing on any exception, and releases command, adapter and connection in Finally.
Imports System.Data
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Namespace ESPIRIT.PROPINAS
Public Class CLS_PROPINAS
    Private _sp_monto As Double
    Private _sp_ausentismos, _sp_septimo, _sp_ramasimss As String
    Private _sp_tipo_calculo As Integer
    ''' <summary>
    ''' If never set, this and _sp_fechaf keep the DateTime default of January 1 of year 1.
    ''' </summary>
    Private _sp_fechai As DateTime
    Private _sp_fechaf As DateTime

    Public Property SP_FechaI() As DateTime
        Get
            Return _sp_fechai
        End Get
        Set(ByVal value As DateTime)
            _sp_fechai = value
        End Set
    End Property

    Public Property SP_FechaF() As DateTime
        Get
            Return _sp_fechaf
        End Get
        Set(ByVal value As DateTime)
            _sp_fechaf = value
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
    ''' <summary>
    ''' The setter converts with CInt, which rounds to nearest with halves going to even: 2.7
    ''' becomes 3, 2.5 becomes 2, 3.5 becomes 4. The getter widens that Integer back to Double. A
    ''' value beyond the Integer range makes CInt throw OverflowException.
    ''' </summary>
    Public Property SP_TipoCalculo() As Double
        Get
            Return _sp_tipo_calculo
        End Get
        Set(ByVal value As Double)
            _sp_tipo_calculo = CInt(value)
        End Set
    End Property

    Public Property SP_Septimo() As String
        Get
            Return _sp_septimo
        End Get
        Set(ByVal value As String)
            _sp_septimo = value
        End Set
    End Property


    ''' <summary>
    ''' Uses whatever the properties hold at call time, so set all of them first.
    ''' </summary>
    Public Function CalculoDePtu() As DataTable
        ' Passes the Integer field directly, so no further rounding happens on the way to the
        ' procedure.
        Return CalculoDePtu(_sp_fechai, _sp_fechaf, _sp_monto, _sp_ausentismos, _sp_ramasimss, _sp_tipo_calculo, SP_Septimo)
    End Function

    ''' <summary>
    ''' Returns the procedure's result rows. On any failure, connection errors included, the user
    ''' sees a message box and the caller gets Nothing, so callers must test for Nothing.
    ''' </summary>
    Public Function CalculoDePtu(ByVal FechaI As Date, ByVal FechaF As Date, ByVal MontoRepartir As Double, ByVal Ausentismos As String, ByVal RamasIMSS As String, ByVal TipoCalculo As Integer, ByVal SEPTIMO As String) As DataTable
        Dim _dt As New DataTable
        Dim _sqlConn As SqlConnection = Nothing
        Dim _sqlComm As SqlCommand = Nothing
        Dim _da As SqlDataAdapter = Nothing
        Try
            _sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _sqlConn.Open()
            _sqlComm = New SqlCommand
            _sqlComm.Connection = _sqlConn
            ' Timeout is in seconds: 2000 s is about 33 minutes, four times the 500 s the detail
            ' queries allow.
            _sqlComm.CommandTimeout = 2000
            _sqlComm.CommandType = CommandType.StoredProcedure
            _sqlComm.CommandText = "sp_CLS_PRP_CalculoDePRP_"
            ' This Add overload infers the SQL type from the runtime type of the value, so a Date
            ' here goes as a date-time value.
            _sqlComm.Parameters.Add("@fecha_i", CObj(FechaI))
            _sqlComm.Parameters.Add("@fecha_f", CObj(FechaF))
            _sqlComm.Parameters.Add("@monto_repartir", CObj(MontoRepartir))
            _sqlComm.Parameters.Add("@CLAVES_AUSENTISMO", CObj(Ausentismos))
            _sqlComm.Parameters.Add("@CLAVE_INCAPACIDADES", CObj(RamasIMSS))
            _sqlComm.Parameters.Add("@puntuacion", CObj(TipoCalculo))
            _sqlComm.Parameters.Add("@CLAVES_SEPTIMO", CObj(SEPTIMO))
            _da = New SqlDataAdapter(_sqlComm)
            ' The connection is already open, so Fill runs on it and leaves it open for Finally to
            ' close.
            _da.Fill(_dt)
            Return _dt
        Catch ex As Exception
            MessageBox.Show("CalculoDePTU : " & ex.Message)
        Finally
            ' Finally also runs after the Return inside Try; each release is guarded because an
            ' exception can occur before that object exists.
            If _sqlConn IsNot Nothing Then _sqlConn.Close()
            If _sqlComm IsNot Nothing Then _sqlComm.Dispose()
            _dt.Dispose()
            If _da IsNot Nothing Then _da.Dispose()
            If _sqlConn IsNot Nothing Then _sqlConn.Dispose()
        End Try
        ' Reached only after the Catch block has shown its message.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns rows for one worker key within FechaI to FechaF; error handling and cleanup match
    ''' CalculoDePtu.
    ''' </summary>
    Public Shared Function GetDetalleAusentismosPtu(ByVal ClaveTrabajador As String, ByVal FechaI As DateTime, ByVal FechaF As DateTime) As DataTable
        Dim _Tabla As New DataTable
        Dim _sqlConn As SqlConnection = Nothing
        Dim _sqlComm As SqlCommand = Nothing
        Dim _da As SqlDataAdapter = Nothing
        Try
            _sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _sqlConn.Open()
            _sqlComm = New SqlCommand
            _sqlComm.Connection = _sqlConn
            _sqlComm.CommandTimeout = 500
            _sqlComm.CommandType = CommandType.StoredProcedure
            _sqlComm.CommandText = "sp_CLS_PRP_GetAusentismosPRPByTrabajador_"
            _sqlComm.Parameters.Add("@CLAVE_TRABAJADOR", CObj(ClaveTrabajador))
            _sqlComm.Parameters.Add("@fecha_i", CObj(FechaI))
            _sqlComm.Parameters.Add("@fecha_f", CObj(FechaF))
            _da = New SqlDataAdapter(_sqlComm)
            _da.Fill(_Tabla)
            Return _Tabla
        Catch ex As Exception
            MessageBox.Show("GetDetalleAusentismosPTU : " & ex.Message)
        Finally
            If _sqlConn IsNot Nothing Then _sqlConn.Close()
            If _sqlComm IsNot Nothing Then _sqlComm.Dispose()
            _Tabla.Dispose()
            If _da IsNot Nothing Then _da.Dispose()
            If _sqlConn IsNot Nothing Then _sqlConn.Dispose()
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same flow as GetDetalleAusentismosPtu, calling sp_CLS_PRP_GetMovimientosPRPByTrabajador_
    ''' instead.
    ''' </summary>
    Public Shared Function GetDetalleMovimientosPTU(ByVal ClaveTrabajador As String, ByVal FechaI As DateTime, ByVal FechaF As DateTime) As DataTable
        Dim _Tabla As New DataTable
        Dim _sqlConn As SqlConnection = Nothing
        Dim _sqlComm As SqlCommand = Nothing
        Dim _da As SqlDataAdapter = Nothing
        Try
            _sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _sqlConn.Open()
            _sqlComm = New SqlCommand
            _sqlComm.Connection = _sqlConn
            _sqlComm.CommandTimeout = 500
            _sqlComm.CommandType = CommandType.StoredProcedure
            _sqlComm.CommandText = "sp_CLS_PRP_GetMovimientosPRPByTrabajador_"
            _sqlComm.Parameters.Add("@CLAVE_TRABAJADOR", CObj(ClaveTrabajador))
            _sqlComm.Parameters.Add("@fecha_i", CObj(FechaI))
            _sqlComm.Parameters.Add("@fecha_f", CObj(FechaF))
            _da = New SqlDataAdapter(_sqlComm)
            _da.Fill(_Tabla)
            Return _Tabla
        Catch ex As Exception
            MessageBox.Show("GetDetalleMovimientosPTU : " & ex.Message)
        Finally
            If _sqlConn IsNot Nothing Then _sqlConn.Close()
            If _sqlComm IsNot Nothing Then _sqlComm.Dispose()
            _Tabla.Dispose()
            If _da IsNot Nothing Then _da.Dispose()
            If _sqlConn IsNot Nothing Then _sqlConn.Dispose()
        End Try
        Return Nothing
    End Function

End Class
End Namespace
