' Wraps the SQL Server stored procedures behind net-salary capture and the annual adjustment run.
' Every database call opens its own connection from gCONFIG.CONN_STRING_SIST, runs one procedure
' and closes the connection in a Finally block. Values set through the properties feed the
' parameterless public overloads, which forward those fields to overloads that build the procedure
' parameters. Reads return a DataTable filled by a SqlDataAdapter, and writes use ExecuteNonQuery
' or a Fill whose table is discarded. Errors are caught in each method and shown in a MessageBox
' instead of being rethrown. Most operations come in pairs: a plain one and a "G" or "General" one
' that calls a sibling procedure with a different parameter set.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Data.Sql
Imports System.Data.SqlClient

Namespace ESPIRIT.CALCULO
''' <summary>
''' An instance holds one worker and company context at a time. There is no constructor, so String
''' fields start as Nothing and numeric ones as zero until the caller assigns the properties. Any
''' method that trims one of those strings needs it set first. Otherwise Trim throws, either inside
''' a Try, where it ends in a message box, or in a wrapper, where it reaches the caller.
''' </summary>
Public Class CLS_NETOS

#Region " Miembros "

    Private _clave_trabajador As String
    Private _clave_empresa As String
    Private _sueldo_mensual_USD As Double
    Private _importe_neto As Double
    Private _otras_percepciones As Double
    Private _otras_deducciones As Double
    Private _fecha_inicio_periodo As Date
    Private _Operacion As Integer
    ''' <summary>
    ''' _anio, _dias_mayor and _ingreso_mayor are the first three arguments of both the
    ''' parameterless AjusteAnual and AjusteAnualGeneral overloads, in that order.
    ''' </summary>
    Private _anio As Integer
    Private _dias_mayor As Integer
    Private _ingreso_mayor As Double
    Private _devolver As String
    Private _AplicaCred As String
    Private _sp_tiponomina As String
    ''' <summary>
    ''' Company key. Several wrappers call _CveEmpresa.Trim themselves, before any Try, so a Nothing
    ''' value raises a NullReferenceException straight to the caller instead of a message box.
    ''' </summary>
    Private _CveEmpresa As String
    Private _Prevision As String
    Private _NominaActual As String
    Private _Ajuste As String
    ''' <summary>
    ''' Integer worker id used only by the two ajuste-status updates. The net-salary methods use the
    ''' string _clave_trabajador instead.
    ''' </summary>
    Private _IDTrabajador As Integer
    ''' <summary>
    ''' _DiasProyecta, _Agrupar and _OperaNorberia are read only by the parameterless
    ''' AjusteAnualGeneral. _Agrupar is trimmed there, so it must not be Nothing.
    ''' </summary>
    Private _DiasProyecta As Integer
    Private _Agrupar As String
    Private _Rfc As String
    Private _OperaNorberia As Integer

#End Region

