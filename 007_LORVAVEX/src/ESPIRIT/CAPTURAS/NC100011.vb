' NC100011: historial del trabajador que abre el botón Historial del ABC de trabajadores (NC100010). La pantalla
' aloja sus controles de historial de sucursales y de departamentos (CTRL_SUCURSALES,
' CTRL_DEPTOS), que nada más abre.
Namespace ESPIRIT.CAPTURAS
''' <summary>
''' The whole layout is built in the constructor: one tab per history control, each control filling
''' its tab, and Escape closes the dialog.
''' </summary>
Public Class NC100011
    Inherits System.Windows.Forms.Form

    Friend WithEvents tabHistorial As TabControl
    Friend WithEvents usrSUCURSALES As CTRL_SUCURSALES
    Friend WithEvents usrDEPTOS As CTRL_DEPTOS

    Public Sub New(ByVal Trabajador As CLS_TRABAJADOR, ByVal ClaveEmpresa As String)
        MyBase.New()
        usrSUCURSALES = New CTRL_SUCURSALES(Trabajador) With {.FiltroEmpresa = ClaveEmpresa, .Dock = DockStyle.Fill, .EnableControles = True}
        usrDEPTOS = New CTRL_DEPTOS(Trabajador) With {.FiltroEmpresa = ClaveEmpresa, .Dock = DockStyle.Fill, .EnableControles = True}
        tabHistorial = New TabControl With {.Dock = DockStyle.Fill}
        tabHistorial.TabPages.Add("Sucursales")
        tabHistorial.TabPages.Add("Departamentos")
        ' TabPages(0) and (1) are the pages in the order they were added, so Sucursales gets the
        ' branch control and Departamentos gets the department control.
        tabHistorial.TabPages(0).Controls.Add(usrSUCURSALES)
        tabHistorial.TabPages(1).Controls.Add(usrDEPTOS)
        Controls.Add(tabHistorial)
        Name = "NC100011"
        ' Trim is called on each of the four worker fields, so none of them may be Nothing when
        ' the form is created.
        Text = "HISTORIAL : " & Trabajador.Clave.Trim & " " & Trabajador.Paterno.Trim & " " & Trabajador.Materno.Trim & " " & Trabajador.Nombre.Trim
        ClientSize = New Size(752, 276)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ' KeyPreview sends key presses to the form before the focused child control, so Escape
        ' closes the dialog from inside either tab.
        KeyPreview = True
    End Sub

    Private Sub NC100011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Close()
    End Sub

End Class
End Namespace
