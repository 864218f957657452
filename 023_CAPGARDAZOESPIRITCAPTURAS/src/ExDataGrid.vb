' ExDataGrid: la rejilla de captura de CAPTURAS
' (CTRL_AFILIATORIOS aquí; CTRL_DEPTOS y CTRL_SUCURSALES de 007 la piden como LORVAVEX.ESPIRIT.CAPTURAS.ExDataGrid).
' Un DataGrid que además lleva la barra de desplazamiento a un renglón.
Namespace Global.LORVAVEX.ESPIRIT.CAPTURAS

    Public Class ExDataGrid
        Inherits System.Windows.Forms.DataGrid

        ''' <summary>
        ''' Desplaza la rejilla para que el renglón quede a la vista.
        ''' </summary>
        Public Sub SendToRow(ByVal Renglon As Integer)
            If Me.DataSource Is Nothing Then Exit Sub
            Me.GridVScrolled(Me, New ScrollEventArgs(ScrollEventType.LargeIncrement, Renglon))
        End Sub

    End Class

End Namespace
