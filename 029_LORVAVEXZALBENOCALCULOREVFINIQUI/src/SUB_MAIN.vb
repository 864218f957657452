' Starts the program: it loads and tests the database configuration, sets the es-MX culture,
' checks the login and password passed as the first two arguments, and opens the form named by an
' optional third argument as a modal dialog. GetConfiguracionGeneral fills the shared
' configuration that the forms and helpers later read. Main then replaces its system connection
' string once the user is valid. Any failure shows a message and the program then ends.
Imports System.Threading
Imports System.Globalization
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes

Module SUB_MAIN

    <STAThread()> _
    Public Sub Main(ByVal aArrgs() As String)
        Dim GenericForm As System.Windows.Forms.Form = Nothing
        Dim parametro_de_llamada As String = String.Empty

        Try

            If GetConfiguracionGeneral() = False Then
                End
            End If

            ' Set after the configuration is read but before any form runs, so date strings parsed
            ' later, as in getUltimoAniversario, are read as day/month/year.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")

            [GLOBAL].CONFIG.CLAVE_SISTEMA = "ESTUDER"

            ' At least two arguments are required; a third is optional.
            If aArrgs.Length > 1 Then

                Dim login As String = aArrgs(0)
                Dim password As String = aArrgs(1)

                If aArrgs.Length > 2 Then
                    parametro_de_llamada = aArrgs(2)
                End If

                If CLS_USUARIO.ExistUsuario_(login, password) Then
                    gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(login)
                    ' Replaces the system connection string chosen during configuration with
                    ' SystemConnectionString, now that the user is known to exist.
                    [GLOBAL].CONFIG.CONN_STRING_SIST = [GLOBAL].CONFIG.SystemConnectionString
                    gCONFIG = [GLOBAL].CONFIG
                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If

                ' An empty or unrecognised parameter falls back to DESACUMULA_FINIQUITO.
                Select Case parametro_de_llamada.ToUpper.Trim
                    Case "DESAFINIQUITOS"
                        GenericForm = New DESACUMULA_FINIQUITO
                    Case "FALTANCALCULAR"
                        GenericForm = New FALTANCALCULAR
                    Case Else
                        GenericForm = New DESACUMULA_FINIQUITO
                End Select

                GenericForm.ShowDialog()
            Else
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            ' ShowDialog leaves the form undisposed, so it is disposed here whether the dialog
            ' closed normally or an exception was caught.
            If Not (GenericForm Is Nothing) Then
                GenericForm.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the "Lorvavex" configuration and falls back to "Zalbeno" when it has no server. It
    ''' then sets the three connection strings and opens and closes the system and users databases
    ''' once each to prove they are reachable. Returns False after showing a message on any failure.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean
        Try
            gCONFIG = New PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")
            gCONFIG.Read()

            If gCONFIG.Server = String.Empty Then
                gCONFIG = New PROCNASA.BusinessLayer.CLS_Config99("Zalbeno")
                gCONFIG.Read()
            End If

            ' CONN_STRING_BOOK receives the system connection string, and the worker list and
            ' folio helpers query through it.
            gCONFIG.CONN_STRING_SIST = gCONFIG.EstuderConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            [GLOBAL].CONFIG = gCONFIG

            Dim cnn As SqlConnection = Nothing
            Try
                Try
                    ' Opening and at once closing only proves that the server accepts the
                    ' connection; nothing is queried.
                    cnn = New SqlConnection(gCONFIG.SystemConnectionString)
                    cnn.Open()
                    cnn.Close()
                Catch ex As Exception
                    MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", _
                        "Presione el boton para continuar", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)
                    Return False
                End Try

            Finally
                ' Disposed before cnn is reused for the users database probe.
                If cnn IsNot Nothing Then cnn.Dispose()
            End Try

            Try
                Try
                    cnn = New SqlConnection(gCONFIG.PassConnectionString)
                    cnn.Open()
                    cnn.Close()
                Catch ex As Exception
                    MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", _
                        "Presione el boton para continuar", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)
                    Return False
                End Try
            Finally
                cnn.Close()
            End Try

            Return True
        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try
        Return False
    End Function

End Module
