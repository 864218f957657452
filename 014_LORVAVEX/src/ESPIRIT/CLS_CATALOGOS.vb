' Holds a set of per-instance settings as plain Boolean, string, number and time properties, and
' exposes shared query functions that each run one named stored procedure and hand back its rows
' as a DataTable. The instance properties and the shared functions share no state: the properties
' only store what a caller assigns, while every shared function creates, uses and releases its own
' connection, command and adapter within a single call. Every query function follows the same
' path: open a connection from gCONFIG.CONN_STRING_SIST, set a 30000-second timeout, add the
' arguments as named parameters (strings trimmed first), fill a new table and return it. On any
' exception the function shows the message in a MessageBox and returns Nothing instead of a table,
' so callers must check for Nothing before reading rows.
Namespace ESPIRIT
Partial Public Class CLS_CATALOGOS

    ''' <summary>
    ''' Stored and returned unchanged by the Perfil_ properties; no validation or default is
    ''' applied, so they are Nothing until assigned.
    ''' </summary>
    Protected _Perfil_ReqAcceso As String
    Protected _Perfil_ReqModifica As String
    Protected _Perfil_Clave As String

    ''' <summary>
    ''' These Boolean flags start as False until set; each is exposed one-to-one by the property of
    ''' the same name without the underscore.
    ''' </summary>
    Protected _CC_APLICA As Boolean
    Protected _CC_APLICADIASIG As Boolean
    Protected _CC_APLICAFINSEM As Boolean

    ''' <summary>
    ''' Seven independent Boolean flags, one per matching CC_ property; the code puts no rule on how
    ''' many may be True at once.
    ''' </summary>
    Protected _CC_LUN As Boolean
    Protected _CC_MAR As Boolean
    Protected _CC_MIE As Boolean
    Protected _CC_JUE As Boolean
    Protected _CC_VIE As Boolean
    Protected _CC_SAB As Boolean
    Protected _CC_DOM As Boolean

    ''' <summary>
    ''' Stored as Date although the CC_HORAINI and CC_HORAFIN properties expose them as String, so
    ''' every read and write goes through an implicit Date/String conversion; until assigned they
    ''' hold Date.MinValue.
    ''' </summary>
    Protected _CC_HORAINI As Date
    Protected _CC_HORAFIN As Date

    Protected _CLAVE_AUTOMATICA As Boolean

    ''' <summary>
    ''' _DIGITOS_CVETRAB starts at 0; no range is enforced, so zero or negative values pass through
    ''' the property unchanged.
    ''' </summary>
    Protected _RESPETA_CVETRAB As Boolean
    Protected _CEROS_CVETRAB As Boolean
    Protected _DIGITOS_CVETRAB As Integer


    ''' <summary>
    ''' Double, so it starts at 0.0 and COMMAN accepts any value, including NaN or infinity, without
    ''' checks.
    ''' </summary>
    Protected _Comman As Double

    ''' <summary>
    ''' Starts as Nothing and is passed through BLQBAJA unchanged.
    ''' </summary>
    Protected _Blqbaja As String

    ''' <summary>
    ''' Like every property in this class, the getter returns by assigning to the property name and
    ''' the setter stores the value with no validation or change notification.
    ''' </summary>
    Public Property BLQBAJA() As String
        Get
            BLQBAJA = _Blqbaja
        End Get
        Set(ByVal value As String)
            _Blqbaja = value
        End Set
    End Property

    Public Property COMMAN() As Double
        Get
            COMMAN = _Comman
        End Get
        Set(ByVal value As Double)
            _Comman = value
        End Set
    End Property
    Public Property DIGITOS_CVETRAB() As Integer
        Get
            DIGITOS_CVETRAB = _DIGITOS_CVETRAB
        End Get
        Set(ByVal value As Integer)
            _DIGITOS_CVETRAB = value
        End Set
    End Property
    Public Property CEROS_CVETRAB() As Boolean
        Get
            CEROS_CVETRAB = _CEROS_CVETRAB
        End Get
        Set(ByVal value As Boolean)
            _CEROS_CVETRAB = value
        End Set
    End Property
    Public Property RESPETA_CVETRAB() As Boolean
        Get
            RESPETA_CVETRAB = _RESPETA_CVETRAB
        End Get
        Set(ByVal value As Boolean)
            _RESPETA_CVETRAB = value
        End Set
    End Property

    Public Property CC_APLICA() As Boolean
        Get
            CC_APLICA = _CC_APLICA
        End Get
        Set(ByVal value As Boolean)
            _CC_APLICA = value
        End Set
    End Property

    Public Property CC_APLICADIASIG() As Boolean
        Get
            CC_APLICADIASIG = _CC_APLICADIASIG
        End Get
        Set(ByVal value As Boolean)
            _CC_APLICADIASIG = value
        End Set
    End Property

    Public Property CC_APLICAFINSEM() As Boolean
        Get
            CC_APLICAFINSEM = _CC_APLICAFINSEM
        End Get
        Set(ByVal value As Boolean)
            _CC_APLICAFINSEM = value
        End Set
    End Property

    Public Property CC_LUN() As Boolean
        Get
            CC_LUN = _CC_LUN
        End Get
        Set(ByVal value As Boolean)
            _CC_LUN = value
        End Set
    End Property

    Public Property CC_MAR() As Boolean
        Get
            CC_MAR = _CC_MAR
        End Get
        Set(ByVal value As Boolean)
            _CC_MAR = value
        End Set
    End Property

    Public Property CC_MIE() As Boolean
        Get
            CC_MIE = _CC_MIE
        End Get
        Set(ByVal value As Boolean)
            _CC_MIE = value
        End Set
    End Property

    Public Property CC_JUE() As Boolean
        Get
            CC_JUE = _CC_JUE
        End Get
        Set(ByVal value As Boolean)
            _CC_JUE = value
        End Set
    End Property

    Public Property CC_VIE() As Boolean
        Get
            CC_VIE = _CC_VIE
        End Get
        Set(ByVal value As Boolean)
            _CC_VIE = value
        End Set
    End Property

    Public Property CC_SAB() As Boolean
        Get
            CC_SAB = _CC_SAB
        End Get
        Set(ByVal value As Boolean)
            _CC_SAB = value
        End Set
    End Property

    Public Property CC_DOM() As Boolean
        Get
            CC_DOM = _CC_DOM
        End Get
        Set(ByVal value As Boolean)
            _CC_DOM = value
        End Set
    End Property

    Public Property CLAVE_AUTOMATICA() As Boolean
        Get
            CLAVE_AUTOMATICA = _CLAVE_AUTOMATICA
        End Get
        Set(ByVal value As Boolean)
            _CLAVE_AUTOMATICA = value
        End Set
    End Property

    ''' <summary>
    ''' The getter turns the stored Date into text using the current culture's format, and the
    ''' setter parses the given text into a Date; text that cannot be parsed raises
    ''' InvalidCastException at assignment time, not later when the value is used.
    ''' </summary>
    Public Property CC_HORAINI() As String
        Get
            CC_HORAINI = _CC_HORAINI
        End Get
        Set(ByVal value As String)
            _CC_HORAINI = value
        End Set
    End Property

    ''' <summary>
    ''' Same implicit conversions as CC_HORAINI; a round trip may not give back the exact text that
    ''' was assigned, because the getter reformats the parsed Date by culture settings rather than
    ''' returning the original string.
    ''' </summary>
    Public Property CC_HORAFIN() As String
        Get
            CC_HORAFIN = _CC_HORAFIN
        End Get
        Set(ByVal value As String)
            _CC_HORAFIN = value
        End Set
    End Property

    Public Property Perfil_Clave() As String
        Get
            Perfil_Clave = _Perfil_Clave
        End Get
        Set(ByVal value As String)
            _Perfil_Clave = value
        End Set
    End Property


    Public Property Perfil_ReqAcceso() As String
        Get
            Perfil_ReqAcceso = _Perfil_ReqAcceso
        End Get
        Set(ByVal value As String)
            _Perfil_ReqAcceso = value
        End Set
    End Property

    Public Property Perfil_ReqModifica() As String
        Get
            Perfil_ReqModifica = _Perfil_ReqModifica
        End Get
        Set(ByVal value As String)
            _Perfil_ReqModifica = value
        End Set
    End Property

    ''' <summary>
    ''' Runs a stored procedure that takes no parameters and returns its first result set as a new
    ''' DataTable; the connection is closed before the caller sees the table, so the result is
    ''' disconnected data.
    ''' </summary>
    Public Shared Function GetCategoriaDeptosByReplica() As DataTable

        ' Declared without initial values, so they stay Nothing if an exception occurs before
        ' assignment; the Finally block relies on that to skip releasing objects that were never
        ' created.
        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable

        Try

            ' Each call builds its own connection from the global connection string, so no
            ' connection is shared between calls or held open after one returns.
            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            ' CommandTimeout is in seconds, so 30000 lets one procedure call run about 8 hours 20
            ' minutes (30000 / 60 = 500 minutes) before the client stops waiting; it does not
            ' change how long opening the connection may take.
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            ' With CommandType.StoredProcedure, CommandText is taken as the procedure name and any
            ' parameters are bound by name, so their order does not matter but their names must
            ' match the procedure's exactly.
            TSQL.CommandText = "sp_CAT_GetCategoriaDeptoByReplica_"
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            ' Fill executes the procedure and copies its rows into DT; because the connection was
            ' already open, Fill leaves it open and the Finally block is what closes it.
            DTA.Fill(DT)

            ' Finally still runs after this Return, so the connection is closed before the caller
            ' receives the table.
            Return DT

        Catch e As Exception
            ' After the message is shown, control leaves the function without a Return, so the
            ' caller gets Nothing and no exception propagates further.
            MessageBox.Show("GetCategoriaDeptosByReplica : " & e.Message)
        Finally
            ' Close is permitted on a connection whose Open failed, so this line does not raise a
            ' second exception; it runs before the Dispose calls.
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function

    Public Shared Function GetDepartamentoByGrupoPuestos(ByVal CveEmpresa As String) As DataTable


        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable


        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_GetDepartamentosByGrupoPuestos_"
            ' Add(name, value) infers the SQL type from the .NET value, so a trimmed String is
            ' sent as NVarChar; for example " A01 " goes to the procedure as "A01".
            TSQL.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("GetDepartamentoByGrupoPuestos : " & e.Message)
        Finally
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function

#Region "Puestos Grupo"

    ''' <summary>
    ''' Filters by company, department and a numeric group id; the two string keys are trimmed while
    ''' id is sent as an Int parameter as given, so 0 or a negative id reaches the procedure
    ''' unchanged.
    ''' </summary>
    Public Shared Function GetPuestosByGrupoPuestos(ByVal CveEmpresa As String, ByVal CveDepto As String, ByVal id As Integer) As DataTable


        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable


        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_GetPuestosByGrupoPuestos_"
            TSQL.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            TSQL.Parameters.Add("@CLAVE_DEPTO", CveDepto.Trim)
            TSQL.Parameters.Add("@ID_GRUPO", id)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("GetPuestosByGrupoPuestos : " & e.Message)
        Finally
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function
    Public Shared Function GetDetalleByGrupoPuestos(ByVal CveEmpresa As String, ByVal CveGpo As String) As DataTable

        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable

        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_GetDetalleByGrupoPuestos_"
            TSQL.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            TSQL.Parameters.Add("@CLAVE_GRUPO", CveGpo.Trim)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("GetDetalleByGrupoPuestos : " & e.Message)
        Finally
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends four trimmed keys and returns whatever result set the procedure produces; Fill runs
    ''' the procedure even when it returns no rows or no result set, so an empty table is a normal
    ''' outcome here, while Nothing means an exception was caught.
    ''' </summary>
    Public Shared Function IntegraPuestoByGrupo(ByVal CveEmpresa As String, ByVal CveGpo As String, ByVal CveDepto As String, ByVal CvePuesto As String) As DataTable


        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable


        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_IntegraPuestoByGrupo_"
            TSQL.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            ' This parameter is named @CLAVE_GPO, unlike @CLAVE_GRUPO in GetDetalleByGrupoPuestos
            ' and GetGrupoPuestos; each name must match its own procedure's declaration, so they
            ' cannot be unified without changing the procedures.
            TSQL.Parameters.Add("@CLAVE_GPO", CveGpo.Trim)
            TSQL.Parameters.Add("@CLAVE_DEPTO", CveDepto.Trim)
            TSQL.Parameters.Add("@CLAVE_PUESTO", CvePuesto.Trim)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("GetPuestosByGrupoPuestos : " & e.Message)
        Finally
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Identifies the target by numeric ID plus an operation code and a department key; Operacion
    ''' is trimmed but its value is not checked, so whatever it selects is decided entirely by the
    ''' procedure.
    ''' </summary>
    Public Shared Function QuitaPuestoByGrupo(ByVal ID As Integer, ByVal Operacion As String, ByVal CVeDepto As String) As DataTable


        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable


        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_QuitaPuestoByGrupo_"
            ' ID is sent as an Int parameter with no range check, so 0 or a negative value reaches
            ' the procedure as is.
            TSQL.Parameters.Add("@ID", ID)
            TSQL.Parameters.Add("@OPERACION", Operacion.Trim)
            TSQL.Parameters.Add("@CVEDEPTO", CVeDepto.Trim)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("QuitaPuestoByGrupo : " & e.Message)
        Finally
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Runs sp_GetGrupoPuestos_ with the trimmed company and group keys; the key is sent without
    ''' checking whether it is blank, so how a blank key is handled depends only on the procedure.
    ''' </summary>
    Public Shared Function GetGrupoPuestos(ByVal CveEmpresa As String, ByVal CveGpoPuesto As String) As DataTable

        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable


        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_GetGrupoPuestos_"
            TSQL.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            TSQL.Parameters.Add("@CLAVE_GRUPO", CveGpoPuesto.Trim)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("GetGrupoPuestos : " & e.Message)
        Finally
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function


    Public Shared Function GetPeriodosByTipoNominaEmpresaByGrupo(ByVal TipoNomina As String, ByVal CveEmpresa As String, ByVal Grupo As String) As DataTable

        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable


        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_rpt_GetPeriodosByTipoNominaEmpresaByGrupo_"
            TSQL.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            TSQL.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            TSQL.Parameters.Add("@GRUPO", Grupo.Trim)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("GetPeriodosByTipoNominaEmpresaByGrupo : " & e.Message)
        Finally
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function

    Public Shared Function GetPeriodosByTipoNominaEmpresaByGrupoEjercicio(ByVal TipoNomina As String, ByVal CveEmpresa As String, ByVal Grupo As String, ByVal Ejercicio As Integer) As DataTable

        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable


        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_rpt_GetPeriodosByTipoNominaEmpresaByGrupoEjercicio_"
            TSQL.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            TSQL.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            TSQL.Parameters.Add("@GRUPO", Grupo.Trim)
            TSQL.Parameters.Add("@EJERCICIO", Ejercicio)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("GetPeriodosByTipoNominaEmpresaByGrupoEjercicio : " & e.Message)
        Finally
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoTiposNominaByGrupoPfl(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal Grupo As String) As DataTable

        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable


        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposNominaByGrupo_Pfl_"
            TSQL.Parameters.Add("@USUARIO", Usuario.Trim)
            TSQL.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            TSQL.Parameters.Add("@GRUPO", Grupo.Trim)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("GetCatalogoTiposNominaByGrupoPfl : " & e.Message)
        Finally
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same arguments, parameter names and flow as GetCatalogoTiposNominaByGrupoPfl, differing only
    ''' in the procedure called; a change to one parameter list does not carry over to the other.
    ''' </summary>
    Public Shared Function GetCatalogoRegistrosPatronalesByGrupoPfl(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal Grupo As String) As DataTable

        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable


        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_CLS_CATALOGOS_GetCatalogoRegistrosPatronalesByGrupo_Pfl_"
            TSQL.Parameters.Add("@USUARIO", Usuario.Trim)
            TSQL.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            TSQL.Parameters.Add("@GRUPO", Grupo.Trim)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("GetCatalogoRegistrosPatronalesByGrupoPfl : " & e.Message)
        Finally
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Company, division key and group are all trimmed strings; any of them being Nothing stops the
    ''' call at .Trim before the procedure runs, giving the MessageBox and a Nothing result.
    ''' </summary>
    Public Shared Function GetCatDivisionesByGrupo(ByVal ClaveEmp As String, ByVal ClaveDivision As String, ByVal Grupo As String) As DataTable

        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable

        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_CAT_GetDivisionesByGrupo_"
            TSQL.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            TSQL.Parameters.Add("@CLAVE_DIVISION", ClaveDivision.Trim)
            TSQL.Parameters.Add("@GRUPO", Grupo.Trim)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("CLS_CATALOGOS.GetCatDivisionesByGrupo : " & e.Message)
        Finally
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function


    Public Shared Function GetCatCentroCostoByGrupo(ByVal ClaveEmp As String, ByVal ClaveCCosto As String, ByVal Grupo As String) As DataTable

        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable


        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_CAT_GetCentroCostoByGrupo_"
            TSQL.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            TSQL.Parameters.Add("@CLAVE_CCOSTO", ClaveCCosto.Trim)
            TSQL.Parameters.Add("@GRUPO", Grupo.Trim)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("CLS_CATALOGOS.GetCatCentroCostoByGrupo : " & e.Message)
        Finally
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function

    Public Shared Function GetCatEmpresasByGrupo(ByVal Clave As String, ByVal Grupo As String) As DataTable

        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable

        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_CAT_GetEmpresasByGrupo_"
            TSQL.Parameters.Add("@CLAVE_COMPANIA", Clave.Trim)
            TSQL.Parameters.Add("@CLAVE_GRUPO", Grupo.Trim)
            ' Reads the global gUSUARIO.Login, so the result depends on the current login; if
            ' gUSUARIO or its Login is Nothing, the resulting NullReferenceException is caught and
            ' the function returns Nothing.
            TSQL.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("CLS_GENERAL.GetCatEmpresasByGrupo : " & e.Message)
        Finally
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoGrupo(ByVal CveTodos As String) As DataTable

        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable

        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_CLS_GetGrupos_"
            TSQL.Parameters.Add("@todos", CveTodos.Trim)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("GetCatalogoGrupo : " & e.Message)
        Finally
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoCompaniasByGrupoPfl(ByVal Usuario As String, ByVal CveGrupo As String, ByVal CveTodos As String) As DataTable

        Dim CONN As SqlClient.SqlConnection
        Dim TSQL As SqlClient.SqlCommand
        Dim DTA As SqlClient.SqlDataAdapter

        Dim DT As DataTable
        DT = New DataTable


        Try

            CONN = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            TSQL = New SqlClient.SqlCommand
            TSQL.Connection = CONN
            TSQL.CommandTimeout = 30000
            TSQL.CommandType = CommandType.StoredProcedure
            TSQL.CommandText = "sp_CLS_CATALOGOS_GetCatalogoCompaniasByGrupo_Pfl_"
            TSQL.Parameters.Add("@USUARIO", Usuario.Trim)
            TSQL.Parameters.Add("@CVEGPO", CveGrupo.Trim)
            TSQL.Parameters.Add("@todos", CveTodos.Trim)
            DTA = New SqlClient.SqlDataAdapter(TSQL)
            DTA.Fill(DT)

            Return DT

        Catch e As Exception
            MessageBox.Show("GetCatalogoCompaniasByGrupoPfl : " & e.Message)
        Finally
            ' As in every function here, Close precedes Dispose and the Nothing checks cover
            ' failures before each object was created.
            If CONN IsNot Nothing Then CONN.Close()
            If TSQL IsNot Nothing Then TSQL.Dispose()
            DT.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function

End Class
End Namespace
