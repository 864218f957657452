Namespace Global.LORVAVEX.MINETRA.CoreFoundation

    ''' <summary>
    ''' Aviso de espera que los verificadores muestran con SplashScreenManager (GetType(WaitForm1)):
    ''' un título, una descripción que cambia con SetDescription y una barra de progreso continua.
    ''' LORVAVEX.MINETRA.WinForms.WaitForm1 es esta misma forma.
    ''' </summary>
    Public Class WaitForm1
        Inherits Form

        Private ReadOnly EtiquetaTitulo As New Label With {.Dock = DockStyle.Top, .Height = 28, .Font = New Font("Tahoma", 10, FontStyle.Bold), .Text = "Por favor espere..."}
        Private ReadOnly EtiquetaDescripcion As New Label With {.Dock = DockStyle.Top, .Height = 24, .Text = "Cargando..."}
        Private ReadOnly Barra As New ProgressBar With {.Dock = DockStyle.Top, .Height = 16, .Style = ProgressBarStyle.Marquee}

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedSingle
            ControlBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterScreen
            ClientSize = New Size(300, 80)
            Padding = New Padding(8)
            Controls.Add(Barra)
            Controls.Add(EtiquetaDescripcion)
            Controls.Add(EtiquetaTitulo)
        End Sub

        Public Sub SetCaption(ByVal caption As String)
            EtiquetaTitulo.Text = caption
        End Sub

        Public Sub SetDescription(ByVal description As String)
            EtiquetaDescripcion.Text = description
        End Sub

    End Class

End Namespace
