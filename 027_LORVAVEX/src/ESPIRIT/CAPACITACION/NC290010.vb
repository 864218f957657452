' Lets the user pick a worker by key and then shows a report for that worker. Every worker is
' loaded once into dtTRABAJADORES when the form loads. The key box is checked against that table
' when it loses focus, and F4 or a double-click opens a lookup over the same table that fills in
' the key and the name. The lcontinua flag is cleared around the lookup so that the focus change
' it causes does not run the check. The report button passes the trimmed key as @CLAVE_TRABAJADOR
' and shows the report modally.
Imports LORVAVEX.PROCNASA
Namespace ESPIRIT.CAPACITACION
Public Class NC290010
    ''' <summary>
    ''' Holds all workers and is filled at Load. Both the focus-loss check and the lookup read from
    ''' it, so it must be loaded before either runs.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable
    ''' <summary>
    ''' When False, the key box's LostFocus check is skipped. It is set False only while the lookup
    ''' runs.
    ''' </summary>
    Dim lcontinua As Boolean = True
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

    Private Sub NC290010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dtTRABAJADORES = CLS_TRABAJADOR.GetTrabajadoresTodos()
    End Sub

#Region "Eventos"
    Private Sub NC290010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter (key code 13) moves focus to the next control, the way Tab does.
        If e.KeyCode = 13 Then
            Me.ProcessTabKey(True)
        End If
    End Sub

#Region "Trabajadores"
    Private Sub txtClaveTrabajador_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveTrabajador.KeyDown
        If e.KeyCode = Keys.F4 Then
            lcontinua = False
            ayudaTrabajadores_()
            lcontinua = True
        End If
    End Sub

    Private Sub txtClaveTrabajador_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.DoubleClick
        lcontinua = False
        ayudaTrabajadores_()
        lcontinua = True


    End Sub

    Private Sub txtClaveTrabajador_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClaveTrabajador.LostFocus

        Try
            ' Skipped while the lookup runs, so a partly typed key is not rejected when focus
            ' moves away from the box.
            If lcontinua Then
                If txtClaveTrabajador.Text.Trim <> String.Empty Then
                    ' Single quotes are doubled so that a key such as O'B remains a valid literal
                    ' in the Select filter expression instead of breaking it.
                    Dim dr As DataRow() = dtTRABAJADORES.Select("CLAVE_TRABAJADOR ='" & txtClaveTrabajador.Text.Trim.Replace("'", "''") & "'")
                    If dr.Length > 0 Then
                        lblNombre.Text = Trim(dr(0).Item("nombre_completo"))
                    Else
                        ' For an unknown key, both fields are cleared and focus returns to the
                        ' box, so the user must enter a valid key or leave it blank.
                        MessageBox.Show("La clave de trabajador no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClaveTrabajador.Text = ""
                        lblNombre.Text = ""
                        txtClaveTrabajador.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("txtClaveTrabajador_LostFocus : " + ex.Message)
        End Try

    End Sub

#End Region

    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Try
            ' The buttons stay disabled for the whole run and are re-enabled in Finally, even when
            ' the report fails.
            btnReporte.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor
            Using reporte As New NC290010_R
                Using visor As New CR_VISOR
                    visor.ReporteLogon(reporte)
                    ' A blank key box sends an empty string, since nothing here requires a key
                    ' before reporting.
                    reporte.SetParameterValue("@CLAVE_TRABAJADOR", txtClaveTrabajador.Text.Trim)
                    visor.crvVisor.ReportSource = reporte
                    visor.ShowDialog()
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show("btnReporte_Click : " + ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnReporte.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

#End Region

#Region "Métodos"

    Sub ayudaTrabajadores_()
        Try
            ' The lookup returns the chosen row, or Nothing when no row is picked, in which case
            ' both fields keep their current values.
            Dim dr As DataRow = Funciones.ayudaF4x_(dtTRABAJADORES, txtClaveTrabajador.Text.Trim, "Trabajadores con Cursos Tomados", "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", _
                                                "", "", "", "")
            If Not dr Is Nothing Then
                txtClaveTrabajador.Text = Trim(dr.Item("CLAVE_TRABAJADOR"))
                lblNombre.Text = Trim(dr.Item("nombre_completo"))
                txtClaveTrabajador.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " + ex.Message)
        End Try
    End Sub
#End Region

End Class
End Namespace
