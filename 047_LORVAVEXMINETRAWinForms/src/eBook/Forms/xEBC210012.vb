' Collects a numeric validation rule from the user and stores it as a text expression in the
' public Validacion field. The combo's index picks the rule: 0 greater than, 1 less than, 2 range,
' 3 comma list. The key handlers limit what can be typed, and the change handler enables Dato1
' only for the range rule. Accept checks the fields, builds the string, then disposes the form.
Namespace eBook.Forms
Public Class xEBC210012

    ''' <summary>
    ''' Only Accept assigns this, so a cancelled form leaves it unassigned.
    ''' </summary>
    Public Validacion As String

    ''' <summary>
    ''' The "^" suffix is added when the whole-numbers option is checked.
    ''' </summary>
    Private Sub AceptarSimpleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AceptarSimpleButton.Click
        If Dato2TextEdit.Text = "" Then
            MessageBox.Show("El campo Valor es obligatorio", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If OpcionesComboBoxEdit.SelectedIndex = 2 And Dato1TextEdit.Text = "" Then
            MessageBox.Show("El campo Dato es obligatorio", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Both values must parse with the invariant culture, so a dot is the decimal mark, and the
        ' lower bound must be strictly below the upper; text that fails to parse gets the same
        ' message.
        If OpcionesComboBoxEdit.SelectedIndex = 2 Then
            Dim d1, d2 As Double
            If Not Double.TryParse(Dato1TextEdit.Text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, d1) _
                OrElse Not Double.TryParse(Dato2TextEdit.Text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, d2) _
                OrElse d1 >= d2 Then
                MessageBox.Show("El campo Dato debe ser menor al campo Valor", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

        End If

        Dim tipo As String
        If rbnenteros.Checked = True Then
            tipo = "^"
        Else
            tipo = ""
        End If

        ' For options 0 and 1 Dato1 has been cleared, so Dato2 "5" with whole numbers checked
        ' gives ">5^"; option 2 with 1 and 9 gives "1-9".
        If OpcionesComboBoxEdit.SelectedIndex = 0 Then
            Validacion = Dato1TextEdit.Text & ">" & Dato2TextEdit.Text & tipo
        ElseIf OpcionesComboBoxEdit.SelectedIndex = 1 Then
            Validacion = Dato1TextEdit.Text & "<" & Dato2TextEdit.Text & tipo
        ElseIf OpcionesComboBoxEdit.SelectedIndex = 2 Then
            Validacion = Dato1TextEdit.Text & "-" & Dato2TextEdit.Text & tipo
        ElseIf OpcionesComboBoxEdit.SelectedIndex = 3 Then
            ' Trailing commas become null chars, working back from the end and stopping at the
            ' first other char, and are then trimmed, so "1,2,," becomes "1,2".
            Dim cadenas() As Char = Dato2TextEdit.Text.ToCharArray

            For f As Integer = Dato2TextEdit.Text.Length - 1 To 0 Step -1

                If cadenas(f) = "," Then
                    cadenas(f) = ""
                Else
                    Exit For
                End If

            Next
            Validacion = New String(cadenas).TrimEnd(ControlChars.NullChar) & tipo
        End If

        Me.Dispose()
    End Sub

    Private Sub OpcionesComboBoxEdit_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpcionesComboBoxEdit.SelectedIndexChanged
        ' Dato1 is only used by the range option; other options clear it so it adds nothing to
        ' Validacion.
        If OpcionesComboBoxEdit.SelectedIndex = 2 Then
            Me.Dato1TextEdit.Enabled = True
        Else
            Dato1TextEdit.Text = ""
            Me.Dato1TextEdit.Enabled = False
        End If
    End Sub

    Private Sub CancelarSimpleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelarSimpleButton.Click
        Me.Dispose()
    End Sub

    Private Sub xEBC210012_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FormNameBarStaticItem.Caption = Name

        OpcionesComboBoxEdit.SelectedIndex = 0
    End Sub

    Private Sub Dato1TextEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Dato1TextEdit.KeyPress
        Dim Keyascii As Int16 = CShort(Asc(e.KeyChar))
        Keyascii = SoloNumeros(Keyascii, sender.Text)
        If Keyascii = 0 Then e.Handled = True

    End Sub

    Private Sub Dato2TextEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Dato2TextEdit.KeyPress
        ' Options 0 to 2 take numbers; option 3 takes digits and commas, with control keys still
        ' allowed.
        If OpcionesComboBoxEdit.SelectedIndex = 0 Or OpcionesComboBoxEdit.SelectedIndex = 1 Or OpcionesComboBoxEdit.SelectedIndex = 2 Then
            Dim Keyascii As Int16 = CShort(Asc(e.KeyChar))
            Keyascii = SoloNumeros(Keyascii, sender.Text)
            If Keyascii = 0 Then e.Handled = True
        ElseIf OpcionesComboBoxEdit.SelectedIndex = 3 Then
            If Not Char.IsDigit(e.KeyChar) And e.KeyChar <> "," And Not Char.IsControl(e.KeyChar) Then e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Returns the key code to keep, or 0 to reject it: digits, backspace (8) and enter (13) pass,
    ''' and a dot (46) passes only while texto has no dot yet.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short

        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If

        Select Case Keyascii
            Case 8
                SoloNumeros = Keyascii
            Case 13
                SoloNumeros = Keyascii
            Case 46 '"."
                If InStr(texto, ".") = 0 Then SoloNumeros = Keyascii
            Case Else

        End Select
    End Function
End Class
End Namespace
