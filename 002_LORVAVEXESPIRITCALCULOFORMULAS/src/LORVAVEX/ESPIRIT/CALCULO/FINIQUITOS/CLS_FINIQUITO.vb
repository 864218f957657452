' Holds one finiquito (the settlement paid when a worker leaves) in memory, moves it to and from
' SQL Server through stored procedures, and runs its calculation. LoadFiniquito fills the header
' fields and then rebuilds the concept collection. Insert, Update, Delete, Close and Close_Saldar
' write the header keyed by _ID, and UpdateFiniquitoDetalle rewrites the concept rows in one
' transaction. CalculoFiniquito gathers worker, period and parameter data, settles the worked days
' and reloads the detail. It then hands everything, this object included, to a formula class
' chosen by gPARAMS02.ClaveFormulario, and afterwards saves and marks the record. The database
' methods open their own connection and catch failures with a message box instead of passing them
' to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.datos
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' One settlement record: its header fields, the indemnity rules read from the liquidation catalog,
''' and the concept collection that the formula classes fill and UpdateFiniquitoDetalle saves. Most
''' Property setters store the value as given, except FechaIngreso and FechaBaja, which also
''' recompute Antiguedad.
''' </summary>
Public Class CLS_FINIQUITO

    Dim _ID As Integer
    Dim _CLAVE_TRABAJADOR As String = ""
    Dim _nombre As String = ""
    Dim _rfc As String = ""
    Dim _CLAVE_COMPANIA As String = ""
    Dim _CLAVE_SUCURSAL As String = ""
    Dim _CLAVE_CENTRO As String = ""
    Dim _CLAVE_PUESTO As String = ""
    Dim _CLAVE_DEPTO As String = ""
    Dim _tipo_factor As String = ""
    ''' <summary>
    ''' The numeric fields default to 0. LoadFiniquito also falls back to 0 when the matching column
    ''' is DBNull.
    ''' </summary>
    Dim _factor_integracion As Double = 0
    Dim _sueldo_diario As Double = 0
    Dim _sueldo_integrado As Double = 0
    Dim _percepcion_mes As Double = 0
    Dim _ispt_mes As Double = 0
    Dim _anios As Integer = 0
    Dim _meses As Integer = 0
    Dim _dias As Integer = 0
    ''' <summary>
    ''' Both dates start at construction time. If only FechaIngreso is then set to 10 days earlier
    ''' at the same time of day, Antiguedad becomes (10 + 1) / 365 ≈ 0.030.
    ''' </summary>
    Dim _fecha_baja As DateTime = Date.Now
    Dim _fecha_ingreso As DateTime = Date.Now
    ''' <summary>
    ''' Service in years on a 365-day year, counting both end dates. Only the FechaIngreso and
    ''' FechaBaja setters refresh it.
    ''' </summary>
    Dim _antiguedad As Double = 0
    Dim _cheque As Double = 0
    Dim _fecha_finiquito As DateTime = Date.Now
    Dim _considera_nomina As Boolean = False
    Dim _modo As String = "MANUAL"
    Dim _CLAVE_FINIQUITO As String
    Dim _CLAVE_CAUSA As String

    'indemnizacion fija
    Dim _indem_dias_fijos As Double = 0
    Dim _indem_meses_fijos As Double = 0
    Dim _indem_importe_fijo As Double = 0
    Dim _antig_dias_variables As Double = 0
    Dim _antig_meses_variables As Double = 0
    Dim _antig_importe_variable As Double = 0
    Dim _prima_antiguedad As Double = 0
    ''' <summary>
    ''' Together with the two fields below, read by no code in this class. CalculoFiniquito copies
    ''' DiasAguinaldo, DiasVacaciones and PorcentajePrima into the worker object, so callers set
    ''' them before calculating.
    ''' </summary>
    Dim _salario_minimo As Double
    Dim _dias_aguinaldo As Double
    Dim _dias_vacaciones As Double
    Dim _porcentaje_prima As Double
    Dim _liquidaSaldos As String = "NO"
    ''' <summary>
    ''' When set to "SI", CalculoFiniquito looks up the affiliation history and sets the worker's
    ''' Dias_AntiguedadVig. It has no initializer, so it must hold a string before Insert or Update
    ''' trim it.
    ''' </summary>
    Dim _historial_vig As String
    Dim _operacion As String

    ''' <summary>
    ''' Concept collection shared by the loaders, the calculation and UpdateFiniquitoDetalle. Each
    ''' detail loader replaces it with a fresh catalog for _CLAVE_TRABAJADOR before overlaying the
    ''' stored rows.
    ''' </summary>
    Dim mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    ''' <summary>
    ''' When True, CalculoFiniquito counts worked days from this object's FechaIngreso. Otherwise it
    ''' derives the start from the worker and the period.
    ''' </summary>
    Dim _calculo_por_dias As Boolean = False
    ''' <summary>
    ''' Loaded from the "calculado" column, with "" when DBNull. No code in this class writes it
    ''' back.
    ''' </summary>
    Private _Calculado As String
    Private _Categoria As String
    Private _Confijos As Integer

    Property Confijos() As Integer
        Get
            Return _Confijos
        End Get
        Set(ByVal value As Integer)
            _Confijos = value
        End Set
    End Property

    Property Categoria() As String
        Get
            Return _Categoria
        End Get
        Set(ByVal value As String)
            _Categoria = value
        End Set
    End Property
    Property operacion() As String
        Get
            Return _operacion
        End Get
        Set(ByVal value As String)
            _operacion = value
        End Set
    End Property

    Property modo() As String
        Get
            Return _modo
        End Get
        Set(ByVal value As String)
            _modo = value
        End Set
    End Property

    Property Historial_Vig() As String
        Get
            Return _historial_vig
        End Get
        Set(ByVal value As String)
            _historial_vig = value
        End Set
    End Property

#Region " PROPIEDADES "

    Property Id() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal Value As Integer)
            _ID = Value
        End Set
    End Property

    Property Calculado() As String
        Get
            Return _Calculado
        End Get
        Set(ByVal value As String)
            _Calculado = value
        End Set
    End Property

    Property ClaveTrabajador() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal Value As String)
            _CLAVE_TRABAJADOR = Value
        End Set
    End Property

    Property Nombre() As String
        Get
            Return _nombre
        End Get
        Set(ByVal Value As String)
            _nombre = Value
        End Set
    End Property

    Property RFC() As String
        Get
            Return _rfc
        End Get
        Set(ByVal Value As String)
            _rfc = Value
        End Set
    End Property

    Property ClaveCompania() As String
        Get
            Return _CLAVE_COMPANIA
        End Get
        Set(ByVal Value As String)
            _CLAVE_COMPANIA = Value
        End Set
    End Property

    Property ClaveSucursal() As String
        Get
            Return _CLAVE_SUCURSAL
        End Get
        Set(ByVal Value As String)
            _CLAVE_SUCURSAL = Value
        End Set
    End Property

    Property ClaveCentro() As String
        Get
            Return _CLAVE_CENTRO
        End Get
        Set(ByVal Value As String)
            _CLAVE_CENTRO = Value
        End Set
    End Property

    Property ClavePuesto() As String
        Get
            Return _CLAVE_PUESTO
        End Get
        Set(ByVal Value As String)
            _CLAVE_PUESTO = Value
        End Set
    End Property

    Property ClaveDepartamento() As String
        Get
            Return _CLAVE_DEPTO
        End Get
        Set(ByVal Value As String)
            _CLAVE_DEPTO = Value
        End Set
    End Property

    Property TipoFactor() As String
        Get
            Return _tipo_factor
        End Get
        Set(ByVal Value As String)
            _tipo_factor = Value
        End Set
    End Property

    Property FactorIntegracion() As Double
        Get
            Return _factor_integracion
        End Get
        Set(ByVal Value As Double)
            _factor_integracion = Value
        End Set
    End Property

    Property SalarioDiario() As Double
        Get
            Return _sueldo_diario
        End Get
        Set(ByVal Value As Double)
            _sueldo_diario = Value
        End Set
    End Property

    Property SalarioIntegrado() As Double
        Get
            Return _sueldo_integrado
        End Get
        Set(ByVal Value As Double)
            _sueldo_integrado = Value
        End Set
    End Property

    Property PercepcionesMes() As Double
        Get
            Return _percepcion_mes
        End Get
        Set(ByVal Value As Double)
            _percepcion_mes = Value
        End Set
    End Property

    Property ISPT() As Double
        Get
            Return _ispt_mes
        End Get
        Set(ByVal Value As Double)
            _ispt_mes = Value
        End Set
    End Property

    Property Anios() As Integer
        Get
            Return _anios
        End Get
        Set(ByVal Value As Integer)
            _anios = Value
        End Set
    End Property

    Property Meses() As Integer
        Get
            Return _meses
        End Get
        Set(ByVal Value As Integer)
            _meses = Value
        End Set
    End Property

    Property Dias() As Integer
        Get
            Return _dias
        End Get
        Set(ByVal Value As Integer)
            _dias = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting either date recomputes _antiguedad against the other stored date. With ingreso
    ''' 2020-01-01 and baja 2020-12-31, DateDiff gives 365, so Antiguedad = 366 / 365 ≈ 1.0027. A
    ''' baja before the ingreso gives a negative value.
    ''' </summary>
    Property FechaIngreso() As DateTime
        Get
            Return _fecha_ingreso
        End Get
        Set(ByVal Value As DateTime)
            _fecha_ingreso = Value
            ' Uses the current _fecha_baja. Set FechaBaja before or after this property and the
            ' last setter wins, because each recomputes from both fields. LoadFiniquito writes the
            ' fields directly and leaves _antiguedad as it was.
            _antiguedad = (DateDiff(DateInterval.Day, _fecha_ingreso, _fecha_baja) + 1) / 365
        End Set
    End Property

    Property FechaBaja() As DateTime
        Get
            Return _fecha_baja
        End Get
        Set(ByVal Value As DateTime)
            _fecha_baja = Value
            _antiguedad = (DateDiff(DateInterval.Day, _fecha_ingreso, _fecha_baja) + 1) / 365
        End Set
    End Property

    Property FechaAplicacion() As DateTime
        Get
            Return _fecha_finiquito
        End Get
        Set(ByVal Value As DateTime)
            _fecha_finiquito = Value
        End Set
    End Property

    Property Cheque() As Double
        Get
            Return _cheque
        End Get
        Set(ByVal Value As Double)
            _cheque = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only, because it is only derived from the two dates through their setters.
    ''' </summary>
    ReadOnly Property Antiguedad() As Double
        Get
            Return _antiguedad
        End Get
    End Property

    Property ClaveFiniquito() As String
        Get
            Return _CLAVE_FINIQUITO
        End Get
        Set(ByVal Value As String)
            _CLAVE_FINIQUITO = Value
        End Set
    End Property

    Property ClaveCausa() As String
        Get
            Return _CLAVE_CAUSA
        End Get
        Set(ByVal Value As String)
            _CLAVE_CAUSA = Value
        End Set
    End Property

    ''' <summary>
    ''' When False, CalculoFiniquito forces the worker's DiasTrabajados to 0 whatever the dates
    ''' give. It is also passed to SetTablasCalculoFiniquito.
    ''' </summary>
    Property ConsideraNomina() As Boolean
        Get
            Return _considera_nomina
        End Get
        Set(ByVal Value As Boolean)
            _considera_nomina = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied into the worker as PrestacionAguinaldo at the start of CalculoFiniquito.
    ''' LoadFiniquito does not load it, so the caller sets it before calculating.
    ''' </summary>
    Property DiasAguinaldo() As Double
        Get
            Return _dias_aguinaldo
        End Get
        Set(ByVal Value As Double)
            _dias_aguinaldo = Value
        End Set
    End Property
    Property DiasVacaciones() As Double
        Get
            Return _dias_vacaciones
        End Get
        Set(ByVal Value As Double)
            _dias_vacaciones = Value
        End Set
    End Property
    ''' <summary>
    ''' Declared without a type, so it takes and returns Object. The setter converts the value to
    ''' Double on assignment, and a non-numeric value throws there. CalculoFiniquito copies it into
    ''' PrestacionPrimaVacacional.
    ''' </summary>
    Property PorcentajePrima()
        Get
            Return _porcentaje_prima
        End Get
        Set(ByVal Value)
            _porcentaje_prima = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the shared mCONCEPTOS. A collection assigned here is replaced the next time a detail
    ''' loader or CalculoFiniquito runs.
    ''' </summary>
    Property Conceptos() As CLS_COLLECTION_CONCEPTOS
        Get
            Return mCONCEPTOS
        End Get
        Set(ByVal Value As CLS_COLLECTION_CONCEPTOS)
            mCONCEPTOS = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects how CalculoFiniquito picks the start date for worked days. See the branch after
    ''' GetConfiguracionFiniquito.
    ''' </summary>
    Property CalculoPorDias() As Boolean
        Get
            Return _calculo_por_dias
        End Get
        Set(ByVal Value As Boolean)
            _calculo_por_dias = Value
        End Set
    End Property

    Property LiquidaSaldos() As String
        Get
            Return _liquidaSaldos
        End Get
        Set(ByVal Value As String)
            _liquidaSaldos = Value
        End Set
    End Property

    ' Lo fijan las pantallas de finiquito (026, casilla "Aplica subsidio") y lo leen las fórmulas
    ' _fin al calcular el ISR del finiquito (d_51_ISPT_ProyectaSUBSMen_FIN).
    Property AplicaPagoSubs() As Boolean

    ' "SI" cuando el finiquito paga las vacaciones pendientes; las fórmulas _fin lo comparan con "SI".
    Property PagaVac() As String

    ' Posición de la categoría de pago y estado del cálculo que guardan las pantallas de finiquito (026).
    Property Cat_Pago() As Integer
    Property Estado_Calculo() As String = "Previo"

