''' <summary>
''' Detalle del reparto de PTU de un trabajador (PT100010, botón Detalle): sus ausentismos por tipo y sus movimientos
''' de salario del ejercicio.
''' </summary>
Public Class PT210010

    Public Property ClaveTrabajador As String
    Public Property NombreTrabajador As String
    Public Property Anio As Integer

    Private Sub PT210010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            lblClave.Text = ClaveTrabajador
            lblNombre.Text = NombreTrabajador
            dgAusentismos.DataSource = CLS_PTU.GetDetalleAusentismosPtu(ClaveTrabajador, Anio)
            dgMovimientos.DataSource = CLS_PTU.GetDetalleMovimientosPTU(ClaveTrabajador, Anio)
        Catch ex As Exception
            MessageBox.Show("PT210010_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

End Class
