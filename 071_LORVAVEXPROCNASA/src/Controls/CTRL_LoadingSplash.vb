' Shows a small top-most window over a parent control with a bold title, a description and a 0–100
' progress bar. The constructor builds the window once, and afterwards the window is only shown,
' hidden or updated. Each public method passes its work to EnVentana_. When the call comes from
' another thread, EnVentana_ runs that work on the parent's UI thread, so a background worker can
' update the window directly. Show centres the window over the parent each time it is called.
Namespace Controls
    ''' <summary>
    ''' Aviso de "procesando" que los formularios muestran mientras corre un proceso largo: una ventana
    ''' sin bordes sobre el formulario con título, descripción y barra de avance. El tipo y la
    ''' alineación que pasan los formularios no cambian lo que se ve.
    ''' </summary>
    Public Class CTRL_LoadingSplash

        ''' <summary>Los estilos que nombran los formularios del suite.</summary>
        Public Enum eLoadingType
            [Default] = 0
            Normal = 1
            ''' <summary>
            ''' Members without a value count up from the one before, so Spinner is 2 and Point is
            ''' 29; inserting a member renumbers every member after it.
            ''' </summary>
            Spinner
            BackGroundTask
            ConSubProceso
            DeterminateProgress
            DoughnutProgressBar
            FloatingPictureBox
            General
            Gif
            Indeterminate
            IndeterminateTextProgressBarAndGif
            InfiniteProgress
            LoadingIndicator
            LorvavexLoading
            Notify
            Progress
            ProgressBar
            ProgressBarFloating
            ProgressLoading
            Progressive
            Sedna
            SimpleLoading
            Splash
            SplashCustom
            Tipo1
            Type_G
            bText
            determinate
            Point
        End Enum

        ''' <summary>
        ''' May be Nothing: then the window is not centred and every action runs on the calling
        ''' thread.
        ''' </summary>
        Private ReadOnly mPadre As Control
        Private ReadOnly mVentana As Form
        Private ReadOnly lblTitulo As New Label With {.Dock = DockStyle.Top, .Height = 28, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}
        Private ReadOnly lblDescripcion As New Label With {.Dock = DockStyle.Top, .Height = 40, .TextAlign = ContentAlignment.MiddleCenter}
        Private ReadOnly pbAvance As New ProgressBar With {.Dock = DockStyle.Bottom, .Height = 18, .Minimum = 0, .Maximum = 100}

        Public Sub New(ByVal padre As Control, Optional ByVal tipo As eLoadingType = eLoadingType.Default, Optional ByVal alineacion As Object = Nothing)
            mPadre = padre
            ' The window is built here but not shown. With ControlBox False and no Text it has no
            ' caption bar, and TopMost keeps it above the form during the process.
            mVentana = New Form With {.FormBorderStyle = FormBorderStyle.FixedSingle, .ControlBox = False, .ShowInTaskbar = False,
                                      .StartPosition = FormStartPosition.Manual, .Size = New Size(320, 110), .TopMost = True}
            ' Order matters: docked controls added later are laid out first, so the title, added
            ' after the description, takes the very top and the description sits under it.
            mVentana.Controls.Add(lblDescripcion)
            mVentana.Controls.Add(lblTitulo)
            mVentana.Controls.Add(pbAvance)
        End Sub

        Private Sub EnVentana_(ByVal accion As Action)
            ' Once the window is disposed, every call returns without doing anything instead of
            ' throwing ObjectDisposedException.
            If mVentana.IsDisposed Then Return
            ' From a worker thread the action is marshalled with Invoke, which blocks until the UI
            ' thread has run it. Before the parent has a handle, the action runs directly on the
            ' caller's thread.
            If mPadre IsNot Nothing AndAlso mPadre.IsHandleCreated AndAlso mPadre.InvokeRequired Then
                mPadre.Invoke(accion)
            Else
                accion()
            End If
        End Sub

        Public Sub Show()
            EnVentana_(Sub()
                           If mPadre IsNot Nothing Then
                               Dim r As Rectangle = mPadre.RectangleToScreen(mPadre.ClientRectangle)
                               ' Centres on the parent's client area in screen coordinates: with
                               ' the client area at (100,200) sized 800x600, Left = 100 +
                               ' (800-320)\2 = 340 and Top = 200 + (600-110)\2 = 445.
                               mVentana.Location = New Point(r.Left + (r.Width - mVentana.Width) \ 2, r.Top + (r.Height - mVentana.Height) \ 2)
                           End If
                           mVentana.Show()
                           ' Repaints at once, because a caller that keeps the UI thread busy
                           ' would otherwise leave the window unpainted.
                           mVentana.Refresh()
                       End Sub)
        End Sub

        Public Sub Show(ByVal cTITULO As String, ByVal cDESCRIPCION As String)
            EnVentana_(Sub()
                           lblTitulo.Text = cTITULO
                           lblDescripcion.Text = cDESCRIPCION
                       End Sub)
            ' The texts are set before showing, so the first paint already carries the new title
            ' and description.
            Show()
        End Sub

        Public Sub Hide()
            ' Hiding keeps the window and its texts, so a later Show reuses them and centres the
            ' window again.
            EnVentana_(Sub() mVentana.Hide())
        End Sub

        Public Sub SetCaption(ByVal cTITULO As String)
            EnVentana_(Sub()
                           lblTitulo.Text = cTITULO
                           mVentana.Refresh()
                       End Sub)
        End Sub

        Public Sub SetDescription(ByVal cDESCRIPCION As String)
            EnVentana_(Sub()
                           lblDescripcion.Text = cDESCRIPCION
                           mVentana.Refresh()
                       End Sub)
        End Sub

        ''' <summary>Avance en porcentaje (0 a 100; fuera de rango se ajusta).</summary>
        Public Sub SetProgressValue(ByVal nVALOR As Integer)
            ' ProgressBar.Value throws outside Minimum..Maximum, so the value is clamped first:
            ' 150 becomes 100 and -5 becomes 0.
            EnVentana_(Sub() pbAvance.Value = Math.Max(0, Math.Min(100, nVALOR)))
        End Sub

    End Class
End Namespace