#Region "INDEMNIZACION"

    ''' <summary>
    ''' These indemnity values come from the liquidation catalog through GetConfiguracionFiniquito.
    ''' The formula object receives this instance and can read them.
    ''' </summary>
    Property IndeminizacionDias() As Double
        Get
            Return _indem_dias_fijos
        End Get
        Set(ByVal Value As Double)
            _indem_dias_fijos = Value
        End Set
    End Property

    Property IndemnizacionMeses() As Double
        Get
            Return _indem_meses_fijos
        End Get
        Set(ByVal Value As Double)
            _indem_meses_fijos = Value
        End Set
    End Property

    Property IndemnizacionMonto() As Double
        Get
            Return _indem_importe_fijo
        End Get
        Set(ByVal Value As Double)
            _indem_importe_fijo = Value
        End Set
    End Property

    Property AntiguedadDias() As Double
        Get
            Return _antig_dias_variables
        End Get
        Set(ByVal Value As Double)
            _antig_dias_variables = Value
        End Set
    End Property

    Property AntiguedadMeses() As Double
        Get
            Return _antig_meses_variables
        End Get
        Set(ByVal Value As Double)
            _antig_meses_variables = Value
        End Set
    End Property

    Property AntiguedadMonto() As Double
        Get
            Return _antig_importe_variable
        End Get
        Set(ByVal Value As Double)
            _antig_importe_variable = Value
        End Set
    End Property

    Property PrimaAntiguedad() As Double
        Get
            Return _prima_antiguedad
        End Get
        Set(ByVal Value As Double)
            _prima_antiguedad = Value
        End Set
    End Property

#End Region

#End Region

#Region " INIT "

    ''' <summary>
    ''' Leaves every field at its initializer. The keys, dates and the string fields that Insert
    ''' trims must be set, or LoadFiniquito called, before the object is saved or calculated.
    ''' </summary>
    Sub New()

    End Sub

#End Region

