' CLS_IMSS: clase de negocio de IMSS (variabilidad bimestral, SDI, aumento masivo, movimientos, acreditados).
' La llaman las formas de 070 (NC400010 ... NC550011); trae solo los miembros
' que ellas llaman. Cada método de datos llama al procedimiento sp_CLS_IMSS_<Método>_ (convención de 014
' sp_CLS_CATALOGOS_<Método>_); los catálogos de registros patronales son los de 014 (CLS_CATALOGOS).
Option Explicit On
Imports System.Data.SqlClient
Namespace ZALBENO
Public Class CLS_IMSS

#Region "Propiedades"
    Private _CveEmpresa As String = ""
    Private _FechaAplicacion As Date
    Private _FechaInicial As Date
    Private _FechaFinal As Date
    Private _Cadena As String = ""
    Private _SucCadena As String = ""
    Private _Monto As Double
    Private _Porcentaje As Double
    Private _Bimestre As Integer
    Private _Ejercicio As Integer
    Private _regpat As String = ""
    Private _AuseAPlica As String = ""
    Private _IncaAPlica As String = ""
    Private _Baja As String = ""
    Private _BaseDias As Integer

    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal Value As String)
            _CveEmpresa = Value
        End Set
    End Property
    Public Property FechaAplicacion() As Date
        Get
            Return _FechaAplicacion
        End Get
        Set(ByVal Value As Date)
            _FechaAplicacion = Value
        End Set
    End Property
    Public Property FechaInicial() As Date
        Get
            Return _FechaInicial
        End Get
        Set(ByVal Value As Date)
            _FechaInicial = Value
        End Set
    End Property
    Public Property FechaFinal() As Date
        Get
            Return _FechaFinal
        End Get
        Set(ByVal Value As Date)
            _FechaFinal = Value
        End Set
    End Property
    ''' <summary>Filtro de compañías/departamentos del prefiltro (NC500010 → NC510011).</summary>
    Public Property Cadena() As String
        Get
            Return _Cadena
        End Get
        Set(ByVal Value As String)
            _Cadena = Value
        End Set
    End Property
    ''' <summary>Filtro de sucursales del prefiltro.</summary>
    Public Property SucCadena() As String
        Get
            Return _SucCadena
        End Get
        Set(ByVal Value As String)
            _SucCadena = Value
        End Set
    End Property
    Public Property Monto() As Double
        Get
            Return _Monto
        End Get
        Set(ByVal Value As Double)
            _Monto = Value
        End Set
    End Property
    Public Property Porcentaje() As Double
        Get
            Return _Porcentaje
        End Get
        Set(ByVal Value As Double)
            _Porcentaje = Value
        End Set
    End Property
    Public Property Bimestre() As Integer
        Get
            Return _Bimestre
        End Get
        Set(ByVal Value As Integer)
            _Bimestre = Value
        End Set
    End Property
    Public Property Ejercicio() As Integer
        Get
            Return _Ejercicio
        End Get
        Set(ByVal Value As Integer)
            _Ejercicio = Value
        End Set
    End Property
    ''' <summary>Registros patronales elegidos (texto de filtro armado por NC410011/NC440010).</summary>
    Public Property regpat() As String
        Get
            Return _regpat
        End Get
        Set(ByVal Value As String)
            _regpat = Value
        End Set
    End Property
    ''' <summary>Tipos de ausentismo que se descuentan.</summary>
    Public Property AuseAPlica() As String
        Get
            Return _AuseAPlica
        End Get
        Set(ByVal Value As String)
            _AuseAPlica = Value
        End Set
    End Property
    ''' <summary>Tipos de incapacidad que se descuentan.</summary>
    Public Property IncaAPlica() As String
        Get
            Return _IncaAPlica
        End Get
        Set(ByVal Value As String)
            _IncaAPlica = Value
        End Set
    End Property
    ''' <summary>Incluye trabajadores dados de baja.</summary>
    Public Property Baja() As String
        Get
            Return _Baja
        End Get
        Set(ByVal Value As String)
            _Baja = Value
        End Set
    End Property
    ''' <summary>Días base del bimestre.</summary>
    Public Property BaseDias() As Integer
        Get
            Return _BaseDias
        End Get
        Set(ByVal Value As Integer)
            _BaseDias = Value
        End Set
    End Property
#End Region

#Region "Acceso a datos"
    ''' <summary>
    ''' Ejecuta el procedimiento con los parámetros dados (nombre, valor, nombre, valor, ...) y devuelve su tabla.
    ''' </summary>
    Private Shared Function EjecutaTabla(ByVal Procedimiento As String, ByVal ParamArray Parametros() As Object) As DataTable
        Dim cnSist As SqlConnection = Nothing
        Dim cmdSist As SqlCommand = Nothing
        Dim daSist As SqlDataAdapter = Nothing
        Dim dtSist As New DataTable
        cnSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
        Try
            cnSist.Open()
            cmdSist = New SqlCommand
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = Procedimiento
                For i As Integer = 0 To Parametros.Length - 2 Step 2
                    .Parameters.AddWithValue(CStr(Parametros(i)), If(Parametros(i + 1), DBNull.Value))
                Next
            End With
            daSist = New SqlDataAdapter(cmdSist)
            daSist.Fill(dtSist)
            Return dtSist
        Finally
            cnSist.Close()
            If cmdSist IsNot Nothing Then cmdSist.Dispose()
            If daSist IsNot Nothing Then daSist.Dispose()
            cnSist.Dispose()
        End Try
    End Function

    ''' <summary>Ejecuta un procedimiento que no devuelve tabla.</summary>
    Private Shared Sub EjecutaProcedimiento(ByVal Procedimiento As String, ByVal ParamArray Parametros() As Object)
        Dim cnSist As New SqlConnection(gCONFIG.CONN_STRING_SIST)
        Dim cmdSist As New SqlCommand
        Try
            cnSist.Open()
            With cmdSist
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = Procedimiento
                For i As Integer = 0 To Parametros.Length - 2 Step 2
                    .Parameters.AddWithValue(CStr(Parametros(i)), If(Parametros(i + 1), DBNull.Value))
                Next
                .ExecuteNonQuery()
            End With
        Finally
            cnSist.Close()
            cmdSist.Dispose()
            cnSist.Dispose()
        End Try
    End Sub
#End Region

#Region "Catálogos y consultas (Shared)"
    ''' <summary>Kardex de salario variable IMSS por trabajador (NC400010, clave 40).</summary>
    Public Shared Function GatKardexVariableDeImss() As DataTable
        Return EjecutaTabla("sp_CLS_IMSS_GatKardexVariableDeImss_")
    End Function

    ''' <summary>Registros patronales sin filtro: los de 014.</summary>
    Public Shared Function GetCatalogoRegistrosPatronales() As DataTable
        Return Global.LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoRegistrosPatronales()
    End Function

    ''' <summary>Registros patronales que el usuario puede ver en la empresa: los de 014.</summary>
    Public Shared Function GetCatalogoRegistrosPatronalesPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Return Global.LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoRegistrosPatronalesPfl(Usuario, CveEmpresa)
    End Function

    ''' <summary>Periodos del bimestre de la empresa que impiden calcular (NC410011).</summary>
    Public Shared Function GetValidaPeriodosBimestrales(ByVal Ejercicio As Integer, ByVal Bimestre As Integer, ByVal CveEmpresa As String) As DataTable
        Return EjecutaTabla("sp_CLS_IMSS_GetValidaPeriodosBimestrales_", "@EJERCICIO", Ejercicio, "@BIMESTRE", Bimestre, "@CVEEMPRESA", CveEmpresa)
    End Function

    ''' <summary>Periodos con error de la empresa (NC420011).</summary>
    Public Shared Function GetDetallePeriodosError(ByVal CveEmpresa As String) As DataTable
        Return EjecutaTabla("sp_CLS_IMSS_GetDetallePeriodosError_", "@CVEEMPRESA", CveEmpresa)
    End Function

    ''' <summary>Candado del bimestre: si ya se afectó (NC420010).</summary>
    Public Shared Function GetValidaCandadoBimestrales(ByVal Ejercicio As Integer, ByVal Bimestre As Integer, ByVal RegPat As String, ByVal CveEmpresa As String) As DataTable
        Return EjecutaTabla("sp_CLS_IMSS_GetValidaCandadoBimestrales_", "@EJERCICIO", Ejercicio, "@BIMESTRE", Bimestre, "@REGPAT", RegPat, "@CVEEMPRESA", CveEmpresa)
    End Function

    ''' <summary>Trabajadores con cambio de sueldo posterior al bimestre (NC420010).</summary>
    Public Shared Function GetValidaSueldoPosteriorBimestral(ByVal Ejercicio As Integer, ByVal Bimestre As Integer, ByVal RegPat As String, ByVal CveEmpresa As String) As DataTable
        Return EjecutaTabla("sp_CLS_IMSS_GetValidaSueldoPosteriorBimestral_", "@EJERCICIO", Ejercicio, "@BIMESTRE", Bimestre, "@REGPAT", RegPat, "@CVEEMPRESA", CveEmpresa)
    End Function

    ''' <summary>Movimientos del bimestre (NC420010, NC550011).</summary>
    Public Shared Function GetMovimientoBimestre(ByVal Ejercicio As Integer, ByVal Bimestre As Integer, ByVal RegPat As String, ByVal CveEmpresa As String, ByVal Movimiento As Integer) As DataTable
        Return EjecutaTabla("sp_CLS_IMSS_GetMovimientoBimestre_", "@EJERCICIO", Ejercicio, "@BIMESTRE", Bimestre, "@REGPAT", RegPat, "@CVEEMPRESA", CveEmpresa, "@MOVIMIENTO", Movimiento)
    End Function

    ''' <summary>Tabla temporal de validación: 1 la crea, 2 agrega la columna de un concepto, 3 la llena.</summary>
    Public Shared Sub CreaTablaTemporal(ByVal Opcion As Integer, ByVal CveConcepto As String, ByVal Descripcion As String)
        EjecutaProcedimiento("sp_CLS_IMSS_CreaTablaTemporal_", "@OPCION", Opcion, "@CVECONCEPTO", CveConcepto, "@DESCRIPCION", Descripcion)
    End Sub

    ''' <summary>Conceptos que integran el salario variable (clave_concepto, descripcion).</summary>
    Public Shared Function GetConceptosVariables() As DataTable
        Return EjecutaTabla("sp_CLS_IMSS_GetConceptosVariables_")
    End Function

    ''' <summary>Detalle bimestral de un trabajador (NC430010).</summary>
    Public Shared Function GetDetalleBimestralByTrabajador(ByVal CveTrabajador As String, ByVal Bimestre As Integer, ByVal Ejercicio As Integer) As DataTable
        Return EjecutaTabla("sp_CLS_IMSS_GetDetalleBimestralByTrabajador_", "@CVETRABAJADOR", CveTrabajador, "@BIMESTRE", Bimestre, "@EJERCICIO", Ejercicio)
    End Function
