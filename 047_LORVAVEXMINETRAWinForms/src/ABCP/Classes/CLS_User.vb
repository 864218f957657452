' Shows a modal login dialog, built from the given user, over the owner form. It returns whether
' the user went ahead (True) or quit the dialog (False).
Imports LORVAVEX.PROCNASA.Classes
Namespace ABCP.Classes
    Public Class CLS_User


        Public Function Login(ByVal xUsr As CLS_USUARIO, ByVal OwnerForm As Form) As Boolean
            Dim bRet As CLS_USUARIO = Nothing
            Dim xLogin = New MINETRA.WinForms.ABCP.Forms.xLogin(xUsr)

            Try
                xLogin.ShowDialog(OwnerForm)

                If xLogin.bSalir Then
                    Return False
                End If

                xUsr = bRet
                Return True
            Catch ex As Exception
                ' The function then ends without a Return, so an exception yields the default
                ' value False.
                MessageBox.Show("Login: " & ex.Message)
            Finally
                xLogin.Dispose()
            End Try
        End Function
    End Class
End Namespace