#Region " GET UPDATED VARIABLES "

    ''' <summary>
    ''' Looks up a mass-created settlement for the trimmed company and worker keys and the baja
    ''' date, and stores the scalar in _ID. When the procedure returns no row, ExecuteScalar gives
    ''' Nothing, which converts to 0.
    ''' </summary>
    Sub GetExisteFiniquitoMasivo()
        Dim SQLcmd As SqlClient.SqlCommand
        Dim SQLConn As SqlClient.SqlConnection

        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()

            SQLcmd = New SqlCommand()

            SQLcmd.Connection = SQLConn
            ' CommandTimeout is in seconds, so every command in this class may wait up to 30000
            ' seconds, more than eight hours.
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_GRL_GetExisteFiniquitoMasivo_"
            ' Parameters.Add(name, value) infers the SQL type from the .NET value: Strings become
            ' NVarChar, DateTime becomes DateTime, and Integer becomes Int.
            SQLcmd.Parameters.Add("@CVEEMPRESA", _CLAVE_COMPANIA.Trim)
            SQLcmd.Parameters.Add("@CVETRABAJADOR", _CLAVE_TRABAJADOR.Trim)
            SQLcmd.Parameters.Add("@FECHABAJA", _fecha_baja)

            ' Control only reaches this assignment when the query succeeds. On a failure the Catch
            ' shows the message and _ID keeps its earlier value.
            Me._ID = SQLcmd.ExecuteScalar


        Catch ex As Exception
            MessageBox.Show("GetExisteFiniquitoMasivo : " & ex.Message)

        Finally
            SQLConn.Close()
            SQLcmd.Dispose()
            SQLConn.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Returns the procedure's result set for the trimmed company key, the previous and new factor
    ''' keys, and an integer antigüedad. It reads no instance state, although it is an instance
    ''' method. When the query fails, the caller gets Nothing.
    ''' </summary>
    Public Function FactoresDiferentes(ByVal CveEmpresa As String, ByVal FactorAnterior As String, ByVal FactorNuevo As String, ByVal Antiguedad As Integer) As DataTable
        Dim SQLcmd As SqlCommand
        Dim sqlConn As SqlConnection
        Dim SQLda As SqlDataAdapter
        Dim DATtab As New DataTable

        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = sqlConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_GetFiniquitosDiferenciaPrestaciones_"
            SQLcmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            SQLcmd.Parameters.Add("@CVEFACTOR_ANT", FactorAnterior.Trim)
            SQLcmd.Parameters.Add("@CVEFACTOR_NEW", FactorNuevo.Trim)
            SQLcmd.Parameters.Add("@ANTIGUEDAD", Antiguedad)
            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            Return DATtab

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.FactoresDiferentes : " & ex.Message)

        Finally
            sqlConn.Close()

            SQLcmd.Dispose()
            DATtab.Dispose()
            SQLda.Dispose()
            sqlConn.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Returns the procedure's validation rows for one settlement id, or Nothing when the query
    ''' fails. ValidaNetoPercDedu below follows the same pattern with its own procedure.
    ''' </summary>
    Shared Function ValidaNetoPagar(ByVal IdFin As Integer) As DataTable
        Dim SQLcmd As SqlCommand
        Dim sqlConn As SqlConnection
        Dim SQLda As SqlDataAdapter
        Dim DATtab As New DataTable

        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = sqlConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_FIN_ValidanetoPagar_"
            SQLcmd.Parameters.Add("@ID_FINIQUITO", IdFin)

            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            Return DATtab

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.ValidaNetoPagar : " & ex.Message)

        Finally
            sqlConn.Close()

            SQLcmd.Dispose()
            DATtab.Dispose()
            SQLda.Dispose()
            sqlConn.Dispose()

        End Try

    End Function

    Shared Function ValidaNetoPercDedu(ByVal IdFin As Integer) As DataTable
        Dim SQLcmd As SqlCommand
        Dim sqlConn As SqlConnection
        Dim SQLda As SqlDataAdapter
        Dim DATtab As New DataTable

        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = sqlConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_FIN_ValidanetoPercDedu_"
            SQLcmd.Parameters.Add("@ID_FINIQUITO", IdFin)

            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            Return DATtab

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.ValidaNetoPercDedu : " & ex.Message)

        Finally
            sqlConn.Close()

            SQLcmd.Dispose()
            DATtab.Dispose()
            SQLda.Dispose()
            sqlConn.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Sends the settlement id and the trimmed Valor to the marking procedure. CalculoFiniquito
    ''' calls it with "" as its last step. Any rows the procedure returns are filled and discarded.
    ''' </summary>
    Shared Function MarcaFiniquito(ByVal IdFin As Integer, ByVal Valor As String) As Integer
        Dim SQLcmd As SqlCommand
        Dim sqlConn As SqlConnection
        Dim SQLda As SqlDataAdapter
        Dim DATtab As New DataTable

        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = sqlConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_MarcaFiniquito_"
            SQLcmd.Parameters.Add("@ID_FINIQUITO", IdFin)
            SQLcmd.Parameters.Add("@VALOR", Valor.Trim)

            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            ' Returns 0 on success. After a failure the function ends through the Catch without a
            ' Return, so it also yields Integer's default, 0.
            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.MarcaFiniquito : " & ex.Message)

        Finally
            sqlConn.Close()

            SQLcmd.Dispose()
            DATtab.Dispose()
            SQLda.Dispose()
            sqlConn.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Lists the settlements the procedure treats as active. It takes no parameter and returns
    ''' Nothing on failure.
    ''' </summary>
    Shared Function GetFiniquitosAtivos() As DataTable
        Dim SQLcmd As SqlCommand
        Dim sqlConn As SqlConnection
        Dim SQLda As SqlDataAdapter
        Dim DATtab As New DataTable

        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = sqlConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_GetFiniquitosActivos_"

            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            Return DATtab

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitosAtivos : " & ex.Message)

        Finally
            sqlConn.Close()

            SQLcmd.Dispose()
            DATtab.Dispose()
            SQLda.Dispose()
            sqlConn.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Runs the un-accumulate procedure for one settlement id and returns whatever rows it
    ''' produces.
    ''' </summary>
    Shared Function DesacumulaFiniquitos(ByVal id As Integer) As DataTable
        Dim SQLcmd As SqlCommand
        Dim sqlConn As SqlConnection
        Dim SQLda As SqlDataAdapter
        Dim DATtab As New DataTable

        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = sqlConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_FIN_Desacumula_Finiquito_byID_"
            SQLcmd.Parameters.Add("@ID_FINIQUITO", id)


            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            Return DATtab

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.DesacumulaFiniquitos : " & ex.Message)

        Finally
            sqlConn.Close()

            SQLcmd.Dispose()
            DATtab.Dispose()
            SQLda.Dispose()
            sqlConn.Dispose()

        End Try

    End Function

    Shared Function GetFiniquitosAtivosPorEmpresa(ByVal CveEmpresa As String, ByVal FinCalculados As String) As DataTable
        Dim SQLcmd As SqlCommand
        Dim sqlConn As SqlConnection
        Dim SQLda As SqlDataAdapter
        Dim DATtab As New DataTable

        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = sqlConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_GetFiniquitosActivosEmpresa_"
            SQLcmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            SQLcmd.Parameters.Add("@CALCULADOS", FinCalculados.Trim)

            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            Return DATtab

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitosAtivosPorEmpresa : " & ex.Message)

        Finally
            sqlConn.Close()

            SQLcmd.Dispose()
            DATtab.Dispose()
            SQLda.Dispose()
            sqlConn.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Lists the closed settlements, the ones handled by Close and Close_Saldar. It returns Nothing
    ''' on failure.
    ''' </summary>
    Shared Function GetFiniquitosCerrados() As DataTable
        Dim SQLcmd As SqlCommand
        Dim sqlConn As SqlConnection
        Dim SQLda As SqlDataAdapter
        Dim DATtab As New DataTable

        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = sqlConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_GetFiniquitosCerrados_"

            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            Return DATtab

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitosCerrados : " & ex.Message)

        Finally
            sqlConn.Close()

            SQLcmd.Dispose()
            DATtab.Dispose()
            SQLda.Dispose()
            sqlConn.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Closed settlements for one worker. The key is passed untrimmed, unlike most keys in this
    ''' class.
    ''' </summary>
    Shared Function GetFiniquitosCerradosByTrabajador(ByVal ClaveTrabajador As String) As DataTable
        Dim SQLcmd As SqlCommand
        Dim sqlConn As SqlConnection
        Dim SQLda As SqlDataAdapter
        Dim DATtab As New DataTable

        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = sqlConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_FIN_GetCatalogoFiniquitosCerradosByTrabajador_"
            SQLcmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            Return DATtab

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitosCerradosByTrabajador : " & ex.Message)

        Finally
            sqlConn.Close()

            SQLcmd.Dispose()
            DATtab.Dispose()
            SQLda.Dispose()
            sqlConn.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Loads the header of one settlement and then its concepts, in that order.
    ''' GetFiniquitoDetalle2 builds the concept catalog from _CLAVE_TRABAJADOR, which must already
    ''' be set. An id with no row makes Rows(0) throw, the Catch shows its message, and the fields
    ''' keep their prior values.
    ''' </summary>
    Sub LoadFiniquito(ByVal IdFiniquito As Integer)
        Dim SQLcmd As SqlClient.SqlCommand
        Dim SQLConn As SqlClient.SqlConnection
        Dim SQLda As SqlClient.SqlDataAdapter
        Dim DATtab As New DataTable

        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = SQLConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_GetFiniquito_"
            SQLcmd.Parameters.Add("@ID_FINIQUITO", IdFiniquito)

            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            ' Fill always leaves DATtab a table, so this test passes even when no row came back.
            If Not DATtab Is Nothing Then
                Dim DATrow As DataRow
                DATrow = DATtab.Rows(0)

                With Me
                    _ID = IdFiniquito
                    ' IIf evaluates both branches and returns Object. Each assignment relies on
                    ' late conversion to the field's type, and a DBNull column takes the default
                    ' written beside it.
                    _CLAVE_TRABAJADOR = IIf(Not IsDBNull(DATrow("CLAVE_TRABAJADOR")), DATrow("CLAVE_TRABAJADOR"), "")
                    _nombre = IIf(Not IsDBNull(DATrow("nombre")), DATrow("nombre"), "")
                    _rfc = IIf(Not IsDBNull(DATrow("rfc")), DATrow("rfc"), "")
                    _CLAVE_COMPANIA = IIf(Not IsDBNull(DATrow("CLAVE_COMPANIA")), DATrow("CLAVE_COMPANIA"), "")
                    _CLAVE_SUCURSAL = IIf(Not IsDBNull(DATrow("CLAVE_SUCURSAL")), DATrow("CLAVE_SUCURSAL"), "")
                    _CLAVE_DEPTO = IIf(Not IsDBNull(DATrow("CLAVE_DEPTO")), DATrow("CLAVE_DEPTO"), "")
                    _CLAVE_PUESTO = IIf(Not IsDBNull(DATrow("CLAVE_PUESTO")), DATrow("CLAVE_PUESTO"), "")
                    ' A null ingreso or baja becomes Nothing, which is DateTime.MinValue. The
                    ' fallback for fecha_aplicacion is the current time instead.
                    _fecha_ingreso = IIf(Not IsDBNull(DATrow("fecha_ingreso")), DATrow("fecha_ingreso"), Nothing)

                    _tipo_factor = IIf(Not IsDBNull(DATrow("tipo_factor")), DATrow("tipo_factor"), "")
                    _factor_integracion = IIf(Not IsDBNull(DATrow("factor_integracion")), DATrow("factor_integracion"), 0)
                    _sueldo_diario = IIf(Not IsDBNull(DATrow("salario_diario")), DATrow("salario_diario"), 0)
                    _sueldo_integrado = IIf(Not IsDBNull(DATrow("salario_integrado")), DATrow("salario_integrado"), 0)
                    _percepcion_mes = IIf(Not IsDBNull(DATrow("percepcion_mes")), DATrow("percepcion_mes"), 0)
                    _cheque = IIf(Not IsDBNull(DATrow("cheque")), DATrow("cheque"), 0)
                    _ispt_mes = IIf(Not IsDBNull(DATrow("ispt_mes")), DATrow("ispt_mes"), 0)
                    _fecha_baja = IIf(Not IsDBNull(DATrow("fecha_baja")), DATrow("fecha_baja"), Nothing)
                    _CLAVE_FINIQUITO = IIf(Not IsDBNull(DATrow("CLAVE_FINIQUITO")), DATrow("CLAVE_FINIQUITO"), "")
                    _CLAVE_CAUSA = IIf(Not IsDBNull(DATrow("CLAVE_CAUSA")), DATrow("CLAVE_CAUSA"), "")
                    _considera_nomina = IIf(Not IsDBNull(DATrow("considera_nomina")), DATrow("considera_nomina"), False)
                    _fecha_finiquito = IIf(Not IsDBNull(DATrow("fecha_aplicacion")), DATrow("fecha_aplicacion"), Date.Now)
                    _liquidaSaldos = IIf(Not IsDBNull(DATrow("liquida_Saldos")), DATrow("liquida_Saldos"), "NO")

                    'Marcados
                    _Calculado = IIf(Not IsDBNull(DATrow("calculado")), DATrow("calculado"), "")
                    _historial_vig = IIf(Not IsDBNull(DATrow("historial_vig")), DATrow("historial_vig"), "NO")
                    _Categoria = IIf(Not IsDBNull(DATrow("categoria_con")), DATrow("categoria_con"), "NORMAL")
                    _Confijos = IIf(Not IsDBNull(DATrow("CON_FIJOS")), DATrow("CON_FIJOS"), 0)
                    ' These members are set through their properties. FECHA_PAGO defaults to
                    ' today, UUID to "", FECHA_TIMBRADO to Nothing, and ESTADO_CALCULO to
                    ' "Previo", the same as its initializer.
                    Fecha_Pago = IIf(Not IsDBNull(DATrow("FECHA_PAGO")), DATrow("FECHA_PAGO"), Date.Today)
                    FolioUUID = IIf(Not IsDBNull(DATrow("UUID")), DATrow("UUID"), "")
                    Fecha_Timbrado = IIf(Not IsDBNull(DATrow("FECHA_TIMBRADO")), DATrow("FECHA_TIMBRADO"), Nothing)
                    Estado_Calculo = IIf(Not IsDBNull(DATrow("ESTADO_CALCULO")), DATrow("ESTADO_CALCULO"), "Previo")
                    Cat_Pago = IIf(Not IsDBNull(DATrow("CAT_PAGO")), DATrow("CAT_PAGO"), 0)

                    ' Runs last, so the detail query uses the _ID and _CLAVE_TRABAJADOR just
                    ' assigned.
                    GetFiniquitoDetalle2()

                End With

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitoDetalle : " & ex.Message)

        Finally
            SQLConn.Close()
            SQLcmd.Dispose()
            SQLda.Dispose()
            DATtab.Dispose()
            SQLConn.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Reads the stored concept rows for _ID, replaces mCONCEPTOS with the worker's full concept
    ''' catalog, and overlays each stored row on the catalog entry with the same trimmed key.
    ''' Catalog concepts with no stored row keep their catalog values.
    ''' </summary>
    Private Function GetFiniquitoDetalle() As CLS_COLLECTION_CONCEPTOS
        Dim SQLcmd As SqlClient.SqlCommand
        Dim SQLConn As SqlClient.SqlConnection
        Dim SQLda As SqlClient.SqlDataAdapter
        Dim DATtab As New DataTable

        Dim clave As String
        Dim DATrow As DataRow

        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = SQLConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_GetFiniquitoDetalle_"
            SQLcmd.Parameters.Add("@ID_FINIQUITO", _ID)
            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            ' The catalog is loaded after the query, so the collection is rebuilt even when the
            ' settlement has no detail rows.
            mCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosToCalculo2(_CLAVE_TRABAJADOR)

            If Not DATtab Is Nothing Then
                For Each DATrow In DATtab.Rows

                    ' CLAVE_CONCEPTO and ID are read without a DBNull check, so the procedure must
                    ' return values for both. The key is trimmed because the collection is indexed
                    ' by the trimmed clave.
                    clave = DATrow("CLAVE_CONCEPTO")
                    clave = clave.Trim
                    With mCONCEPTOS(clave)
                        .Id = DATrow("ID")

                        .Cap1 = IIf(Not IsDBNull(DATrow("cap1")), DATrow("cap1"), 0)
                        .Cap2 = IIf(Not IsDBNull(DATrow("cap2")), DATrow("cap2"), 0)
                        .Cap3 = IIf(Not IsDBNull(DATrow("cap3")), DATrow("cap3"), 0)
                        ' Cap4 and Saldo are always reset to 0 rather than loaded. A concept
                        ' reloaded here therefore carries no saldo until the calculation sets one.
                        .Cap4 = 0
                        .Total = IIf(Not IsDBNull(DATrow("total")), DATrow("total"), 0)
                        .Exento = IIf(Not IsDBNull(DATrow("exento")), DATrow("exento"), 0)
                        .Saldo = 0
                        .Capturado = IIf(Not IsDBNull(DATrow("capturado")), DATrow("capturado"), 0)
                    End With

                Next
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitoDetalle : " & ex.Message)

        Finally
            SQLConn.Close()
            SQLcmd.Dispose()
            DATtab.Dispose()
            SQLda.Dispose()
            SQLConn.Dispose()

        End Try
    End Function

    'NUevo--------------------------------------- 
    Private Function GetFiniquitoDetalle2() As CLS_COLLECTION_CONCEPTOS
        Dim SQLcmd As SqlClient.SqlCommand
        Dim SQLConn As SqlClient.SqlConnection
        Dim SQLda As SqlClient.SqlDataAdapter
        Dim DATtab As New DataTable

        Dim clave As String
        Dim id_prestamo As Integer
        Dim DATrow As DataRow

        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = SQLConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_GetFiniquitoDetalle_"
            SQLcmd.Parameters.Add("@ID_FINIQUITO", _ID)
            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            mCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosToCalculo2(_CLAVE_TRABAJADOR)

            If Not DATtab Is Nothing Then
                For Each DATrow In DATtab.Rows

                    clave = DATrow("CLAVE_CONCEPTO")
                    clave = clave.Trim
                    id_prestamo = DATrow("ID_PRESTAMO")

                    With mCONCEPTOS(clave)
                        .Id = DATrow("ID")

                        .Cap1 = IIf(Not IsDBNull(DATrow("cap1")), DATrow("cap1"), 0)
                        .Cap2 = IIf(Not IsDBNull(DATrow("cap2")), DATrow("cap2"), 0)
                        .Cap3 = IIf(Not IsDBNull(DATrow("cap3")), DATrow("cap3"), 0)
                        .Cap4 = 0
                        .Total = IIf(Not IsDBNull(DATrow("total")), DATrow("total"), 0)
                        .Exento = IIf(Not IsDBNull(DATrow("exento")), DATrow("exento"), 0)

                        .Saldo = 0
                        .Capturado = IIf(Not IsDBNull(DATrow("capturado")), DATrow("capturado"), 0)

                    End With

                Next

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitoDetalle2 : " & ex.Message)

        Finally
            SQLConn.Close()
            SQLcmd.Dispose()
            DATtab.Dispose()
            SQLda.Dispose()
            SQLConn.Dispose()

        End Try
    End Function

    ''' <summary>
    ''' Same overlay, fed by the ...DetalleByCalculo_ procedure. CalculoFiniquito calls it right
    ''' after CargaCapturasFijasFiniquitos, so the collection the formulas receive is the one built
    ''' here.
    ''' </summary>
    Private Function GetFiniquitoDetalleByCalculo() As CLS_COLLECTION_CONCEPTOS
        Dim SQLcmd As SqlClient.SqlCommand
        Dim SQLConn As SqlClient.SqlConnection
        Dim SQLda As SqlClient.SqlDataAdapter
        Dim DATtab As New DataTable

        Dim clave As String
        Dim id_prestamo As Integer
        Dim DATrow As DataRow

        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = SQLConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_GetFiniquitoDetalleByCalculo_"
            SQLcmd.Parameters.Add("@ID_FINIQUITO", _ID)
            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            ' Replacing mCONCEPTOS here discards whatever CalculoFiniquito prepared earlier in the
            ' collection, including the totals it zeroed.
            mCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosToCalculo2(_CLAVE_TRABAJADOR)

            If Not DATtab Is Nothing Then
                For Each DATrow In DATtab.Rows

                    clave = DATrow("CLAVE_CONCEPTO")
                    clave = clave.Trim
                    id_prestamo = DATrow("ID_PRESTAMO")

                    With mCONCEPTOS(clave)
                        .Id = DATrow("ID")

                        .Cap1 = IIf(Not IsDBNull(DATrow("cap1")), DATrow("cap1"), 0)
                        .Cap2 = IIf(Not IsDBNull(DATrow("cap2")), DATrow("cap2"), 0)
                        .Cap3 = IIf(Not IsDBNull(DATrow("cap3")), DATrow("cap3"), 0)
                        .Cap4 = 0
                        .Total = IIf(Not IsDBNull(DATrow("total")), DATrow("total"), 0)
                        .Exento = IIf(Not IsDBNull(DATrow("exento")), DATrow("exento"), 0)

                        .Saldo = 0
                        .Capturado = IIf(Not IsDBNull(DATrow("capturado")), DATrow("capturado"), 0)

                    End With

                Next

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitoDetalleByCalculo : " & ex.Message)

        Finally
            SQLConn.Close()
            SQLcmd.Dispose()
            DATtab.Dispose()
            SQLda.Dispose()
            SQLConn.Dispose()

        End Try
    End Function
