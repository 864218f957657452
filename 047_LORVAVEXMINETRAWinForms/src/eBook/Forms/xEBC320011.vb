Namespace eBook.Forms

    ''' <summary>
    ''' Edición de un tablero de control (lo abre xEBC360011 en modo de edición para IdTablero): el tablero como lo
    ''' muestra EC340020 y los botones General (xEBC370011), Niveles y Datos (xEBC310012), que lo vuelven a mostrar
    ''' con lo que se guardó.
    ''' </summary>
    Public Class xEBC320011
        Inherits EC340020

        Public Property AdvancedMode As Boolean

        Private WithEvents BotonGeneral As New Button With {.Text = "General", .Width = 85}
        Private WithEvents BotonNiveles As New Button With {.Text = "Niveles", .Width = 85}
        Private WithEvents BotonDatos As New Button With {.Text = "Datos", .Width = 85}

        Public Sub New()
            MyBase.New()
            Name = "xEBC320011"
            FormNameBarStaticItem.Caption = Name
            PanelBotones.Controls.AddRange(New Control() {BotonGeneral, BotonNiveles, BotonDatos})
            PanelBotones.Controls.SetChildIndex(BotonGeneral, 0)
            PanelBotones.Controls.SetChildIndex(BotonNiveles, 1)
            PanelBotones.Controls.SetChildIndex(BotonDatos, 2)
        End Sub

        Public Property IdTablero As Integer
            Get
                Return DashBoardId
            End Get
            Set(value As Integer)
                DashBoardId = value
            End Set
        End Property

        Private Sub BotonGeneral_Click(sender As Object, e As EventArgs) Handles BotonGeneral.Click
            Using Forma As New xEBC370011(IdTablero) With {.AdvancedMode = AdvancedMode}
                If Forma.ShowDialog() = DialogResult.OK Then Carga()
            End Using
        End Sub

        Private Sub BotonNiveles_Click(sender As Object, e As EventArgs) Handles BotonNiveles.Click
            Configura(1)
        End Sub

        Private Sub BotonDatos_Click(sender As Object, e As EventArgs) Handles BotonDatos.Click
            Configura(2)
        End Sub

        Private Sub Configura(ByVal Tipo As Integer)
            Using Forma As New xEBC310012(Tipo) With {.IdTablero = IdTablero, .AdvancedMode = AdvancedMode}
                If Forma.ShowDialog() = DialogResult.OK Then Carga()
            End Using
        End Sub

    End Class

End Namespace
