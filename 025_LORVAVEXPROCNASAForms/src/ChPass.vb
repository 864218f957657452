' Dialog that changes the password of the CLS_USUARIO given to the second constructor. Enter moves
' focus like Tab. Aceptar runs valida_Campos_, then checks the login with the stored password
' before calling SetPassword with the new text. It then hides the form, reports the result and
' disposes the form. Cancelar disposes the form without changing the user. An exception in Aceptar
' is only shown in a message box, and the form stays open.
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.Components
Public Class ChPass
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Only the second constructor sets this field. valida_Campos_ reads its Password, so it must
    ''' not be Nothing when Aceptar is clicked; otherwise the Catch shows the error.
    ''' </summary>
    Dim mUSER As CLS_USUARIO

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal mUSUARIO As CLS_USUARIO)
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        mUSER = mUSUARIO

    End Sub

#End Region

    Private Sub chpass_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub chpass_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Sends a Tab keystroke so Enter moves focus to the next field, for example from
            ' txtOld to txtNew.
            Keysend.Sendkey("{TAB}", 0)
        End If

    End Sub
    ''' <summary>
    ''' Checks the fields in a fixed order and stops at the first failure, focusing and selecting
    ''' the box at fault. The old password is trimmed and compared without case, so " abc " matches
    ''' a stored "ABC". New and confirmation ignore case but not spaces, so "pass" and "pass "
    ''' differ.
    ''' </summary>
    Private Function valida_Campos_() As Boolean
        If txtOld.Text.Trim = "" Then
            MessageBox.Show("Especifique contraseña anterior", _
                                "Presione el botón para continuar", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)
            txtOld.Focus()
            txtOld.SelectAll()
            Return False

        ElseIf UCase(txtOld.Text.Trim) <>  _
          UCase(mUSER.Password.Trim) Then
            MessageBox.Show("Contraseña incorrecta", _
                                "Presione el botón para continuar", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)
            txtOld.Focus()
            txtOld.SelectAll()
            Return False

        ElseIf txtNew.Text.Trim = "" Then
            MessageBox.Show("Especifique nueva contraseña", _
                                "Presione el botón para continuar", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)
            txtNew.Focus()
            txtNew.SelectAll()
            Return False

        ElseIf txtReNew.Text.Trim = "" Then
            MessageBox.Show("Verifique nueva contraseña", _
                                "Presione el botón para continuar", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)
            txtReNew.Focus()
            txtReNew.SelectAll()
            Return False

        ElseIf UCase(txtNew.Text) <> UCase(txtReNew.Text) Then
            MessageBox.Show("No coincide la contraseña", _
                                "Presione el botón para continuar", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)
            txtReNew.Focus()
            txtReNew.SelectAll()
            Return False
        Else
            Return True
        End If


    End Function
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            If Not valida_Campos_() Then Return
            ' The check uses the stored old password, and the new password is saved as typed,
            ' without trimming.
            If CLS_USUARIO.ExistUsuario_(mUSER.Login, _
                                     mUSER.Password) Then
                mUSER.SetPassword(txtNew.Text)
                ' Hiding first lets the message appear without the dialog behind it. The Dispose
                ' after either branch then closes the form.
                Me.Hide()
                MessageBox.Show("Contraseña actualizada", _
                                    "Presione el botón para continuar", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Information)
            Else
                Me.Hide()
                MessageBox.Show("No es posible actualizar en este momento. Intente más tarde", _
                                "Presione el botón para continuar", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)

            End If
            Me.Dispose(True)
        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Closes without changing mUSER.
        Me.Dispose(True)
    End Sub

End Class
