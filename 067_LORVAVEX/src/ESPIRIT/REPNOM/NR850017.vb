' Edits and saves four .rpt report paths: the receipt original and copy, and the pension original
' and copy. On load, CLS_CATALOGOS.GetRecibos supplies the stored paths and they fill the four
' text boxes. The four browse buttons share the odAbrirArchivo dialog to replace a single path.
' Accept sends all four boxes back through CLS_CATALOGOS.ActualizaRecibos, and Cancel disposes the
' form without saving.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Namespace ESPIRIT.REPNOM
Public Class NR850017

    Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow

    Dim DTRecibos As DataTable
    Dim rows() As DataRow

    ''' <summary>
    ''' These fields hold the trimmed paths read at load; after the text boxes are filled nothing
    ''' here reads them again.
    ''' </summary>
    Dim _RECIBO_ORIGINAL As String
    Dim _RECIBO_COPIA As String
    Dim _RECIBOPEN_ORIGINAL As String
    Dim _RECIBOPEN_COPIA As String

    Private Sub NR850017_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TomaValoresRecibos()
    End Sub

    ''' <summary>
    ''' Enter is turned into a forward Tab move, so pressing Enter steps to the next control.
    ''' </summary>
    Private Sub NR850017_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' ActualizaRecibos is never called on this path, so any edits are dropped.
        Me.Dispose(True)
    End Sub


    Private Sub TomaValoresRecibos()
        DTRecibos = CLS_CATALOGOS.GetRecibos()
        ' Only rows with a non-empty RECIBO_ORIGINAL count, and only the first match is used; with
        ' none, the boxes keep their designer values.
        rows = DTRecibos.Select("RECIBO_ORIGINAL <> ''")
        If rows.Length > 0 Then
            _RECIBO_ORIGINAL = Trim(rows(0).Item("RECIBO_ORIGINAL"))
            _RECIBO_COPIA = Trim(rows(0).Item("RECIBO_COPIA"))
            _RECIBOPEN_ORIGINAL = Trim(rows(0).Item("RECIBOPEN_ORIGINAL"))
            _RECIBOPEN_COPIA = Trim(rows(0).Item("RECIBOPEN_COPIA"))
            txtOriginal.Text = _RECIBO_ORIGINAL.Trim()
            txtCopia.Text = _RECIBO_COPIA.Trim()
            txtPensionOriginal.Text = _RECIBOPEN_ORIGINAL.Trim()
            txtPensionCopia.Text = _RECIBOPEN_COPIA.Trim()

        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' All four trimmed values are written in one call, whether or not they changed; the
        ' message appears only after the call returns.
        CLS_CATALOGOS.ActualizaRecibos(txtOriginal.Text.Trim(), txtCopia.Text.Trim(), txtPensionOriginal.Text.Trim(), txtPensionCopia.Text.Trim())
        MessageBox.Show("Registro Actualizado")
    End Sub

    Private Sub btnPensionOriginal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPensionOriginal.Click
        ' The dialog opens on the current path and shows only .rpt files; RestoreDirectory puts
        ' the working directory back afterwards. On Cancel the trimmed starting text is written
        ' back, so a cancelled browse still strips surrounding spaces.
        Dim file As String = txtPensionOriginal.Text.Trim
        With odAbrirArchivo
            .FileName = file
            .Filter = "RPT Files (*.rpt)|*.rpt"
            .FilterIndex = 1
            .RestoreDirectory = True

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtPensionOriginal.Text = .FileName
            Else
                txtPensionOriginal.Text = file
            End If
        End With
    End Sub

    Private Sub btnPensionCopia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPensionCopia.Click
        ' Same pattern as the pension-original browse, applied to the pension copy box.
        Dim file As String = txtPensionCopia.Text.Trim
        With odAbrirArchivo
            .FileName = file
            .Filter = "RPT Files (*.rpt)|*.rpt"
            .FilterIndex = 1
            .RestoreDirectory = True

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtPensionCopia.Text = .FileName
            Else
                txtPensionCopia.Text = file
            End If
        End With
    End Sub

    Private Sub btnOriginal_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOriginal.Click
        ' Same pattern, for the receipt original box.
        Dim file As String = txtOriginal.Text.Trim
        With odAbrirArchivo
            .FileName = file
            .Filter = "RPT Files (*.rpt)|*.rpt"
            .FilterIndex = 1
            .RestoreDirectory = True

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtOriginal.Text = .FileName
            Else
                txtOriginal.Text = file
            End If
        End With
    End Sub

    Private Sub btnCopia_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopia.Click
        ' Same pattern, for the receipt copy box.
        Dim file As String = txtCopia.Text.Trim
        With odAbrirArchivo
            .FileName = file
            .Filter = "RPT Files (*.rpt)|*.rpt"
            .FilterIndex = 1
            .RestoreDirectory = True

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtCopia.Text = .FileName
            Else
                txtCopia.Text = file
            End If
        End With
    End Sub

End Class
End Namespace
