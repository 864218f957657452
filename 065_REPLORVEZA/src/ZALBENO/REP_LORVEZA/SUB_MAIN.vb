' Starts a report application. It loads configuration and checks that the system and user
' databases accept connections, then picks one report form from the first command-line argument
' and shows it modally. GetConfiguracionGeneral must succeed before the culture, system key or
' form are set up. The chosen form is disposed in Finally, whether it closed normally or an
' exception was reported.
Option Strict On
Option Explicit On
Imports System
Imports System.Threading
Imports System.Globalization
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ZALBENO
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports System.Windows.Forms
Imports System.Data.SqlClient

Namespace ZALBENO.REP_LORVEZA
Module SUB_MAIN
    <STAThread()>
    Sub Main(ByVal aArrgs() As String)
        Dim frm As System.Windows.Forms.Form = Nothing
        Dim psServerName As String = String.Empty

        Try

            ' End halts the process at once when configuration or either database check fails;
            ' every False path in GetConfiguracionGeneral has already shown a message.
            If (Not GetConfiguracionGeneral()) Then End


            Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
            CONFIG.CLAVE_SISTEMA = "ESTUDER"
            If aArrgs.Length > 0 Then
                psServerName = aArrgs(0)
            End If

            ' The key is trimmed and upper-cased, so an argument such as " nr13 " opens NR130010.
            ' With no argument, or an unknown key, frm stays Nothing and Main returns without
            ' showing anything.
            Select Case psServerName.ToUpper.Trim
                Case "15"
                    ' NR850010 no está en ninguna parte: la clave no abre nada.
                Case "85"
                    frm = New NR850015()
                Case "87"
                    frm = New NR870010()
                Case "8D"
                    frm = New NR8D0011()
                Case "8A1" 'reporte 887
                    ' NR8A10010 no está en ninguna parte: la clave no abre nada.
                Case "8F"
                    frm = New NR8F0011()
                Case "8M" 'reporte 933
                    frm = New NR8M0010()
                Case "9A" 'reporte 969
                    ' NR9A0010 no está en ninguna parte: la clave no abre nada.
                Case "9K"
                    frm = New NR9K0011()
                Case "9P"
                    frm = New NR9P0011()
                Case "9P2"
                    ' NR9P0012 no está en ninguna parte: la clave no abre nada.
                Case "MP" 'reporte 824
                    frm = New NRMP0010()
                Case "NR13"
                    frm = New NR130010()
                Case "NR14"
                    frm = New NR140010()
                Case "NR15"
                    frm = New NR150010()
            End Select

            ' ShowDialog blocks until the form closes; the Exit Sub that follows still runs the
            ' Finally that disposes it.
            If Not (frm Is Nothing) Then frm.ShowDialog()

            Exit Sub
        Catch err As Exception
            ' Any exception from building or showing a form is reported here instead of escaping
            ' Main.
            MessageBox.Show("Main : " + err.Message)
        Finally
            If Not (frm Is Nothing) Then
                frm.Dispose()
            End If
        End Try
    End Sub

    Private Function GetConfiguracionGeneral() As Boolean
        Try

            gCONFIG.Read()
            gCONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            ' CONN_STRING_BOOK is given the system connection string, in gCONFIG here and in
            ' CONFIG below, not a value of its own.
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            CONFIG.CONN_STRING_SIST = gCONFIG.SystemConnectionString
            CONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString

            Dim psqlConection As SqlConnection = Nothing
            Try
                ' Opening and then closing at once is only a reachability check, and no query
                ' runs. A failure returns False before the user database is tried.
                psqlConection = New SqlConnection(gCONFIG.SystemConnectionString)
                psqlConection.Open()
                psqlConection.Close()

            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos del Sistema. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Finally
                If Not psqlConection Is Nothing Then psqlConection.Dispose()
            End Try

            Try
                ' The same variable is reused for the user database after the first connection was
                ' disposed.
                psqlConection = New SqlConnection(gCONFIG.PassConnectionString)
                psqlConection.Open()
                psqlConection.Close()

            Catch ex As Exception
                MessageBox.Show("No se encuentra disponible la Base de Datos de Usuarios. Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Finally
                psqlConection.Close()
            End Try

            ' Reached only when both connections opened.
            Return True

        Catch ex As Exception
            ' Catches failures outside the two connection checks, such as in gCONFIG.Read, and
            ' then falls through to Return False.
            MessageBox.Show("GetConfiguracionGeneral : " + ex.Message)
        End Try

        Return False
    End Function

End Module
End Namespace
