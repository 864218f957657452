' MOD_FUNCIONES de LORVAVEX.ZALBENO, que NC510011 nombra así y NC400010/NC540010 sin calificar: la exportación del
' grid a Excel es la de 005 (CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.MOD_FUNCIONES); aquí solo se le pasa la llamada.
' EscapaLike_ es el filtro por clave de NC400010, NC420010, NC440020 y NC550011.
Namespace ZALBENO
Public Module MOD_FUNCIONES
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Global.CAP_ALLETIX.ESPIRIT.CAP_ALLETIX.MOD_FUNCIONES.ExportaDataGridToExcel(Datos)
    End Sub

    ''' <summary>La clave tecleada, lista para un LIKE de DataView: * % [ ] van entre [] para que cuenten
    ''' literalmente y la comilla se duplica.</summary>
    Friend Function EscapaLike_(ByVal s As String) As String
        Dim sb As New System.Text.StringBuilder
        For Each ch As Char In s
            If ch = "*"c Or ch = "%"c Or ch = "["c Or ch = "]"c Then
                sb.Append("[").Append(ch).Append("]")
            ElseIf ch = "'"c Then
                sb.Append("''")
            Else
                sb.Append(ch)
            End If
        Next
        Return sb.ToString()
    End Function
End Module
End Namespace
