' At startup, loads the shared database configuration and signs in a user from the command line
' before the main form opens. If no configuration holds a system connection string, a config file
' is chosen from the current directory, read, and its connection strings are copied into the
' shared CONN_STRING_* fields. The user check runs only after that step. A third command-line
' argument is handed to chkAppParams, which opens one form as a modal dialog and then ends the
' program. OnInitialize keeps the splash screen up for at least eight seconds.
Option Compare Text
Imports LORVAVEX.ZALBENO.RELOJ

Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Dim ruta As String = IO.Directory.GetCurrentDirectory().Trim()
            Dim archivoLorvavex As String = IO.Path.Combine(ruta, "Lorvavex.Sys")
            Dim archivoZalbeno As String = IO.Path.Combine(ruta, "Zalbeno.Sys")

            ' A configuration that is already set, with a non-blank system connection string, is
            ' kept as is, and no file is read.
            If LORVAVEX.PROCNASA.[GLOBAL].CONFIG Is Nothing OrElse LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString.Trim() = "" Then
                ' When both files exist, Lorvavex.Sys wins.
                If IO.File.Exists(archivoLorvavex) Then
                    LORVAVEX.PROCNASA.[GLOBAL].CONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")
                ElseIf IO.File.Exists(archivoZalbeno) Then
                    LORVAVEX.PROCNASA.[GLOBAL].CONFIG = New LORVAVEX.PROCNASA.BusinessLayer.CLS_Config99("Zalbeno")
                Else
                    ' Exit Sub leaves the whole handler, so the user sign-in below is skipped as
                    ' well.
                    MessageBox.Show("No Existe Archivo de Configuracion de Base de Datos", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    Exit Sub
                End If
                ' Read is called before the copies below, so they take whatever values Read leaves
                ' in the three connection-string properties.
                With LORVAVEX.PROCNASA.[GLOBAL].CONFIG
                    .Read()
                    .CONN_STRING_SIST = .EstuderConnectionString
                    .CONN_STRING_PASS = .PassConnectionString
                    .CONN_STRING_BOOK = .SystemConnectionString
                    ' The key is "Zalbeno" even when Lorvavex.Sys was the file chosen.
                    .CLAVE_SISTEMA = "Zalbeno"
                End With
            End If

            If LORVAVEX.PROCNASA.[GLOBAL].gUsuario Is Nothing OrElse LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login.Trim() = "" Then
                ' With fewer than two arguments, nobody is signed in here and startup goes on.
                If e.CommandLine.Count > 1 Then
                    ' For example, with the arguments "ana x 12", ExistUsuario_("ana", "x") is
                    ' checked, the user is loaded by the login "ana", and "12" then opens
                    ' RC120000.
                    If LORVAVEX.PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(e.CommandLine(0), e.CommandLine(1)) Then
                        LORVAVEX.PROCNASA.[GLOBAL].gUsuario = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(e.CommandLine(0))
                    Else
                        MessageBox.Show("No existe el [Usuario] especificado.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End
                    End If
                    ' Only a signed-in user gets here: a failed sign-in ends the program.
                    If e.CommandLine.Count > 2 Then
                        ' The value must be stored in the shared AppParams first, because
                        ' chkAppParams reads it from there.
                        MOD_GLOBAL.AppParams = e.CommandLine(2)
                        chkAppParams()
                    End If
                End If
            End If
        End Sub

        Protected Overrides Function OnInitialize(ByVal commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
            ' The value is in milliseconds: 8000 gives eight seconds.
            Me.MinimumSplashScreenDisplayTime = 8000
            Return MyBase.OnInitialize(commandLineArgs)
        End Function

        ''' <summary>
        ''' Runs the structure check first, then maps the trimmed, upper-cased parameter to a form.
        ''' Each matched code shows its form modally, then End stops the program, so the main form
        ''' never appears. An unknown code shows a message and also ends the program.
        ''' </summary>
        Private Sub chkAppParams()
            Dim resultado As Integer
            Dim frm As Form = Nothing
            Try
                Dim estructura As New LORVAVEX.ESPIRIT.Layers.CLS_EstructuraBusinessObject()
                resultado = estructura.CheckRelojDataStructures()
                If MOD_GLOBAL.AppParams IsNot Nothing AndAlso MOD_GLOBAL.AppParams.Trim() <> "" Then
                    Select Case MOD_GLOBAL.AppParams.Trim().ToUpper()
                        Case "10.20"
                            frm = New RC100020()
                            frm.ShowDialog()
                            End
                        Case "10.21"
                            frm = New RC100021()
                            frm.ShowDialog()
                            End
                        Case "10.22"
                            frm = New RC100022()
                            frm.ShowDialog()
                            End
                        Case "11.11"
                            frm = New RC110011()
                            frm.ShowDialog()
                            End
                        Case "12"
                            frm = New RC120000()
                            frm.ShowDialog()
                            End
                        Case "13"
                            frm = New RC130000()
                            frm.ShowDialog()
                            End
                        Case "40"
                            frm = New RC400010()
                            frm.ShowDialog()
                            End
                        Case "41"
                            frm = New RC410010()
                            frm.ShowDialog()
                            End
                        Case Else
                            MessageBox.Show("El parámetro indicado no es válido.")
                            End
                    End Select
                End If
            Catch ex As Exception
                ' An exception from the check or from a form is only reported. The method then
                ' returns and startup continues.
                MessageBox.Show("FM100010.chkAppParams: " & ex.Message)
            Finally
                ' Releases the form when an exception was caught after the form was created.
                If frm IsNot Nothing Then frm.Dispose()
            End Try
        End Sub

    End Class

End Namespace
