Imports System.Data.SqlClient

Namespace ESPIRIT
' Catálogos que los reportes (062 REP_BRISAVAN y sus controles de prefiltro, que usan 068, 069, 067 y los demás
' reportes) piden a CLS_CATALOGOS; mismos procedimientos que la copia de 068
' (LORVAVEX.ZALBENO.REPORTES.CLS_CATALOGOS), que 062 no puede referir sin ciclo.
Partial Public Class CLS_CATALOGOS

    Public Shared Function GetCatologoCompanias() As DataTable
        Return GetTablaReporte_("GetCatologoCompanias", "sp_GRL_CatalogoCompanias_")
    End Function

    Public Shared Function GetCatalogoTipoTrabajador() As DataTable
        Return GetTablaReporte_("GetCatalogoTipoTrabajador", "sp_GRL_CatalogoTiposTrabajador_")
    End Function

    Public Shared Function GetTrabajadoresNoActivos() As DataTable
        Return GetTablaReporte_("GetTrabajadoresNoActivos", "sp_GRL_GetTrabajadoresNoActivos_")
    End Function

    Public Shared Function GetConceptosPeriodoActual() As DataTable
        Return GetTablaReporte_("GetConceptosPeriodoActual", "sp_VAR_ReporteVariabilidadPeriodoAct_")
    End Function

    Public Shared Function GetConceptosByPeriodo(ByVal CLAVE_PERIODO As String) As DataTable
        Return GetTablaReporte_("GetConceptosByPeriodo", "sp_VAR_ReporteVariabilidadPeriodoAnt_", New SqlParameter("@CLAVE_PERIODO", CLAVE_PERIODO))
    End Function

    Public Shared Function GetConceptosVariabilidad(ByVal anio As Integer, ByVal bimestre As Integer, ByVal fecha As DateTime) As DataTable
        Return GetTablaReporte_("GetConceptosVariabilidad", "sp_VAR_ReporteVariabilidadBimestral_", New SqlParameter("@anio", anio), New SqlParameter("@bimestre", bimestre), New SqlParameter("@fecha_aplica", fecha))
    End Function

    ''' <summary>
    ''' Ejecuta el procedimiento en la base del sistema y regresa sus renglones, o Nothing si falla.
    ''' </summary>
    Private Shared Function GetTablaReporte_(ByVal Metodo As String, ByVal Procedimiento As String, ByVal ParamArray Parametros() As SqlParameter) As DataTable
        Dim Tabla As New DataTable
        Try
            Using cn As New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST), cms As New SqlCommand(Procedimiento, cn)
                cms.CommandType = CommandType.StoredProcedure
                cms.CommandTimeout = 30000
                cms.Parameters.AddRange(Parametros)
                Using dta As New SqlDataAdapter(cms)
                    dta.Fill(Tabla)
                End Using
            End Using
            Return Tabla
        Catch ex As Exception
            MessageBox.Show(Metodo & " : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
