Imports System.Data
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT
' Catálogo de periodos del libro que REP_NORBEREX (048) pide a esta clase (LORVAVEX.ESPIRIT.CLS_PERIODO);
' el mismo que tienen las copias de CLS_PERIODO de 050, 062 y 067.
Partial Public Class CLS_PERIODO

    ''' <summary>Periodos del libro (dbDET46) con NUM_DOC mayor que cero; Nothing si falla.</summary>
    Public Shared Function GetCatalogoPeriodosFromBook_() As DataTable
        Try
            Dim strSQL As String
            strSQL = "SELECT cve64 AS CLAVE_PERIODO, fha64 AS fecha_inicial, fha65 AS fecha_final, num48 AS dias, txt388 AS estado FROM dbo.dbDET46 WHERE NUM_DOC>0"
            Return SqlHelper.ExecuteDatatable(strSQL, MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
        Catch ex As Exception
            MessageBox.Show("GetCatalogoPeriodosFromBook_ : " & ex.Message)
            Return Nothing
        End Try
    End Function

End Class
End Namespace