#End Region


#Region " CRUD "

    ''' <summary>
    ''' Saves the whole header as a new record and stores the procedure's scalar in _ID. Later
    ''' Update, Delete, Close and UpdateFiniquitoDetalle calls key on that value.
    ''' </summary>
    Sub Insert()
        Dim SQLcmd As SqlClient.SqlCommand
        Dim SQLConn As SqlClient.SqlConnection

        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = SQLConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_InsertFiniquito_"
            SQLcmd.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            SQLcmd.Parameters.Add("@nombre", _nombre)
            SQLcmd.Parameters.Add("@rfc", _rfc)
            SQLcmd.Parameters.Add("@CLAVE_COMPANIA", _CLAVE_COMPANIA)
            SQLcmd.Parameters.Add("@CLAVE_SUCURSAL", _CLAVE_SUCURSAL)
            SQLcmd.Parameters.Add("@CLAVE_CENTRO", _CLAVE_CENTRO)
            SQLcmd.Parameters.Add("@CLAVE_DEPTO", _CLAVE_DEPTO)
            SQLcmd.Parameters.Add("@CLAVE_PUESTO", _CLAVE_PUESTO)
            SQLcmd.Parameters.Add("@tipo_factor", _tipo_factor)
            SQLcmd.Parameters.Add("@factor_integracion", _factor_integracion)
            SQLcmd.Parameters.Add("@salario_diario", _sueldo_diario)
            SQLcmd.Parameters.Add("@salario_integrado", _sueldo_integrado)
            SQLcmd.Parameters.Add("@percepcion_mes", _percepcion_mes)
            SQLcmd.Parameters.Add("@ispt_mes", _ispt_mes)
            SQLcmd.Parameters.Add("@fecha_ingreso", _fecha_ingreso)
            SQLcmd.Parameters.Add("@fecha_baja", _fecha_baja)
            SQLcmd.Parameters.Add("@CLAVE_FINIQUITO", _CLAVE_FINIQUITO)
            SQLcmd.Parameters.Add("@CLAVE_CAUSA", _CLAVE_CAUSA)
            SQLcmd.Parameters.Add("@considera_nomina", _considera_nomina)
            SQLcmd.Parameters.Add("@fecha_aplicacion", _fecha_finiquito)
            ' The user sent is always the fixed literal, not the signed-in user.
            SQLcmd.Parameters.Add("@USUARIO", "LORVAVEX")
            SQLcmd.Parameters.Add("@LIQUIDA", _liquidaSaldos)
            ' These four fields are trimmed, so each must hold a string. _historial_vig,
            ' _operacion and _Categoria start as Nothing until set or loaded.
            SQLcmd.Parameters.Add("@HISTVIG", _historial_vig.Trim)
            SQLcmd.Parameters.Add("@OPERACION", _operacion.Trim)
            SQLcmd.Parameters.Add("@MODO", _modo.Trim)
            SQLcmd.Parameters.Add("@cheque", _cheque)
            SQLcmd.Parameters.Add("@CATEGORIA", _Categoria.Trim)
            SQLcmd.Parameters.Add("@confijos", _Confijos)
            ' Fecha_Pago, Estado_Calculo and Cat_Pago come from the auto-properties.
            ' Estado_Calculo is "Previo" unless changed.
            SQLcmd.Parameters.Add("@FECHA_PAGO", Fecha_Pago)
            SQLcmd.Parameters.Add("@ESTADO_CALCULO", Estado_Calculo)
            SQLcmd.Parameters.Add("@CAT_PAGO", Cat_Pago)

            ' Only a successful execution overwrites _ID. After a failure, _ID keeps its earlier
            ' value, often 0 for a new object.
            _ID = SQLcmd.ExecuteScalar

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.Insert : " & ex.Message)

        Finally
            SQLConn.Close()
            SQLcmd.Dispose()
            SQLConn.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the header for _ID. The worker, name, RFC and organisational keys are not sent, so
    ''' only the payroll, date, rule and status fields change here.
    ''' </summary>
    Sub Update()
        Dim SQLcmd As SqlClient.SqlCommand
        Dim SQLConn As SqlClient.SqlConnection

        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = SQLConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_UpdateFiniquito_"
            SQLcmd.Parameters.Add("@ID_FINIQUITO", _ID)
            SQLcmd.Parameters.Add("@tipo_factor", _tipo_factor)
            SQLcmd.Parameters.Add("@factor_integracion", _factor_integracion)
            SQLcmd.Parameters.Add("@salario_diario", _sueldo_diario)
            SQLcmd.Parameters.Add("@salario_integrado", _sueldo_integrado)
            SQLcmd.Parameters.Add("@percepcion_mes", _percepcion_mes)
            SQLcmd.Parameters.Add("@ispt_mes", _ispt_mes)
            SQLcmd.Parameters.Add("@fecha_ingreso", _fecha_ingreso)
            SQLcmd.Parameters.Add("@fecha_baja", _fecha_baja)
            SQLcmd.Parameters.Add("@CLAVE_FINIQUITO", _CLAVE_FINIQUITO)
            SQLcmd.Parameters.Add("@CLAVE_CAUSA", _CLAVE_CAUSA)
            SQLcmd.Parameters.Add("@considera_nomina", _considera_nomina)
            SQLcmd.Parameters.Add("@fecha_aplicacion", _fecha_finiquito)
            SQLcmd.Parameters.Add("@USUARIO", "LORVAVEX")
            SQLcmd.Parameters.Add("@LIQUIDA", _liquidaSaldos)
            SQLcmd.Parameters.Add("@HISTVIG", _historial_vig.Trim)
            SQLcmd.Parameters.Add("@OPERACION", _operacion.Trim)
            SQLcmd.Parameters.Add("@MODO", _modo.Trim)
            SQLcmd.Parameters.Add("@cheque", _cheque)
            SQLcmd.Parameters.Add("@CATEGORIA", _Categoria.Trim)
            SQLcmd.Parameters.Add("@confijos", _Confijos)
            SQLcmd.Parameters.Add("@FECHA_PAGO", Fecha_Pago)
            SQLcmd.Parameters.Add("@ESTADO_CALCULO", Estado_Calculo)
            SQLcmd.Parameters.Add("@CAT_PAGO", Cat_Pago)

            ' The affected-row count is not checked, so an _ID with no stored record completes
            ' without a message.
            Dim rows As Integer = SQLcmd.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.Update : " & ex.Message)

        Finally
            SQLConn.Close()
            SQLcmd.Dispose()
            SQLConn.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Replaces all detail rows of _ID in one transaction. It deletes them first, then inserts one
    ''' row per concept that carries an amount or was captured. A failure in any insert rolls back
    ''' the delete too, so the old rows survive. It runs at the end of every calculation and can
    ''' also be called after editing Conceptos.
    ''' </summary>
    Sub UpdateFiniquitoDetalle()
        Dim SQLcmd As SqlClient.SqlCommand
        Dim SQLcmdUpdateDet As SqlClient.SqlCommand
        Dim SQLConn As SqlClient.SqlConnection
        Dim SQLtrans As SqlClient.SqlTransaction

        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()
            ' Both commands join this transaction on the same connection. A command without
            ' Transaction set would raise while a transaction is pending on its connection.
            SQLtrans = SQLConn.BeginTransaction()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = SQLConn
            SQLcmd.Transaction = SQLtrans
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_DeleteFiniquitoDetalle_"
            SQLcmd.Parameters.Add("@ID_FINIQUITO", _ID)
            SQLcmd.ExecuteNonQuery()

            SQLcmdUpdateDet = New SqlCommand()
            SQLcmdUpdateDet.Connection = SQLConn
            SQLcmdUpdateDet.Transaction = SQLtrans
            SQLcmdUpdateDet.CommandTimeout = 30000
            SQLcmdUpdateDet.CommandType = CommandType.StoredProcedure
            SQLcmdUpdateDet.CommandText = "sp_CLS_FINIQUITO_UpdateFiniquitoDetalle_"

            ' With no collection, the delete above is still committed, which leaves the settlement
            ' with no detail rows.
            If Not mCONCEPTOS Is Nothing Then

                Dim concepto As CLS_CONCEPTO

                For Each concepto In mCONCEPTOS
                    With concepto

                        ' A concept whose Total and Cap1 to Cap3 are all 0 and that is not
                        ' captured is skipped. For example, a row with Cap2 = 3 and Total = 0 is
                        ' still saved.
                        If .Total <> 0 Or .Cap1 <> 0 Or .Cap2 <> 0 Or .Cap3 <> 0 Or .Capturado = True Then

                            With concepto
                                SQLcmdUpdateDet.Parameters.Add("@ID_FINIQUITO", _ID)
                                SQLcmdUpdateDet.Parameters.Add("@CLAVE_CONCEPTO", .Clave)
                                SQLcmdUpdateDet.Parameters.Add("@cap1", .Cap1)
                                SQLcmdUpdateDet.Parameters.Add("@cap2", .Cap2)
                                SQLcmdUpdateDet.Parameters.Add("@cap3", .Cap3)
                                SQLcmdUpdateDet.Parameters.Add("@total", .Total)
                                SQLcmdUpdateDet.Parameters.Add("@exento", .Exento)
                                SQLcmdUpdateDet.Parameters.Add("@saldo", .Saldo)
                                SQLcmdUpdateDet.Parameters.Add("@capturado", .Capturado)
                                ' Unlike the other values, id_prestamo is not set by the detail
                                ' loaders in this class.
                                SQLcmdUpdateDet.Parameters.Add("@ID_PRESTAMO", .id_prestamo)

                            End With

                            ' The same command object is reused for each concept. Clearing its
                            ' parameters after each execution stops the next Add from duplicating
                            ' names.
                            SQLcmdUpdateDet.ExecuteNonQuery()
                            SQLcmdUpdateDet.Parameters.Clear()

                        End If

                    End With
                Next
                ' The commit comes before FiniquitosNetosEnCeros because that call opens its own
                ' connection and must read the rows just written.
                SQLtrans.Commit()

                'para verificar cuando la sumatoria de percepciones - sumatoria de deducciones = 0, poner la variable ID_NETO_EN_CERO=1
                FiniquitosNetosEnCeros(_ID)
            Else
                SQLtrans.Commit()
            End If

        Catch ex As Exception
            ' Once a transaction commits or rolls back, its Connection becomes Nothing, so this
            ' only rolls back one still open. The inner Try drops rollback errors so the original
            ' message is the one shown.
            If Not SQLtrans Is Nothing AndAlso Not SQLtrans.Connection Is Nothing Then
                Try
                    SQLtrans.Rollback()
                Catch exRb As Exception
                End Try
            End If
            MessageBox.Show("CLS_FINIQUITO.UpdateFiniquitoDetalle : " & ex.Message)

        Finally
            SQLConn.Close()
            If Not SQLcmd Is Nothing Then SQLcmd.Dispose()
            If Not SQLcmdUpdateDet Is Nothing Then SQLcmdUpdateDet.Dispose()
            SQLConn.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes the stored settlement for _ID through the procedure and leaves the in-memory fields
    ''' unchanged.
    ''' </summary>
    Sub Delete()
        Dim SQLcmd As SqlClient.SqlCommand
        Dim SQLConn As SqlClient.SqlConnection

        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = SQLConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_DeleteFiniquito_"
            SQLcmd.Parameters.Add("@ID_FINIQUITO", _ID)
            Dim rows As Integer = SQLcmd.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.Delete : " & ex.Message)

        Finally
            SQLConn.Close()
            SQLcmd.Dispose()
            SQLConn.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Closes the settlement for _ID with the current FechaAplicacion.
    ''' </summary>
    Sub Close()
        Dim SQLcmd As SqlClient.SqlCommand
        Dim SQLConn As SqlClient.SqlConnection

        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = SQLConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_CloseFiniquito_"
            SQLcmd.Parameters.Add("@ID_FINIQUITO", _ID)
            SQLcmd.Parameters.Add("@fecha_aplicacion", _fecha_finiquito)
            Dim rows As Integer = SQLcmd.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.Close : " & ex.Message)

        Finally
            SQLConn.Close()
            SQLcmd.Dispose()
            SQLConn.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Same call shape as Close with the ...CloseFiniquito_SALDAR_ procedure. Callers pick one of
    ''' the two, for example by LiquidaSaldos.
    ''' </summary>
    Sub Close_Saldar()
        Dim SQLcmd As SqlClient.SqlCommand
        Dim SQLConn As SqlClient.SqlConnection

        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = SQLConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_FINIQUITO_CloseFiniquito_SALDAR_"
            SQLcmd.Parameters.Add("@ID_FINIQUITO", _ID)
            SQLcmd.Parameters.Add("@fecha_aplicacion", _fecha_finiquito)
            Dim rows As Integer = SQLcmd.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.Close : " & ex.Message)

        Finally
            SQLConn.Close()
            SQLcmd.Dispose()
            SQLConn.Dispose()

        End Try

    End Sub

#End Region

#Region "CALCULO"
    ''' <summary>
    ''' Runs the whole calculation for this record. The required order is: worker data as of the
    ''' baja date; the period that holds FechaAplicacion; parameters; the calculation tables; the
    ''' indemnity rules; worked days; stored captures and detail; the formula class and saving; then
    ''' the zero-net check and the mark. _ID, the dates, _CLAVE_TRABAJADOR and the three prestación
    ''' fields must be set first. Failures at any step stop the rest and are reported by the Catch.
    ''' </summary>
    Function CalculoFiniquito(ByVal LiqPrestamos As Boolean, ByVal CveEmpresa As String)
        Try
            Dim TRABAJADOR As New CLS_TRABAJADORc
            TRABAJADOR.Clave = _CLAVE_TRABAJADOR

            With TRABAJADOR
                ' The kardex is read as of the baja date, so salary and position reflect the
                ' worker's record on the day of leaving.
                .LoadKardexBasicoByFecha(_fecha_baja)
                .GetTrabajadorDatosNomina()
                .GetTrabajadorDatosInfonavit()
                .GetTrabajadorDatosExtras()

                ' The settlement's own prestación days and percentage override whatever the
                ' worker's data loaded, and the formulas then read them from the worker.
                .PrestacionAguinaldo = _dias_aguinaldo
                .PrestacionVacaciones = _dias_vacaciones
                .PrestacionPrimaVacacional = _porcentaje_prima

                .FechaBaja = _fecha_baja
                ' Antigüedad is the fractional years derived from this object's dates, not the
                ' worker's own value.
                .Antiguedad = _antiguedad
            End With

            'PERIODO
            Dim PERIODO As CLS_PERIODO
            ' The period is the one of the worker's payroll type containing the application date,
            ' not the baja date. The two can differ when the settlement is applied in a later
            ' period.
            PERIODO = CLS_PERIODO.GetPeriodoByFechaEmpresa(TRABAJADOR.ClaveTipoNomina, _fecha_finiquito, CveEmpresa.Trim)

            'INICIALIZAR VARIABLES DE LA TABLA DE % DE ISPT ANUALES
            gPARAMS02.LoadParametrosByTrabajador(TRABAJADOR.Clave.Trim, TRABAJADOR.ClaveCompania.Trim)
            ' Parameters are loaded for this worker and company before SetVariablesDeEntorno,
            ' which receives the period.
            SetVariablesDeEntorno(PERIODO)

            'CONCEPTOS
            If mCONCEPTOS Is Nothing Then
                mCONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptosToCalculo2(TRABAJADOR.Clave)

            Else
                Dim concepto As CLS_CONCEPTO
                For Each concepto In mCONCEPTOS
                    ' Only Total and Exento are reset, and only on concepts with a nonzero Total.
                    ' Captured Cap values survive here, although GetFiniquitoDetalleByCalculo
                    ' later replaces the whole collection.
                    If concepto.Total <> 0 Then
                        concepto.Total = 0
                        concepto.Exento = 0
                    End If
                Next
            End If

            'TABLAS DE CALCULO
            SetTablasCalculoFiniquito(_CLAVE_TRABAJADOR, PERIODO.Clave, _fecha_baja, _considera_nomina, TRABAJADOR.FechaIngreso, CveEmpresa.Trim, _fecha_finiquito)
            ' The returned object replaces the local worker. Everything set on TRABAJADOR after
            ' this line applies to that returned instance.
            TRABAJADOR = CLS_TRABAJADORc.GetTrabajadorToFiniquito(TRABAJADOR, PERIODO)

            GetConfiguracionFiniquito()

            Dim FechaIngresoCorrecta As Date
            ' The start date for worked days: with CalculoPorDias, this object's FechaIngreso.
            ' Otherwise it is the worker's ingreso if it falls between the period start and the
            ' baja, else the last movement date if that falls there, else the period start.
            ' Example: period 1–15, ingreso years earlier, last movement on the 5th, baja on the
            ' 12th gives the 5th.
            If _calculo_por_dias Then
                TRABAJADOR.FechaIngreso = _fecha_ingreso
                FechaIngresoCorrecta = _fecha_ingreso
            Else
                If TRABAJADOR.FechaIngreso >= PERIODO.FechaInicial And TRABAJADOR.FechaIngreso <= _fecha_baja Then
                    FechaIngresoCorrecta = TRABAJADOR.FechaIngreso
                ElseIf TRABAJADOR.FechaUltimoMov >= PERIODO.FechaInicial And TRABAJADOR.FechaUltimoMov <= _fecha_baja Then
                    FechaIngresoCorrecta = TRABAJADOR.FechaUltimoMov
                Else
                    FechaIngresoCorrecta = PERIODO.FechaInicial
                End If
            End If

            'DIAS TRABAJADOS
            TRABAJADOR.BajaEnPeriodo = False
            ' BajaEnPeriodo is True only when the baja falls inside the period, both ends
            ' included.
            If _fecha_baja >= PERIODO.FechaInicial And _fecha_baja <= PERIODO.FechaFinal Then
                TRABAJADOR.BajaEnPeriodo = True
            End If

            ' Counts both end dates: a start on the 1st and a baja on the 10th give 9 + 1 = 10
            ' days. When the period category starts with "S", the extra day is dropped, giving 9.
            ' A baja before the start is floored at 0.
            TRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, FechaIngresoCorrecta, _fecha_baja) + 1
            If Mid(PERIODO.Categoria, 1, 1) = "S" Then TRABAJADOR.DiasTrabajados = DateDiff(DateInterval.Day, FechaIngresoCorrecta, _fecha_baja)
            If TRABAJADOR.DiasTrabajados < 0 Then TRABAJADOR.DiasTrabajados = 0

            ' With PagoVigencia "SI", absence and incapacity days are taken off the worked days.
            ' The result is floored at 0 again, so 10 worked days with 12 days absent leaves 0.
            If gPARAMS02.PagoVigencia = "SI" Then
                If TRABAJADOR.DiasTrabajados > 0 Then
                    TRABAJADOR.DiasTrabajados -= (TRABAJADOR.DiasAusentismo + TRABAJADOR.DiasIncapacidad)
                    If TRABAJADOR.DiasTrabajados < 0 Then TRABAJADOR.DiasTrabajados = 0
                End If
            End If

            ' diasvig and Dias_AntiguedadVig stay 0 unless the history lookup below finds a row
            ' with nonzero dias.
            Dim diasvig As Integer = 0
            TRABAJADOR.Dias_AntiguedadVig = 0

            ' Applied after the absence subtraction, so with ConsideraNomina False the worker
            ' always reaches the formulas with 0 worked days.
            TRABAJADOR.DiasTrabajados = IIf(_considera_nomina = False, 0, TRABAJADOR.DiasTrabajados)

            If _historial_vig = "SI" Then
                Dim DTvig As DataTable = GetFiniquitosHistorialVigencia(_CLAVE_TRABAJADOR.Trim, _CLAVE_COMPANIA, _fecha_ingreso, _fecha_baja)
                Dim daRows As DataRow()

                ' Only the first row with nonzero dias is used. A DBNull dias in that row counts
                ' as 0.
                daRows = DTvig.Select("dias <> 0")
                If daRows.Length > 0 Then
                    Dim DAtrow As DataRow
                    DAtrow = daRows(0)

                    diasvig = IIf(Not IsDBNull(DAtrow("dias")), DAtrow("dias"), 0)
                    TRABAJADOR.Dias_AntiguedadVig = diasvig
                End If
            End If

            'CALCULO DE CONCEPTOS CAPTURADOS
            CLS_TRABAJADORc.CargaCapturasFijasFiniquitos(_ID)

            'TRAER DETALLE FINIQUITO
            GetFiniquitoDetalleByCalculo()

            'Proceso General de Calculo
            ProcesoCalculoFiniquito(TRABAJADOR, PERIODO, LiqPrestamos)

            ' Runs the zero-net check again after the formulas and the save, then marks the record
            ' with an empty value through MarcaFiniquito.
            FiniquitosNetosEnCeros(_ID)
            MarcaFiniquito(_ID, "")

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.CalculoFiniquito : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Returns the affiliation movements the procedure finds for the trimmed worker and company
    ''' keys between FechaI and FechaF. CalculoFiniquito passes the settlement's ingreso and baja
    ''' and reads its dias column.
    ''' </summary>
    Public Shared Function GetFiniquitosHistorialVigencia(ByVal ClaveTrabajador As String, ByVal ClaveEmpresa As String, ByVal FechaI As Date, ByVal FechaF As Date) As DataTable
        Dim SQLcmd As SqlCommand
        Dim sqlConn As SqlConnection
        Dim SQLda As SqlDataAdapter
        Dim DATtab As New DataTable

        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = sqlConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CAL_GetMovimientosVigentesAfil_"
            SQLcmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            SQLcmd.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            SQLcmd.Parameters.Add("@fecha_i", FechaI)
            SQLcmd.Parameters.Add("@fecha_f", FechaF)

            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            Return DATtab

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetFiniquitosCerradosByTrabajador : " & ex.Message)

        Finally
            sqlConn.Close()

            SQLcmd.Dispose()
            DATtab.Dispose()
            SQLda.Dispose()
            sqlConn.Dispose()

        End Try
    End Function

    ''' <summary>
    ''' Runs the zero-net procedure for one settlement and returns ExecuteNonQuery's count. That
    ''' count is -1 when the procedure suppresses row counts, and 0 (Integer's default) after a
    ''' failure.
    ''' </summary>
    Public Shared Function FiniquitosNetosEnCeros(ByVal ID_Finiquito As Integer) As Integer
        Dim SQLcmd As SqlClient.SqlCommand
        Dim SQLConn As SqlClient.SqlConnection

        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = SQLConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_CLS_CONCEPTOS_FiniquitosNetosCeros_"
            SQLcmd.Parameters.Add("@ID", ID_Finiquito)

            Dim rows As Integer = SQLcmd.ExecuteNonQuery

            Return rows

        Catch ex As Exception
            MessageBox.Show("FiniquitosNetosEnCeros : " & ex.Message)

        Finally
            SQLConn.Close()

            SQLcmd.Dispose()
            SQLConn.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Picks the formula class from gPARAMS02.ClaveFormulario, loads the worker's annual concepts,
    ''' overtime and balances, and lets the formula object fill mCONCEPTOS. It then saves the
    ''' detail. The object is untyped, so the call is resolved at run time and each class must
    ''' expose ProcesarCalculoFiniquito with this argument list.
    ''' </summary>
    Private Sub ProcesoCalculoFiniquito(ByVal Trabajador As CLS_TRABAJADORc, ByVal Periodo As CLS_PERIODO, ByVal LiqPrestamos As Boolean)
        Try
            'CONCEPTOS ESPECIALES
            Dim objGenericFiniquito
            '-----------------------------------[ INICIO BLOQUE PERSONALIZADO ]-----------------------------------
            Select Case gPARAMS02.ClaveFormulario
                Case "GFX"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_FLAMENCO_fin()
                Case "BRAREMEX"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_WELREVO_fin()
                Case "PAL"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_OBBEREN_fin()
                Case "SYMENIX"
                Case "BRISAVAN"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_BRISAVAN_fin()
                Case "HYATTRM"
                    'objGenericFiniquito = New CALCULO.FORMULAS.CLS_HYATTrm_fin()
                Case "LORVAVEX"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_LORVAVEX_fin()
                Case "ALLE"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_WELDETEC_fin()
                Case "ROYAL"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_ROYAL_fin()
                Case "DALVOBEX"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_DALVOBEX_fin()
                Case "VELNENEX"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_VELNENEX_fin()
                Case "MELVIZO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_MELVIZO_fin()
                Case "LORVEZA"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_LORVEZA_fin()
                Case "LORVADEX"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_LORVADEX_fin()
                Case "GARDAZO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_GARDAZO_fin()
                Case "DELPHI"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_NORBEREX_fin()
                Case "PELDADOR"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_PELDADOR_fin()
                Case "REEF"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_REEF_fin()
                Case "RALMEDOR"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_RALMEDOR_fin()
                Case "MELRIVAN"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_MELRIVAN_fin()
                Case "WELNOMEX"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_WELNOMEX_fin()
                Case "ZENRANOR"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_ZENRANOR_fin()
                Case "RSA"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_RSA_fin()
                Case "BAHIA"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_BAHIA_fin()
                Case "IXBEFEN"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_IXBEFEN_fin()
                Case "VALMEVEL"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_VALMEVEL_fin()
                Case "WELMEDEX"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_WELMEDEX_fin()
                Case "DRYCLEAN"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_DRYCLEAN_fin()
                Case "VALRERO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_VALRERO_fin()
                Case "TORVAVEX"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_TORVAVEX_fin()
                Case "JALDETRO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_JALDETRO_fin()
                Case "TELVEDEX"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_TELVEDEX_fin()
                Case "GARDARIO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_GARDARIO_fin()
                Case "SYVILIA"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_SYVILIA_fin()
                Case "FENDAZO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_FENDAZO_fin()
                Case "TELBEREN"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_TELBEREN_fin()
                Case "JALSARA"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_JALSARA_fin()
                Case "TALVIVEL"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_TALVIVEL_fin()
                Case "LORVINOR"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_LORVINOR_fin()
                Case "RESIDENCIAL"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_RESIDENCIAL_fin()
                Case "SELTERA"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_SELTERA_fin()
                Case "IXRALIO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_IXRALIO_fin()
                Case "SOLRADOR"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_SOLRADOR_fin()
                Case "ALMEVEL"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_ALMEVEL_fin()
                Case "CRYSTAL"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_CRYSTAL_fin()
                Case "CRYSTAL_CIS"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_CRYSTAL_CIS_fin()
                Case "CALDENOR"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_CALDENOR_fin()
                Case "RENBERO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_RENBERO_fin()
                Case "CRYSTAL_MOS"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_CRYSTAL_MOS_fin()
                Case "CRYSTAL_NAR"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_CRYSTAL_NAR_fin()
                Case "IXNOMEX"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_IXNOMEX_fin()
                Case "GALMETOR"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_GALMETOR_fin()
                Case "CRYSTAL_SELMERO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_CRYSTAL_SELMERO_fin()
                Case "CRYSTAL_SFO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_CRYSTAL_SFO_fin()
                Case "CRYSTAL_LANRANIA"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_CRYSTAL_LANRANIA_fin()
                Case "CRYSTAL_VTA"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_CRYSTAL_VTA_fin()
                Case "CRYSTAL_B2B"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_CRYSTAL_B2B_fin()
                Case "DRATEREL"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_DRATEREL_fin()
                Case "CRYSTAL_SHAM"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_CRYSTAL_SHAM_fin()
                Case "CRYSTAL_BELVOTRA"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_CRYSTAL_BELVOTRA_fin()
                Case "TORRELIX"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_TORRELIX_fin()
                Case "CRYSTAL_SYMERIO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_CRYSTAL_SYMERIO_fin()
                Case "LORROREN"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_LORROREN_fin()
                Case "ELLAVO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_ELLAVO_fin()
                Case "VALVOVIA"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_VALVOVIA_fin()
                Case "VELNOTRO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_VELNOTRO_fin()
                Case "NOMINABASE"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_NOMINA_BASE_fin()
                Case "NOMINABASESQL"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_NOMINA_BASE_fin_SQL()
                Case "ZENROZO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_ZENROZO_fin()
                Case "PRIRERA"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_PRIRERA_fin()
                Case "BRIDANIA"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_BRIDANIA_fin()
                Case "DISENO"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_DISENO_fin()
                Case "DISENOS"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_DISENOS_fin()
                Case "CYVEVIK"
                    objGenericFiniquito = New CALCULO.FORMULAS.CLS_CYVEVIK_fin()
            End Select

            '-----------------------------------[ FIN BLOQUE PERSONALIZADO ]-----------------------------------

            'GENERICO
            With Periodo
                ' With Periodo only frames the block: the calls inside name Periodo explicitly.
                If Not Trabajador Is Nothing Then

                    Dim Aguinaldos As CLS_COLLECTION_CONCEPTOS
                    Aguinaldos = CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(Trabajador.Clave)

                    Dim TiemposExtras As CLS_TIEMPoEXTRA_COLLECTION
                    TiemposExtras = CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo(Trabajador.Clave)

                    Dim Saldos As CLS_SALDOS_COLLECTION
                    Saldos = CLS_SALDOS.GetTrabajadorSaldosToCalculo(Trabajador.Clave)

                    ' Passing Me lets the formulas read this settlement's properties, such as the
                    ' indemnity values, AplicaPagoSubs and PagaVac. mCONCEPTOS is passed as the
                    ' collection they fill, and UpdateFiniquitoDetalle then saves it.
                    objGenericFiniquito.ProcesarCalculoFiniquito(Trabajador, Periodo, mCONCEPTOS, Saldos, TiemposExtras, Aguinaldos, Me, LiqPrestamos)

                    UpdateFiniquitoDetalle()

                    ' The three helper collections are cleared once the formulas and the save have
                    ' finished with them.
                    If Not Aguinaldos Is Nothing Then Aguinaldos.Clear()
                    If Not TiemposExtras Is Nothing Then TiemposExtras.Clear()
                    If Not Saldos Is Nothing Then Saldos.Clear()

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.ProcesoCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the indemnity and seniority rules of the first catalog row whose CLAVE_FINIQUITO
    ''' matches _CLAVE_FINIQUITO. DBNull columns become 0, and when no row matches, the fields keep
    ''' their previous values.
    ''' </summary>
    Private Sub GetConfiguracionFiniquito()

        Try
            'REGLAS DE LIQUIDACION
            Dim DTliq As DataTable
            Dim DArows As DataRow()
            Dim DAtrow As DataRow

            DTliq = CLS_CATALOGOS.GetCatalogoLiquidaciones()
            ' Single quotes in the key are doubled, so a key with an apostrophe stays inside the
            ' quoted literal of the Select expression.
            DArows = DTliq.Select("CLAVE_FINIQUITO='" & Replace(_CLAVE_FINIQUITO, "'", "''") & " '")
            If DArows.Length > 0 Then
                DAtrow = DArows(0)

                _indem_dias_fijos = IIf(Not IsDBNull(DAtrow("dias_fijos")), DAtrow("dias_fijos"), 0)
                _indem_meses_fijos = IIf(Not IsDBNull(DAtrow("meses_fijos")), DAtrow("meses_fijos"), 0)
                _indem_importe_fijo = IIf(Not IsDBNull(DAtrow("importe_fijo")), DAtrow("importe_fijo"), 0)
                _antig_dias_variables = IIf(Not IsDBNull(DAtrow("dias_var")), DAtrow("dias_var"), 0)
                _antig_meses_variables = IIf(Not IsDBNull(DAtrow("meses_var")), DAtrow("meses_var"), 0)
                _antig_importe_variable = IIf(Not IsDBNull(DAtrow("importe_var")), DAtrow("importe_var"), 0)
                _prima_antiguedad = IIf(Not IsDBNull(DAtrow("prima_antiguedad")), DAtrow("prima_antiguedad"), 0)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.SetConfiguracionFiniquito : " & ex.Message)

        End Try

    End Sub

    '----------------------------------------------------------------------------------------------------------------
    Public Shared Function CalculoFiniquitoGeneral(ByVal Periodo As CLS_PERIODO, ByVal FiltroEmpresa As String, ByVal FiltroSucursal As String, ByVal FiltroNomina As String _
                                                   , ByVal lblEstatus As Label, ByVal pbarCal As ProgressBar _
                                                   , ByVal Usuario As String, ByVal CveEmpresa As String) As Integer

        ' Reports progress over the workers returned by GetTrabajadoresFiniGral for the trimmed
        ' company and payroll filters. For each row it shows the worker key in lblEstatus and
        ' steps pbarCal. It returns 0 both after the loop and after the "no workers" message.
        Try
            Dim p As CLS_PERIODO
            p = New CLS_PERIODO

            Dim DTtrab As DataTable
            Dim DAtrab As DataRow
            Dim cvetrab As String

            DTtrab = GetTrabajadoresFiniGral(FiltroEmpresa.Trim, FiltroNomina.Trim)
            ' An empty or missing table goes to the stop message instead of the loop.
            If (Not DTtrab Is Nothing) And (DTtrab.Rows.Count > 0) Then
                pbarCal.Value = 0
                ' The bar's maximum is the row count, and PerformStep advances it by the bar's
                ' Step value.
                pbarCal.Maximum = DTtrab.Rows.Count

                For Each DAtrab In DTtrab.Rows
                    cvetrab = DAtrab("clave_trabajador").trim
                    lblEstatus.Text = "Realizando cálculo finiquito (" & cvetrab & ")"

                    pbarCal.PerformStep()
                    ' DoEvents lets the form repaint the label and bar between rows while this
                    ' loop runs on the UI thread.
                    System.Windows.Forms.Application.DoEvents()
                Next

            Else
                MessageBox.Show("No existen trabajadores a calcular", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Stop)

            End If

            Return 0

        Catch ex As Exception
            MessageBox.Show("CalculoFiniquitoGeneral : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Returns the workers the procedure lists for the trimmed company and payroll-type keys.
    ''' CalculoFiniquitoGeneral reads clave_trabajador from each row, and the function returns
    ''' Nothing when the query fails.
    ''' </summary>
    Public Shared Function GetTrabajadoresFiniGral(ByVal ClaveEmpresa As String, ByVal TipoNomina As String) As DataTable
        Dim SQLcmd As SqlCommand
        Dim sqlConn As SqlConnection
        Dim SQLda As SqlDataAdapter
        Dim DATtab As New DataTable

        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = sqlConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_FIN_GetTrabajadoresFiniGral_"
            SQLcmd.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            SQLcmd.Parameters.Add("@CLAVE_NOMINA", TipoNomina.Trim)

            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            Return DATtab

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetTrabajadoresFiniGral : " & ex.Message)

        Finally
            sqlConn.Close()

            SQLcmd.Dispose()
            DATtab.Dispose()
            SQLda.Dispose()
            sqlConn.Dispose()

        End Try
    End Function

#End Region

End Class
End Namespace
