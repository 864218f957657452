' Starts the supervisor tool: it loads the shared configuration, validates the user from
' command-line credentials and opens one form chosen by an optional command code.
' GetConfiguracionGeneral must succeed before the user check, because that check relies on the
' global configuration and the database connection strings it publishes. Any failure shows a
' message box and ends the process with End.
Imports LORVAVEX.PROCNASA.Classes
Imports System.Data.SqlClient
Namespace ZALBENO.REPSUPERVISOR
Module SUB_MAIN

    <STAThread()>
    Public Sub Main(ByVal aArrgs() As String)


        Dim Frm As Form
        Dim ArgComandos As String = String.Empty


        Try

            ' A False result means the configuration failed or a database was unreachable, so the
            ' program ends before any login is attempted.
            If Not GetConfiguracionGeneral() Then
                End
            End If
            PROCNASA.GLOBAL.CONFIG.CLAVE_SISTEMA = "ESTUDER"


            'OBTENEMOS EL ARREGLO DE STRING

            Dim login As String
            Dim password As String

            ' Arguments are positional: login, password and an optional command. For example "user
            ' pass PRO03" opens BloqueoMasivoSupervisor, while a single argument ends the program.
            If aArrgs.Length > 1 Then

                login = aArrgs(0)
                password = aArrgs(1)

                If (aArrgs.Length > 2) Then
                    ArgComandos = aArrgs(2)
                End If

                If CLS_USUARIO.ExistUsuario_(login, password) Then
                    gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(login)
                Else
                    Windows.Forms.MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            Else
                Windows.Forms.MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

            ' The code is upper-cased and trimmed, so " pro02 " matches PRO02. A missing or
            ' unknown code falls back to OpcionesMenu.
            Select Case ArgComandos.ToUpper.Trim
                Case "PRO01" : Frm = New OpcionesMenu()                                                     'Supervisor
                Case "PRO02" : Frm = New CambioMasivoSupervisor()                                           'Supervisor
                Case "PRO03" : Frm = New BloqueoMasivoSupervisor()                                          'Desbloqueo masivo REP
                Case "PRO04" : Frm = New ReporteSupervisores()                                              'Reporte REP
                Case Else : Frm = New OpcionesMenu()
            End Select

            ' ShowDialog blocks until the form closes, and then Main returns.
            Frm.ShowDialog()


        Catch ex As Exception
            Windows.Forms.MessageBox.Show("Main: " + ex.Message)

        Finally
            ' The check matters because Frm is still Nothing when an exception is thrown before a
            ' form is created.
            If Frm IsNot Nothing Then Frm.Dispose()
        End Try


    End Sub

    Private Function GetConfiguracionGeneral() As Boolean
        Try
            ' The "Lorvavex" settings are read first.
            gCONFIG = New PROCNASA.BusinessLayer.CLS_Config99("Lorvavex")
            gCONFIG.Read()


            ' An empty Server after reading "Lorvavex" means that configuration is unusable, so
            ' "Zalbeno" is read instead and only its values are used from here on.
            If gCONFIG.Server = String.Empty Then
                gCONFIG = New PROCNASA.BusinessLayer.CLS_Config99("Zalbeno")
                gCONFIG.Read()
            End If


            gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            ' The BOOK connection reuses the system database string.
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            ' The configuration is published globally so that code outside this module sees the
            ' same settings.
            PROCNASA.GLOBAL.CONFIG = gCONFIG

            Dim SqlConn As SqlConnection
            Try

                ' The connection is opened and closed only to check that the system database is
                ' reachable. On failure a warning is shown and False is returned.
                SqlConn = New SqlConnection(gCONFIG.SystemConnectionString)
                SqlConn.Open()
                SqlConn.Close()
            Catch ex As Exception
                Windows.Forms.MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                SqlConn.Dispose()
            End Try

            Try
                ' The same check is made against the user database.
                SqlConn = New SqlConnection(gCONFIG.PassConnectionString)
                SqlConn.Open()
                SqlConn.Close()
            Catch ex As Exception
                Windows.Forms.MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                SqlConn.Close()
            End Try


            Return True
        Catch ex As Exception
            ' Any other error falls through without a Return, so the function yields the default
            ' False and Main ends.
            Windows.Forms.MessageBox.Show("GetConfiguracionGeneral : " + ex.Message)
        End Try
    End Function

End Module
End Namespace
