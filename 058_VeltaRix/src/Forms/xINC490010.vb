' Shows the accumulated error rows passed in through DataAcum in a grid, and lets the user export
' that grid to AcumuladosErrores.xlsx in a chosen folder.
Imports DevExpress.XtraBars

Namespace Forms
Public Class xINC490010
    Private m_DataAcum As DataTable
    Public Property DataAcum As DataTable
        Get
            Return m_DataAcum
        End Get
        Set(value As DataTable)
            m_DataAcum = value
        End Set
    End Property

    Private Sub xINC490010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FormNameBarStaticItem.Caption = Me.Name
        ' The grid is bound only here, so DataAcum must be set before the form loads.
        ErrorGridControl.DataSource = m_DataAcum
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        ' Requires DataAcum to have been set.
        If m_DataAcum.Rows.Count > 0 Then
            Dim fd As New FolderBrowserDialog
            fd.ShowDialog()

            Dim MiRuta As String = System.IO.Path.Combine(fd.SelectedPath, "AcumuladosErrores.xlsx")
            ' A cancelled dialog leaves SelectedPath empty, which falls to the invalid-folder
            ' message.
            If Not String.IsNullOrEmpty(fd.SelectedPath) Then
                ErrorGridControl.ExportToXlsx(MiRuta)
            Else
                MessageBox.Show("Carpeta NO Válida", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("No hay registros para exportar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
End Class
End Namespace
