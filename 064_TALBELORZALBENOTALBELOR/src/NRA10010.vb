Public Class NRA10010

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Private Sub NRA10010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Must come before the next line, because setting SelectedIndex raises
        ' cmbMes_SelectedIndexChanged, which reads this year.
        txtAnio.Text = Date.Now.Year.ToString
        cmbMes.SelectedIndex = Date.Now.Month - 1
    End Sub

    Private Sub NRA10010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

    End Sub

    Private Sub NRA10010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            Cursor.Current = Cursors.WaitCursor
            ' The year comes from the text box; if it no longer matches the dates, they are recomputed
            ' from it and the month. Dates the user set within that year are kept.
            If dtpFechaI.Value.Year <> CInt(Val(txtAnio.Text)) Then cmbMes_SelectedIndexChanged(cmbMes, EventArgs.Empty)
            Dim frm As New NRA20010(CInt(Val(txtAnio.Text)), dtpFechaI.Value, dtpFechaF.Value)
            frm.ShowDialog(Me)
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

    End Sub

    Private Sub cmbMes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMes.SelectedIndexChanged
        Try
            Dim intAnio As Integer = CInt(Val(txtAnio.Text))
            Dim intMes As Integer = cmbMes.SelectedIndex + 1
            ' Val gives 0 for non-numeric text, and DaysInMonth then throws, reported by the
            ' catch. Example: 2024 with index 1 gives February, 29 days.
            Dim intDiaFin As Integer = DateTime.DaysInMonth(intAnio, intMes)
            dtpFechaI.Value = New Date(intAnio, intMes, 1)
            dtpFechaF.Value = New Date(intAnio, intMes, intDiaFin)
        Catch ex As Exception
            MessageBox.Show("cmbMes_SelectedIndexChanged : " & ex.Message)
        End Try
    End Sub
End Class
