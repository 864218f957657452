Namespace ESPIRIT.REPNOM
''' <summary>
''' Errores de los recibos fiscales del usuario (botón Errores de NR990011 y NR99A011): la lista que deja la
''' generación de recibos, en una rejilla de sólo lectura.
''' </summary>
Public Class NR990012
    Inherits System.Windows.Forms.Form

    Private dgErrores As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}

    Public Sub New()
        Me.Text = "NR990012 - Errores de recibos"
        Me.Size = New Size(800, 450)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.Add(dgErrores)
    End Sub

    Private Sub NR990012_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        dgErrores.DataSource = CLS_CATALOGOS.GetErroresRecibosFiscales(gUSUARIO.Login.Trim)
    End Sub
End Class
End Namespace