#End Region

#Region "Variabilidad bimestral"
    ''' <summary>Calcula el salario variable del bimestre con las propiedades puestas (NC420010).</summary>
    Public Sub CalculoVariablesImss()
        EjecutaProcedimiento("sp_CLS_IMSS_CalculoVariablesImss_", "@CVEEMPRESA", _CveEmpresa, "@REGPAT", _regpat, "@BIMESTRE", _Bimestre,
                             "@EJERCICIO", _Ejercicio, "@FECHAINICIAL", _FechaInicial, "@FECHAFINAL", _FechaFinal,
                             "@FECHAAPLICACION", _FechaAplicacion, "@BAJA", _Baja, "@AUSEAPLICA", _AuseAPlica,
                             "@INCAAPLICA", _IncaAPlica, "@BASEDIAS", _BaseDias)
    End Sub

    ''' <summary>Variabilidad calculada de la empresa, registro, bimestre y ejercicio (NC440020).</summary>
    Public Function ConsultaVariablesImss() As DataTable
        Return EjecutaTabla("sp_CLS_IMSS_ConsultaVariablesImss_", "@CVEEMPRESA", _CveEmpresa, "@REGPAT", _regpat, "@BIMESTRE", _Bimestre, "@EJERCICIO", _Ejercicio)
    End Function

    ''' <summary>Afecta (aplica) la variabilidad calculada de la empresa.</summary>
    Public Sub AfectaVariablesImss(ByVal CveEmpresa As String)
        EjecutaProcedimiento("sp_CLS_IMSS_AfectaVariablesImss_", "@CVEEMPRESA", CveEmpresa)
    End Sub

    ''' <summary>Tabla de validación por concepto, en columnas (NC420010 → Excel).</summary>
    Public Function ValidacionVariable(ByVal Columnas As String, ByVal ColumnasPivot As String, ByVal CveEmpresa As String) As DataTable
        Return EjecutaTabla("sp_CLS_IMSS_ValidacionVariable_", "@COLUMNAS", Columnas, "@COLUMNASPIVOT", ColumnasPivot, "@CVEEMPRESA", CveEmpresa)
    End Function

    ''' <summary>
    ''' Reporte de variables aplicadas: solo avisa que no está disponible.
    ''' </summary>
    Public Sub ReporteVariablesAplicadas()
        MessageBox.Show("El reporte de variables aplicadas no está disponible.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
#End Region

#Region "Salario integrado"
    ''' <summary>Calcula el SDI de los trabajadores de la empresa, registro y tipo (NC550011).</summary>
    Public Function CalculaSDI(ByVal CveEmpresa As String, ByVal RegPat As String, ByVal TipoTrabajador As String, ByVal FechaAplicacion As Date, ByVal FechaDia As Date) As DataTable
        Return EjecutaTabla("sp_CLS_IMSS_CalculaSDI_", "@CVEEMPRESA", CveEmpresa, "@REGPAT", RegPat, "@TIPOTRABAJADOR", TipoTrabajador, "@FECHAAPLICACION", FechaAplicacion, "@FECHADIA", FechaDia)
    End Function

    Public Sub AfectaSalarioIntegrado(ByVal CveEmpresa As String, ByVal FechaAplicacion As Date)
        EjecutaProcedimiento("sp_CLS_IMSS_AfectaSalarioIntegrado_", "@CVEEMPRESA", CveEmpresa, "@FECHAAPLICACION", FechaAplicacion)
    End Sub
