' Stands in for Form3, the detail dialog of the overtime import that is not in the repository.
' Form1 and Form11 fill dtT (file totals), dtE (totals with errors) and dtEGeneral (rows with
' their error) and show it modally; this form only shows the three tables, one grid each.
Public Class Form3
    Inherits System.Windows.Forms.Form

    Public dtT As DataTable
    Public dtE As DataTable
    Public dtEGeneral As DataTable

    Private Sub Form3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Detalle de la carga"
        Me.Size = New Size(640, 480)
        Me.StartPosition = FormStartPosition.CenterParent
        ' Docking goes from the last control added to the first: the button at the bottom, the
        ' totals and the totals with errors at the top, the error list in the rest.
        For Each dtDatos As DataTable In New DataTable() {dtEGeneral, dtE, dtT}
            Dim dgDatos As New DataGrid
            dgDatos.ReadOnly = True
            dgDatos.Dock = If(dtDatos Is dtEGeneral, DockStyle.Fill, DockStyle.Top)
            If Not dtDatos Is dtEGeneral Then dgDatos.Height = 80
            If Not dtDatos Is Nothing Then
                dgDatos.CaptionText = dtDatos.TableName
                dgDatos.DataSource = dtDatos
            End If
            ' Una rejilla vacía no toma el foco: el DataGrid de Mono falla al dejar una sin renglones.
            dgDatos.Enabled = dtDatos IsNot Nothing AndAlso dtDatos.Rows.Count > 0
            Me.Controls.Add(dgDatos)
        Next
        Dim btnCerrar As New Button
        btnCerrar.Text = "Cerrar"
        btnCerrar.Dock = DockStyle.Bottom
        btnCerrar.DialogResult = DialogResult.Cancel
        Me.CancelButton = btnCerrar
        Me.Controls.Add(btnCerrar)
    End Sub
End Class
