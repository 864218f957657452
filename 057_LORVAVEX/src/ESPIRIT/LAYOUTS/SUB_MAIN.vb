' Arranque de LAYOUTS.exe: como el de sus hermanos (REPORTES, FINIQUITOS) lee la
' configuración, prueba las dos bases, valida el usuario y abre la pantalla de la clave que el menú de ESPIRIT pasa
' ("&USR &PASS <clave>", 014 CLS_CHKEspiritBAL.3).
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace ESPIRIT.LAYOUTS
''' <summary>
''' Entry point of LAYOUTS.exe: it loads the configuration, validates the user from the arguments,
''' then shows one form chosen by the key argument.
''' </summary>
Module SUB_MAIN

    <STAThread()>
    Public Sub Main(ByVal aArrgs() As String)
        Dim lForma As Form
        Dim lClave As String = String.Empty
        Try
            ' End stops the process when the configuration fails or a database cannot be reached.
            If Not GetConfiguracionGeneral() Then End

            ' Fixes es-MX date and number formatting for this thread and for every form it opens.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")

            ' Expected arguments are user, password and an optional key at index 2; fewer than two
            ' arguments ends the program.
            If aArrgs.Length > 1 Then
                If aArrgs.Length > 2 Then lClave = aArrgs(2)
                If CLS_USUARIO.ExistUsuario_(aArrgs(0), aArrgs(1)) Then
                    gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(aArrgs(0))
                    ' After the user is validated, CONN_STRING_SIST changes from
                    ' EstuderConnectionString to SystemConnectionString, and gCONFIG is pointed at
                    ' the global configuration.
                    [GLOBAL].CONFIG.CONN_STRING_SIST = [GLOBAL].CONFIG.SystemConnectionString
                    gCONFIG = [GLOBAL].CONFIG
                Else
                    MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            Else
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

            ' The key is trimmed and uppercased, so " 9i" matches "9I"; an empty or unknown key
            ' opens no form.
            Select Case lClave.ToUpper.Trim
                Case "9I"
                    '--- Bancos Integral
                    lForma = New NL9I0010
                Case "9J"
                    '--- Concilia IDSE
                    lForma = New NL9J0010
                Case "811"
                    '--- Interfase IDSE
                    lForma = New NL810010
                Case "84", "85", "86", "87", "871"
                    ' Interfase SUA (altas, movimientos, incapacidades, ausentismos, créditos Infonavit): sus pantallas no
                    ' están en ninguna parte; la clave no abre nada.
                Case Else
            End Select
            ' Shown modally, so Main returns only after the form closes; the Finally block then
            ' disposes it.
            If lForma IsNot Nothing Then lForma.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            If lForma IsNot Nothing Then lForma.Dispose()
        End Try
    End Sub

    Private Function GetConfiguracionGeneral() As Boolean
        Dim Cone As SqlConnection
        Try
            ' Reads the "Lorvavex" configuration first and falls back to "Zalbeno" when that one
            ' has no Server.
            gCONFIG = New CLS_Config99("Lorvavex")
            gCONFIG.Read()
            If gCONFIG.Server = String.Empty Then
                gCONFIG = New CLS_Config99("Zalbeno")
                gCONFIG.Read()
            End If
            gCONFIG.CONN_STRING_SIST = gCONFIG.EstuderConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString
            ' Published to [GLOBAL].CONFIG so the other code reading it sees the same connection
            ' strings.
            [GLOBAL].CONFIG = gCONFIG

            Try
                ' Opening and closing a connection tests only that the system database is
                ' reachable.
                Cone = New SqlConnection(gCONFIG.SystemConnectionString)
                Cone.Open()
                Cone.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                Cone.Dispose()
            End Try

            Try
                ' Same check against the users database.
                Cone = New SqlConnection(gCONFIG.PassConnectionString)
                Cone.Open()
                Cone.Close()
            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Finally
                Cone.Dispose()
            End Try

            Return True
        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try
    End Function
End Module
End Namespace
