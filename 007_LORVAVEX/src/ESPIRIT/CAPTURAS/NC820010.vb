' Lists worker requisitions in a grid and lets the user add, edit or delete them through the
' CLS_RequisicionTrabajadorBAL business layer and the NC810010 capture dialog.
' TipoRequisicionComboBox chooses which set the grid shows: index 0 gives active records and any
' other index gives inactive ones. Each change path ends in RefreshGrid, so the grid is reloaded
' from the business layer after every dialog or delete.
Imports LORVAVEX.ESPIRIT.Layers.Business
Imports LORVAVEX.ESPIRIT.Layers.Entity
Namespace ESPIRIT.CAPTURAS
Public Class NC820010 : Inherits System.Windows.Forms.Form
    Private Sub NC820010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Setting index 0 raises SelectedIndexChanged only when the index actually changes,
            ' and that handler fills the grid with active records.
            TipoRequisicionComboBox.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End Try
    End Sub

    Private Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddButton.Click
        Try
            Cursor = Cursors.WaitCursor
            ' The dialog is disposed by Using once ShowDialog returns, and the grid is reloaded
            ' whatever result the dialog gave.
            Using _GeRequisitionCaptureForm As New LORVAVEX.ESPIRIT.CAPTURAS.NC810010
                _GeRequisitionCaptureForm.ShowDialog()
                RefreshGrid()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub EditButton_Click(sender As Object, e As EventArgs) Handles EditButton.Click
        Try
            Dim _RequisitionBal As New CLS_RequisicionTrabajadorBAL
            Using _GeRequisitionCaptureForm As New LORVAVEX.ESPIRIT.CAPTURAS.NC810010
                ' Column 0 of the current row holds the requisition key. If no row is selected,
                ' CurrentRow is Nothing and the error is shown in the message box.
                _GeRequisitionCaptureForm.RequisicionInfo = _RequisitionBal.GetEntityObjects(DatosDataGridView.CurrentRow.Cells(0).Value)
                _GeRequisitionCaptureForm.ShowDialog()
                RefreshGrid()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End Try
    End Sub

    Private Sub deleteButton_Click(sender As Object, e As EventArgs) Handles deleteButton.Click
        Try
            If MessageBox.Show("Confirma que desea eliminar el registro seleccionado", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                ' The cell value is converted to Integer implicitly, so a non-numeric value throws
                ' and is caught below.
                Dim _RequisitionCode As Integer = DatosDataGridView.CurrentRow.Cells(0).Value
                Dim _RequisitionBal As New CLS_RequisicionTrabajadorBAL
                _RequisitionBal.Delete(_RequisitionCode)
                RefreshGrid()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub TipoRequisicionComboBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TipoRequisicionComboBox.KeyPress
        e.KeyChar = ""
    End Sub

    Private Sub TipoRequisicionComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TipoRequisicionComboBox.SelectedIndexChanged
        RefreshGrid()
    End Sub

    Private Sub RefreshGrid()
        Dim _RequisitionBal As New CLS_RequisicionTrabajadorBAL
        ' With auto-generation off, only the columns defined on the grid are shown when a new
        ' DataSource is assigned.
        DatosDataGridView.AutoGenerateColumns = False
        If TipoRequisicionComboBox.SelectedIndex = 0 Then
            DatosDataGridView.DataSource = _RequisitionBal.GetActiveEntityObject()
        Else
            DatosDataGridView.DataSource = _RequisitionBal.GetInActiveEntityObject()
        End If
    End Sub

End Class
End Namespace
