Imports System.Data.SqlClient

Namespace ESPIRIT
' Trabajadores con aviso de vencimiento de contrato y contratos de un trabajador, que JALTETIX (043, NR8M0010) pide a
' CLS_CATALOGOS; los mismos procedimientos que las copias de CLS_CATALOGOS de 068 y 069.
Partial Public Class CLS_CATALOGOS

    Public Shared Function GetCatalogoTrabajadoresConAvisoVencimiento(ByVal CLAVE_COMPANIA As String, ByVal CLAVES_SUCURSALES As String,
                                                                     ByVal fecha_inicial As Date, ByVal fecha_final As Date) As DataTable
        Return GetTablaReporte_("GetCatalogoTrabajadoresConAvisoVencimiento", "sp_GRL_GetTrabajadoresConAvisoVencimiento_",
                                New SqlParameter("@CLAVE_EMPRESA", CLAVE_COMPANIA), New SqlParameter("@CLAVE_SUCURSALES", CLAVES_SUCURSALES),
                                New SqlParameter("@fecha_i", fecha_inicial), New SqlParameter("@fecha_f", fecha_final))
    End Function

    Public Shared Function GetContratosByTrabajador(ByVal ClaveTrabajador As String) As DataTable
        Return GetTablaReporte_("GetContratosByTrabajador", "sp_CON_GetContratosByTrabajador_",
                                New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador), New SqlParameter("@detalle", True))
    End Function

End Class
End Namespace
