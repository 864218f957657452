Namespace ZALBENO.RELOJ

    ''' <summary>
    ''' RELOJ's screens that My.MyApplication opens but the first commit does not hold: the main window RM500010 (no
    ''' code) and the screens of codes 10.20, 10.21, 10.22, 11.11 and 13. Nothing in the first commit says what they
    ''' do, so each only says so and closes; the screens that exist (12, 40, 41) are the first commit's own.
    ''' </summary>
    Public Class FRM_NO_INCLUIDA
        Inherits Form

        Private WithEvents btnSalir As New Button With {.Text = "Salir", .Dock = DockStyle.Bottom, .Height = 32}

        Public Sub New(ByVal Clave As String, ByVal Titulo As String)
            Me.Name = Clave
            Me.Text = Titulo
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.ClientSize = New Size(420, 140)
            Dim lblAviso As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter,
                .Text = String.Format("La pantalla {0} no viene incluida en esta versión de RELOJ.", Clave)}
            Me.Controls.Add(lblAviso)
            Me.Controls.Add(btnSalir)
        End Sub

        Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSalir.Click
            Me.Close()
        End Sub
    End Class

    Public Class RM500010
        Inherits FRM_NO_INCLUIDA
        Public Sub New()
            MyBase.New("RM500010", "Time Control")
        End Sub
    End Class

    Public Class RC100020
        Inherits FRM_NO_INCLUIDA
        Public Sub New()
            MyBase.New("RC100020", "RELOJ 10.20")
        End Sub
    End Class

    Public Class RC100021
        Inherits FRM_NO_INCLUIDA
        Public Sub New()
            MyBase.New("RC100021", "RELOJ 10.21")
        End Sub
    End Class

    Public Class RC100022
        Inherits FRM_NO_INCLUIDA
        Public Sub New()
            MyBase.New("RC100022", "RELOJ 10.22")
        End Sub
    End Class

    Public Class RC110011
        Inherits FRM_NO_INCLUIDA
        Public Sub New()
            MyBase.New("RC110011", "RELOJ 11.11")
        End Sub
    End Class

    Public Class RC130000
        Inherits FRM_NO_INCLUIDA
        Public Sub New()
            MyBase.New("RC130000", "Mensajes Personales")
        End Sub
    End Class

End Namespace
