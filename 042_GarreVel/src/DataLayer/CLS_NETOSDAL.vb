' Wraps a set of SQL Server stored procedures for worker net-salary records and annual or monthly
' tax adjustment runs, with one method per procedure. Every method takes the same path: open a new
' connection, build a stored-procedure command with a 30000-second timeout, and bind arguments by
' name. It then either fills a DataTable through a data adapter or runs ExecuteNonQuery, and
' closes everything in Finally. Instance methods mostly use the connection string captured in
' CONN_STRING_SIST, while shared methods and several instance ones read
' CONFIG.SystemConnectionString directly. Errors are shown in a message box, and only
' GetAjusteAnual also rethrows them.
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_NETOSDAL

    ''' <summary>
    ''' Read once from CONFIG.SystemConnectionString when an instance is created. Because it is a
    ''' public field, a caller can point one instance at another database. That only affects methods
    ''' that use this field, not the shared methods or the instance methods that read CONFIG
    ''' themselves: DeleteSueldoNeto, DeleteSueldoNetoG, both AfectaAjuste...EnNomina methods and
    ''' UpdateTrabajadorAjuste.
    ''' </summary>
    Public CONN_STRING_SIST As String = CONFIG.SystemConnectionString

    Public Property OperaNorberia As Integer

    Public Property Rfc As String

    Public Property Agrupar As String

    Public Property DiasProyecta As Integer

    Public Property Operacion As Integer

    Public Property IDTrabajador As Integer

    Public Property Ajuste As String

    Private _devolver As String
    Public Property Devolver() As String
        Get
            Return _devolver
        End Get
        Set(ByVal Value As String)
            _devolver = Value
        End Set
    End Property

    Private _clave_trabajador As String
    Public Property ClaveTrabajador() As String
        Get
            Return _clave_trabajador
        End Get
        Set(ByVal Value As String)
            _clave_trabajador = Value
        End Set
    End Property

    Private _sueldo_mensual_USD As Double
    Public Property SueldoMensualUSD() As Double
        Get
            Return _sueldo_mensual_USD
        End Get
        Set(ByVal Value As Double)
            _sueldo_mensual_USD = Value
        End Set
    End Property

    Private _importe_neto As Double
    Public Property ImporteNeto() As Double
        Get
            Return _importe_neto
        End Get
        Set(ByVal Value As Double)
            _importe_neto = Value
        End Set
    End Property

    Private _otras_percepciones As Double
    Public Property OtrasPercepciones() As Double
        Get
            Return _otras_percepciones
        End Get
        Set(ByVal Value As Double)
            _otras_percepciones = Value
        End Set
    End Property

    Private _otras_deducciones As Double
    Public Property OtrasDeducciones() As Double
        Get
            Return _otras_deducciones
        End Get
        Set(ByVal Value As Double)
            _otras_deducciones = Value
        End Set
    End Property

    Private _fecha_inicio_periodo As Date
    Public Property FechaInicioPeriodo() As Date
        Get
            Return _fecha_inicio_periodo
        End Get
        Set(ByVal Value As Date)
            _fecha_inicio_periodo = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs the annual adjustment query with no arguments and returns the procedure's rows in a new
    ''' DataTable. Unlike every other method here, it shows the error and then rethrows it, so
    ''' callers must be ready to catch.
    ''' </summary>
    Public Function GetAjusteAnual() As DataTable
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            ' Each call builds its own connection and none is shared between methods, so two calls
            ' never run inside one transaction.
            cnx = New SqlClient.SqlConnection(CONN_STRING_SIST)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            ' CommandTimeout is in seconds, so 30000 lets a procedure run for about 8 hours 20
            ' minutes (30000 / 3600 ≈ 8.33) before the client stops waiting; every method in the
            ' class uses the same value.
            comand.CommandTimeout = 30000
            ' With StoredProcedure, CommandText is taken as a procedure name and each parameter is
            ' matched by its name, not by the order of the Add calls.
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_CALCULO_GetAjusteAnual_"
            da = New SqlClient.SqlDataAdapter(comand)
            ' Fill finds the connection already open and leaves it open when done, which is why
            ' Finally closes it explicitly.
            da.Fill(dt)
            GetAjusteAnual = dt
        Catch ex As Exception
            MessageBox.Show("GetAjusteAnual : " & ex.Message)
            ' Throw with no argument rethrows the caught exception with its original stack. It
            ' runs after the modal message box is dismissed, so the user sees the error before the
            ' caller does.
            Throw
        Finally
            ' cnx, comand and da are checked for Nothing because the exception may come before
            ' they are assigned; dt needs no check because it is created at its declaration.
            If cnx IsNot Nothing Then cnx.Close()
            If comand IsNot Nothing Then comand.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnx IsNot Nothing Then cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows of the general annual adjustment procedure. An error while the procedure
    ''' runs is shown in a message box and not rethrown, so the caller then receives Nothing instead
    ''' of a table.
    ''' </summary>
    Public Function GetAjusteAnualGeneral(ByVal agrupar As String) As DataTable
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnx = New SqlClient.SqlConnection(CONN_STRING_SIST)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_CALCULO_GetAjusteAnualGeneral_"
            ' agrupar is sent exactly as given, without Trim, unlike the Agrupar argument in
            ' AjusteAnualGeneral.
            comand.Parameters.Add("@AGRUPAR", agrupar)
            da = New SqlClient.SqlDataAdapter(comand)
            da.Fill(dt)
            GetAjusteAnualGeneral = dt
        Catch ex As Exception
            MessageBox.Show("GetAjusteAnualGeneral: " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            dt.Dispose()
            da.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sets the adjustment status for one worker identified by the integer ID. With no As clause
    ''' the function is typed Object, and since nothing is assigned to its name it returns Nothing.
    ''' Ajuste must not be Nothing because Trim is called on it.
    ''' </summary>
    Public Function UpdateTrabajadorAjusteEstatus_(ByVal IDTrabajador As Integer, ByVal Ajuste As String)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnx = New SqlClient.SqlConnection(CONN_STRING_SIST)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_CALCULO_UpdateTrabajadorAjusteEstatus_"
            comand.Parameters.Add("@ID_TRABAJADOR", IDTrabajador)
            comand.Parameters.Add("@ajuste", Ajuste.Trim)
            da = New SqlClient.SqlDataAdapter(comand)
            ' The procedure is run through a data adapter, so any rows it returns land in the
            ' local table, which is never handed back.
            da.Fill(dt)
        Catch ex As Exception
            MessageBox.Show("UpdateTrabajadorAjusteEstatus_ : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            cnx.Dispose()
            da.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Private counterpart of UpdateTrabajadorAjusteEstatus_ that calls the General procedure and
    ''' also sends the Rfc value. Both Ajuste and Rfc are trimmed, so neither may be Nothing. It
    ''' returns Nothing and reports errors only through the message box.
    ''' </summary>
    Private Function UpdateTrabajadorAjusteEstatusGeneral_(ByVal IDTrabajador As Integer, ByVal Ajuste As String, ByVal Rfc As String)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnx = New SqlClient.SqlConnection(CONN_STRING_SIST)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_CALCULO_UpdateTrabajadorAjusteEstatusGeneral_"
            comand.Parameters.Add("@ID_TRABAJADOR", IDTrabajador)
            comand.Parameters.Add("@ajuste", Ajuste.Trim)
            comand.Parameters.Add("@rfc", Rfc.Trim)
            da = New SqlClient.SqlDataAdapter(comand)
            da.Fill(dt)
        Catch ex As Exception
            MessageBox.Show("UpdateTrabajadorAjusteEstatusGeneral_ : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            cnx.Dispose()
            da.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the annual adjustment calculation for one year, company and payroll, and returns the
    ''' procedure's result rows. The name/value Add overload infers each SQL type from the .NET
    ''' value: Integer arguments such as Anio and DiasMayor go as int, and the Double IngresoMayor
    ''' goes as float.
    ''' </summary>
    Public Function AjusteAnual(ByVal Anio As Integer, ByVal DiasMayor As Integer, ByVal IngresoMayor As Double, ByVal TipoNomina As String, ByVal CveEmpresa As String, ByVal Prevision As String, ByVal NominaActual As String, ByVal AplicaCred As String) As DataTable
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnx = New SqlClient.SqlConnection(CONN_STRING_SIST)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_CALCULO_CalculoAjusteAnual_"
            comand.Parameters.Add("@anio", Anio)
            comand.Parameters.Add("@dias_mayor", DiasMayor)
            comand.Parameters.Add("@ingreso_mayor", IngresoMayor)
            ' TipoNomina is the only string here sent without Trim, so any padding the caller
            ' leaves reaches the procedure. The four strings that follow are trimmed and must not
            ' be Nothing.
            comand.Parameters.Add("@TIPONOMINA", TipoNomina)
            comand.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            comand.Parameters.Add("@PREVISION", Prevision.Trim)
            comand.Parameters.Add("@NOMINAACT", NominaActual.Trim)
            comand.Parameters.Add("@APLICACRED", AplicaCred.Trim)
            da = New SqlClient.SqlDataAdapter(comand)
            da.Fill(dt)
            AjusteAnual = dt
        Catch ex As Exception
            MessageBox.Show("AjusteAnual : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            dt.Dispose()
            da.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Monthly counterpart of AjusteAnual. It binds the year, Mes, the payroll type and the trimmed
    ''' company key to the monthly procedure and returns its rows. Mes is passed through as given;
    ''' the procedure receives whatever integer the caller supplies.
    ''' </summary>
    Public Function AjusteMensual(ByVal Anio As Integer, ByVal DiasMayor As Integer, ByVal IngresoMayor As Double, ByVal TipoNomina As String, ByVal CveEmpresa As String, ByVal Prevision As String, ByVal NominaActual As String, ByVal AplicaCred As String, ByVal Mes As Integer) As DataTable
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnx = New SqlClient.SqlConnection(CONN_STRING_SIST)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            ' This procedure name has no trailing underscore, unlike the other names called in
            ' this class, so a search on that suffix will not find it.
            comand.CommandText = "sp_CLS_CALCULO_CalculoAjusteMensual"
            comand.Parameters.Add("@anio", Anio)
            comand.Parameters.Add("@mes", Mes)
            comand.Parameters.Add("@TIPONOMINA", TipoNomina)
            comand.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            da = New SqlClient.SqlDataAdapter(comand)
            da.Fill(dt)
            AjusteMensual = dt
        Catch ex As Exception
            MessageBox.Show("AjusteMensual : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            dt.Dispose()
            da.Dispose()
            cnx.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' General annual adjustment over a year and company, adding projection days, a grouping key
    ''' and an integer flag to the arguments AjusteAnual uses. It has no payroll type or
    ''' current-payroll argument. All four string arguments are trimmed, so none may be Nothing.
    ''' </summary>
    Public Function AjusteAnualGeneral(ByVal Anio As Integer, ByVal DiasMayor As Integer, ByVal IngresoMayor As Double, ByVal CveEmpresa As String, ByVal Prevision As String, ByVal AplicaCred As String, ByVal DiasProyecta As Integer, ByVal Agrupar As String, ByVal OperaNorberia As Integer) As DataTable
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnx = New SqlClient.SqlConnection(CONN_STRING_SIST)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_CALCULO_CalculoAjusteAnualGeneral_"
            comand.Parameters.Add("@anio", Anio)
            comand.Parameters.Add("@dias_mayor", DiasMayor)
            comand.Parameters.Add("@ingreso_mayor", IngresoMayor)
            comand.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            comand.Parameters.Add("@PREVISION", Prevision.Trim)
            comand.Parameters.Add("@APLICACRED", AplicaCred.Trim)
            comand.Parameters.Add("@DIASPROYECTA", DiasProyecta)
            comand.Parameters.Add("@AGRUPAR", Agrupar.Trim)
            ' OperaNorberia is bound under the procedure's parameter name @OPERAINVERT; the two
            ' names differ, so a rename on the VB side must keep this binding string as it is.
            comand.Parameters.Add("@OPERAINVERT", OperaNorberia)
            da = New SqlClient.SqlDataAdapter(comand)
            da.Fill(dt)
            AjusteAnualGeneral = dt
        Catch ex As Exception
            MessageBox.Show("AjusteAnualGeneral: " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            dt.Dispose()
            da.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shared, so it reads CONFIG.SystemConnectionString instead of an instance field. It asks the
    ''' procedure whether a period exists for a company and returns the first row's PROCEDE column.
    ''' That column is converted to Boolean implicitly, which compiles only with Option Strict Off.
    ''' </summary>
    Public Shared Function GetExistePeriodo(ByVal Periodo As String, ByVal CveEmpresa As String) As Boolean
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnx = New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_GRL_GetExistePeriodo_"
            comand.Parameters.Add("@PERIODO", Periodo.Trim)
            comand.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            da = New SqlClient.SqlDataAdapter(comand)
            da.Fill(dt)
            ' If the procedure returns no rows, Rows(0) throws; the exception is caught and shown,
            ' and the function returns False, the Boolean default. A PROCEDE that cannot convert
            ' to Boolean takes the same path. A bit or numeric value of 1 gives True and 0 gives
            ' False.
            GetExistePeriodo = dt.Rows(0).Item("PROCEDE")
        Catch ex As Exception
            MessageBox.Show("GetExistePeriodo : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            dt.Dispose()
            da.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetExistePeriodo with the payroll type added. It returns the first row's
    ''' PROCEDE as a Boolean, or False when the call fails or yields no rows. All three strings are
    ''' trimmed and must not be Nothing.
    ''' </summary>
    Public Shared Function GetCalculoPendienteByPeriodo(ByVal TipoNomina As String, ByVal Periodo As String, ByVal CveEmpresa As String) As Boolean
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnx = New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_GRL_GetCalculoPendienteByPeriodo_"
            comand.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            comand.Parameters.Add("@PERIODO", Periodo.Trim)
            comand.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            da = New SqlClient.SqlDataAdapter(comand)
            da.Fill(dt)
            GetCalculoPendienteByPeriodo = dt.Rows(0).Item("PROCEDE")
        Catch ex As Exception
            MessageBox.Show("GetCalculoPendienteByPeriodo : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            dt.Dispose()
            da.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows of the worker net-salary catalog procedure for one company and payroll key,
    ''' both trimmed. On a procedure error the caller receives Nothing.
    ''' </summary>
    Public Function GetCatalogoSueldosNetos(ByVal CveEmpresa As String, ByVal CveNomina As String) As DataTable
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnx = New SqlClient.SqlConnection(CONN_STRING_SIST)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_NETOS_CatalogoTrabajadorSueldoNeto_"
            comand.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            comand.Parameters.Add("@CVENOMINA", CveNomina.Trim)
            da = New SqlClient.SqlDataAdapter(comand)
            da.Fill(dt)
            GetCatalogoSueldosNetos = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoSueldosNetos : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            dt.Dispose()
            da.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same as GetCatalogoSueldosNetos but reads the G catalog procedure, the family written by
    ''' InsertSueldoNetoG and UpdateSueldoNetoG.
    ''' </summary>
    Public Function GetCatalogoSueldosNetosG(ByVal CveEmpresa As String, ByVal CveNomina As String) As DataTable
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnx = New SqlClient.SqlConnection(CONN_STRING_SIST)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_NETOS_CatalogoTrabajadorSueldoNetoG_"
            comand.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            comand.Parameters.Add("@CVENOMINA", CveNomina.Trim)
            da = New SqlClient.SqlDataAdapter(comand)
            da.Fill(dt)
            GetCatalogoSueldosNetosG = dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoSueldosNetosG : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            dt.Dispose()
            da.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shared method that sends the period start date as a Date, which the inferring Add overload
    ''' binds as a SQL datetime, so any time part of the value travels with it. It returns the rows
    ''' the procedure yields for that date.
    ''' </summary>
    Public Shared Function GetImpuestoAcumulados(ByVal FechaInicioPeriodo As Date) As DataTable
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnx = New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_NETOS_GetImpuestoAcumulados_"
            comand.Parameters.Add("@fecha_inicio_periodo", FechaInicioPeriodo)
            da = New SqlClient.SqlDataAdapter(comand)
            da.Fill(dt)
            GetImpuestoAcumulados = dt
        Catch ex As Exception
            MessageBox.Show("GetImpuestoAcumulados : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            dt.Dispose()
            da.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Writes one worker's net-salary record with ExecuteNonQuery, so no rows come back and the
    ''' affected-row count is discarded. The four amounts travel as Doubles (SQL float), and the
    ''' worker and company keys are trimmed and must not be Nothing.
    ''' </summary>
    Private Function InsertSueldoNeto(ByVal ClaveTrabajador As String, ByVal SueldoMensualUSD As Double, ByVal ImporteNeto As Double, ByVal OtrasPercepciones As Double, ByVal OtrasDeducciones As Double, ByVal CveEmpresa As String)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Try
            cnx = New SqlClient.SqlConnection(CONN_STRING_SIST)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_NETOS_InsertTrabajadorSueldoNeto_"
            comand.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            comand.Parameters.Add("@sueldo_mensual_USD", SueldoMensualUSD)
            comand.Parameters.Add("@importe_neto", ImporteNeto)
            comand.Parameters.Add("@otras_percepciones", OtrasPercepciones)
            comand.Parameters.Add("@otras_deducciones", OtrasDeducciones)
            comand.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            ' ExecuteNonQuery needs the connection open, which is why Open is called before the
            ' command is built.
            comand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("InsertSueldoNeto : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            cnx.Dispose()
        End Try
    End Function

    Private Function InsertSueldoNetoG(ByVal ClaveTrabajador As String, ByVal SueldoMensual As Double, ByVal ImporteNeto As Double, ByVal OtrasPercepciones As Double, ByVal OtrasDeducciones As Double, ByVal CveEmpresa As String)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Try
            cnx = New SqlClient.SqlConnection(CONN_STRING_SIST)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_NETOS_InsertTrabajadorSueldoNetoG_"
            comand.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            comand.Parameters.Add("@sueldo_mensual", SueldoMensual)
            comand.Parameters.Add("@importe_neto", ImporteNeto)
            comand.Parameters.Add("@percepciones", OtrasPercepciones)
            comand.Parameters.Add("@deducciones", OtrasDeducciones)
            comand.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            comand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("InsertSueldoNeto : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends one worker's net salary and other income and deduction amounts together with an
    ''' Operacion code. Nothing in this method branches on that code; its meaning lives in the
    ''' procedure. Each call handles a single worker and opens its own connection, so loading N
    ''' workers means N round trips.
    ''' </summary>
    Private Function ActualizaCargaMasivaSueldoNeto(ByVal Operacion As Integer, ByVal ClaveEmpresa As String, ByVal ClaveTrabajador As String, ByVal SueldoNeto As Double, ByVal OtrasPercepciones As Double, ByVal OtrasDeducciones As Double)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Try
            cnx = New SqlClient.SqlConnection(CONN_STRING_SIST)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_NETOS_ActualizaCargaMasivaSueldoNeto_"
            comand.Parameters.Add("@OPERACION", Operacion)
            comand.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            comand.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            comand.Parameters.Add("@SUELDO_NETO", SueldoNeto)
            comand.Parameters.Add("@OTRAS_PERCEPCIONES", OtrasPercepciones)
            comand.Parameters.Add("@OTRAS_DEDUCCIONES", OtrasDeducciones)
            comand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("ActualizaCargaMasivaSueldoNeto : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shared method that passes a worker's concept 50 figures for one payroll to a single
    ''' procedure call: three trimmed keys and twelve Double amounts. Nothing is computed here;
    ''' every amount arrives already calculated by the caller. Because binding is by name, the order
    ''' of the Add calls does not matter to the procedure.
    ''' </summary>
    Public Shared Function AfectaConcepto50Nomina(ByVal ClaveTrabajador As String, ByVal ClaveEmpresa As String, ByVal ClaveNomina As String, ByVal Concepto50 As Double, ByVal neto_dias_USD As Double, ByVal neto_dias_MN As Double, ByVal sueldo_dias As Double, ByVal percepciones_quincenal As Double, ByVal percepciones_mensual As Double, ByVal impuesto_perc_quincenal As Double, ByVal perc_quin_concepto_50 As Double, ByVal impuesto_pq_c50 As Double, ByVal sueldo_neto As Double, ByVal diferencia_netos As Double, ByVal otras_deducciones As Double)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Try
            cnx = New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_NETOS_AfectaNetosNomina_"
            comand.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            comand.Parameters.Add("@cveempresa", ClaveEmpresa.Trim)
            comand.Parameters.Add("@cvenomina", ClaveNomina.Trim)
            comand.Parameters.Add("@concepto_50", Concepto50)
            comand.Parameters.Add("@neto_dias_USD", neto_dias_USD)
            comand.Parameters.Add("@neto_dias_MN", neto_dias_MN)
            comand.Parameters.Add("@sueldo_dias", sueldo_dias)
            comand.Parameters.Add("@percepciones_quincenal", percepciones_quincenal)
            comand.Parameters.Add("@percepciones_mensual", percepciones_mensual)
            comand.Parameters.Add("@impuesto_perc_quincenal", impuesto_perc_quincenal)
            comand.Parameters.Add("@perc_quin_concepto_50", perc_quin_concepto_50)
            comand.Parameters.Add("@impuesto_pq_c50", impuesto_pq_c50)
            comand.Parameters.Add("@sueldo_neto", sueldo_neto)
            comand.Parameters.Add("@diferencia_netos", diferencia_netos)
            comand.Parameters.Add("@otras_deducciones", otras_deducciones)
            comand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("AfectaConcepto50Nomina : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shared G counterpart of AfectaConcepto50Nomina that sends only the concept 50 amount, the
    ''' fortnightly-income tax and other deductions, alongside the same three trimmed keys.
    ''' </summary>
    Public Shared Function AfectaConcepto50NominaG(ByVal ClaveTrabajador As String, ByVal ClaveEmpresa As String, ByVal ClaveNomina As String, ByVal Concepto50 As Double, ByVal impuesto_perc_quincenal As Double, ByVal otras_deducciones As Double)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Try
            cnx = New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_NETOS_AfectaNetosNominaG_"
            comand.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            comand.Parameters.Add("@cveempresa", ClaveEmpresa.Trim)
            comand.Parameters.Add("@cvenomina", ClaveNomina.Trim)
            comand.Parameters.Add("@concepto_50", Concepto50)
            comand.Parameters.Add("@impuesto_perc_quincenal", impuesto_perc_quincenal)
            comand.Parameters.Add("@otras_deducciones", otras_deducciones)
            comand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("AfectaConcepto50NominaG : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            cnx.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Deletes a net-salary record by its integer ID rather than by worker key. Although it is an
    ''' instance method, it reads CONFIG.SystemConnectionString, so changing CONN_STRING_SIST does
    ''' not redirect it.
    ''' </summary>
    Public Function DeleteSueldoNeto(ByVal ID_Neto As Integer)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Try
            cnx = New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_NETOS_DeleteTrabajadorSueldoNeto_"
            comand.Parameters.Add("@ID_NETO", ID_Neto)
            comand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("DeleteSueldoNeto : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            cnx.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' G counterpart of DeleteSueldoNeto, removing by integer ID through the G delete procedure
    ''' with the same connection source.
    ''' </summary>
    Public Function DeleteSueldoNetoG(ByVal ID_Neto As Integer)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Try
            cnx = New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_NETOS_DeleteTrabajadorSueldoNetoG_"
            comand.Parameters.Add("@ID_NETO", ID_Neto)
            comand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("DeleteSueldoNeto : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Applies the annual adjustment to the payroll for one company and payroll type, and returns
    ''' any rows the procedure produces. With no As clause the result is typed Object, so callers
    ''' must cast it to DataTable. Both strings are trimmed and must not be Nothing.
    ''' </summary>
    Public Function AfectaAjusteAnualEnNomina(ByVal CveEmpresa As String, ByVal _sp_tiponomina As String)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnx = New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_CALCULO_AfectaAjusteAnualNomina_"
            comand.Parameters.Add("@TIPONOMINA", _sp_tiponomina.Trim)
            comand.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            da = New SqlClient.SqlDataAdapter(comand)
            da.Fill(dt)
            AfectaAjusteAnualEnNomina = dt
        Catch ex As Exception
            MessageBox.Show("CLS_AGUINALDO.AfectaAjusteAnualEnNomina : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            dt.Dispose()
            da.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' General counterpart of AfectaAjusteAnualEnNomina that takes only the company key and returns
    ''' the procedure's rows typed as Object, or Nothing after an error.
    ''' </summary>
    Public Function AfectaAjusteAnualGeneralEnNomina(ByVal CveEmpresa As String)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try
            cnx = New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_CALCULO_AfectaAjusteAnualGralNomina_"
            comand.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            da = New SqlClient.SqlDataAdapter(comand)
            da.Fill(dt)
            AfectaAjusteAnualGeneralEnNomina = dt
        Catch ex As Exception
            MessageBox.Show("CLS_AGUINALDO.AfectaAjusteAnualGeneralEnNomina: " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            dt.Dispose()
            da.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Stores an adjustment amount for one worker identified by key. Here Ajuste is a Double, while
    ''' the status methods take a String. The key is sent without Trim, unlike the net-salary
    ''' methods, so any surrounding spaces reach the procedure as part of the key.
    ''' </summary>
    Public Function UpdateTrabajadorAjuste(ByVal ClaveTrabajador As String, ByVal Ajuste As Double)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Try
            cnx = New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_CALCULO_UpdateTrabajadorAjuste_"
            comand.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            comand.Parameters.Add("@ajuste", Ajuste)
            comand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("UpdateTrabajadorAjuste : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            cnx.Dispose()
            cnx.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Shared Sub version for the general adjustment. It returns nothing and, like
    ''' UpdateTrabajadorAjuste, sends the worker key untrimmed.
    ''' </summary>
    Public Shared Sub UpdateTrabajadorAjusteGeneral(ByVal ClaveTrabajador As String, ByVal Ajuste As Double)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Try
            cnx = New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_CALCULO_UpdateTrabajadorAjusteGeneral_"
            comand.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            comand.Parameters.Add("@ajuste", Ajuste)
            comand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("UpdateTrabajadorAjusteGeneral : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            cnx.Dispose()
            cnx.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the net-salary update procedure with the same six parameter names as InsertSueldoNeto,
    ''' so the insert and update procedures take an identical argument shape. Only the keys are
    ''' trimmed; the amounts pass through unchanged.
    ''' </summary>
    Private Function UpdateSueldoNeto(ByVal ClaveTrabajador As String, ByVal SueldoMensualUSD As Double, ByVal ImporteNeto As Double, ByVal OtrasPercepciones As Double, ByVal OtrasDeducciones As Double, ByVal CveEmpresa As String)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Try
            cnx = New SqlClient.SqlConnection(CONN_STRING_SIST)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_NETOS_UpdateTrabajadorSueldoNeto_"
            comand.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            comand.Parameters.Add("@sueldo_mensual_USD", SueldoMensualUSD)
            comand.Parameters.Add("@importe_neto", ImporteNeto)
            comand.Parameters.Add("@otras_percepciones", OtrasPercepciones)
            comand.Parameters.Add("@otras_deducciones", OtrasDeducciones)
            comand.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            comand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("UpdateSueldoNeto : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            cnx.Dispose()
        End Try
    End Function

    Private Function UpdateSueldoNetoG(ByVal ClaveTrabajador As String, ByVal SueldoMensualUSD As Double, ByVal ImporteNeto As Double, ByVal OtrasPercepciones As Double, ByVal OtrasDeducciones As Double, ByVal CveEmpresa As String)
        Dim cnx As SqlClient.SqlConnection
        Dim comand As SqlClient.SqlCommand
        Try
            cnx = New SqlClient.SqlConnection(CONN_STRING_SIST)
            cnx.Open()
            comand = New SqlClient.SqlCommand
            comand.Connection = cnx
            comand.CommandTimeout = 30000
            comand.CommandType = CommandType.StoredProcedure
            comand.CommandText = "sp_CLS_NETOS_UpdateTrabajadorSueldoNetoG_"
            comand.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            comand.Parameters.Add("@sueldo_mensual", SueldoMensualUSD)
            comand.Parameters.Add("@importe_neto", ImporteNeto)
            comand.Parameters.Add("@percepciones", OtrasPercepciones)
            comand.Parameters.Add("@deducciones", OtrasDeducciones)
            comand.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            comand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("UpdateSueldoNeto : " & ex.Message)
        Finally
            cnx.Close()
            comand.Dispose()
            cnx.Dispose()
        End Try
    End Function

End Class
End Namespace
