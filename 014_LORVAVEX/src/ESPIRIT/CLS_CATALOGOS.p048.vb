Namespace ESPIRIT
' Trabajadores activos y todos, que REP_NORBEREX (048) pide a esta clase (LORVAVEX.ESPIRIT.CLS_CATALOGOS);
' los mismos procedimientos que las copias de CLS_CATALOGOS de 068 y 069 (GetTrabajadoresNoActivos está en .p062).
Partial Public Class CLS_CATALOGOS

    Public Shared Function GetTrabajadoresActivos() As DataTable
        Return GetTablaReporte_("GetTrabajadoresActivos", "sp_GRL_GetTrabajadoresVigentes_")
    End Function

    Public Shared Function GetTrabajadoresTodos() As DataTable
        Return GetTablaReporte_("GetTrabajadoresTodos", "sp_GRL_GetTrabajadoresTodos_")
    End Function

End Class
End Namespace
