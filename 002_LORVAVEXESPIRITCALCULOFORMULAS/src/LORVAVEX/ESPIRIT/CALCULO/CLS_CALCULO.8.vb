' Wraps payroll stored procedures on SQL Server: Sunday premiums, payroll-total initialisation,
' period backup, general summary, extra-room charges, remaining-overtime balance, accumulated
' totals and their reversal, and severance reversal. Every method opens its own SqlConnection from
' a gCONFIG connection string (BOOK or SIST), runs one stored procedure, and closes and disposes
' the connection in Finally, so no connection or transaction is shared between calls. Errors are
' never rethrown. They are shown in a MessageBox, and callers only learn of a failure through the
' return value. Methods returning a DataTable fill it through a SqlDataAdapter from the
' procedure's result set.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CALCULO
    Public Shared Function CalculoPrimasDominicales_(ByVal Periodo As CLS_PERIODO) As Integer
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Dim parTCF As SqlParameter
        Dim parTCI As SqlParameter
        Try
            ' A new connection is opened per call, so each procedure runs in its own session and
            ' commits on its own. A failure here leaves earlier calls' work in place.
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            ' CommandTimeout is in seconds, so 30000 allows about 500 minutes (roughly 8.3 hours)
            ' before ADO.NET gives up on a long payroll procedure.
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CAL_CalculaPrimasDominicales_"
            ' SqlParameter infers the SQL type from the .NET value, so the period's date
            ' properties are sent as date/time parameters.
            parTCI = New SqlParameter("@fecha_i", Periodo.FechaCorteInicial)
            parTCF = New SqlParameter("@fecha_f", Periodo.FechaCorteFinal)
            _CMD.Parameters.Add(parTCI)
            _CMD.Parameters.Add(parTCF)
            ' The procedure is run only for its side effects on the database. Any rows it returns
            ' are discarded.
            _CMD.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("CalculoPrimasDominicales_ : " & ex.Message)
        Finally
            ' Close releases the connection, back to the ADO.NET pool when pooling is enabled,
            ' before the command and connection objects are disposed.
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _CNN.Dispose()
        End Try
    End Function
    Public Shared Function CalculoPrimasDominicales2_(ByVal Tiponomina As String)
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Dim parTCF As SqlParameter
        Dim parTCI As SqlParameter
        Try
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CAL_CalculaPrimasDominicales_"
            ' Parameters.Add(name, value) infers the parameter type from the value. The payroll
            ' type is sent as given, without trimming.
            _CMD.Parameters.Add("@Tiponomina", Tiponomina)
            _CMD.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("CalculoPrimasDominicales2_ : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _CNN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Profiled variant of the Sunday-premium calculation: it targets the _Pfl_ procedure and sends
    ''' payroll type, user and company key together.
    ''' </summary>
    Public Shared Function CalculoPrimasDominicales3_(ByVal Tiponomina As String, ByVal Usuario As String, ByVal CveEmpresa As String)
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Dim parTCF As SqlParameter
        Dim parTCI As SqlParameter
        Try
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CAL_CalculaPrimasDominicales_Pfl_"

            ' Trim strips leading and trailing spaces, so " Q1 " is sent as "Q1". A Nothing
            ' argument makes Trim throw, and that exception is caught and shown like a database
            ' error.
            _CMD.Parameters.Add("@Tiponomina", Tiponomina.Trim)
            _CMD.Parameters.Add("@USUARIO", Usuario.Trim)
            _CMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            _CMD.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("CalculoPrimasDominicales2_ : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _CNN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs the Sunday-premium calculation for a single worker identified by ClaveTrabajador. Like
    ''' the period version, its Integer result is never set and stays 0.
    ''' </summary>
    Public Shared Function CalculoPrimasDominicalesIndividual_(ByVal ClaveTrabajador As String) As Integer
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Dim parTCF As SqlParameter
        Dim parTCI As SqlParameter
        Try
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CAL_CalculaPrimasDominicalesIndividual_"
            ' The worker key is passed untrimmed, so any padding in the caller's value reaches the
            ' procedure.
            _CMD.Parameters.Add("@CLAVE_TRAB", ClaveTrabajador)
            _CMD.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("CalculoPrimasDominicales_ : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _CNN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Uses the SIST connection string rather than BOOK and sends no parameters, so the procedure
    ''' decides on its own which payroll rows to reset.
    ''' </summary>
    Public Shared Function InicializaPrimasDominicalesNomina_()
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Try
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CLS_CALCULO_InicializaPrimaDominicalNominaGeneral_"
            _CMD.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("CLS_CALCULO.InicializaPrimasDominicalesNomina_ : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _CNN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Resets payroll totals for the filtered company, branch and payroll under the given user and
    ''' company. SoloCambios is forwarded to the procedure as a trimmed string flag.
    ''' </summary>
    Public Shared Sub InicializaTotalesNominaGeneral(ByVal FiltroEmpresa As String, ByVal FiltroSucursal As String, ByVal FiltroNomina As String, ByVal TipoNomina As String, ByVal Usuario As String, ByVal CveEmpresa As String, ByVal SoloCambios As String)
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Try
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CLS_CALCULO_InicializaTotalesNominaGeneral_Pfl_"
            ' The three filters and TipoNomina are passed exactly as received, while the user,
            ' company and SoloCambios values below are trimmed first.
            _CMD.Parameters.Add("@FiltroEmpresa", FiltroEmpresa)
            _CMD.Parameters.Add("@FiltroSucursal", FiltroSucursal)
            _CMD.Parameters.Add("@FiltroNomina", FiltroNomina)
            _CMD.Parameters.Add("@TipoNomina", TipoNomina)
            _CMD.Parameters.Add("@USUARIO", Usuario.Trim)
            _CMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            _CMD.Parameters.Add("@SOLOCAMBIOS", SoloCambios.Trim)

            _CMD.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("CLS_CALCULO.InicializaTotalesNominaGeneral : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _CNN.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Resets totals for one worker in the current period. The period is not an argument: it is
    ''' read from the global g_PERIODO_ACTUAL, which must hold a value before this is called.
    ''' </summary>
    Public Shared Sub InicializaTotalesNominaIndividual(ByVal ClaveTrabajador As String, ByVal ClaveEmpresa As String)
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Try
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CLS_CALCULO_InicializaTotalesNominaIndividual_"
            _CMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            ' Because the period comes from shared global state, calling this after
            ' g_PERIODO_ACTUAL changes resets a different period for the same worker.
            _CMD.Parameters.Add("@CLAVE_PERIODO", g_PERIODO_ACTUAL.Trim)
            _CMD.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            _CMD.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("CLS_CALCULO.InicializaTotalesNominaIndividual : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _CNN.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' First step of period closing: backs up the payroll tables for one payroll type and company.
    ''' It returns True only when the procedure completes without an exception, so callers can stop
    ''' the closing sequence on False.
    ''' </summary>
    Public Shared Function ExecutaRespaldoTablasNomina_(ByVal TipoNomina As String, ByVal CveEmpresa As String) As Boolean
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection

        Try
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_PRO_CierrePaso1RespaldosPeriodo_"
            _CMD.Parameters.Add("@CLAVE_NOMINA", TipoNomina.Trim)
            ' The user is taken from the global gUSUARIO's initials rather than from an argument,
            ' and is sent without trimming.
            _CMD.Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            _CMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            _CMD.ExecuteNonQuery()
            ' The Return inside Try still lets Finally run, so the connection is closed before
            ' True reaches the caller.
            Return True
        Catch ex As Exception
            MessageBox.Show("ExecutaRespaldoTablasNomina_ : " & ex.Message)
            ' Failure is reported twice: once to the user through the MessageBox and once to the
            ' caller through the False result.
            Return False
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _CNN.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Builds the general summary for a company and payroll type. Both paths return 0, so the
    ''' result cannot tell a caller whether the summary was created.
    ''' </summary>
    Public Shared Function CreaResumenGeneralByPeriodo(ByVal CveEmpresa As String, ByVal TipoNomina As String) As Integer
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection

        Try
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CAL_CreaResumenGeneralByPeriodo_"
            ' Parameter names here are the short @cveemp and @cvenom. They must match the
            ' procedure's declared names exactly, or SQL Server rejects the call.
            _CMD.Parameters.Add("@cveemp", CveEmpresa.Trim)
            _CMD.Parameters.Add("@cvenom", TipoNomina.Trim)
            _CMD.ExecuteNonQuery()
            Return 0
        Catch ex As Exception
            MessageBox.Show("CreaResumenGeneralByPeriodo : " & ex.Message)
            Return 0
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _CNN.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Calculates extra-room charges for one worker between two dates at a given cost and returns
    ''' the procedure's rows. Formulario is sent trimmed as a text argument.
    ''' </summary>
    Public Shared Function CalculoCuartosExtras(ByVal CveEmpresa As String, ByVal CveTrabajador As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal Costo As Double, ByVal Formulario As String) As DataTable
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Dim _ADP As SqlDataAdapter
        Dim _DT As New DataTable
        Try
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CAL_CalculaCuartosExtras_"
            _CMD.Parameters.Add("@CVEEMP", CveEmpresa.Trim)
            _CMD.Parameters.Add("@CVETRA", CveTrabajador.Trim)
            ' Dates are sent as Date values, so their time part goes to the server unchanged. A
            ' date passed with a time of day keeps that time.
            _CMD.Parameters.Add("@FECINI", FechaInicio)
            _CMD.Parameters.Add("@FECFIN", FechaFin)
            ' A Double value is inferred as SQL float, so the cost reaches the procedure as a
            ' floating-point number, not a fixed decimal.
            _CMD.Parameters.Add("@COSTO", Costo)
            _CMD.Parameters.Add("@FORMULARIO", Formulario.Trim)
            ' The adapter reuses the already-open connection. Fill leaves it open, and the Finally
            ' block closes it.
            _ADP = New SqlDataAdapter(_CMD)
            _ADP.Fill(_DT)
            Return _DT
        Catch ex As Exception
            MessageBox.Show("CalculoCuartosExtras : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _CNN.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Adds to or subtracts from a worker's remaining overtime balance, with the direction chosen
    ''' by the untrimmed Operacion string. It returns whatever rows the procedure selects, or
    ''' Nothing if an exception occurred.
    ''' </summary>
    Public Shared Function AfectaRemanenteExtras(ByVal CveEmpresa As String, ByVal CveTrabajador As String, ByVal Importe As Double, ByVal Operacion As String) As DataTable
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Dim _ADP As SqlDataAdapter
        Dim _DT As New DataTable
        Try
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CAL_AfectaRemanenteExtras_"
            _CMD.Parameters.Add("@CVEEMP", CveEmpresa.Trim)
            _CMD.Parameters.Add("@CVETRA", CveTrabajador.Trim)
            ' Importe is a Double, inferred as SQL float like the cost in the extra-room
            ' calculation.
            _CMD.Parameters.Add("@IMPORTE", Importe)
            _CMD.Parameters.Add("@OPERACION", Operacion)
            _ADP = New SqlDataAdapter(_CMD)
            _ADP.Fill(_DT)
            Return _DT
        Catch ex As Exception
            MessageBox.Show("AfectaRemanenteExtras : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _CNN.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Backs up accumulated totals for a period and year on the SIST database and shows a wait
    ''' cursor while the procedure runs.
    ''' </summary>
    Public Shared Function RespaldaAcumulados(ByVal Periodo As String, ByVal Anio As Integer) As DataTable
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Dim _ADP As SqlDataAdapter
        Dim _DT As New DataTable
        Try
            ' Cursor.Current affects only the current UI thread, so this method is meant to be
            ' called from the form thread.
            Cursor.Current = Cursors.WaitCursor
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CAL_RespaldaAcumulados_"
            _CMD.Parameters.Add("@p_Periodo", Periodo)
            ' Anio is an Integer and is sent as SQL int, while Periodo goes as text, untrimmed.
            _CMD.Parameters.Add("@p_Anio", Anio)
            _ADP = New SqlDataAdapter(_CMD)
            _ADP.Fill(_DT)
            ' The cursor is reset only on this success path. When an exception skips this line,
            ' the cursor stays as the wait cursor until something else changes it.
            Cursor.Current = Cursors.Default
            Return _DT
        Catch ex As Exception
            MessageBox.Show("RespaldaAcumulados : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            ' Finally runs after the Return has captured _DT, so the table is disposed before the
            ' caller reads it.
            _DT.Dispose()
            If _ADP IsNot Nothing Then _ADP.Dispose()
            _CNN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Restores the accumulated totals saved for a period. It takes only the period, with no year,
    ''' and otherwise follows the same cursor, fill and cleanup steps as the backup.
    ''' </summary>
    Public Shared Function RestauraAcumulados(ByVal Periodo As String) As DataTable
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Dim _ADP As SqlDataAdapter
        Dim _DT As New DataTable
        Try
            Cursor.Current = Cursors.WaitCursor
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CAL_RestauraAcumulados_"
            _CMD.Parameters.Add("@p_Periodo", Periodo)
            _ADP = New SqlDataAdapter(_CMD)
            _ADP.Fill(_DT)
            Cursor.Current = Cursors.Default
            Return _DT
        Catch ex As Exception
            MessageBox.Show("RestauraAcumulados : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _DT.Dispose()
            If _ADP IsNot Nothing Then _ADP.Dispose()
            _CNN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Reverses accumulated payroll totals for the whole payroll of a period and year. Des_Mensual,
    ''' Des_Bimestral and Des_Anual are passed as strings and select which monthly, bimonthly and
    ''' annual accumulations the procedure undoes.
    ''' </summary>
    Public Shared Function DesacumulaTotalesNomina(ByVal Tipo_Desacumule As String, ByVal Des_Mensual As String, ByVal Des_Bimestral As String, ByVal Des_Anual As String, ByVal Periodo As String, ByVal Anio As Integer) As DataTable
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Dim _ADP As SqlDataAdapter
        Dim _DT As New DataTable
        Try
            Cursor.Current = Cursors.WaitCursor
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CAL_DesacumulaNominaGral_"
            ' The three selector strings are sent as received, so their exact spelling and padding
            ' must match what the procedure compares against.
            _CMD.Parameters.Add("@p_Des_Mensual", Des_Mensual)
            _CMD.Parameters.Add("@p_Des_Bimestral", Des_Bimestral)
            _CMD.Parameters.Add("@p_Des_Anual", Des_Anual)
            _CMD.Parameters.Add("@p_Periodo", Periodo)
            _CMD.Parameters.Add("@p_Anio", Anio)
            _ADP = New SqlDataAdapter(_CMD)
            _ADP.Fill(_DT)
            Cursor.Current = Cursors.Default
            Return _DT
        Catch ex As Exception
            MessageBox.Show("DesacumulaTotalesNomina : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _DT.Dispose()
            If _ADP IsNot Nothing Then _ADP.Dispose()
            _CNN.Dispose()
        End Try
    End Function
    Public Shared Function DesacumulaTotalesNominaIndiv(ByVal Tipo_Desacumule As String, ByVal Des_Mensual As String, ByVal Des_Bimestral As String, ByVal Des_Anual As String, ByVal Periodo As String, ByVal Anio As Integer, ByVal Clave As String) As DataTable
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Dim _ADP As SqlDataAdapter
        Dim _DT As New DataTable
        Try
            Cursor.Current = Cursors.WaitCursor
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CAL_DesacumulaNominaIndividual_"
            _CMD.Parameters.Add("@p_Des_Mensual", Des_Mensual)
            _CMD.Parameters.Add("@p_Des_Bimestral", Des_Bimestral)
            _CMD.Parameters.Add("@p_Des_Anual", Des_Anual)
            _CMD.Parameters.Add("@p_Periodo", Periodo)
            _CMD.Parameters.Add("@p_Anio", Anio)
            ' The worker key is passed untrimmed, unlike the trimmed keys in the methods above.
            _CMD.Parameters.Add("@p_Clave_Trabajador", Clave)
            _ADP = New SqlDataAdapter(_CMD)
            _ADP.Fill(_DT)
            Cursor.Current = Cursors.Default
            Return _DT
        Catch ex As Exception
            MessageBox.Show("DesacumulaTotalesNominaIndiv : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _DT.Dispose()
            If _ADP IsNot Nothing Then _ADP.Dispose()
            _CNN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Calculates the reversal amounts for one worker in a period and year on the SIST database and
    ''' returns the procedure's rows. On an exception it returns Nothing.
    ''' </summary>
    Public Shared Function CalculaDesacumNominaIndividual(ByVal Periodo As String, ByVal Anio As Integer, ByVal Clave As String) As DataTable
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Dim _ADP As SqlDataAdapter
        Dim _DT As New DataTable
        Try
            Cursor.Current = Cursors.WaitCursor
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CAL_CalculaDesacumNominaIndividual_"
            _CMD.Parameters.Add("@p_Periodo", Periodo)
            _CMD.Parameters.Add("@p_Anio", Anio)
            _CMD.Parameters.Add("@p_Clave_Trabajador", Clave)
            _ADP = New SqlDataAdapter(_CMD)
            _ADP.Fill(_DT)
            Cursor.Current = Cursors.Default
            Return _DT
        Catch ex As Exception
            ' The error title shown for this single-worker calculation is the general method's
            ' name, so a user report naming CalculaDesacumNominaGral may have come from either
            ' method.
            MessageBox.Show("CalculaDesacumNominaGral : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _DT.Dispose()
            If _ADP IsNot Nothing Then _ADP.Dispose()
            _CNN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' General version of the reversal calculation, covering the whole payroll for the given period
    ''' and year instead of one worker.
    ''' </summary>
    Public Shared Function CalculaDesacumNominaGral(ByVal Periodo As String, ByVal Anio As Integer) As DataTable
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Dim _ADP As SqlDataAdapter
        Dim _DT As New DataTable
        Try
            Cursor.Current = Cursors.WaitCursor
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CAL_CalculaDesacumNominaGral_"
            _CMD.Parameters.Add("@p_Periodo", Periodo)
            _CMD.Parameters.Add("@p_Anio", Anio)
            _ADP = New SqlDataAdapter(_CMD)
            _ADP.Fill(_DT)
            Cursor.Current = Cursors.Default
            Return _DT
        Catch ex As Exception
            MessageBox.Show("CalculaDesacumNominaGral : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _DT.Dispose()
            If _ADP IsNot Nothing Then _ADP.Dispose()
            _CNN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Calculates the reversal of a worker's severance settlement as of the application date and
    ''' returns the procedure's rows, with the same cursor handling and cleanup as the methods
    ''' above.
    ''' </summary>
    Public Shared Function CalculaDesacumFiniquitos(ByVal Clave As String, ByVal Fecha_Aplicacion As Date) As DataTable
        Dim _CMD As SqlCommand
        Dim _CNN As SqlConnection
        Dim _ADP As SqlDataAdapter
        Dim _DT As New DataTable
        Try
            Cursor.Current = Cursors.WaitCursor
            _CNN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _CNN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CNN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = CommandType.StoredProcedure
            _CMD.CommandText = "sp_CAL_CalculaDesacumFiniquitos_"
            _CMD.Parameters.Add("@p_Clave_Trabajador", Clave)
            ' The application date is sent as a date/time value, so any time part of
            ' Fecha_Aplicacion is sent along with it.
            _CMD.Parameters.Add("@p_Fecha_Aplicacion", Fecha_Aplicacion)
            _ADP = New SqlDataAdapter(_CMD)
            _ADP.Fill(_DT)
            Cursor.Current = Cursors.Default
            Return _DT
        Catch ex As Exception
            MessageBox.Show("CalculaDesacumFiniquitos : " & ex.Message)
        Finally
            _CNN.Close()
            If _CMD IsNot Nothing Then _CMD.Dispose()
            _DT.Dispose()
            If _ADP IsNot Nothing Then _ADP.Dispose()
            _CNN.Dispose()
        End Try

    End Function
End Class
End Namespace
