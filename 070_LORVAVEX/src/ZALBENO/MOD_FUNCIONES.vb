' MOD_FUNCIONES de LORVAVEX.ZALBENO, que NC510011 nombra así y NC400010/NC540010 sin calificar: la exportación del
' grid a Excel es la de 005 (CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.MOD_FUNCIONES); aquí solo se le pasa la llamada.
Namespace ZALBENO
Public Module MOD_FUNCIONES
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.MOD_FUNCIONES.ExportaDataGridToExcel(Datos)
    End Sub
End Module
End Namespace
