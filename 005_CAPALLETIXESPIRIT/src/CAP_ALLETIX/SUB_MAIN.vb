' Entry point. It checks that the system and user databases answer, sets the es-MX culture and
' authenticates the user named on the command line. It then opens a capture form chosen by an
' optional third argument. GetConfiguracionGeneral reads gCONFIG, copies its connection strings
' into gCONFIG and into LORVAVEX.PROCNASA.GLOBAL.CONFIG, and test-opens each database. Main ends
' the process when that check returns False. The book connection string reuses the system one.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Globalization

Imports CAP_ALLETIX.ESPIRIT.CAP_ALLETIX
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.ESPIRIT

Namespace CAP_ALLETIX 

Module SUB_MAIN

    ''' <summary>
    ''' Arguments: login, password and an optional form code.
    ''' </summary>
    Sub Main(aArrgs() As String)
        Dim fform As System.Windows.Forms.Form = Nothing
        Dim Arg As String
        Dim sPassword As String
        Dim sPassPrv As String = String.Empty

        Try
            'Configuracion de Acceso al sistema
            If GetConfiguracionGeneral() = False Then End
            ' The culture is set after the database check, so it governs number and date
            ' formatting in the forms opened later.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")

            'Nombre del sistema
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CLAVE_SISTEMA = "ESTUDER"

            If aArrgs.Length > 0 Then
                'Se carga el Usuario de la terminal mediante los argumentos
                Arg = aArrgs(0)
                ' A call with only one argument fails here with an index error, which the Catch
                ' shows as a message.
                sPassword = aArrgs(1)
                If aArrgs.Length > 2 Then
                    sPassPrv = aArrgs(2)
                End If

                ' gUSUARIO is loaded only when ExistUsuario_ accepts the login and password.
                ' Otherwise the process ends.
                If LORVAVEX.PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(Arg, sPassword) Then
                    gUSUARIO = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(Arg)
                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            Else
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

            'Seleccion de la pantalla de captura
            Select Case sPassPrv.ToUpper.Trim
                ' The code is compared after Trim and ToUpper: "33" opens NC330010 and "43" opens
                ' NC430010.
                Case "33"
                    fform = New NC330010
                Case "43"
                    fform = New NC430010
            End Select

            ' With no third argument, or any other code, fform stays Nothing, no form opens and
            ' Main returns.
            If fform IsNot Nothing Then
                ' ShowDialog blocks until the form closes. The Finally block then disposes it.
                fform.ShowDialog()
            End If

        Catch ex As Exception
            MessageBox.Show("Main : " + ex.Message)
        Finally
            If fform IsNot Nothing Then
                fform.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Comprobar conectividad de las bases de datos necesarias para el sistema
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean
        Dim oCONEXION As SqlConnection

        Try
            gCONFIG.Read()

            ' Both configuration objects receive the same strings. BOOK is given the system
            ' connection string.
            gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            'Comprobando la BD del sistema
            Try
                ' Opening and closing right away only proves the database is reachable. No
                ' connection is kept.
                oCONEXION = New SqlConnection(gCONFIG.SystemConnectionString)
                oCONEXION.Open()
                oCONEXION.Close()
            Catch e As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                oCONEXION.Dispose()
            End Try

            'Comprobando la BD de Seguridad del Sistema
            Try
                ' The same variable is reused for the second test, against the user and password
                ' database.
                oCONEXION = New SqlConnection(gCONFIG.PassConnectionString)
                oCONEXION.Open()
                oCONEXION.Close()
            Catch e As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                oCONEXION.Close()
            End Try

            ' True is returned only when both databases opened.
            Return True
        Catch ex As Exception
            ' A failure outside the two tests, such as in gCONFIG.Read, shows the error and
            ' returns the default False, so Main ends.
            MessageBox.Show("GetConfiguracionGeneral : " + ex.Message)
        End Try
    End Function

End Module
End Namespace
