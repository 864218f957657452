Namespace ESPIRIT
' Catálogo completo de conceptos, que REP_LORVADEX (034, NR150010) pide a CLS_CATALOGOS;
' el mismo procedimiento que las copias de CLS_CATALOGOS de 068 y 069.
Partial Public Class CLS_CATALOGOS

    Public Shared Function GetCatalogoConceptosCompleto() As DataTable
        Return GetTablaReporte_("GetCatalogoConceptosCompleto", "sp_R_CatalogoConceptosCompleto_")
    End Function

End Class
End Namespace
