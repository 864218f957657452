' Catálogos propios de LAYOUTS: la interfaz de registros del reloj "Puntual"
' (NL730010, NL800010), la carga de trabajadores de IDSE (NL9J0010/11/12) y la nómina de Innsist (NL710010).
' Hereda los catálogos compartidos de ESPIRIT (014), que las formas llaman como CLS_CATALOGOS.X; cada
' miembro nuevo llama al procedimiento que su nombre dice (sp_LAY_<miembro>_), como los de CLS_LAYOUTS.
Imports System.Data.SqlClient

Namespace ESPIRIT.LAYOUTS
''' <summary>
''' Instance properties hold one record: a caller fills them and then calls the matching instance
''' method. The Shared members take their values as arguments instead.
''' </summary>
Public Class CLS_CATALOGOS
    Inherits Global.LORVAVEX.ESPIRIT.CLS_CATALOGOS

#Region "Propiedades de la interfaz del reloj"
    ''' <summary>
    ''' Reloj interface settings, sent by ActualizaPropiedadesInterface.
    ''' </summary>
    Public Property SoftOrigen As Integer
    Public Property Servidor As String
    Public Property BaseDatos As String
    Public Property Usuario As String
    Public Property Password As String
    Public Property TabRegistros As String
    Public Property EmpresaOrigen As String
    Public Property ActivarAut As Boolean
    Public Property hora As Date
    Public Property Todos As Boolean
    Public Property Lun As Boolean
    Public Property Mar As Boolean
    Public Property Mie As Boolean
    Public Property Jue As Boolean
    Public Property Vie As Boolean
    Public Property Sab As Boolean
    Public Property Dom As Boolean
    Public Property DiasAtras As Integer
#End Region

#Region "Registro de checadas Puntual"
    ''' <summary>
    ''' One Puntual checada record, sent by AfectaRegistrosPuntual.
    ''' </summary>
    Public Property clave As String
    Public Property fecha As Date
    Public Property e1 As String
    Public Property s1 As String
    Public Property e2 As String
    Public Property s2 As String
    Public Property e3 As String
    Public Property s3 As String
    Public Property e4 As String
    Public Property s4 As String
    Public Property tot_horas As String
    Public Property calificacion As String
    Public Property revisado As String
    Public Property justificacion As String
    Public Property tot_hj As String
    Public Property tiempoextra As String
    Public Property textradoble As String
    Public Property textratriple As String
    Public Property procesar As String
    Public Property autorizo As String
    Public Property teah As Double
    Public Property tedh As Double
    Public Property horario As String
    Public Property folio_just As Integer
    Public Property cve_just As Integer
    Public Property cveempresa As String
#End Region

#Region "Renglón de la nómina Innsist"
    ''' <summary>
    ''' One Innsist payroll line, sent by CargaNominaTMPInnsist.
    ''' </summary>
    Public Property linea As Integer
    Public Property CveTrabajador As String = ""
    Public Property CveConcepto As String
    Public Property DesConcepto As String
    Public Property Perc_Unidad As Double
    Public Property Perc_Importe As Double
    Public Property Exento As Double
    Public Property Dedu_Unidad As Double
    Public Property Dedu_Importe As Double
#End Region

    ''' <summary>
    ''' Ejecuta el procedimiento con los parámetros dados (nombre, valor, nombre, valor...) y devuelve sus renglones.
    ''' </summary>
    Private Shared Function EjecutaSP_(ByVal Procedimiento As String, ByVal ParamArray Parametros() As Object) As DataTable
        ' Each call opens its own connection on the system string, and the Using blocks close it
        ' even when the procedure throws.
        Dim dt As New DataTable
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            Using cmd As New SqlCommand(Procedimiento, cn)
                cmd.CommandType = CommandType.StoredProcedure
                ' CommandTimeout is in seconds, so 30000 allows about 8 hours 20 minutes.
                cmd.CommandTimeout = 30000
                ' Parameters come as name/value pairs. Six items give i = 0, 2 and 4; with five
                ' items the last one is skipped; with none, the loop never runs.
                For i As Integer = 0 To Parametros.Length - 2 Step 2
                    ' A Nothing value is sent as DBNull. AddWithValue takes the SQL type from the
                    ' value's .NET type.
                    cmd.Parameters.AddWithValue(CStr(Parametros(i)), IIf(Parametros(i + 1) Is Nothing, DBNull.Value, Parametros(i + 1)))
                Next
                Using da As New SqlDataAdapter(cmd)
                    ' Fill also works for procedures that return no rows, giving an empty table.
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>Ejecuta el procedimiento; True si falló (así leen las formas el resultado de Afecta/Carga).</summary>
    Private Shared Function EjecutaConError_(ByVal Nombre As String, ByVal Procedimiento As String, ByVal ParamArray Parametros() As Object) As Boolean
        Try
            ' The ParamArray array passes through unchanged, so the name/value pairs stay aligned.
            EjecutaSP_(Procedimiento, Parametros)
            Return False
        Catch ex As Exception
            MessageBox.Show(Nombre & " : " & ex.Message)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows, or Nothing after showing the error, so callers must check for Nothing
    ''' before using the table.
    ''' </summary>
    Private Shared Function Consulta_(ByVal Nombre As String, ByVal Procedimiento As String, ByVal ParamArray Parametros() As Object) As DataTable
        Try
            Return EjecutaSP_(Procedimiento, Parametros)
        Catch ex As Exception
            MessageBox.Show(Nombre & " : " & ex.Message)
            Return Nothing
        End Try
    End Function

