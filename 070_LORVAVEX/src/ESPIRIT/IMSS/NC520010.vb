' Deletes stored movement records for one company, application date and movement type after the
' user confirms. Load fills the company list from a catalog filtered by the current user's login
' and enables the inputs only when that list has rows. The delete button copies the chosen date
' and company into a new CLS_IMSS object and calls BorraMovimientos with the movement type.
Option Explicit On 

Imports System.Data
Namespace ESPIRIT.IMSS
Public Class NC520010

    Dim mIMSS As CLS_IMSS
    Dim dtCOMPANIAS As DataTable
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            ' The default button is No, so pressing Enter cancels the deletion.
            If MessageBox.Show("Seguro que desea eliminar los registros con fecha de " & dtpAplicacion.Text.Trim & " ?", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                btnGrabar.Enabled = False
                Cursor.Current = Cursors.WaitCursor
                ' A fresh CLS_IMSS is built on each confirmed deletion, so no values carry over
                ' between clicks.
                mIMSS = New CLS_IMSS
                mIMSS.FechaAplicacion = dtpAplicacion.Value
                mIMSS.CveEmpresa = cmbEmpresa.SelectedValue
                ' The movement type is passed as the combo's position, not its text, so reordering
                ' the combo items changes what gets deleted.
                mIMSS.BorraMovimientos(cmbMovimiento.SelectedIndex)

                Cursor.Current = Cursors.Default
                MessageBox.Show("Los Registros de Movimientos Afiliatorios por " & cmbMovimiento.Text & " han sido Borrados ", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                dtpAplicacion.Focus()

            End If
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        Finally
            ' Restores the cursor and the button on the error path as well.
            Cursor.Current = Cursors.Default
            btnGrabar.Enabled = True
        End Try
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Me.Close()

    End Sub

    Private Sub NC520010_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated

    End Sub

    Private Sub NC520010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This is set before the company check, so the movement combo has a selection even when
        ' its inputs end up disabled.
        cmbMovimiento.SelectedIndex = 0
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If dtCOMPANIAS IsNot Nothing Then
            If dtCOMPANIAS.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtCOMPANIAS
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                cmbMovimiento.Enabled = True
                dtpAplicacion.Enabled = True
                btnGrabar.Enabled = True
            Else
                ' With no companies to choose from, every input stays disabled, so a deletion can
                ' never run without a company key.
                cmbEmpresa.DataSource = Nothing
                cmbMovimiento.Enabled = False
                dtpAplicacion.Enabled = False
                btnGrabar.Enabled = False
            End If
        Else
            cmbEmpresa.DataSource = Nothing
            cmbMovimiento.Enabled = False
            dtpAplicacion.Enabled = False
            btnGrabar.Enabled = False
        End If
    End Sub
End Class
End Namespace