#End Region

#Region "Aumento masivo, movimientos y acreditados"
    ''' <summary>Aumento por porcentaje, monto o salario mínimo de los trabajadores del filtro (NC510011).</summary>
    Public Function CalculaAumentoSueldos() As DataTable
        Return EjecutaTabla("sp_CLS_IMSS_CalculaAumentoSueldos_", "@CVEEMPRESA", _CveEmpresa, "@CADENA", _Cadena, "@SUCCADENA", _SucCadena,
                            "@PORCENTAJE", _Porcentaje, "@MONTO", _Monto, "@FECHAAPLICACION", _FechaAplicacion)
    End Function

    ''' <summary>Cuenta de errores del aumento calculado (columna ERROR).</summary>
    Public Function ValidaErroresIncrementos() As DataTable
        Return EjecutaTabla("sp_CLS_IMSS_ValidaErroresIncrementos_", "@CVEEMPRESA", _CveEmpresa, "@FECHAAPLICACION", _FechaAplicacion)
    End Function

    Public Sub AfectaAumentoSueldos()
        EjecutaProcedimiento("sp_CLS_IMSS_AfectaAumentoSueldos_", "@CVEEMPRESA", _CveEmpresa, "@FECHAAPLICACION", _FechaAplicacion)
    End Sub

    ''' <summary>Borra los movimientos afiliatorios de la fecha; Movimiento es el índice elegido en NC520010.</summary>
    Public Sub BorraMovimientos(ByVal Movimiento As Integer)
        EjecutaProcedimiento("sp_CLS_IMSS_BorraMovimientos_", "@CVEEMPRESA", _CveEmpresa, "@FECHAAPLICACION", _FechaAplicacion, "@MOVIMIENTO", Movimiento)
    End Sub

    ''' <summary>Trabajadores acreditados entre FechaInicial y FechaFinal (NC540010).</summary>
    Public Function CalculoTrabajadoresAcreditados() As DataTable
        Return EjecutaTabla("sp_CLS_IMSS_CalculoTrabajadoresAcreditados_", "@FECHAINICIAL", _FechaInicial, "@FECHAFINAL", _FechaFinal)
    End Function
#End Region

End Class
End Namespace
