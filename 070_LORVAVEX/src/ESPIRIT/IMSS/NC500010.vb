' A form that hosts a prefilter control and, when its button is clicked, opens a second dialog set
' up with the prefilter's filter strings, company key, percentage or amount, and application date.
' The load handler has to run first: it creates the prefilter, places it in the panel and sets its
' field names, and the button handler reads from that same instance. Enter is turned into Tab, and
' the status bar text follows focus. Two key-press handlers pass each typed character through
' SoloNumeros and suppress it when it returns 0.
Namespace ESPIRIT.IMSS
Public Class NC500010
    Dim mPREFILTRO As CTRL_PREFILTROAS
    Dim mSUCPREFILTRO As CTRL_PREFILTROAS

    Private Sub btnAumento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAumento.Click
        Dim mForma As NC510011 = Nothing
        ' Passes when the minimum-wage option is checked even if both boxes are empty; then
        ' Porcentaje and Monto are both set to Nothing below.
        If mPREFILTRO.txtPorcentaje.Text = "" And mPREFILTRO.txtMonto.Text = "" And mPREFILTRO.rbSalariomin.Checked = False Then
            MessageBox.Show("Debe capturar un Porcentaje o un Monto", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            mPREFILTRO.txtPorcentaje.Focus()
            Exit Sub
        End If
        Try
            mForma = New NC510011
            mForma.cadena = mPREFILTRO.Filtro
            mForma.Succadena = mPREFILTRO.SucFiltro
            mForma.CveEmpresa = mPREFILTRO.CveEmpresa
            If mPREFILTRO.txtPorcentaje.Text <> String.Empty Then
                ' Text that is not a valid number makes CType throw, so the Catch shows the
                ' message and the dialog is never shown.
                mForma.Porcentaje = CType(mPREFILTRO.txtPorcentaje.Text, Double)
            Else
                mForma.Porcentaje = Nothing
            End If

            If mPREFILTRO.txtMonto.Text <> String.Empty Then
                mForma.Monto = CType(mPREFILTRO.txtMonto.Text.Trim, Double)
            Else
                mForma.Monto = Nothing
            End If

            mForma.FechaAplicacion = mPREFILTRO.dtpAplicacion.Value

            mForma.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnAyuda_Click : " & ex.Message)
        Finally
            ' Runs on both normal close and exception, so the modal dialog is always released.
            If mForma IsNot Nothing Then mForma.Dispose()
        End Try

        sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

    Private Sub NC500010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mPREFILTRO = New CTRL_PREFILTROAS
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)

        mPREFILTRO.campoCia = "CLAVE_COMPANIA"
        mPREFILTRO.campoSuc = "CLAVE_SUCURSAL"
        mPREFILTRO.campoDepto = "CLAVE_DEPTO"
        mPREFILTRO.campoPuesto = "CLAVE_PUESTO"
        mPREFILTRO.campoTipo_trabajador = "CLAVE_FACTOR"
    End Sub

    Private Sub NC500010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then SendKeys.Send("{TAB}")
    End Sub

    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAumento.GotFocus, pnlPrefiltro.GotFocus
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is btnAumento Then
            sbpMensaje.Text = ""
        End If
    End Sub

    Private Sub txtPorcentaje_KeyPress(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        KeyAscii = SoloNumeros(KeyAscii, CType(sender, TextBox).Text)
        ' Setting Handled to True keeps the rejected character out of the text box.
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Sub
    ''' <summary>
    ''' Returns the key code to accept a key and 0 to reject it: backspace (8) and digits are
    ''' accepted, and any other character gives 0.
    ''' </summary>
    Public Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        Select Case Keyascii
            Case 8
                SoloNumeros = Keyascii
            Case Else
                If InStr("1234567890", Chr(Keyascii)) = 0 Then
                    SoloNumeros = 0
                Else
                    SoloNumeros = Keyascii
                End If
                ' The digit test above has already set 0 for a period (46), which is restored only
                ' if texto has no period yet: "." typed into "12" returns 46, but into "1.2"
                ' returns 0.
                Select Case Keyascii
                    Case 46
                        If InStr(texto, ".") = 0 Then
                            SoloNumeros = Keyascii
                        End If
                End Select
        End Select
    End Function

    Private Sub txtMonto_KeyPress(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        ' Uses the same rules as the percentage box, so the amount allows at most one decimal
        ' point.
        KeyAscii = SoloNumeros(KeyAscii, CType(sender, TextBox).Text)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If

    End Sub

End Class
End Namespace
