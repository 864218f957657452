Option Compare Text

Imports LORVAVEX.ESPIRIT.Layers

Namespace ZALBENO.RELOJ
''' <summary>
''' "Nómina Actual" (clave 10.22): las capturas de la nómina en curso (dbTRABNOMI_ACT) por trabajador y concepto, con
''' CLS_NominaBusinessObject, para revisar lo que llegó a la nómina; abajo el número de capturas y la suma de los
''' totales.
''' </summary>
Public Class RC100022

    Private mNominaBAL As New CLS_NominaBusinessObject

    Private Sub RC100022_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CargaNomina()
    End Sub

    Private Sub RC100022_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub CargaNomina()
        Try
            Dim dt As DataTable = mNominaBAL.GetNominaActualAsTable()
            dt.DefaultView.AllowNew = False
            dgNomina.DataSource = dt
            Dim total As Double = 0
            For Each dr As DataRow In dt.Rows
                If Not IsDBNull(dr("total")) Then total += CDbl(dr("total"))
            Next
            lblTotal.Text = String.Format("{0} capturas, total {1:N2}", dt.Rows.Count, total)
        Catch ex As Exception
            MessageBox.Show("RC100022.CargaNomina : " & ex.Message)
        End Try
    End Sub

    Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        CargaNomina()
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

End Class
End Namespace