#Region "Catálogos"
    ''' <summary>
    ''' These two period queries come from CLS_LAYOUTS rather than their own sp_LAY procedures.
    ''' </summary>
    Public Shared Function GetPeriodosByTipoNomina(ByVal TipoNomina As String) As DataTable
        Return CLS_LAYOUTS.GetPeriodosByTipoNomina(TipoNomina)
    End Function

    Public Shared Function GetPeriodosByTipoNominaEmpresa(ByVal TipoNomina As String, ByVal CveEmpresa As String) As DataTable
        Return CLS_LAYOUTS.GetPeriodosByTipoNominaEmpresa(TipoNomina, CveEmpresa)
    End Function

    Public Shared Function GetPeriodosTipoNominaByEjercicio(ByVal TipoNomina As String, ByVal CveEmpresa As String, ByVal Ejercicio As Integer) As DataTable
        Return Consulta_("GetPeriodosTipoNominaByEjercicio", "sp_LAY_GetPeriodosTipoNominaByEjercicio_", "@TIPO_NOMINA", TipoNomina, "@CVEEMPRESA", CveEmpresa, "@EJERCICIO", Ejercicio)
    End Function

    Public Shared Function GetNominaFENRAREX(ByVal CveEmpresa As String, ByVal TipoNomina As String, ByVal Periodo As String, ByVal Sucursales As String) As DataTable
        Return Consulta_("GetNominaFENRAREX", "sp_LAY_GetNominaFENRAREX_", "@CVEEMPRESA", CveEmpresa, "@TIPO_NOMINA", TipoNomina, "@PERIODO", Periodo, "@SUCURSALES", Sucursales)
    End Function

    Public Shared Function GetCatalogoRelojesByEmpresa(ByVal CveEmpresa As String) As DataTable
        Return Consulta_("GetCatalogoRelojesByEmpresa", "sp_LAY_GetCatalogoRelojesByEmpresa_", "@CVEEMPRESA", CveEmpresa)
    End Function
#End Region

#Region "Interfaz del reloj Puntual"
    Public Shared Function GetPropiedadesInterface() As DataTable
        Return Consulta_("GetPropiedadesInterface", "sp_LAY_GetPropiedadesInterface_")
    End Function

    ''' <summary>
    ''' The success flag is discarded here, so the shown message is the only sign of failure.
    ''' </summary>
    Public Sub ActualizaPropiedadesInterface()
        EjecutaConError_("ActualizaPropiedadesInterface", "sp_LAY_ActualizaPropiedadesInterface_",
                         "@SOFTORIGEN", SoftOrigen, "@SERVIDOR", Servidor, "@BASEDATOS", BaseDatos, "@USUARIO", Usuario,
                         "@PASSWORD", Password, "@TABREGISTROS", TabRegistros, "@EMPRESA_ORIGEN", EmpresaOrigen,
                         "@ACTIVARAUT", ActivarAut, "@HORA", hora, "@TODOSDIAS", Todos, "@LUN", Lun, "@MAR", Mar, "@MIE", Mie,
                         "@JUE", Jue, "@VIE", Vie, "@SAB", Sab, "@DOM", Dom, "@DIASATRAS", DiasAtras)
    End Sub

    ''' <summary>
    ''' This one calls EjecutaSP_ directly, so an exception is not caught here and reaches the
    ''' caller.
    ''' </summary>
    Public Sub BorraRegistrosPuntual(ByVal FechaDel As Date, ByVal FechaAl As Date, ByVal EmpresaOrigen As String)
        EjecutaSP_("sp_LAY_BorraRegistrosPuntual_", "@FECHA_DEL", FechaDel, "@FECHA_AL", FechaAl, "@EMPRESA_ORIGEN", EmpresaOrigen)
    End Sub

    ''' <summary>
    ''' Sends the record held in the properties; True means it failed.
    ''' </summary>
    Public Function AfectaRegistrosPuntual() As Boolean
        Return EjecutaConError_("AfectaRegistrosPuntual", "sp_LAY_AfectaRegistrosPuntual_",
                                "@CLAVE", clave, "@FECHA", fecha, "@E1", e1, "@S1", s1, "@E2", e2, "@S2", s2, "@E3", e3, "@S3", s3,
                                "@E4", e4, "@S4", s4, "@TOT_HORAS", tot_horas, "@CALIFICACION", calificacion, "@REVISADO", revisado,
                                "@JUSTIFICACION", justificacion, "@TOT_HJ", tot_hj, "@TIEMPOEXTRA", tiempoextra,
                                "@TEXTRADOBLE", textradoble, "@TEXTRATRIPLE", textratriple, "@PROCESAR", procesar,
                                "@AUTORIZO", autorizo, "@TEAH", teah, "@TEDH", tedh, "@HORARIO", horario,
                                "@FOLIO_JUST", folio_just, "@CVE_JUST", cve_just, "@CVEEMPRESA", cveempresa)
    End Function

    ''' <summary>
    ''' True means failure, like the other loaders.
    ''' </summary>
    Public Function IntegraRegistrosPuntual(ByVal FechaDel As Date, ByVal FechaAl As Date, ByVal CveEmpresa As String, ByVal EmpresaOrigen As String) As Boolean
        Return EjecutaConError_("IntegraRegistrosPuntual", "sp_LAY_IntegraRegistrosPuntual_",
                                "@FECHA_DEL", FechaDel, "@FECHA_AL", FechaAl, "@CVEEMPRESA", CveEmpresa, "@EMPRESA_ORIGEN", EmpresaOrigen)
    End Function
