' Prepares the application at startup. It loads the shared configuration if needed and checks the
' database connection, ending the process when there is no connection. When no user is set yet and
' command-line arguments are given, it signs the user in from those arguments. It may then run a
' named menu option and end the process.
Imports Microsoft.VisualBasic.ApplicationServices

Namespace My

    Partial Friend Class MyApplication
        Private Sub MyApplication_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
            Try
                ' The configuration is rebuilt only when it is missing or its system connection
                ' string is blank, so a populated shared configuration is kept.
                If LORVAVEX.PROCNASA.[GLOBAL].CONFIG Is Nothing OrElse LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString.Trim = "" Then
                    LORVAVEX.PROCNASA.[GLOBAL].CONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Lorvavex", System.Environment.CurrentDirectory)
                    With LORVAVEX.PROCNASA.[GLOBAL].CONFIG
                        ' Read must come before the assignments below, since they copy connection
                        ' strings from what it loaded.
                        .Read()
                        .CONN_STRING_SIST = .EstuderConnectionString
                        .CONN_STRING_PASS = .PassConnectionString
                        .CONN_STRING_BOOK = .SystemConnectionString
                        .CLAVE_SISTEMA = "VeltaRix"
                    End With
                End If

                If LORVAVEX.PROCNASA.DataAccess.SqlHelper.VerifyDatabaseConnection(LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString) Then
                    If (LORVAVEX.PROCNASA.[GLOBAL].gUsuario Is Nothing OrElse LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login.Trim = "") AndAlso e.CommandLine.Count > 0 Then
                        ' The first two arguments go to the user check, and the first is then used
                        ' as the login.
                        If LORVAVEX.PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(e.CommandLine(0), e.CommandLine(1)) Then
                            LORVAVEX.PROCNASA.[GLOBAL].gUsuario = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(e.CommandLine(0))
                        Else
                            MessageBox.Show("No existe el usuario", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End
                        End If

                        ' A third argument names a menu option and any later arguments become its
                        ' parameters; for example "u p opt a b" runs option "opt" with parameters
                        ' a and b.
                        If e.CommandLine.Count > 2 Then
                            Dim sMenuOption = e.CommandLine(2)
                            Dim oMenuOption = New VeltaRix.Classes.CLS_MenuOption(sMenuOption)
                            If e.CommandLine.Count > 3 Then
                                For intCont As Integer = 3 To e.CommandLine.Count - 1
                                    oMenuOption.ParameterList.Add(e.CommandLine(intCont))
                                Next
                            End If
                            ' After the option runs, End stops the process.
                            oMenuOption.PerformOption()

                            End
                        End If

                    End If
                Else
                    MessageBox.Show("No hay conexión a la base de datos, o verificar lorvavex.sys", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    End
                End If

            Catch ex As Exception
                ' Errors are only shown to the user, and startup then carries on.
                MessageBox.Show(String.Format("{0} ::: {1}", ex.TargetSite.Name, ex.Message))
            End Try

        End Sub
    End Class
End Namespace
