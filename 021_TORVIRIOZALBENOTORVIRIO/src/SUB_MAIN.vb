' Starts the application: it loads the general configuration, checks that both databases can be
' opened, sets the es-MX culture and the system key, and then validates the command-line
' arguments. The first two arguments are the login and unique login ID. An optional third argument
' chooses the format. Once the user is confirmed, the matching form is shown modally and disposed
' when it closes. Any error in Main is shown as a message prefixed with "Main".
Option Explicit On
Option Strict On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA

Module SUB_MAIN

    <STAThread()>
    Public Sub Main(ByVal aArrgs() As String)

        Dim Forma1 As System.Windows.Forms.Form
        Dim strTipoFormato As String = String.Empty
        Try

            ' If the configuration or either database check fails, End stops the application
            ' before any argument is read.
            If GetConfiguracionGeneral() = False Then
                End
            End If

            ' Sets es-MX on this thread, which changes how dates and numbers are formatted and
            ' parsed.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CLAVE_SISTEMA = "ESTUDER"
            ''Validamos si el Formulario se ejecuto pasando argumentos
            If aArrgs.Length > 1 Then
                Dim clave_execute As String  'Es Login para conectarse por medio de la interfaz
                Dim clave_unica_execute As String 'Es ID_LOGIN para ejecutar los formatos desde otros formularios


                clave_execute = aArrgs(0)
                clave_unica_execute = aArrgs(1)
                If aArrgs.Length > 2 Then
                    strTipoFormato = aArrgs(2)
                End If

                ' gUSUARIO is loaded by login only after the login and unique ID pair is confirmed
                ' to exist.
                If LORVAVEX.PROCNASA.Classes.CLS_USUARIO.ExistUsuario_(clave_execute, clave_unica_execute) = True Then
                    gUSUARIO = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(clave_execute)

                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If

            Else
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

            ' The key is upper-cased and trimmed, so " 33 " opens NC330010 and "43" opens
            ' NC430010.
            Select Case strTipoFormato.ToUpper().Trim
                Case "33"
                    Forma1 = New NC330010
                Case "43"
                    Forma1 = New NC430010
            End Select

            Forma1.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            If Not Forma1 Is Nothing Then Forma1.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when both connections open. If an outer exception occurs, no Return runs,
    ''' so the function gives Boolean's default, False.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean

        Dim conn As System.Data.SqlClient.SqlConnection
        Try
            gCONFIG.Read()
            gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            ' The book connection uses the system connection string, not a separate one.
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString


            ' The same strings are copied into the library's global configuration, because library
            ' classes such as CLS_USUARIO may read them there.
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            'Verificamos si esta disponible la base de datos
            Try
                ' The connection is opened and closed at once, only to check that the database is
                ' reachable.
                conn = New System.Data.SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
                conn.Open()
                conn.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Finally
                If conn IsNot Nothing Then conn.Dispose()
            End Try

            Try
                conn = New System.Data.SqlClient.SqlConnection(gCONFIG.PassConnectionString)
                conn.Open()
                conn.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Finally
                conn.Close()
            End Try

            Return True

        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)

        End Try

    End Function

End Module