#End Region

#Region "Carga de trabajadores IDSE"
    Public Shared Function ValidaExisteCargaTrabajadoresIDSE(ByVal CveEmpresa As String, ByVal RegPatronal As String, ByVal Folio As String) As String
        Dim dt As DataTable = Consulta_("ValidaExisteCargaTrabajadoresIDSE", "sp_LAY_ValidaExisteCargaTrabajadoresIDSE_", "@CVEEMPRESA", CveEmpresa, "@REGPATRONAL", RegPatronal, "@FOLIO", Folio)
        ' The first column of the first row is trimmed. No rows or a failed query gives "NO".
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then Return CStr(dt.Rows(0)(0)).Trim
        Return "NO"
    End Function

    Public Shared Sub BorraCargaTrabajadoresIDSE(ByVal CveEmpresa As String, ByVal RegPatronal As String, ByVal Folio As String)
        ' A failure shows a message only; a Sub has no flag to return.
        EjecutaConError_("BorraCargaTrabajadoresIDSE", "sp_LAY_BorraCargaTrabajadoresIDSE_", "@CVEEMPRESA", CveEmpresa, "@REGPATRONAL", RegPatronal, "@FOLIO", Folio)
    End Sub

    Public Shared Function GetTrabajadoresEmpresaRegPatronalIDSE(ByVal CveEmpresa As String, ByVal RegPatronal As String) As DataTable
        Return Consulta_("GetTrabajadoresEmpresaRegPatronalIDSE", "sp_LAY_GetTrabajadoresEmpresaRegPatronalIDSE_", "@CVEEMPRESA", CveEmpresa, "@REGPATRONAL", RegPatronal)
    End Function

    Public Shared Sub CargaTrabajadoresIDSE(ByVal CveEmpresa As String, ByVal RegPatronal As String, ByVal CveTrabajador As String, ByVal Nombre As String,
                                            ByVal Afiliacion As String, ByVal Folio As String, ByVal Fecha As String, ByVal Movimiento As String,
                                            ByVal FechaMovimiento As Date, ByVal CodigoBaja As String, ByVal Sueldo As Double)
        EjecutaConError_("CargaTrabajadoresIDSE", "sp_LAY_CargaTrabajadoresIDSE_", "@CVEEMPRESA", CveEmpresa, "@REGPATRONAL", RegPatronal,
                         "@CVETRABAJADOR", CveTrabajador, "@NOMBRE", Nombre, "@AFILIACION", Afiliacion, "@FOLIO", Folio, "@FECHA", Fecha,
                         "@MOVIMIENTO", Movimiento, "@FECHA_MOVIMIENTO", FechaMovimiento, "@CODIGO_BAJA", CodigoBaja, "@SUELDO", Sueldo)
    End Sub

    Public Shared Function GetCargaTrabajadoresIDSE(ByVal CveEmpresa As String, ByVal RegPatronal As String, ByVal Folio As String) As DataTable
        Return Consulta_("GetCargaTrabajadoresIDSE", "sp_LAY_GetCargaTrabajadoresIDSE_", "@CVEEMPRESA", CveEmpresa, "@REGPATRONAL", RegPatronal, "@FOLIO", Folio)
    End Function

    ''' <summary>Afecta el lote y devuelve cuántos renglones quedaron con error.</summary>
    Public Shared Function AfectaCargaTrabajadoresIDSE(ByVal CveEmpresa As String, ByVal RegPatronal As String, ByVal Folio As String) As Integer
        Dim dt As DataTable = Consulta_("AfectaCargaTrabajadoresIDSE", "sp_LAY_AfectaCargaTrabajadoresIDSE_", "@CVEEMPRESA", CveEmpresa, "@REGPATRONAL", RegPatronal, "@FOLIO", Folio)
        ' The first cell holds the count of rows with errors. No rows or a failed query gives 0.
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then Return CInt(dt.Rows(0)(0))
        Return 0
    End Function

    Public Shared Function GetErroresCargaTrabajadoresIDSE(ByVal CveEmpresa As String, ByVal RegPatronal As String, ByVal Folio As String) As DataTable
        Return Consulta_("GetErroresCargaTrabajadoresIDSE", "sp_LAY_GetErroresCargaTrabajadoresIDSE_", "@CVEEMPRESA", CveEmpresa, "@REGPATRONAL", RegPatronal, "@FOLIO", Folio)
    End Function

    Public Shared Function CreaEncabezadoIDSE(ByVal CveEmpresa As String, ByVal RegPatronal As String, ByVal Folio As String, ByVal Tipo As String, ByVal Fecha As String) As String
        Dim dt As DataTable = Consulta_("CreaEncabezadoIDSE", "sp_LAY_CreaEncabezadoIDSE_", "@CVEEMPRESA", CveEmpresa, "@REGPATRONAL", RegPatronal, "@FOLIO", Folio, "@TIPO", Tipo, "@FECHA", Fecha)
        ' The first cell holds the header text. No rows or a failed query gives an empty string.
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then Return CStr(dt.Rows(0)(0))
        Return ""
    End Function
#End Region

#Region "Nómina Innsist"
    ''' <summary>
    ''' The procedure takes no parameters. Any failure only shows a message.
    ''' </summary>
    Public Sub InicializaInnsist()
        EjecutaConError_("InicializaInnsist", "sp_LAY_InicializaInnsist_")
    End Sub

    ''' <summary>
    ''' Sends the Innsist line held in the properties. True means the insert failed.
    ''' </summary>
    Public Function CargaNominaTMPInnsist() As Boolean
        Return EjecutaConError_("CargaNominaTMPInnsist", "sp_LAY_CargaNominaTMPInnsist_", "@LINEA", linea, "@CVECONCEPTO", CveConcepto,
                                "@DESCONCEPTO", DesConcepto, "@PERC_UNIDAD", Perc_Unidad, "@PERC_IMPORTE", Perc_Importe, "@EXENTO", Exento,
                                "@DEDU_UNIDAD", Dedu_Unidad, "@DEDU_IMPORTE", Dedu_Importe)
    End Function

    ''' <summary>
    ''' Takes its worker key as an argument rather than from the CveTrabajador property.
    ''' </summary>
    Public Function CargaNominaInnsist(ByVal CveOrigen As String, ByVal CveTrabajador As String, ByVal CveEmpresa As String, ByVal Periodo As String, ByVal Nombre As String) As Boolean
        Return EjecutaConError_("CargaNominaInnsist", "sp_LAY_CargaNominaInnsist_", "@CVEORIGEN", CveOrigen, "@CVETRABAJADOR", CveTrabajador,
                                "@CVEEMPRESA", CveEmpresa, "@PERIODO", Periodo, "@NOMBRE", Nombre)
    End Function

    Public Sub AfectaNomiActInnsist(ByVal CveEmpresa As String, ByVal Periodo As String, ByVal TipoNomina As String)
        EjecutaConError_("AfectaNomiActInnsist", "sp_LAY_AfectaNomiActInnsist_", "@CVEEMPRESA", CveEmpresa, "@PERIODO", Periodo, "@TIPO_NOMINA", TipoNomina)
    End Sub

    ''' <summary>
    ''' True when the procedure returns any row. A failed query returns Nothing and reads as False.
    ''' </summary>
    Public Shared Function ValidaExisteErroresInnsist() As Boolean
        Dim dt As DataTable = Consulta_("ValidaExisteErroresInnsist", "sp_LAY_ValidaExisteErroresInnsist_")
        Return dt IsNot Nothing AndAlso dt.Rows.Count > 0
    End Function
#End Region
End Class
End Namespace
