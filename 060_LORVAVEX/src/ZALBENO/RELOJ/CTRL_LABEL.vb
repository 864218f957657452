' A Label whose Paint handler draws the text again in the shadow colour, centred and shifted 3
' pixels up and left. Resize and SizeChanged invalidate the control so the centre is worked out
' again.
Imports System.Drawing.Drawing2D
Namespace ZALBENO.RELOJ
Public Class CTRL_LABEL
    Inherits Label

    Private _shadowColor As Color = Color.LightGray

    Sub New()
        InitializeComponent()
        AddHandler Paint, AddressOf OnPaint
    End Sub

    Public Property ShodowColor() As Color
        Get
            Return _shadowColor
        End Get
        Set(ByVal value As Color)
            _shadowColor = value
        End Set
    End Property

    Private Sub OnPaint(ByVal sender As Object, ByVal e As PaintEventArgs)

        Dim str As String = Text
        Dim g As Graphics = e.Graphics

        g.SmoothingMode = SmoothingMode.HighQuality

        Dim size As SizeF = g.MeasureString(Text, Font)


        Using shadowBrush As New SolidBrush(_shadowColor)
            ' For example, a 100×20 control with a 40×14 text gives x = 50−20−3 = 27 and y =
            ' 10−7−3 = 0.
            g.DrawString(Text, Font, shadowBrush,
                         0 + Width / 2 - size.Width / 2 - 3,
                         0 + Height / 2 - size.Height / 2 - 3)
        End Using

    End Sub

    Private Sub CTRL_LABEL_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Invalidate()
    End Sub

    Private Sub CTRL_LABEL_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        Invalidate()
    End Sub
End Class
End Namespace
