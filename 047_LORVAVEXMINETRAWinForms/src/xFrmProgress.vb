''' <summary>
''' Avance de la verificación de books: muestra la ProgressTable del verificador
''' (CLS_AssemblyStructure) y se refresca mientras corre.
''' </summary>
Public Class xFrmProgress
    Inherits Form

    Private ReadOnly Tabla As DataTable
    Private ReadOnly Rejilla As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
                                                       .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .RowHeadersVisible = False}
    Private WithEvents Reloj As New Timer With {.Interval = 500}

    Public Sub New(ByVal ProgressTable As DataTable)
        Tabla = ProgressTable
        Text = "Verificando estructuras"
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(520, 320)
        Controls.Add(Rejilla)
        Rejilla.DataSource = Tabla
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        Reloj.Start()
    End Sub

    ''' <summary>La verificación corre en el mismo hilo: cada tic repinta lo que lleva.</summary>
    Private Sub Reloj_Tick(sender As Object, e As EventArgs) Handles Reloj.Tick
        Rejilla.Refresh()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then Reloj.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