#Region " Propiedades "

    Public Property OperaNorberia() As Integer
        Get
            Return _OperaNorberia
        End Get
        Set(ByVal Value As Integer)
            _OperaNorberia = Value
        End Set
    End Property

    Public Property Rfc() As String
        Get
            Return _Rfc
        End Get
        Set(ByVal Value As String)
            _Rfc = Value
        End Set
    End Property

    Public Property Agrupar() As String
        Get
            Return _Agrupar
        End Get
        Set(ByVal Value As String)
            _Agrupar = Value
        End Set
    End Property

    Public Property DiasProyecta() As Integer
        Get
            Return _DiasProyecta
        End Get
        Set(ByVal Value As Integer)
            _DiasProyecta = Value
        End Set
    End Property

    Public Property Operacion() As Integer
        Get
            Return _Operacion
        End Get
        Set(ByVal Value As Integer)
            _Operacion = Value
        End Set
    End Property

    Public Property IDTrabajador() As Integer
        Get
            Return _IDTrabajador
        End Get
        Set(ByVal Value As Integer)
            _IDTrabajador = Value
        End Set
    End Property

    Public Property Anio() As Integer
        Get
            Return _anio
        End Get
        Set(ByVal Value As Integer)
            _anio = Value
        End Set
    End Property

    Public Property DiasMayor() As Integer
        Get
            Return _dias_mayor
        End Get
        Set(ByVal Value As Integer)
            _dias_mayor = Value
        End Set
    End Property

    Public Property IngresoMayor() As Double
        Get
            Return _ingreso_mayor
        End Get
        Set(ByVal Value As Double)
            _ingreso_mayor = Value
        End Set
    End Property

    Public Property AplicaCred() As String
        Get
            Return _AplicaCred
        End Get
        Set(ByVal Value As String)
            _AplicaCred = Value
        End Set
    End Property

    Public Property Ajuste() As String
        Get
            Return _Ajuste
        End Get
        Set(ByVal Value As String)
            _Ajuste = Value
        End Set
    End Property

    Public Property Devolver() As String
        Get
            Return _devolver
        End Get
        Set(ByVal Value As String)
            _devolver = Value
        End Set
    End Property

    Public Property NominaActual() As String
        Get
            Return _NominaActual
        End Get
        Set(ByVal Value As String)
            _NominaActual = Value
        End Set
    End Property

    Public Property Prevision() As String
        Get
            Return _Prevision
        End Get
        Set(ByVal Value As String)
            _Prevision = Value
        End Set
    End Property

    Public Property sp_tiponomina() As String
        Get
            Return _sp_tiponomina
        End Get
        Set(ByVal Value As String)
            _sp_tiponomina = Value
        End Set
    End Property

    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property

    Public Property ClaveTrabajador() As String
        Get
            Return _clave_trabajador
        End Get
        Set(ByVal Value As String)
            _clave_trabajador = Value
        End Set
    End Property

    Public Property SueldoMensualUSD() As Double
        Get
            Return _sueldo_mensual_USD
        End Get
        Set(ByVal Value As Double)
            _sueldo_mensual_USD = Value
        End Set
    End Property

    Public Property ImporteNeto() As Double
        Get
            Return _importe_neto
        End Get
        Set(ByVal Value As Double)
            _importe_neto = Value
        End Set
    End Property

    Public Property OtrasPercepciones() As Double
        Get
            Return _otras_percepciones
        End Get
        Set(ByVal Value As Double)
            _otras_percepciones = Value
        End Set
    End Property

    Public Property OtrasDeducciones() As Double
        Get
            Return _otras_deducciones
        End Get
        Set(ByVal Value As Double)
            _otras_deducciones = Value
        End Set
    End Property

    Public Property FechaInicioPeriodo() As Date
        Get
            Return _fecha_inicio_periodo
        End Get
        Set(ByVal Value As Date)
            _fecha_inicio_periodo = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Takes no input at all, neither arguments nor fields, so the rows returned depend only on
    ''' database state.
    ''' </summary>
    Public Function GetAjusteAnual() As DataTable

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand
        Dim _da As SqlDataAdapter
        ' The table is created at declaration, so it already exists when the Finally block runs,
        ' even if the connection never opened.
        Dim _dt As New DataTable

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' An unreachable server or a rejected login makes Open throw. That is caught by the
            ' handler below like any other failure.
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                ' 30000 seconds is 500 minutes, roughly eight and a third hours. Long-running
                ' calculation procedures are therefore not cut off by the 30-second default.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CALCULO_GetAjusteAnual_"
            End With

            _da = New SqlDataAdapter(_command)
            ' Fill leaves an already open connection open, which is why the Finally block still
            ' has to close it.
            _da.Fill(_dt)

            Return _dt

        Catch ex As Exception

            ' After a caught error, execution leaves the Try without reaching Return, so the
            ' function yields Nothing. Callers must check for Nothing before reading rows.
            MessageBox.Show("GetAjusteAnual : " & ex.Message)

        Finally

            ' Finally runs after Return as well as after a caught error, so the connection is
            ' closed on both paths.
            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _dt.Dispose()

            If _da IsNot Nothing Then _da.Dispose()
            _cnx.Dispose()

        End Try

    End Function


    ''' <summary>
    ''' Same read as GetAjusteAnual, sent to the general procedure and filtered by agrupar. Unlike
    ''' most string inputs in this class, agrupar is forwarded as given, without Trim.
    ''' </summary>
    Public Function GetAjusteAnualGeneral(ByVal agrupar As String) As DataTable

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand
        Dim _da As SqlDataAdapter
        Dim _dt As New DataTable

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CALCULO_GetAjusteAnualGeneral_"
                ' With this Add overload the SQL type is inferred from the .NET type of the value,
                ' so a String goes out as nvarchar.
                .Parameters.Add("@AGRUPAR", agrupar)
            End With

            _da = New SqlDataAdapter(_command)
            _da.Fill(_dt)

            Return _dt

        Catch ex As Exception

            MessageBox.Show("GetAjusteAnualGeneral: " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _dt.Dispose()
            If _da IsNot Nothing Then _da.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Forwards the IDTrabajador and Ajuste fields. Declared without an As clause and with no
    ''' Return, it returns Object and always yields Nothing.
    ''' </summary>
    Public Function UpdateTrabajadorAjusteEstatus_()
        UpdateTrabajadorAjusteEstatus_(_IDTrabajador, _Ajuste)
    End Function

    ''' <summary>
    ''' Runs the status update through a DataAdapter Fill rather than ExecuteNonQuery. Any rows the
    ''' procedure returns land in a local table that is never handed back.
    ''' </summary>
    Private Function UpdateTrabajadorAjusteEstatus_(ByVal IDTrabajador As Integer, _
                                                    ByVal Ajuste As String)

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand
        Dim _da As SqlDataAdapter
        Dim _dt As New DataTable

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CALCULO_UpdateTrabajadorAjusteEstatus_"
                .Parameters.Add("@ID_TRABAJADOR", IDTrabajador)
                ' Ajuste is trimmed here, so a Nothing value throws at this point. The failure is
                ' reported through the message box and the status is not written.
                .Parameters.Add("@ajuste", Ajuste.Trim)
            End With

            _da = New SqlDataAdapter(_command)
            _da.Fill(_dt)

        Catch ex As Exception

            MessageBox.Show("UpdateTrabajadorAjusteEstatus_ : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _cnx.Dispose()

            If _da IsNot Nothing Then _da.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Same forwarding as UpdateTrabajadorAjusteEstatus_, adding the Rfc field as a third argument.
    ''' </summary>
    Public Function UpdateTrabajadorAjusteEstatusGeneral_()
        UpdateTrabajadorAjusteEstatusGeneral_(_IDTrabajador, _Ajuste, _Rfc)
    End Function

    ''' <summary>
    ''' General counterpart of the status update. It sends the numeric id together with the trimmed
    ''' ajuste and RFC text.
    ''' </summary>
    Private Function UpdateTrabajadorAjusteEstatusGeneral_(ByVal IDTrabajador As Integer, _
                                                           ByVal Ajuste As String, _
                                                           ByVal Rfc As String)

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand
        Dim _da As SqlDataAdapter
        Dim _dt As New DataTable

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CALCULO_UpdateTrabajadorAjusteEstatusGeneral_"
                .Parameters.Add("@ID_TRABAJADOR", IDTrabajador)
                .Parameters.Add("@ajuste", Ajuste.Trim)
                .Parameters.Add("@rfc", Rfc.Trim)
            End With

            _da = New SqlDataAdapter(_command)
            _da.Fill(_dt)

        Catch ex As Exception

            MessageBox.Show("UpdateTrabajadorAjusteEstatusGeneral_ : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _cnx.Dispose()

            If _da IsNot Nothing Then _da.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    
    ''' <summary>
    ''' Feeds eight instance fields into the explicit overload in its parameter order. TipoNomina
    ''' comes from the sp_tiponomina field.
    ''' </summary>
    Public Function AjusteAnual() As DataTable
        Return AjusteAnual(_anio, _dias_mayor, _ingreso_mayor, _sp_tiponomina, _CveEmpresa, _Prevision, _NominaActual, _AplicaCred)
    End Function

    ''' <summary>
    ''' Calculates the annual adjustment through the procedure and returns its rows. TipoNomina is
    ''' the only string sent untrimmed. The four trimmed strings must be non-Nothing, or the call
    ''' ends in the message box and returns Nothing.
    ''' </summary>
    Public Function AjusteAnual(ByVal Anio As Integer, _
                                ByVal DiasMayor As Integer, _
                                ByVal IngresoMayor As Double, _
                                ByVal TipoNomina As String, _
                                ByVal CveEmpresa As String, _
                                ByVal Prevision As String, _
                            ByVal NominaActual As String, _
                            ByVal AplicaCred As String) As DataTable

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand
        Dim _da As SqlDataAdapter
        Dim _dt As New DataTable

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CALCULO_CalculoAjusteAnual_"
                .Parameters.Add("@anio", Anio)
                .Parameters.Add("@dias_mayor", DiasMayor)
                ' IngresoMayor is a Double, so its parameter is inferred as float.
                .Parameters.Add("@ingreso_mayor", IngresoMayor)
                .Parameters.Add("@TIPONOMINA", TipoNomina)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                .Parameters.Add("@PREVISION", Prevision.Trim)
                .Parameters.Add("@NOMINAACT", NominaActual.Trim)
                .Parameters.Add("@APLICACRED", AplicaCred.Trim)
            End With

            _da = New SqlDataAdapter(_command)
            _da.Fill(_dt)

            Return _dt

        Catch ex As Exception

            MessageBox.Show("AjusteAnual : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _dt.Dispose()
            If _da IsNot Nothing Then _da.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    

    ''' <summary>
    ''' Forwards nine fields to the general overload. The order matters: DiasProyecta and
    ''' OperaNorberia are both Integer, so swapping them would still compile and send each value
    ''' under the other's name.
    ''' </summary>
    Public Function AjusteAnualGeneral() As DataTable
        Return AjusteAnualGeneral(_anio, _dias_mayor, _ingreso_mayor, _CveEmpresa, _Prevision, _AplicaCred, _DiasProyecta, _Agrupar, _OperaNorberia)
    End Function

    ''' <summary>
    ''' General variant of AjusteAnual. It takes DiasProyecta, Agrupar and OperaNorberia, but no tipo
    ''' de nómina or NominaActual.
    ''' </summary>
    Public Function AjusteAnualGeneral(ByVal Anio As Integer, _
                                       ByVal DiasMayor As Integer, _
                                       ByVal IngresoMayor As Double, _
                                       ByVal CveEmpresa As String, _
                                       ByVal Prevision As String, _
                                       ByVal AplicaCred As String, _
                                       ByVal DiasProyecta As Integer, _
                                       ByVal Agrupar As String, _
                                       ByVal OperaNorberia As Integer) As DataTable

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand
        Dim _da As SqlDataAdapter
        Dim _dt As New DataTable

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CALCULO_CalculoAjusteAnualGeneral_"
                .Parameters.Add("@anio", Anio)
                .Parameters.Add("@dias_mayor", DiasMayor)
                .Parameters.Add("@ingreso_mayor", IngresoMayor)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                .Parameters.Add("@PREVISION", Prevision.Trim)
                .Parameters.Add("@APLICACRED", AplicaCred.Trim)
                .Parameters.Add("@DIASPROYECTA", DiasProyecta)
                ' Agrupar is trimmed here, whereas GetAjusteAnualGeneral forwards its agrupar
                ' argument as given.
                .Parameters.Add("@AGRUPAR", Agrupar.Trim)
                ' Stored-procedure parameters bind by name, so @OPERAINVERT must match the
                ' procedure's declaration exactly, whatever the .NET argument is called.
                .Parameters.Add("@OPERAINVERT", OperaNorberia)
            End With

            _da = New SqlDataAdapter(_command)
            _da.Fill(_dt)

            Return _dt

        Catch ex As Exception

            MessageBox.Show("AjusteAnualGeneral: " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _dt.Dispose()
            If _da IsNot Nothing Then _da.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Shared check that asks the procedure whether a period exists for a company. It returns the
    ''' PROCEDE column of the first row, implicitly converted to Boolean.
    ''' </summary>
    Public Shared Function GetExistePeriodo(ByVal Periodo As String, ByVal CveEmpresa As String) As Boolean

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand
        Dim _da As SqlDataAdapter
        Dim _dt As New DataTable

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GRL_GetExistePeriodo_"
                .Parameters.Add("@PERIODO", Periodo.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            End With

            _da = New SqlDataAdapter(_command)
            _da.Fill(_dt)

            ' Rows(0) assumes at least one row. With an empty result it throws, the message box
            ' shows, and the function returns False, the same value as a negative answer. Nonzero
            ' or True converts to True; a DBNull fails the conversion and takes the same error
            ' path.
            Dim _ReturnValue As Boolean = _dt.Rows(0).Item("PROCEDE")

            Return _ReturnValue

        Catch ex As Exception

            MessageBox.Show("GetExistePeriodo : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _dt.Dispose()
            If _da IsNot Nothing Then _da.Dispose()
            _cnx.Dispose()

        End Try

    End Function


    ''' <summary>
    ''' Same pattern as GetExistePeriodo, with the payroll type as an extra filter. All three
    ''' strings are trimmed, and the answer is again the first row's PROCEDE.
    ''' </summary>
    Public Shared Function GetCalculoPendienteByPeriodo(ByVal TipoNomina As String, ByVal Periodo As String, ByVal CveEmpresa As String) As Boolean

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand
        Dim _da As SqlDataAdapter
        Dim _dt As New DataTable

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GRL_GetCalculoPendienteByPeriodo_"
                .Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
                .Parameters.Add("@PERIODO", Periodo.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            End With

            _da = New SqlDataAdapter(_command)
            _da.Fill(_dt)

            ' An empty result, a DBNull or any error yields False through the same fall-through
            ' path described for GetExistePeriodo.
            Dim _ReturnValue As Boolean = _dt.Rows(0).Item("PROCEDE")

            Return _ReturnValue

        Catch ex As Exception

            MessageBox.Show("GetCalculoPendienteByPeriodo : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _dt.Dispose()
            If _da IsNot Nothing Then _da.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Lists the net-salary records for one company and payroll key. Both keys are trimmed, so
    ''' Nothing for either ends in the message box and a Nothing result.
    ''' </summary>
    Public Function GetCatalogoSueldosNetos(ByVal CveEmpresa As String, ByVal CveNomina As String) As DataTable

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand
        Dim _da As SqlDataAdapter
        Dim _dt As New DataTable

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_NETOS_CatalogoTrabajadorSueldoNeto_"
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                .Parameters.Add("@CVENOMINA", CveNomina.Trim)
            End With

            _da = New SqlDataAdapter(_command)
            _da.Fill(_dt)

            Return _dt

        Catch ex As Exception

            MessageBox.Show("GetCatalogoSueldosNetos : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _dt.Dispose()
            If _da IsNot Nothing Then _da.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Same request as GetCatalogoSueldosNetos, sent to the G catalogue procedure instead.
    ''' </summary>
    Public Function GetCatalogoSueldosNetosG(ByVal CveEmpresa As String, ByVal CveNomina As String) As DataTable

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand
        Dim _da As SqlDataAdapter
        Dim _dt As New DataTable

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_NETOS_CatalogoTrabajadorSueldoNetoG_"
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                .Parameters.Add("@CVENOMINA", CveNomina.Trim)
            End With

            _da = New SqlDataAdapter(_command)
            _da.Fill(_dt)

            Return _dt

        Catch ex As Exception

            MessageBox.Show("GetCatalogoSueldosNetosG : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _dt.Dispose()
            If _da IsNot Nothing Then _da.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Shared, so it never reads the FechaInicioPeriodo property. The date argument goes out as a
    ''' datetime parameter, time part included.
    ''' </summary>
    Public Shared Function GetImpuestoAcumulados(ByVal FechaInicioPeriodo As Date) As DataTable

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand
        Dim _da As SqlDataAdapter
        Dim _dt As New DataTable

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_NETOS_GetImpuestoAcumulados_"
                .Parameters.Add("@fecha_inicio_periodo", FechaInicioPeriodo)
            End With

            _da = New SqlDataAdapter(_command)
            _da.Fill(_dt)

            Return _dt

        Catch ex As Exception

            MessageBox.Show("GetImpuestoAcumulados : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _dt.Dispose()
            If _da IsNot Nothing Then _da.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Forwards the current fields. _CveEmpresa.Trim runs here, outside the overload's Try, so a
    ''' Nothing company key throws to the caller. The function returns Nothing whatever the outcome.
    ''' </summary>
    Public Function InsertSueldoNeto()
        InsertSueldoNeto(_clave_trabajador, _sueldo_mensual_USD, _importe_neto, _otras_percepciones, _otras_deducciones, _CveEmpresa.Trim)
    End Function

    ''' <summary>
    ''' Inserts one net-salary row with ExecuteNonQuery. The caller learns of a failure only from
    ''' the message box.
    ''' </summary>
    Private Function InsertSueldoNeto(ByVal ClaveTrabajador As String, _
                                     ByVal SueldoMensualUSD As Double, _
                                     ByVal ImporteNeto As Double, _
                                     ByVal OtrasPercepciones As Double, _
                                     ByVal OtrasDeducciones As Double, _
                                     ByVal CveEmpresa As String)

        Dim _affected As Integer
        Dim _cnx As SqlConnection
        Dim _command As SqlCommand

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_NETOS_InsertTrabajadorSueldoNeto_"
                ' The worker key is trimmed here. CveEmpresa arrives already trimmed from the
                ' wrapper, and trimming it again gives the same text.
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
                .Parameters.Add("@sueldo_mensual_USD", SueldoMensualUSD)
                .Parameters.Add("@importe_neto", ImporteNeto)
                .Parameters.Add("@otras_percepciones", OtrasPercepciones)
                .Parameters.Add("@otras_deducciones", OtrasDeducciones)
                .Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
                ' _affected holds the count ExecuteNonQuery reports. For a procedure, that count
                ' depends on whether it runs with SET NOCOUNT ON, in which case it is -1.
                _affected = .ExecuteNonQuery()
            End With

        Catch ex As Exception

            MessageBox.Show("InsertSueldoNeto : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Same forwarding as InsertSueldoNeto, aimed at the G insert. The company key is again trimmed
    ''' before the Try.
    ''' </summary>
    Public Function InsertSueldoNetoG()
        InsertSueldoNetoG(_clave_trabajador, _sueldo_mensual_USD, _importe_neto, _otras_percepciones, _otras_deducciones, _CveEmpresa.Trim)
    End Function

    Private Function InsertSueldoNetoG(ByVal ClaveTrabajador As String, _
                                       ByVal SueldoMensual As Double, _
                                       ByVal ImporteNeto As Double, _
                                       ByVal OtrasPercepciones As Double, _
                                       ByVal OtrasDeducciones As Double, _
                                       ByVal CveEmpresa As String)

        Dim _affected As Integer
        Dim _cnx As SqlConnection
        Dim _command As SqlCommand

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_NETOS_InsertTrabajadorSueldoNetoG_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
                ' The G procedure takes @sueldo_mensual, @percepciones and @deducciones instead of
                ' the names the plain insert uses, so the two parameter lists are not
                ' interchangeable.
                .Parameters.Add("@sueldo_mensual", SueldoMensual)
                .Parameters.Add("@importe_neto", ImporteNeto)
                .Parameters.Add("@percepciones", OtrasPercepciones)
                .Parameters.Add("@deducciones", OtrasDeducciones)
                .Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
                _affected = .ExecuteNonQuery()
            End With

        Catch ex As Exception

            MessageBox.Show("InsertSueldoNeto : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Forwards Operacion, the trimmed company key, the worker key and the net, other-income and
    ''' other-deduction fields. The company key comes second here, unlike in the insert wrappers,
    ''' where it is last.
    ''' </summary>
    Public Function ActualizaCargaMasivaSueldoNeto()
        ActualizaCargaMasivaSueldoNeto(_Operacion, _CveEmpresa.Trim, _clave_trabajador, _importe_neto, _otras_percepciones, _otras_deducciones)
    End Function

    ''' <summary>
    ''' Applies one bulk-load row. SueldoNeto receives the ImporteNeto field, and the
    ''' sueldo_mensual_USD field is not sent.
    ''' </summary>
    Private Function ActualizaCargaMasivaSueldoNeto(ByVal Operacion As Integer, _
                                                    ByVal ClaveEmpresa As String, _
                                                    ByVal ClaveTrabajador As String, _
                                                    ByVal SueldoNeto As Double, _
                                                    ByVal OtrasPercepciones As Double, _
                                                    ByVal OtrasDeducciones As Double)

        Dim _affected As Integer
        Dim _cnx As SqlConnection
        Dim _command As SqlCommand

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_NETOS_ActualizaCargaMasivaSueldoNeto_"
                .Parameters.Add("@OPERACION", Operacion)
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
                .Parameters.Add("@SUELDO_NETO", SueldoNeto)
                .Parameters.Add("@OTRAS_PERCEPCIONES", OtrasPercepciones)
                .Parameters.Add("@OTRAS_DEDUCCIONES", OtrasDeducciones)
                _affected = .ExecuteNonQuery()
            End With

        Catch ex As Exception

            MessageBox.Show("ActualizaCargaMasivaSueldoNeto : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Shared write that posts concept 50 and its supporting figures for one worker and payroll.
    ''' Every value comes from the arguments, none from instance fields.
    ''' </summary>
    Public Shared Function AfectaConcepto50Nomina(ByVal ClaveTrabajador As String, _
                                                  ByVal ClaveEmpresa As String, _
                                                  ByVal ClaveNomina As String, _
                                                  ByVal Concepto50 As Double, _
                                                  ByVal neto_dias_USD As Double, _
                                                  ByVal neto_dias_MN As Double, _
                                                  ByVal sueldo_dias As Double, _
                                                  ByVal percepciones_quincenal As Double, _
                                                  ByVal percepciones_mensual As Double, _
                                                  ByVal impuesto_perc_quincenal As Double, _
                                                  ByVal perc_quin_concepto_50 As Double, _
                                                  ByVal impuesto_pq_c50 As Double, _
                                                  ByVal sueldo_neto As Double, _
                                                  ByVal diferencia_netos As Double, _
                                                  ByVal otras_deducciones As Double)

        Dim _affected As Integer
        Dim _cnx As SqlConnection
        Dim _command As SqlCommand

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_NETOS_AfectaNetosNomina_"
                ' Only the three keys are trimmed. The twelve Double amounts go out as float
                ' parameters, matched to the procedure by name, not position.
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
                .Parameters.Add("@cveempresa", ClaveEmpresa.Trim)
                .Parameters.Add("@cvenomina", ClaveNomina.Trim)
                .Parameters.Add("@concepto_50", Concepto50)
                .Parameters.Add("@neto_dias_USD", neto_dias_USD)
                .Parameters.Add("@neto_dias_MN", neto_dias_MN)
                .Parameters.Add("@sueldo_dias", sueldo_dias)
                .Parameters.Add("@percepciones_quincenal", percepciones_quincenal)
                .Parameters.Add("@percepciones_mensual", percepciones_mensual)
                .Parameters.Add("@impuesto_perc_quincenal", impuesto_perc_quincenal)
                .Parameters.Add("@perc_quin_concepto_50", perc_quin_concepto_50)
                .Parameters.Add("@impuesto_pq_c50", impuesto_pq_c50)
                .Parameters.Add("@sueldo_neto", sueldo_neto)
                .Parameters.Add("@diferencia_netos", diferencia_netos)
                .Parameters.Add("@otras_deducciones", otras_deducciones)
                _affected = .ExecuteNonQuery()
            End With

        Catch ex As Exception

            MessageBox.Show("AfectaConcepto50Nomina : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Reduced G form of AfectaConcepto50Nomina. Besides the three trimmed keys, it sends only
    ''' Concepto50, impuesto_perc_quincenal and otras_deducciones.
    ''' </summary>
    Public Shared Function AfectaConcepto50NominaG(ByVal ClaveTrabajador As String, _
                                               ByVal ClaveEmpresa As String, _
                                               ByVal ClaveNomina As String, _
                                               ByVal Concepto50 As Double, _
                                               ByVal impuesto_perc_quincenal As Double, _
                                               ByVal otras_deducciones As Double)

        Dim _affected As Integer
        Dim _cnx As SqlConnection
        Dim _command As SqlCommand

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_NETOS_AfectaNetosNominaG_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
                .Parameters.Add("@cveempresa", ClaveEmpresa.Trim)
                .Parameters.Add("@cvenomina", ClaveNomina.Trim)
                .Parameters.Add("@concepto_50", Concepto50)
                .Parameters.Add("@impuesto_perc_quincenal", impuesto_perc_quincenal)
                .Parameters.Add("@otras_deducciones", otras_deducciones)

                _affected = .ExecuteNonQuery()
            End With

        Catch ex As Exception

            MessageBox.Show("AfectaConcepto50NominaG : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Deletes one record identified by ID_Neto alone. No company or worker key is sent, so the id
    ''' fully determines what is removed.
    ''' </summary>
    Public Function DeleteSueldoNeto(ByVal ID_Neto As Integer)

        Dim _affected As Integer
        Dim _cnx As SqlConnection
        Dim _command As SqlCommand

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_NETOS_DeleteTrabajadorSueldoNeto_"
                .Parameters.Add("@ID_NETO", ID_Neto)
                _affected = .ExecuteNonQuery()
            End With

        Catch ex As Exception

            MessageBox.Show("DeleteSueldoNeto : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Same single-key delete, sent to the G procedure.
    ''' </summary>
    Public Function DeleteSueldoNetoG(ByVal ID_Neto As Integer)

        Dim _affected As Integer
        Dim _cnx As SqlConnection
        Dim _command As SqlCommand

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_NETOS_DeleteTrabajadorSueldoNetoG_"
                .Parameters.Add("@ID_NETO", ID_Neto)
                _affected = .ExecuteNonQuery()
            End With

        Catch ex As Exception

            MessageBox.Show("DeleteSueldoNeto : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Posts the annual adjustment into payroll for one company. The payroll type comes from the
    ''' sp_tiponomina field, not an argument. Set that property first, or Trim throws and the call
    ''' ends in the message box.
    ''' </summary>
    Public Function AfectaAjusteAnualEnNomina(ByVal CveEmpresa As String)

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand
        Dim _da As SqlDataAdapter
        Dim _dt As New DataTable

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CALCULO_AfectaAjusteAnualNomina_"
                .Parameters.Add("@TIPONOMINA", _sp_tiponomina.Trim)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            End With

            _da = New SqlDataAdapter(_command)
            ' The procedure runs through Fill, so any rows it returns reach the caller as this
            ' function's Object result.
            _da.Fill(_dt)

            Return _dt

        Catch ex As Exception

            MessageBox.Show("CLS_AGUINALDO.AfectaAjusteAnualEnNomina : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _dt.Dispose()
            If _da IsNot Nothing Then _da.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' General version that needs only the company key and does not read sp_tiponomina.
    ''' </summary>
    Public Function AfectaAjusteAnualGeneralEnNomina(ByVal CveEmpresa As String)

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand
        Dim _da As SqlDataAdapter
        Dim _dt As New DataTable

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CALCULO_AfectaAjusteAnualGralNomina_"
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            End With

            _da = New SqlDataAdapter(_command)
            _da.Fill(_dt)

            Return _dt

        Catch ex As Exception

            MessageBox.Show("CLS_AGUINALDO.AfectaAjusteAnualGeneralEnNomina: " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _dt.Dispose()
            If _da IsNot Nothing Then _da.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Shared write of a numeric ajuste for one worker key. Unlike most methods here, the key is
    ''' sent untrimmed, so surrounding spaces reach the procedure as part of the value.
    ''' </summary>
    Public Shared Sub UpdateTrabajadorAjuste(ByVal ClaveTrabajador As String, ByVal Ajuste As Double)

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand

        Try
            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CALCULO_UpdateTrabajadorAjuste_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                .Parameters.Add("@ajuste", Ajuste)
                ' The row count is discarded, and as a Sub this method gives the caller no result.
                ' A failure is visible only as the message box.
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MessageBox.Show("UpdateTrabajadorAjuste : " & ex.Message)
        Finally
            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _cnx.Dispose()
            _cnx.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' General counterpart of UpdateTrabajadorAjuste with the same arguments. It also sends the
    ''' worker key untrimmed.
    ''' </summary>
    Public Shared Sub UpdateTrabajadorAjusteGeneral(ByVal ClaveTrabajador As String, ByVal Ajuste As Double)

        Dim _cnx As SqlConnection
        Dim _command As SqlCommand

        Try
            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CALCULO_UpdateTrabajadorAjusteGeneral_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
                .Parameters.Add("@ajuste", Ajuste)
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MessageBox.Show("UpdateTrabajadorAjusteGeneral : " & ex.Message)
        Finally
            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _cnx.Dispose()
            _cnx.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the same six fields, in the same order, as InsertSueldoNeto, but to the update
    ''' procedure. The company key is trimmed before the Try.
    ''' </summary>
    Public Function UpdateSueldoNeto()
        UpdateSueldoNeto(_clave_trabajador, _sueldo_mensual_USD, _importe_neto, _otras_percepciones, _otras_deducciones, _CveEmpresa.Trim)
    End Function

    ''' <summary>
    ''' Its parameter names match the plain insert's, so one set of property values can drive either
    ''' call.
    ''' </summary>
    Private Function UpdateSueldoNeto(ByVal ClaveTrabajador As String, _
                                      ByVal SueldoMensualUSD As Double, _
                                      ByVal ImporteNeto As Double, _
                                      ByVal OtrasPercepciones As Double, _
                                      ByVal OtrasDeducciones As Double, _
                                      ByVal CveEmpresa As String)

        Dim _affected As Integer
        Dim _cnx As SqlConnection
        Dim _command As SqlCommand

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_NETOS_UpdateTrabajadorSueldoNeto_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
                .Parameters.Add("@sueldo_mensual_USD", SueldoMensualUSD)
                .Parameters.Add("@importe_neto", ImporteNeto)
                .Parameters.Add("@otras_percepciones", OtrasPercepciones)
                .Parameters.Add("@otras_deducciones", OtrasDeducciones)
                .Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
                _affected = .ExecuteNonQuery()
            End With

        Catch ex As Exception

            MessageBox.Show("UpdateSueldoNeto : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _cnx.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Forwards the fields to the G update, trimming the company key first, as the other wrappers
    ''' do.
    ''' </summary>
    Public Function UpdateSueldoNetoG()
        UpdateSueldoNetoG(_clave_trabajador, _sueldo_mensual_USD, _importe_neto, _otras_percepciones, _otras_deducciones, _CveEmpresa.Trim)
    End Function

    Private Function UpdateSueldoNetoG(ByVal ClaveTrabajador As String, _
                                      ByVal SueldoMensualUSD As Double, _
                                      ByVal ImporteNeto As Double, _
                                      ByVal OtrasPercepciones As Double, _
                                      ByVal OtrasDeducciones As Double, _
                                      ByVal CveEmpresa As String)

        Dim _affected As Integer
        Dim _cnx As SqlConnection
        Dim _command As SqlCommand

        Try

            _cnx = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _cnx.Open()

            _command = New SqlCommand
            With _command
                .Connection = _cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_NETOS_UpdateTrabajadorSueldoNetoG_"
                .Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
                ' The SueldoMensualUSD argument is sent as @sueldo_mensual, the name the G
                ' procedures use. The names in this list match InsertSueldoNetoG, not the plain
                ' update.
                .Parameters.Add("@sueldo_mensual", SueldoMensualUSD)
                .Parameters.Add("@importe_neto", ImporteNeto)
                .Parameters.Add("@percepciones", OtrasPercepciones)
                .Parameters.Add("@deducciones", OtrasDeducciones)
                .Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
                _affected = .ExecuteNonQuery()
            End With

        Catch ex As Exception

            MessageBox.Show("UpdateSueldoNeto : " & ex.Message)

        Finally

            _cnx.Close()
            If _command IsNot Nothing Then _command.Dispose()
            _cnx.Dispose()

        End Try

    End Function
End Class
End Namespace
