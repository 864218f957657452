' Lists requisition records for the company picked in cmbEmpresa and lets the user add, edit or
' delete them. On load the company combo is filled from the current user's catalog, then the grid
' is bound to the records that CLS_RequisicionFiniquitosBAL returns for the selected company
' value. Add and edit open NC660010_01 modally with the trimmed company key, and for edit also the
' loaded record. The grid is reloaded after each dialog closes, but after a delete only when
' Delete reports a positive result.
Namespace ESPIRIT.CALCULO.FINIQUITOS
Public Class NC660010

#Region "Declaraciones"

#End Region

#Region "Load"
    Private Sub NC660010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Must run before LoadGridInformation, which reads cmbEmpresa.SelectedValue.
            LoadcmbEmpresa()

            LoadGridInformation()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#Region "Eventos de mantenimiento"
    Private Sub cmbEmpresa_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        Try
            Me.Cursor = Cursors.WaitCursor

            LoadGridInformation()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            Dim oFrm As NC660010_01

            oFrm = New NC660010_01()
            ' SelectedValue is the CLAVE_COMPANIA column bound in LoadcmbEmpresa.
            oFrm.ClaveEmpresa = cmbEmpresa.SelectedValue.ToString().Trim()

            oFrm.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            oFrm.Dispose()

            ' Reloads whatever the dialog result was, so any saved change appears.
            LoadGridInformation()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            If DatosDataGridView.SelectedRows IsNot Nothing AndAlso DatosDataGridView.SelectedRows.Count > 0 Then
                ' The first cell of the selected row is read as the requisition id.
                Dim IdReq As Integer = CInt(DatosDataGridView.SelectedRows(0).Cells(0).Value)

                ' An id of zero or less opens nothing.
                If IdReq > 0 Then
                    Dim RequisicionFiniquitosBAL As LORVAVEX.ESPIRIT.Layers.Business.CLS_RequisicionFiniquitosBAL
                    RequisicionFiniquitosBAL = New LORVAVEX.ESPIRIT.Layers.Business.CLS_RequisicionFiniquitosBAL()

                    Dim RequisicionFiniquitoInfo As New LORVAVEX.ESPIRIT.Layers.Entity.CLS_RequisicionFiniquitoInfo()

                    ' The lookup result replaces the instance created above, and when it is
                    ' Nothing no form opens.
                    RequisicionFiniquitoInfo = RequisicionFiniquitosBAL.GetEntityObjects(IdReq)

                    If RequisicionFiniquitoInfo IsNot Nothing Then
                        Using oFrm As NC660010_01 = New NC660010_01()
                            oFrm.RequisicionFiniquitos = RequisicionFiniquitoInfo
                            oFrm.ClaveEmpresa = cmbEmpresa.SelectedValue.ToString().Trim()

                            oFrm.ShowDialog()
                        End Using

                        LoadGridInformation()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            If MessageBox.Show("Confirma que desea eliminar el registro seleccionado?", "Informacion", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                Dim IdReq As Integer = CInt(DatosDataGridView.SelectedRows(0).Cells(0).Value)

                Dim RequisicionFiniquitosBAL As New LORVAVEX.ESPIRIT.Layers.Business.CLS_RequisicionFiniquitosBAL()

                ' Only a positive return triggers a reload, so a zero result leaves the grid
                ' unchanged.
                Dim Resultado As Integer = RequisicionFiniquitosBAL.Delete(IdReq)

                If Resultado > 0 Then
                    LoadGridInformation()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

#End Region

#Region "Helpers"
    Private Sub LoadcmbEmpresa()
        Try
            ' Gets companies for the logged-in user's trimmed login. When no rows come back, the
            ' combo stays unbound.
            Dim dtInformation As DataTable = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())

            If dtInformation IsNot Nothing AndAlso dtInformation.Rows.Count > 0 Then
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.DataSource = dtInformation
                cmbEmpresa.SelectedIndex = 0
            End If
        Catch ex As Exception
            ' Rethrows with only the message, which the Load handler then shows.
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Sub LoadGridInformation()
        Dim RequisicionFiniquitosBAL As New LORVAVEX.ESPIRIT.Layers.Business.CLS_RequisicionFiniquitosBAL()

        ' With auto-generation off, only the columns defined on the grid are shown, so the bound
        ' record type must expose the properties they name.
        DatosDataGridView.AutoGenerateColumns = False
        DatosDataGridView.DataSource = RequisicionFiniquitosBAL.GetEntityObjects(cmbEmpresa.SelectedValue)
    End Sub

#End Region
#End Region
End Class
End Namespace
