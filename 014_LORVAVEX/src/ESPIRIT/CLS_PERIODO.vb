' Reads and writes payroll period data in SQL Server through stored procedures, and also holds one
' period's settings in memory. The instance part is a plain property bag: each property reads or
' writes one private field with no checks, and nothing computes one field from another. Each
' Shared function works alone: it opens its own connection from gCONFIG.CONN_STRING_SIST, runs one
' procedure, and fills a DataTable with the result. On any failure it shows a message box and
' gives the caller Nothing, or -1 in one case, and never throws. None of the Shared functions read
' or write an instance, so calls can come in any order.
Imports System.Data
Imports System.Data.SqlClient

Namespace ESPIRIT
Partial Public Class CLS_PERIODO

    ''' <summary>
    ''' Numeric row identity exposed as Id; New sets it to 0, so 0 marks an object not yet loaded
    ''' from a row.
    ''' </summary>
    Private _ID As Integer
    ''' <summary>
    ''' Payroll type key kept as text but exposed only as an Integer through TipoNomina, which
    ''' converts in both directions.
    ''' </summary>
    Private _CLAVE_NOMINA As String
    ''' <summary>
    ''' Period key exposed under the shorter name Clave, not under a name that mentions the period.
    ''' </summary>
    Private _CLAVE_PERIODO As String
    Private _dias As Integer
    ''' <summary>
    ''' The two period dates and the two cut-off dates are separate fields with no link enforced
    ''' between them; New starts all four at DateTime.MinValue.
    ''' </summary>
    Private _fecha_inicial As DateTime
    Private _fecha_final As DateTime
    Private _corte_inicial As DateTime
    Private _corte_final As DateTime
    ''' <summary>
    ''' Boundary flags for year, month and bimester start and end, set by whoever fills the object;
    ''' no code here derives them from the dates.
    ''' </summary>
    Private _anio_inicio As Boolean
    Private _anio_fin As Boolean
    Private _mes_inicio As Boolean
    Private _mes_fin As Boolean
    Private _bimestre_inicio As Boolean
    Private _bimestre_fin As Boolean
    ''' <summary>
    ''' Integer settings stay 0 until assigned; New sets this one and the two sequence counters
    ''' explicitly.
    ''' </summary>
    Private _mes_acumula As Integer
    Private _is_especial As Boolean
    Private _is_especial2 As Boolean
    Private _is_aguinaldo As Boolean
    Private _is_fondoAhorro As Boolean
    Private _is_ptu As Boolean
    Private _secuenciaActual As Integer
    Private _secuenciasMes As Integer
    ''' <summary>
    ''' Fields from here down are not touched by New, so integers start at 0, booleans at False and
    ''' strings at Nothing rather than an empty string.
    ''' </summary>
    Private _ejercicio As Integer
    Private _Categoria As String
    Private _Bimestre As Integer
    Private _PeriodosBimestre As Integer
    Private _IsBisiesto As Boolean
    Private _dias_bim As Integer
    ''' <summary>
    ''' Held as String even though its name reads like a yes/no flag, so callers compare text
    ''' values, not True/False.
    ''' </summary>
    Private _incluye_bajas As String
    Private _tabla_ispt As String
    Private _recibo_original As String
    Private _recibo_copia As String
    Private _recibopen_original As String
    Private _recibopen_copia As String
    Private _preferencia As String
    Private _periodo_especial1 As String
    Private _periodo_especial2 As String
    Private _tipo_periodo As String
    Private _dias_mes As Integer
    ''' <summary>
    ''' Paired with _tope_aviso_ause below: the switch is text while the limit is an Integer, and
    ''' nothing here ties one to the other.
    ''' </summary>
    Private _aplica_aviso_ause As String
    Private _tope_aviso_ause As Integer
    Private _Aplica_Subs As Boolean

    ''' <summary>
    ''' Plain Boolean pass-through; False until a caller sets it.
    ''' </summary>
    Public Property Aplica_Subs() As Boolean
        Get
            Return _Aplica_Subs
        End Get
        Set(ByVal value As Boolean)
            _Aplica_Subs = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no range check, so negative or zero limits are accepted.
    ''' </summary>
    Public Property Tope_Aviso_Ause() As Integer
        Get
            Return _tope_aviso_ause
        End Get
        Set(ByVal value As Integer)
            _tope_aviso_ause = value
        End Set
    End Property

    Public Property Aplica_Aviso_Ause() As String
        Get
            Return _aplica_aviso_ause
        End Get
        Set(ByVal value As String)
            _aplica_aviso_ause = value
        End Set
    End Property

    Public Property Tipo_Periodo() As String
        Get
            Return _tipo_periodo
        End Get
        Set(ByVal value As String)
            _tipo_periodo = value
        End Set
    End Property

    Public Property Periodo_Especial1() As String
        Get
            Return _periodo_especial1
        End Get
        Set(ByVal value As String)
            _periodo_especial1 = value
        End Set
    End Property

    Public Property Periodo_Especial2() As String
        Get
            Return _periodo_especial2
        End Get
        Set(ByVal value As String)
            _periodo_especial2 = value
        End Set
    End Property

    Public Property Preferencia() As String
        Get
            Return _preferencia
        End Get
        Set(ByVal value As String)
            _preferencia = value
        End Set
    End Property

    ''' <summary>
    ''' The four receipt strings and Preferencia match the text parameters of
    ''' ActualizaRecibosByTipoNomina, but that Shared function takes them as arguments and does not
    ''' read these properties.
    ''' </summary>
    Public Property Recibo_Original() As String
        Get
            Return _recibo_original
        End Get
        Set(ByVal value As String)
            _recibo_original = value
        End Set
    End Property

    Public Property Recibo_Copia() As String
        Get
            Return _recibo_copia
        End Get
        Set(ByVal value As String)
            _recibo_copia = value
        End Set
    End Property

    Public Property ReciboPen_Original() As String
        Get
            Return _recibopen_original
        End Get
        Set(ByVal value As String)
            _recibopen_original = value
        End Set
    End Property

    Public Property ReciboPen_Copia() As String
        Get
            Return _recibopen_copia
        End Get
        Set(ByVal value As String)
            _recibopen_copia = value
        End Set
    End Property

    ''' <summary>
    ''' Text name of a tax table; GetTablasISPT below returns the rows a caller would choose it
    ''' from.
    ''' </summary>
    Public Property Tabla_Ispt() As String
        Get
            Return _tabla_ispt
        End Get
        Set(ByVal value As String)
            _tabla_ispt = value
        End Set
    End Property

    Public Property Incluye_Bajas() As String
        Get
            Return _incluye_bajas
        End Get
        Set(ByVal value As String)
            _incluye_bajas = value
        End Set
    End Property

    ''' <summary>
    ''' Stored day count for the bimester; not computed from Bimestre or the dates.
    ''' </summary>
    Public Property Dias_Bim() As Integer
        Get
            Return _dias_bim
        End Get
        Set(ByVal value As Integer)
            _dias_bim = value
        End Set
    End Property

    ''' <summary>
    ''' Leap-year flag kept as given; it is not worked out from Ejercicio or the dates, so the code
    ''' that fills the object must set it.
    ''' </summary>
    Public Property IsBisiesto() As Boolean
        Get
            Return _IsBisiesto
        End Get
        Set(ByVal value As Boolean)
            _IsBisiesto = value
        End Set
    End Property

    Public Property Id() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the period key; the setter takes any string, including Nothing, without trimming.
    ''' </summary>
    Public Property Clave() As String
        Get
            Return _CLAVE_PERIODO
        End Get
        Set(ByVal value As String)
            _CLAVE_PERIODO = value
        End Set
    End Property

    Public Property Categoria() As String
        Get
            Return _Categoria
        End Get
        Set(ByVal value As String)
            _Categoria = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the start date only; no check keeps it on or before FechaFinal.
    ''' </summary>
    Public Property FechaInicial() As DateTime
        Get
            Return _fecha_inicial
        End Get
        Set(ByVal value As DateTime)
            _fecha_inicial = value
        End Set
    End Property

    Public Property FechaFinal() As DateTime
        Get
            Return _fecha_final
        End Get
        Set(ByVal value As DateTime)
            _fecha_final = value
        End Set
    End Property

    Public Property FechaCorteInicial() As DateTime
        Get
            Return _corte_inicial
        End Get
        Set(ByVal value As DateTime)
            _corte_inicial = value
        End Set
    End Property

    Public Property FechaCorteFinal() As DateTime
        Get
            Return _corte_final
        End Get
        Set(ByVal value As DateTime)
            _corte_final = value
        End Set
    End Property

    ''' <summary>
    ''' Day count is stored, not derived: setting FechaInicial and FechaFinal leaves it unchanged.
    ''' </summary>
    Public Property Dias() As Integer
        Get
            Return _dias
        End Get
        Set(ByVal value As Integer)
            _dias = value
        End Set
    End Property

    Public Property IsAnioInicio() As Boolean
        Get
            Return _anio_inicio
        End Get
        Set(ByVal value As Boolean)
            _anio_inicio = value
        End Set
    End Property

    Public Property IsAnioFin() As Boolean
        Get
            Return _anio_fin
        End Get
        Set(ByVal value As Boolean)
            _anio_fin = value
        End Set
    End Property

    Public Property IsMesInicio() As Boolean
        Get
            Return _mes_inicio
        End Get
        Set(ByVal value As Boolean)
            _mes_inicio = value
        End Set
    End Property

    Public Property IsMesFin() As Boolean
        Get
            Return _mes_fin
        End Get
        Set(ByVal value As Boolean)
            _mes_fin = value
        End Set
    End Property

    Public Property IsBimestreInicio() As Boolean
        Get
            Return _bimestre_inicio
        End Get
        Set(ByVal value As Boolean)
            _bimestre_inicio = value
        End Set
    End Property

    Public Property IsBimestreFin() As Boolean
        Get
            Return _bimestre_fin
        End Get
        Set(ByVal value As Boolean)
            _bimestre_fin = value
        End Set
    End Property

    ''' <summary>
    ''' Integer month setting kept as given, with no 1 to 12 check.
    ''' </summary>
    Public Property MesAcumula() As Integer
        Get
            Return _mes_acumula
        End Get
        Set(ByVal value As Integer)
            _mes_acumula = value
        End Set
    End Property

    ''' <summary>
    ''' Converts on every access: setting 7 stores "7", and reading gives back 7.
    ''' </summary>
    Public Property TipoNomina() As Integer
        Get
            ' Reading before any set runs CInt on the empty string left by New, and that
            ' conversion throws InvalidCastException.
            Return CInt(_CLAVE_NOMINA)
        End Get
        Set(ByVal value As Integer)
            ' Stores the decimal text of the value, so the string key always holds digits and an
            ' optional minus sign once set through here.
            _CLAVE_NOMINA = CStr(value)
        End Set
    End Property

    Public Property IsEspecial() As Boolean
        Get
            Return _is_especial
        End Get
        Set(ByVal value As Boolean)
            _is_especial = value
        End Set
    End Property

    Public Property IsEspecial2() As Boolean
        Get
            Return _is_especial2
        End Get
        Set(ByVal value As Boolean)
            _is_especial2 = value
        End Set
    End Property

    Public Property IsAguinaldo() As Boolean
        Get
            Return _is_aguinaldo
        End Get
        Set(ByVal value As Boolean)
            _is_aguinaldo = value
        End Set
    End Property

    Public Property IsFondoAhorro() As Boolean
        Get
            Return _is_fondoAhorro
        End Get
        Set(ByVal value As Boolean)
            _is_fondoAhorro = value
        End Set
    End Property

    Public Property IsPtu() As Boolean
        Get
            Return _is_ptu
        End Get
        Set(ByVal value As Boolean)
            _is_ptu = value
        End Set
    End Property

    Public Property SecuenciaActual() As Integer
        Get
            Return _secuenciaActual
        End Get
        Set(ByVal value As Integer)
            _secuenciaActual = value
        End Set
    End Property

    ''' <summary>
    ''' Kept next to SecuenciaActual, but nothing here checks that the current sequence stays at or
    ''' below this count.
    ''' </summary>
    Public Property SecuenciasMes() As Integer
        Get
            Return _secuenciasMes
        End Get
        Set(ByVal value As Integer)
            _secuenciasMes = value
        End Set
    End Property

    Public Property Ejercicio() As Integer
        Get
            Return _ejercicio
        End Get
        Set(ByVal value As Integer)
            _ejercicio = value
        End Set
    End Property

    Public Property Bimestre() As Integer
        Get
            Return _Bimestre
        End Get
        Set(ByVal value As Integer)
            _Bimestre = value
        End Set
    End Property

    Public Property PeriodosBimestre() As Integer
        Get
            Return _PeriodosBimestre
        End Get
        Set(ByVal value As Integer)
            _PeriodosBimestre = value
        End Set
    End Property

    Public Property Dias_Mes() As Integer
        Get
            Return _dias_mes
        End Get
        Set(ByVal value As Integer)
            _dias_mes = value
        End Set
    End Property

    ''' <summary>
    ''' Gives the first group of fields known starting values; fields declared after _secuenciasMes
    ''' keep the language defaults.
    ''' </summary>
    Public Sub New()
        _ID = 0
        ' Both key strings start empty instead of Nothing, so string methods on them do not fail
        ' on a new object, though TipoNomina still cannot convert the empty value.
        _CLAVE_NOMINA = ""
        _CLAVE_PERIODO = ""
        _dias = 0
        ' MinValue marks an unset date, so callers can tell a loaded date from a new object's
        ' value.
        _fecha_inicial = DateTime.MinValue
        _fecha_final = DateTime.MinValue
        _corte_inicial = DateTime.MinValue
        _corte_final = DateTime.MinValue
        _anio_inicio = False
        _anio_fin = False
        _mes_inicio = False
        _mes_fin = False
        _bimestre_inicio = False
        _bimestre_fin = False
        _mes_acumula = 0
        _is_especial = False
        _is_especial2 = False
        _is_aguinaldo = False
        _is_fondoAhorro = False
        _is_ptu = False
        _secuenciaActual = 0
        _secuenciasMes = 0
    End Sub

    ''' <summary>
    ''' Returns the rows from the accumulated-years procedure for one company, or Nothing after a
    ''' message box if any step fails.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumulados(ByVal CveEmp As String) As DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim Da As SqlDataAdapter
        Dim dt As New DataTable
        Try

            ' Each call builds and opens its own connection; no connection is kept between calls
            ' or shared with other methods.
            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            With Command
                .Connection = Connection
                ' SqlCommand timeouts are in seconds, so 30000 lets a procedure run for about 8.3
                ' hours before the client gives up.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DES_GetEjerciciosAcumulados_"
                ' The key is trimmed before binding; a Nothing argument fails on Trim inside the
                ' Try, so it ends in the message box and a Nothing result.
                .Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            End With
            Da = New SqlDataAdapter(Command)
            ' The connection is already open, so Fill leaves it open and the Finally block is what
            ' closes it.
            Da.Fill(dt)

            ' Returning from inside Try still runs the Finally block before control reaches the
            ' caller.
            Return dt
        Catch ex As Exception
            ' No Return in this branch, so the function ends by falling off its end and VB gives
            ' Nothing for the DataTable result.
            MessageBox.Show("GetEjerciciosAcumulados : " + ex.Message)
        Finally
            ' The null-conditional calls cover failures that happen before a variable is assigned,
            ' such as Open throwing before Command exists.
            Connection?.Close()
            Command?.Dispose()
            dt.Dispose()
            Da?.Dispose()
            Connection?.Dispose()
        End Try
    End Function

    Public Shared Function GetPercDeduc(ByVal CveEmp As String, ByVal CvePer As String) As DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim Da As SqlDataAdapter
        Dim dt As New DataTable
        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            With Command
                .Connection = Connection
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GetPercDeduc_"
                .Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
                .Parameters.Add("@CVEPERIODO", CvePer.Trim)
            End With
            Da = New SqlDataAdapter(Command)
            Da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("GetPercDeduc : " + ex.Message)
        Finally
            Connection?.Close()
            Command?.Dispose()
            dt.Dispose()
            Da?.Dispose()
            Connection?.Dispose()
        End Try
    End Function



    ''' <summary>
    ''' Takes no arguments and runs a procedure without parameters, so every call gets the same
    ''' month list back.
    ''' </summary>
    Public Shared Function GetMeses() As DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim Da As SqlDataAdapter
        Dim dt As New DataTable
        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            With Command
                .Connection = Connection
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GRL_GetMeses_"

            End With
            Da = New SqlDataAdapter(Command)
            Da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("GetMeses : " + ex.Message)
        Finally
            Connection?.Close()
            Command?.Dispose()
            dt.Dispose()
            Da?.Dispose()
            Connection?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Writes the receipt and preference settings for one company and payroll type, and returns any
    ''' result set the procedure sends back as a table.
    ''' </summary>
    Public Shared Function ActualizaRecibosByTipoNomina(ByVal CveEmp As String, ByVal CveNom As String, ByVal Original As String, ByVal Copia As String, ByVal PenOri As String, ByVal PenCop As String, ByVal Preferencia As String) As DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim Da As SqlDataAdapter
        Dim dt As New DataTable
        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            With Command
                .Connection = Connection
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_rpt_ActualizaRecibosByTipoNomina_"
                ' All seven values are trimmed, so a Nothing in any of them goes to the Catch
                ' before the procedure runs.
                .Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
                .Parameters.Add("@CLAVE_NOMINA", CveNom.Trim)
                .Parameters.Add("@RECIBO_ORIGINAL", Original.Trim)
                .Parameters.Add("@RECIBO_COPIA", Copia.Trim)
                .Parameters.Add("@RECIBOPEN_ORIGINAL", PenOri.Trim)
                .Parameters.Add("@RECIBOPEN_COPIA", PenCop.Trim)
                .Parameters.Add("@PREFERENCIA", Preferencia.Trim)
            End With
            Da = New SqlDataAdapter(Command)
            ' Fill runs the update; a procedure that returns no result set gives an empty table,
            ' not Nothing.
            Da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("ActualizaRecibosByTipoNomina : " + ex.Message)
        Finally
            Connection?.Close()
            Command?.Dispose()
            dt.Dispose()
            Da?.Dispose()
            Connection?.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Read counterpart of ActualizaRecibosByTipoNomina, keyed by the same two trimmed values.
    ''' </summary>
    Public Shared Function GetRecibosByTipoNomina(ByVal CveEmp As String, ByVal CveNom As String) As DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim Da As SqlDataAdapter
        Dim dt As New DataTable
        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            With Command
                .Connection = Connection
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_rpt_GetRecibosByTipoNomina_"
                .Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
                .Parameters.Add("@CLAVE_NOMINA", CveNom.Trim)
            End With
            Da = New SqlDataAdapter(Command)
            Da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("GetRecibosByTipoNomina : " + ex.Message)
        Finally
            Connection?.Close()
            Command?.Dispose()
            dt.Dispose()
            Da?.Dispose()
            Connection?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the procedure for one company, period, worker and concept. The Integer result is 0
    ''' when the call succeeded and -1 when it failed. Failures also show the message box.
    ''' </summary>
    Public Shared Function percdeduc_creadt(ByVal ClaveEmpresa As String,
                                         ByVal ClavePeriodo As String,
                                         ByVal ClaveTrabajador As String,
                                         ByVal ClaveConcepto As String) As Integer
        ' The adapter here is a local inside the Try and is not disposed in Finally, unlike the
        ' earlier methods that declare Da at the top.
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim dt As New DataTable
        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            With Command
                .Connection = Connection
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_percdeduc_creadt_"
                .Parameters.Add("@cveempresa", ClaveEmpresa.Trim)
                .Parameters.Add("@cveperiodo", ClavePeriodo.Trim)
                .Parameters.Add("@cvetrabajador", ClaveTrabajador.Trim)
                .Parameters.Add("@cveconcepto", ClaveConcepto.Trim)
            End With
            Dim Da As New SqlDataAdapter(Command)
            ' The filled table is never returned or read; Fill serves only to run the procedure,
            ' and success means it did not throw.
            Da.Fill(dt)

            ' A call that fills no rows still returns 0, since only an exception leads to -1.
            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_PERIODO.percdeduc_creadt : " + ex.Message)
            ' This Return gives a failure code instead of Nothing, so callers test for -1 rather
            ' than for a missing table.
            Return -1
        Finally
            Connection?.Close()
            Command?.Dispose()
            Connection?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lists payment frequencies for one company and payroll type; on failure it shows the message
    ''' and returns Nothing.
    ''' </summary>
    Public Shared Function GetFrecuenciasPago(ByVal ClaveEmpresa As String, ByVal TipoNomina As String) As DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim dt As New DataTable
        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            With Command
                .Connection = Connection
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetFrecuenciasPago_"
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
                .Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            End With
            Dim Da As New SqlDataAdapter(Command)
            Da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_PERIODO.GetFrecuenciasPago : " + ex.Message)
        Finally
            Connection?.Close()
            Command?.Dispose()
            Connection?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same frequency lookup as GetFrecuenciasPago, but the second key is a user name instead of a
    ''' payroll type.
    ''' </summary>
    Public Shared Function GetFrecuenciasPagoPfl(ByVal ClaveEmpresa As String, ByVal Usuario As String) As DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim dt As New DataTable
        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            With Command
                .Connection = Connection
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetFrecuenciasPago_Pfl_"
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
                .Parameters.Add("@USUARIO", Usuario.Trim)
            End With
            Dim Da As New SqlDataAdapter(Command)
            Da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_PERIODO.GetFrecuenciasPagoPfl : " + ex.Message)
        Finally
            Connection?.Close()
            Command?.Dispose()
            Connection?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the current and closed periods for a company and payroll type, in the same way as
    ''' the other lookups.
    ''' </summary>
    Public Shared Function GetFrecuenciasPeriodosActualCerrados(ByVal ClaveEmpresa As String, ByVal TipoNomina As String) As DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim dt As New DataTable
        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            With Command
                .Connection = Connection
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetFrecuenciasPagoPeriodosActualCerrados_"
                ' These parameter names are @TIPO_NOMINA and @CVEEMPRESA, not the @TIPONOMINA and
                ' @CLAVE_EMPRESA used nearby, so they must match this procedure's own
                ' declarations; binding is by name, so the order of the two Adds does not matter.
                .Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
                .Parameters.Add("@CVEEMPRESA", ClaveEmpresa.Trim)
            End With
            Dim Da As New SqlDataAdapter(Command)
            Da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_PERIODO.GetFrecuenciasPeriodosActualCerrados : " + ex.Message)
        Finally
            Connection?.Close()
            Command?.Dispose()
            Connection?.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Reads supervisor concept entries for one company and period; both keys are trimmed before
    ''' binding.
    ''' </summary>
    Public Shared Function GetCapturasConceptosSupervisores(ByVal ClaveEmpresa As String,
                                                            ByVal ClavePeriodo As String) As DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim dt As New DataTable
        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            With Command
                .Connection = Connection
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GRL_GetConceptosSupervisorNomina_"
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
                .Parameters.Add("@CLAVE_PERIODO", ClavePeriodo.Trim)
            End With
            Dim Da As New SqlDataAdapter(Command)
            Da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_PERIODO.GetCapturasConceptosSupervisores : " + ex.Message)
        Finally
            Connection?.Close()
            Command?.Dispose()
            Connection?.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Takes the same two keys as GetCapturasConceptosSupervisores but runs the procedure that
    ''' applies those entries, returning any result set it sends back.
    ''' </summary>
    Public Shared Function AfectaCapturasConceptosSupervisores(ByVal ClaveEmpresa As String,
                                                                ByVal ClavePeriodo As String) As DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim dt As New DataTable
        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            With Command
                .Connection = Connection
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GRL_AfectaConceptosSupervisorNomina_"
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
                .Parameters.Add("@CLAVE_PERIODO", ClavePeriodo.Trim)
            End With
            Dim Da As New SqlDataAdapter(Command)
            ' Fill both runs the change and collects the returned rows; if the procedure throws,
            ' the Catch shows the error and the caller gets Nothing.
            Da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_PERIODO.AfectaCapturasConceptosSupervisores : " + ex.Message)
        Finally
            Connection?.Close()
            Command?.Dispose()
            Connection?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lists all periods for a company and payroll type; GetFrecuenciasPeriodosAbiertos and
    ''' GetFrecuenciasPeriodosActualCerrados call separate procedures with the same kind of input.
    ''' </summary>
    Public Shared Function GetFrecuenciasPeriodos(ByVal ClaveEmpresa As String, ByVal TipoNomina As String) As DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim dt As New DataTable
        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            With Command
                .Connection = Connection
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetFrecuenciasPagoPeriodos_"
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
                .Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            End With
            Dim Da As New SqlDataAdapter(Command)
            Da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_PERIODO.GetFrecuenciasPeriodos : " + ex.Message)
        Finally
            Connection?.Close()
            Command?.Dispose()
            Connection?.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' No parameters: it calls the tax-tables procedure and returns its rows, or Nothing after the
    ''' message box.
    ''' </summary>
    Public Shared Function GetTablasISPT() As DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim dt As New DataTable
        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            With Command
                .Connection = Connection
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_IMPUESTOS_GetTablasISR_"
            End With
            Dim Da As New SqlDataAdapter(Command)
            Da.Fill(dt)

            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_PERIODO.GetTablasISPT : " + ex.Message)
        Finally
            Connection?.Close()
            Command?.Dispose()
            Connection?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Open-period version of GetFrecuenciasPeriodos, with the same parameter names and trimming.
    ''' </summary>
    Public Shared Function GetFrecuenciasPeriodosAbiertos(ByVal ClaveEmpresa As String, ByVal TipoNomina As String) As DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim dt As New DataTable
        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            With Command
                .Connection = Connection
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CATALOGOS_GetFrecuenciasPagoPeriodosAbiertos_"
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
                .Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            End With
            Dim Da As New SqlDataAdapter(Command)
            Da.Fill(dt)

            Return dt
        Catch ex As Exception
            ' As in the other lookups, a failure returns Nothing, so callers check the result
            ' before reading rows.
            MessageBox.Show("CLS_PERIODO.GetFrecuenciasPeriodosAbiertos : " + ex.Message)
        Finally
            Connection?.Close()
            Command?.Dispose()
            Connection?.Dispose()
        End Try
    End Function

End Class
End Namespace
