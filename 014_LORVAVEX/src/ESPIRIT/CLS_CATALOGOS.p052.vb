Imports System.Data.SqlClient

Namespace ESPIRIT
' Trabajadores dados de alta entre dos fechas, que REP_ALLETIX (052, NR980010 etiquetas) pide a CLS_CATALOGOS;
' el mismo procedimiento que las copias de CLS_CATALOGOS de 068 y 069.
Partial Public Class CLS_CATALOGOS

    Public Shared Function GetCatalogoTrabajadoresConAltasEntreFechas(ByVal CLAVE_COMPANIA As String, ByVal CLAVES_SUCURSALES As String,
                                                                     ByVal fecha_inicial As Date, ByVal fecha_final As Date) As DataTable
        Return GetTablaReporte_("GetCatalogoTrabajadoresConAltasEntreFechas", "sp_GRL_GetTrabajadoresConAltaEntreRangodeFechas_",
                                New SqlParameter("@CLAVE_EMPRESA", CLAVE_COMPANIA), New SqlParameter("@CLAVE_SUCURSALES", CLAVES_SUCURSALES),
                                New SqlParameter("@fecha_i", fecha_inicial), New SqlParameter("@fecha_f", fecha_final))
    End Function

End Class
End Namespace
